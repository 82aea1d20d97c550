Public Class CatalogueTests

    <Fact>
    Public Sub ValidationCatalogueRuleReachesItsHandler()
        Dim catalogo As DataTable = XB.Get_Validacion_Avanzada_(String.Empty)
        Assert.Equal(52, catalogo.Rows.Count)
        Dim regla As String = catalogo.Rows.Cast(Of DataRow).First(Function(r) r(0).ToString = "39")(1).ToString
        Dim item As New FieldItem
        item.Field.Value = "12.345"
        Assert.True(XB.Validacion_Avanzada_(Nothing, item, regla))
        Assert.Equal("12.44", item.Field.Value)
    End Sub

End Class

Public Class RfcAndAssetTests

    Private Function Rule(ByVal regla As String, ByVal sender As Object, ByRef dialogos As List(Of String)) As Boolean
        Dim resultado As Boolean
        dialogos = Answering(Sub() resultado = XB.Validacion_Avanzada_(Nothing, sender, regla))
        Return resultado
    End Function

    Private Function Supplier(ByVal rfc As String) As ParameterForm
        Dim frm As New ParameterForm
        frm.txtRfcProveedor.Text = rfc
        Return frm
    End Function

    <Fact>
    Public Sub PersonaFisicaRfcNeedsAPersonRfcWithARealDate()
        Dim dialogos As List(Of String) = Nothing
        Assert.True(Rule("-53299825", New TextBox With {.Text = "GODE561231GR8"}, dialogos))
        Assert.Empty(dialogos)
        Assert.False(Rule("-53299825", New TextBox With {.Text = "GODE5612"}, dialogos))
        Assert.Contains("13 dígitos", dialogos.Single)
        Assert.False(Rule("-53299825", New TextBox With {.Text = "GODE561331GR8"}, dialogos))
        Assert.Single(dialogos)
    End Sub

    <Fact>
    Public Sub SupplierRfcRules()
        Dim dialogos As List(Of String) = Nothing
        Assert.True(Rule("-53299855", Supplier("ABC010115AB1"), dialogos))
        Assert.True(Rule("-53299855", Supplier(""), dialogos))
        Assert.False(Rule("-53299855", Supplier("ABC01011"), dialogos))
        Assert.Contains("El RFC no es válido", dialogos.Single)
        Assert.True(Rule("-53299801", Supplier("GODE-561231-GR8"), dialogos))
        Assert.Empty(dialogos)
        Assert.False(Rule("-53299801", Supplier("GODE561231GR8"), dialogos))
        Assert.Contains("El RFC no es válido", dialogos.Single)
    End Sub

    <Fact>
    Public Sub RegexFieldRejectsAMalformedRfc()
        Dim dialogos As List(Of String) = Nothing
        Assert.True(Rule("-53299867", New TextBox With {.Text = "ABC0101150A1"}, dialogos))
        Assert.True(Rule("-53299867", New TextBox, dialogos))
        Assert.False(Rule("-53299867", New TextBox With {.Text = "ABC"}, dialogos))
        Assert.Contains("Formato de RFC no valido", dialogos.Single)
    End Sub

    <Fact>
    Public Sub AssetStatusBelowFivePasses()
        Dim dialogos As List(Of String) = Nothing
        Assert.True(Rule("-53299893", New AssetList With {.SelectedItem = New Asset With {.Id_ = 4}}, dialogos))
        Assert.Empty(dialogos)
        Assert.False(Rule("-53299893", New AssetList With {.SelectedItem = New Asset With {.Id_ = 5}}, dialogos))
        Assert.Contains("ESTATUS DE ACTIVO INVALIDO", dialogos.Single)
        Assert.False(Rule("-53299893", New AssetList, dialogos))
        Assert.StartsWith("xBook|Valida_Estatus_Activo", dialogos.Single)
    End Sub

    <Fact>
    Public Sub InfoRuleInformsAndPasses()
        Dim dialogos As List(Of String) = Nothing
        Assert.True(Rule("-53299919", Nothing, dialogos))
        Assert.Contains("misma vida útil", dialogos.Single)
    End Sub

End Class

Public Class MaterialTests

    Private Const ValidateItemCode As String = "-53300026"

    Public Sub New()
        NewDatabase()
        Exec("INSERT INTO SBOCONFIG VALUES (1, 2); " &
             "INSERT INTO CADMAT_PRECOS (IDPreco, IDMaterial, Descricao, Quant, Unitario) VALUES (0, 'M1', 'Cimento', 0, 0), (2, 'M1', NULL, 4, 10), (0, 'M2', 'Areia', 0, 0), (2, 'M2', NULL, 0, 0)")
    End Sub

    <Fact>
    Public Sub PriceAndAvailabilityAreFilledFromTheActiveTable()
        Dim grid As DataGridView = NewGrid("IDMaterial,VlrTotal,VlrUnitario,QntDisponivel", 0, New Object() {"M1", 0, Nothing, Nothing})
        Assert.True(XB.Validacion_Avanzada_(Nothing, grid, ValidateItemCode))
        Assert.Equal(2.5, grid.CurrentRow.Cells("VlrUnitario").Value)
        Assert.Equal(4.0, grid.CurrentRow.Cells("QntDisponivel").Value)
    End Sub

End Class

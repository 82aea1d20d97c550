''' <summary>
''' Checks the item-code validation of material grid rows against CADMAT_PRECOS. In that table,
''' IDPreco 0 rows hold descriptions and IDPreco 2 rows hold quantity and unit value. The
''' constructor builds a new database for each test and seeds SBOCONFIG and two materials: M1 with
''' Quant 4 and Unitario 10, and M2 with zeros. Each test sets the row holding the material as the
''' grid's current row before calling the handler.
''' </summary>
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
        ' For M1, Unitario 10 over Quant 4 gives the expected 2.5, and the quantity 4 is copied to
        ' QntDisponivel.
        Assert.Equal(2.5, grid.CurrentRow.Cells("VlrUnitario").Value)
        Assert.Equal(4.0, grid.CurrentRow.Cells("QntDisponivel").Value)
    End Sub

    <Fact>
    Public Sub DuplicateMaterialIsRejectedAndCleared()
        ' Row 1 is current and repeats row 0's M1, so the handler returns False, shows one
        ' duplicate message and blanks IDMaterial.
        Dim grid As DataGridView = NewGrid("IDMaterial,VlrTotal,VlrUnitario,QntDisponivel", 1, New Object() {"M1", 0, 1, 1}, New Object() {"M1", 0, Nothing, Nothing})
        Dim resultado As Boolean = True
        Dim dialogos = Answering(Sub() resultado = XB.Validacion_Avanzada_(Nothing, grid, ValidateItemCode))
        Assert.False(resultado)
        Assert.Contains("'M1' já foi lançado", dialogos.Single)
        Assert.Equal(String.Empty, grid.CurrentRow.Cells("IDMaterial").Value)
    End Sub

    <Fact>
    Public Sub ZeroPriceAsksForOne()
        Dim grid As DataGridView = NewGrid("IDMaterial,VlrTotal,VlrUnitario,QntDisponivel", 0, New Object() {"M2", 0, Nothing, Nothing})
        Dim resultado As Boolean
        ' M2 has a zero price, and the answers are used in order. '0' goes to the first input, OK
        ' goes to the second dialog whose text shows R$ 0,00, and '7.5' goes to the third, which
        ' ends in VlrUnitario.
        Dim dialogos = Answering(Sub() resultado = XB.Validacion_Avanzada_(Nothing, grid, ValidateItemCode), "0", DialogResult.OK, "7.5")
        Assert.True(resultado)
        Assert.Equal(7.5, grid.CurrentRow.Cells("VlrUnitario").Value)
        Assert.Equal(3, dialogos.Count)
        Assert.Contains("R$ 0,00", dialogos(1))
    End Sub

End Class

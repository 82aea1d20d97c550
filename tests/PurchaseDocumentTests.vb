''' <summary>
''' Checks line-price, amount and document-total rules for a purchase document. Its header row is in
''' BoCtrl_ENC and its form fields live in a FieldsBook. The constructor seeds one header row and
''' sets cIngred_C to '900', the same supplier id as that row. Validate runs each rule with OK
''' answers and hands back the dialogs.
''' </summary>
Public Class PurchaseDocumentTests

    ''' <summary>
    ''' Instance field, so each test starts from a new book holding only cIngred_C.
    ''' </summary>
    Private ReadOnly libro As New FieldsBook

    Public Sub New()
        NewDatabase()
        Exec("INSERT INTO BoCtrl_ENC (NumDoc, nproveedor_id, ningred_1, ningred_3) VALUES (1, '900', '900', '800')")
        libro.Fields.SetText("cIngred_C", "900")
    End Sub

    <Fact>
    Public Sub UnitPriceMustNotExceedTheOriginal()
        Const Colunas As String = "precio_unitario,monto,precio_unitario_ori,precio_unitario_neto,por_desc_fin"
        Dim dialogos As List(Of String) = Nothing
        ' A unit price of 80 against an original of 90 passes. The net becomes 80, and
        ' por_desc_fin becomes 20, consistent with (100 - 80) / 100 of monto as a percent.
        Dim grid As DataGridView = NewGrid(Colunas, 0, New Object() {80, 100, 90, Nothing, Nothing})
        Assert.True(Validate(libro, grid, "-53299129", dialogos))
        Assert.Equal(80.0, grid.CurrentRow.Cells("precio_unitario_neto").Value)
        Assert.Equal(20.0, grid.CurrentRow.Cells("por_desc_fin").Value)

        ' A price of 95 exceeds the original 90, so the row fails and precio_unitario is set to
        ' 100, the row's monto.
        grid = NewGrid(Colunas, 0, New Object() {95, 100, 90, Nothing, Nothing})
        Assert.False(Validate(libro, grid, "-53299129", dialogos))
        Assert.Contains("no puede ser mayor al precio original", dialogos.Single)
        Assert.Equal(100.0, grid.CurrentRow.Cells("precio_unitario").Value)

        Assert.False(Validate(libro, NewGrid(Colunas, 0, New Object() {-1, 100, 90, Nothing, Nothing}), "-53299129", dialogos))
        Assert.Contains("no puede ser menor a 0", dialogos.Single)
    End Sub

    <Fact>
    Public Sub AmountMustBePositive()
        Dim dialogos As List(Of String) = Nothing
        ' Zero fails and is left at 0; 5 passes.
        Dim grid As DataGridView = NewGrid("monto", 0, New Object() {0})
        Assert.False(Validate(libro, grid, "-53298764", dialogos))
        Assert.Contains("debe ser mayor a 0", dialogos.Single)
        Assert.Equal(0, grid.CurrentRow.Cells("monto").Value)
        Assert.True(Validate(libro, NewGrid("monto", 0, New Object() {5}), "-53298764", dialogos))
    End Sub

    <Fact>
    Public Sub DocumentTotalsApplyCommercialAndFinancialDiscounts()
        ' Each 'name=value' entry is split on '=' into a field name and the text it receives.
        For Each campo In {"cIngred_D3=DTS", "cIngred_D1=5", "cIngred_D2=DTS", "cIngred_E=2", "N_RET_ICA=20"}
            libro.Fields.SetText(campo.Split("="c)(0), campo.Split("="c)(1))
        Next
        ' monto 250 times cantidad 4 gives the 1000 expected in N_LIB_DESC_CONT. The other
        ' expected figures fit 5% (cIngred_D1) of 1000, which is 50, and 2% (cIngred_E) of 950,
        ' which is 19. They also fit 969 less N_RET_ICA 20, which gives the net 949.
        Dim grid As DataGridView = NewGrid("monto,cantidad,costo,por_descuento_comer,por_desc_fin_adi,por_desc_fin_total,desc_fin_1,desc_fin_2", 0,
                                           New Object() {250, 4, 0, 0, 0, Nothing, Nothing, Nothing})
        Dim dialogos As List(Of String) = Nothing
        Assert.True(Validate(libro, grid, "-53298896", dialogos), String.Join(";", dialogos))
        Assert.Empty(dialogos)
        Assert.Equal("1000", libro.Fields.GetText("N_LIB_DESC_CONT"))
        Assert.Equal("50", libro.Fields.GetText("N_TOT_LIB_DESC"))
        Assert.Equal("19", libro.Fields.GetText("N_DESC_FINAN"))
        Assert.Equal("969", libro.Fields.GetText("N_TOT_DESC"))
        Assert.Equal("949", libro.Fields.GetText("N_NETO"))
        Assert.True(libro.Fields.Enabled("N_DESC_FINAN"))

        ' A blank or ' - ' supplier id shows a warning, returns True and leaves N_NETO empty.
        For Each nit In {"", " - "}
            libro.Fields.SetText("cIngred_C", nit)
            libro.Fields.SetText("N_NETO", "")
            Assert.True(Validate(libro, grid, "-53298896", dialogos))
            Assert.Contains("Falta digitar el nit del proveedor", dialogos.Single)
            Assert.Equal("", libro.Fields.GetText("N_NETO"))
        Next
    End Sub

End Class

''' <summary>
''' Tests spreadsheet handlers on a SheetBook's active sheet. One shows or hides row 6 from the
''' NoFactura range, one fills a grid's product key from CPCopa, and two write amounts in Spanish
''' words into the sender's cell. The constructor gives celda the address B7, so the written text is
''' read back from Cells("B7"). Only the CPCopa test creates a database.
''' </summary>
Public Class SheetTests

    Private ReadOnly libro As New SheetBook
    Private ReadOnly celda As New CellSender

    Public Sub New()
        celda.Cell.Address = "B7"
    End Sub

    <Fact>
    Public Sub NoFacturarShowsOrHidesRowSix()
        libro.ActiveSheet.HiddenRows.Add("6")
        ' The padded lower-case ' no facturar ' is still recognised: row 6 is unhidden and no cell
        ' is written for it.
        libro.ActiveSheet.Ranges("NoFactura") = " no facturar "
        XB.Funcion_Avanzada_(libro, Nothing, "-53312472")
        Assert.DoesNotContain("6", libro.ActiveSheet.HiddenRows)
        Assert.False(libro.ActiveSheet.Cells.ContainsKey("6"))

        ' 'FACTURAR' hides row 6 and sets its cell to 1.
        libro.ActiveSheet.Ranges("NoFactura") = "FACTURAR"
        XB.Funcion_Avanzada_(libro, Nothing, "-53312472")
        Assert.Contains("6", libro.ActiveSheet.HiddenRows)
        Assert.Equal(1, libro.ActiveSheet.Cells("6"))
    End Sub

    <Fact>
    Public Sub FillCellFromQueryWritesTheProductKey()
        NewDatabase()
        Exec("INSERT INTO CPCopa VALUES ('P01-12', '43211500')")
        Dim grid As DataGridView = NewGrid("Producto,ClaveProducto", 0, New Object() {"P01", "-1"})
        ' The current cell is ClaveProducto. With '-1' in it the key is found and written; with
        ' '-9' nothing is found, so the cell is cleared and no dialog is shown.
        grid.CurrentCell = grid.CurrentRow.Cells("ClaveProducto")
        XB.Funcion_Avanzada_(libro, grid, "-53312434")
        Assert.Equal("43211500", grid.CurrentRow.Cells("ClaveProducto").Value)

        grid.CurrentCell.Value = "-9"
        Assert.Empty(Answering(Sub() XB.Funcion_Avanzada_(libro, grid, "-53312434")))
        Assert.Equal(String.Empty, grid.CurrentRow.Cells("ClaveProducto").Value)
    End Sub

    <Fact>
    Public Sub TotalAPagarIsWrittenInWords()
        ' 1234.56 becomes the integer part in words followed by the cents as '56/100 M.N.'.
        ' 21000000.05 keeps the two-digit cents '05' and reads 'veintiún millones'.
        libro.ActiveSheet.Ranges("TotalAPagar") = 1234.56
        Assert.True(XB.Funcion_Avanzada_(libro, celda, "-53312418"))
        Assert.Equal("mil doscientos treinta y cuatro pesos 56/100 M.N.", libro.ActiveSheet.Cells("B7"))

        libro.ActiveSheet.Ranges("TotalAPagar") = 21000000.05
        Assert.True(XB.Funcion_Avanzada_(libro, celda, "-53312418"))
        Assert.Equal("veintiún millones pesos 05/100 M.N.", libro.ActiveSheet.Cells("B7"))

        ' A zero total returns False.
        libro.ActiveSheet.Ranges("TotalAPagar") = 0
        Assert.False(XB.Funcion_Avanzada_(libro, celda, "-53312418"))
    End Sub

    <Fact>
    Public Sub NumeroALetraConvertsTheRangeNamedInArgs()
        libro.ActiveSheet.Ranges("Importe") = 515
        ' The range name comes from between $P$ and $N$ in the Args argument. 515 is written as
        ' bare words with no currency text.
        celda.Cell.Properties.Arguments("Args") = {"$P$Importe$N$"}
        Assert.True(XB.Funcion_Avanzada_(libro, celda, "-53312394"))
        Assert.Equal("quinientos quince", libro.ActiveSheet.Cells("B7"))

        ' Without Args the call returns False and shows a missing-range dialog.
        celda.Cell.Properties.Arguments.Clear()
        Dim dialogos = Answering(Sub() Assert.False(XB.Funcion_Avanzada_(libro, celda, "-53312394")))
        Assert.Contains("No se encontró el nombre del rango", dialogos.Single)
    End Sub

End Class

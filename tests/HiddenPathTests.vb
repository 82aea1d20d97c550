''' <summary>
''' Handlers whose path meets a hidden string (a member, column or SQL text behind StringLookup):
''' each is reached through its dispatcher and ends in its own error path, not in an exception,
''' except the unguarded ones, whose exception reaches the host.
''' </summary>
Public Class HiddenPathTests

    ' Dispatcher (V/F), key, and how the handler ends: False or True after its own message box,
    ' "silent" with no box, or "throws".
    Private Shared ReadOnly Casos As String() = {
        "V -53300201 False", "V -53300169 False", "V -53300142 False", "V -53300111 False", "V -53300068 False",
        "V -53298417 False", "V -53298391 False", "V -53298219 False", "V -53298187 False", "V -53298665 False",
        "V -53298640 False", "V -53298916 False", "V -53298861 False", "V -53298743 False", "V -53298705 False",
        "V -53299199 False", "V -53298996 False", "V -53298954 False", "V -53297398 False", "V -53297363 False",
        "V -53297333 False", "V -53297292 False", "V -53297249 False", "V -53297223 False",
        "V -53298311 False", "V -53298595 False", "V -53298543 False", "V -53298503 False",
        "V -53298563 silent-False", "V -53299030 silent-True",
        "V -53299723 throws", "V -53298352 throws", "V -53298260 throws", "V -53298796 throws",
        "F -53310640 False", "F -53310601 False", "F -53310577 False", "F -53310548 False", "F -53310759 False",
        "F -53311226 False", "F -53311194 False", "F -53311069 True"}

    <Fact>
    Public Sub EachHiddenHandlerEndsInItsOwnErrorPath()
        NewDatabase()
        ' SBOCONFIG gets one row and Projects.xml gets one project with EbookDatabase EB1, so
        ' handlers that read them find data. Finally deletes the file even when an assertion
        ' fails.
        Exec("INSERT INTO SBOCONFIG VALUES (1, 2)")
        Dim proyectos As String = IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Projects.xml")
        IO.File.WriteAllText(proyectos, "<ArrayOfCLS_ProjectInfo><CLS_ProjectInfo><Id>1</Id><EbookDatabase>EB1</EbookDatabase></CLS_ProjectInfo></ArrayOfCLS_ProjectInfo>")
        Try
            For Each caso In Casos
                Dim partes As String() = caso.Split(" "c)
                ' Every case gets a fresh one-row grid: material M1, serial S1, ones for prices
                ' and quantities, and transaction id A123 with the series cells empty.
                Dim grid As DataGridView = NewGrid("IDMaterial,UsrNumSerie,PrecioS,Cantidad,UC,Precio,TRND_TRANSID,TRND_SERIESYEAR,TRND_SERIESNO", 0,
                                                   New Object() {"M1", "S1", 1, 1, 1, 1, "A123", Nothing, Nothing})
                Dim resultado As String = Nothing
                Dim dialogos = Answering(Sub()
                                             Try
                                                 ' "V" calls the validation dispatcher and "F" the
                                                 ' function dispatcher, both with a bare Object as
                                                 ' the book. The Boolean is compared as text, and any
                                                 ' exception is recorded as "throws".
                                                 resultado = If(partes(0) = "V", XB.Validacion_Avanzada_(New Object, grid, partes(1)), XB.Funcion_Avanzada_(New Object, grid, partes(1))).ToString
                                             Catch ex As Exception
                                                 resultado = "throws"
                                             End Try
                                         End Sub)
                Dim esperado As String = partes(2).Replace("silent-", "")
                Assert.True(esperado = resultado, caso & " gave " & resultado)
                ' Silent and throwing cases must show no message; every other case must show
                ' exactly one.
                Assert.True(dialogos.Count = If(partes(2).StartsWith("silent") OrElse resultado = "throws", 0, 1), caso & ": " & String.Join(";", dialogos))
                ' For this key the id A123 must also end up split into year "A" and number "123".
                If partes(1) = "-53298705" Then Assert.Equal({"A", "123"}, {grid.CurrentRow.Cells("TRND_SERIESYEAR").Value, grid.CurrentRow.Cells("TRND_SERIESNO").Value})
            Next
        Finally
            IO.File.Delete(proyectos)
        End Try
    End Sub

    <Fact>
    Public Sub BlankTransactionIdPassesWithoutALookup()
        Dim dialogos As List(Of String) = Nothing
        Dim grid As DataGridView = NewGrid("TRND_TRANSID,TRND_SERIESYEAR,TRND_SERIESNO", 0, New Object() {"", Nothing, Nothing})
        ' An empty TRND_TRANSID passes with no message.
        Assert.True(Validate(New Object, grid, "-53298705", dialogos))
        Assert.Empty(dialogos)
    End Sub

    <Fact>
    Public Sub ServiceEntrySheetPassesUntilTheEBookIsConfigured()
        NewDatabase()
        Dim libro As New ServiceEntryBook
        Dim dialogos As List(Of String) = Nothing
        ' On an empty database this handler passes silently. Once eBookCfg has a row, it fails
        ' with one error message that contains -53283274.
        Assert.True(Validate(libro, Nothing, "-53298796", dialogos))
        Assert.Empty(dialogos)
        Exec("INSERT INTO eBookCfg VALUES ('ana')")
        Assert.False(Validate(libro, Nothing, "-53298796", dialogos))
        Assert.Contains("Ha ocurrido el siguiente error:", dialogos.Single)
        Assert.Contains("-53283274", dialogos.Single)
    End Sub

    <Fact>
    Public Sub PublicHiddenHandlersCalledDirectly()
        NewDatabase()
        Dim grid As DataGridView = NewGrid("Cantidad,UC", 0, New Object() {1, 1})
        ' Called outside a dispatcher, the inventory handler lets ArgumentException reach the
        ' caller. The clinic check returns False after one message when given Nothing as its grid.
        Assert.Throws(Of ArgumentException)(Function() XB.Inventarios_ValidaUnidadSalida(New Object, grid))
        Dim dialogos = Answering(Sub() Assert.False(XB.Clinica_RegistroCivil_ValidaCedula(New Object, Nothing)))
        Assert.Single(dialogos)
    End Sub

End Class

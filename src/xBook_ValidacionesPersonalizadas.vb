' Routes a named validation request to a single handler and returns that handler's Boolean result
' to the caller. Validacion_Avanzada_ compares the requested name against keys produced by
' StringLookup.dc, and on a match passes the Book and sender objects on unchanged; a few handlers
' receive only sender or no arguments at all. No state is kept between calls, so each call stands
' alone, and a name that matches no key yields True.
Imports LORVAVEX.MINETRA.MinetraLogic

Imports LORVAVEX.BaseDeDatos
Imports LORVAVEX.MINETRA.MinetraCore.Controls

Partial Public Class xBook

    ''' <summary>
    ''' Book and sender are typed as Object and never inspected here; each handler decides what it
    ''' expects them to hold. Only Validacion decides which branch runs.
    ''' </summary>
    Public Shared Function Validacion_Avanzada_(ByVal Book As Object, ByVal sender As Object, ByVal Validacion As String) As Boolean
        ' Assigning the function's implicit return variable first makes True the result whenever
        ' the Select Case falls through without a match, so an unrecognised name passes rather
        ' than fails.
        Validacion_Avanzada_ = True
        ' Case expressions are evaluated from top to bottom and the first equal one wins, so
        ' StringLookup.dc is called once per case until a match is found; a name matched near the
        ' end costs dozens of lookups. Every branch Returns directly, so nothing after the Select
        ' runs once a case matches.
        Select Case Validacion
            Case StringLookup.dc(-53299919)
                ' ShowInfoMessage receives no arguments, so this branch's result cannot depend on
                ' Book or sender.
                Return ShowInfoMessage()
            Case StringLookup.dc(-53299893)
                ' This branch and the next three pass only sender, so these checks work from the
                ' object that raised the request and never see the Book.
                Return ValidateAssetStatus(sender)
            Case StringLookup.dc(-53299867)
                Return ValidateRegexField(sender)
            Case StringLookup.dc(-53299855)
                Return ValidateRfc(sender)
            Case StringLookup.dc(-53299825)
                ' From here on every handler receives both Book and sender in that order, and the
                ' Boolean each returns is handed back unchanged.
                Return PersonaFisica_RFC(Book, sender)
            Case StringLookup.dc(-53299801)
                Return ValidateRfcWithDash(sender)
            Case StringLookup.dc(-53299784)
                Return SaveFormRecord(Book, sender)
            Case StringLookup.dc(-53299746)
                Return CheckDuplicateRecord(Book, sender)
            Case StringLookup.dc(-53299723)
                Return SaveBookRow(Book, sender)
            Case StringLookup.dc(-53300201)
                Return ValidateOutputRow(Book, sender)
            Case StringLookup.dc(-53300169)
                Return CalculateLineTotals(Book, sender)
            Case StringLookup.dc(-53300142)
                Return CalculateBookTotals(Book, sender)
            Case StringLookup.dc(-53300111)
                Return PopulateDocumentHeader(Book, sender)
            Case StringLookup.dc(-53300068)
                Return UpdateDocumentHeader(Book, sender)
            Case StringLookup.dc(-53300026)
                Return ValidateItemCode(Book, sender)
            Case StringLookup.dc(-53299999)
                Return Validate(Book, sender)
            Case StringLookup.dc(-53298417)
                Return ValidateItemQuantity(Book, sender)
            Case StringLookup.dc(-53298391)
                Return ValidateRowQuantity(Book, sender)
            Case StringLookup.dc(-53298352)
                Return ProcessDocumentItem(Book, sender)
            Case StringLookup.dc(-53298311)
                Return ValidateDocumentNumbering(Book, sender)
            Case StringLookup.dc(-53298260)
                Return CheckOwnerOverride(Book, sender)
            Case StringLookup.dc(-53298219)
                Return LoadGridRowInfo(Book, sender)
            Case StringLookup.dc(-53298187)
                Return ValidateDocumentNumber(Book, sender)
            Case StringLookup.dc(-53298665)
                Return ValidateBookAccount(Book, sender)
            Case StringLookup.dc(-53298640)
                Return ValidateAccountCode(Book, sender)
            Case StringLookup.dc(-53298595)
                Return eFact_ValidaSerieFacturas(Book, sender)
            Case StringLookup.dc(-53298563)
                Return eFact_ValidaIDAlmacen(Book, sender)
            Case StringLookup.dc(-53298543)
                ' This key and the next one both lead to ValidateSeriesNumber, so two different
                ' request names run the same check with the same arguments.
                Return ValidateSeriesNumber(Book, sender)
            Case StringLookup.dc(-53298503)
                Return ValidateSeriesNumber(Book, sender)
            Case StringLookup.dc(-53298464)
                Return PRUEBA_ObtenerFecha(Book, sender)
            Case StringLookup.dc(-53298938)
                Return LoadRowData(Book, sender)
            Case StringLookup.dc(-53298916)
                Return ValidateRowValues(Book, sender)
            Case StringLookup.dc(-53298896)
                Return CalculateDocumentTotals(Book, sender)
            Case StringLookup.dc(-53298861)
                Return CalculateInvoice(Book, sender)
            Case StringLookup.dc(-53298830)
                Return IsValid(Book, sender)
            Case StringLookup.dc(-53298796)
                Return ProcessBookDocument(Book, sender)
            Case StringLookup.dc(-53298764)
                Return ValidatePositiveQuantity(Book, sender)
            Case StringLookup.dc(-53298743)
                Return ValidateBookNumber(Book, sender)
            Case StringLookup.dc(-53298705)
                Return ValidateCurrentRow(Book, sender)
            Case StringLookup.dc(-53299199)
                Return LoadRowDetails(Book, sender)
            Case StringLookup.dc(-53299167)
                Return AddAndRoundAmount(Book, sender)
            Case StringLookup.dc(-53299129)
                Return ValidateDocumentAmounts(Book, sender)
            Case StringLookup.dc(-53299101)
                Return ValidateRange(Book, sender)
            Case StringLookup.dc(-53299060)
                Return ValidateAmount(Book, sender)
            Case StringLookup.dc(-53299030)
                Return UpdateRowAmount(Book, sender)
            Case StringLookup.dc(-53298996)
                Return ValidateDocumentSequence(Book, sender)
            Case StringLookup.dc(-53298954)
                Return ValidateCitizenRecord(Book, sender)
            Case StringLookup.dc(-53297398)
                Return ValidateTenDigitRecord(Book, sender)
            Case StringLookup.dc(-53297363)
                Return ValidateOptionalCode(Book, sender)
            Case StringLookup.dc(-53297333)
                Return ValidateRecordDates(Book, sender)
            Case StringLookup.dc(-53297292)
                Return ValidateUserAccess(Book, sender)
            Case StringLookup.dc(-53297249)
                Return CheckUserAuthorization(Book, sender)
            Case StringLookup.dc(-53297223)
                Return Clinica_RegistroCivil_ValidaCedula(Book, sender)
            Case StringLookup.dc(-53297170)
                ' Last key tried; a name that gets past this case without matching leaves the True
                ' assigned at the top as the result.
                Return ValidateEventState(Book, sender)
        End Select
    End Function

End Class

' Routes a named "advanced function" request to one handler. Funcion_Avanzada_ first replaces the
' shared gConfig with a new CONFIG instance. It then compares Funcion against strings returned by
' StringLookup.GetString and calls the matching handler with Book, sender or both. The handler's
' Boolean becomes the return value, except for the last three handlers, whose results are not
' used.
Imports Microsoft.VisualBasic
Imports System
Imports LORVAVEX.MINETRA.xConvert

Imports LORVAVEX.PROCNASA.GLOBAL

Partial Public Class xBook

    ' The host's configuration as the handlers see it, held from the start (Funcion_Avanzada_ renews it).
    Private Shared gConfig As New LORVAVEX.PROCNASA.GLOBAL.CONFIG

    ''' <summary>
    ''' Book and sender are passed through untouched, so each handler decides how to interpret them.
    ''' Only ShowNotice receives neither argument.
    ''' </summary>
    Public Shared Function Funcion_Avanzada_(ByVal Book As Object, ByVal sender As Object, ByVal Funcion As String) As Boolean
        Funcion_Avanzada_ = True 'Esto siempre devuelve TRUE, excepto si la función devuelve explícitamente FALSE. Esta bandera se utiliza para indicar si la Función_Avanzada llamó a alguna función válida del listado

        ' The new instance replaces the shared one before any handler runs, so every dispatched
        ' handler sees a freshly built configuration rather than one left over from an earlier
        ' call.
        gConfig = New LORVAVEX.PROCNASA.GLOBAL.CONFIG

        'Seleccionador de Función
        Select Case Funcion


            ' Case expressions are evaluated top to bottom, each calling StringLookup.GetString,
            ' until one equals Funcion. If two keys resolve to the same text, only the earlier
            ' handler is ever reached.
            Case StringLookup.GetString(-53312204) : Funcion_Avanzada_ = ShowNotice()
            ' ResetControlText and CopyNestedValue act only on the sending control, so Book is not
            ' passed to them.
            Case StringLookup.GetString(-53312183) : Funcion_Avanzada_ = ResetControlText(sender)
            Case StringLookup.GetString(-53312150) : Funcion_Avanzada_ = DuracionEvento(Book, sender)
            Case StringLookup.GetString(-53312121) : Funcion_Avanzada_ = RentaSalon(Book, sender)
            Case StringLookup.GetString(-53312108) : Funcion_Avanzada_ = EventoDuracPrecio(Book, sender)
            Case StringLookup.GetString(-53312084) : Funcion_Avanzada_ = TecmEventoDuracPrecio(Book, sender)
            Case StringLookup.GetString(-53312064) : Funcion_Avanzada_ = CamBanqEventoDuracPrecio(Book, sender)
            Case StringLookup.GetString(-53312029) : Funcion_Avanzada_ = VillBanqEventoDuracPrecio(Book, sender)

            Case StringLookup.GetString(-53312509) : Funcion_Avanzada_ = CopyNestedValue(sender)

            ' Totales gets the whole Book, so it can read values beyond the sending control.
            Case StringLookup.GetString(-53312474) : Funcion_Avanzada_ = Totales(Book, sender)

            Case StringLookup.GetString(-53312472) : Funcion_Avanzada_ = Aldevia_NoFacturar(Book, sender)

            Case StringLookup.GetString(-53312434) : Funcion_Avanzada_ = FillCellFromQuery(Book, sender)

            Case StringLookup.GetString(-53312418) : Funcion_Avanzada_ = TotalAPagarALetra(Book, sender)

            Case StringLookup.GetString(-53312394) : Funcion_Avanzada_ = NumeroALetra(Book, sender)

            Case StringLookup.GetString(-53312379) : Funcion_Avanzada_ = ObtenPaisEstadoDePrefactura(Book, sender)

            Case StringLookup.GetString(-53312329) : Funcion_Avanzada_ = ObtenerCuentasReferenciadas(Book, sender)

            Case StringLookup.GetString(-53312299) : Funcion_Avanzada_ = GetProjectOrderDescription(Book, sender)

            Case StringLookup.GetString(-53312270) : Funcion_Avanzada_ = cxcObtenerFacturasDelCliente(Book, sender)


            Case StringLookup.GetString(-53310703) : Funcion_Avanzada_ = AssignNextDocumentNumber(Book, sender)

            Case StringLookup.GetString(-53310680) : Funcion_Avanzada_ = LoadDocumentDetailGrid(Book, sender)


            Case StringLookup.GetString(-53310640) : Funcion_Avanzada_ = ConfigureControlAccess(Book, sender)


            Case StringLookup.GetString(-53310601) : Funcion_Avanzada_ = FetchReferenceValue(Book, sender)
            Case StringLookup.GetString(-53310577) : Funcion_Avanzada_ = OpenInvoicePayments(Book, sender)
            Case StringLookup.GetString(-53310548) : Funcion_Avanzada_ = UpdateGridRowValues(Book, sender)
            Case StringLookup.GetString(-53310528) : Funcion_Avanzada_ = SyncAmountFromDatabase(Book, sender)
            Case StringLookup.GetString(-53310484) : Funcion_Avanzada_ = NormalizeAndSetValues(Book, sender)


            Case StringLookup.GetString(-53310954) : Funcion_Avanzada_ = SetAgeInYears(Book, sender)
            Case StringLookup.GetString(-53310931) : Funcion_Avanzada_ = LoadXmlSettingValue(Book, sender)
            Case StringLookup.GetString(-53310882) : Funcion_Avanzada_ = SetFieldFromDatabase(Book, sender)
            Case StringLookup.GetString(-53310829) : Funcion_Avanzada_ = LaunchExternalTool(Book, sender)
            Case StringLookup.GetString(-53310799) : Funcion_Avanzada_ = LoadBalanceFromCode(Book, sender)
            Case StringLookup.GetString(-53310759) : Funcion_Avanzada_ = LoadBookHeader(Book, sender)


            Case StringLookup.GetString(-53311226) : Funcion_Avanzada_ = ApplyEditState(Book, sender)

            Case StringLookup.GetString(-53311194) : Funcion_Avanzada_ = CalculateDiscount(Book, sender)
            Case StringLookup.GetString(-53311153) : Funcion_Avanzada_ = CopyRecordFields(Book, sender)
            ' ApplyFieldFlags is called as a statement, so the result keeps the True set at the
            ' start no matter what it does.
            Case StringLookup.GetString(-53311117) : ApplyFieldFlags(Book, sender)

            ' ValidateAgainstPattern and RunControlAction also leave the result at True. Of the
            ' two, ValidateAgainstPattern receives only sender.
            Case StringLookup.GetString(-53311073) : ValidateAgainstPattern(sender)
            Case StringLookup.GetString(-53311069) : RunControlAction(Book, sender)

            ' When no name matches, nothing runs and the function returns True, the same as a
            ' handler that succeeds. A caller therefore sees False only when a handler explicitly
            ' returns it.
            Case Else
        End Select

    End Function

End Class

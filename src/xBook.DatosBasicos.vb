' Validates field values read from a control through chains of late-bound CallByName property
' gets. Each check shows an information message and returns False on the first rule that fails,
' and returns True otherwise. Two record validators check numeric codes of 13 and 10 digits with
' IsValidTenDigitCode, and the 13-digit one also picks one of two modulo-11 checksum functions by
' its third character. A third validator only enforces a required flag. The date validator checks
' a number and date pair against a database lookup and against configured bounds. Every function
' catches its own exceptions, shows the message, and then returns False, the Boolean default.
Imports LORVAVEX.PROCNASA.DataAccess
Partial Public Class xBook

#Region " DataFechaBasico "

#Region " Validar "

    ''' <summary>
    ''' Returns True when the container object in the chain is Nothing, when the value is empty and
    ''' not flagged as required, or when a 13-digit value passes every check below.
    ''' </summary>
    Private Shared Function ValidateCitizenRecord(ByVal ctrl As Object, ByVal sender As Object) As Boolean
        Try
            ' Both values below are read from the same object by different keys, and that object
            ' is reached by two property gets on ctrl.
            If CallByName(CallByName(ctrl, StringLookup.dc(-53291185), CallType.Get), StringLookup.dc(-53283274), CallType.Get) IsNot Nothing Then
                Dim strValor As String = CallByName(CallByName(CallByName(ctrl, StringLookup.dc(-53291185), CallType.Get), StringLookup.dc(-53283274), CallType.Get), StringLookup.dc(-53282042), CallType.Get, StringLookup.dc(-53326993)).ToString.Trim
                Dim valor2 As String = CallByName(CallByName(CallByName(ctrl, StringLookup.dc(-53291185), CallType.Get), StringLookup.dc(-53283274), CallType.Get), StringLookup.dc(-53282042), CallType.Get, StringLookup.dc(-53326987)).ToString.Trim

                ' The second field acts as a flag. When it equals the looked-up marker and the
                ' main value is empty, the value counts as required and missing. An empty value
                ' without the flag falls through to Return True.
                If Not String.IsNullOrEmpty(valor2) AndAlso valor2 = StringLookup.dc(-53326966) AndAlso String.IsNullOrEmpty(strValor) Then
                    MessageBox.Show(StringLookup.dc(-53326957), String.Empty, MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Return False
                End If
                If Not String.IsNullOrEmpty(strValor) Then

                    If Not IsNumeric(strValor) Then
                        MessageBox.Show(StringLookup.dc(-53326874), String.Empty, MessageBoxButtons.OK, MessageBoxIcon.Information)
                        Return False
                    End If
                    ' Length is tested after IsNumeric, so only a 13-character numeric string
                    ' reaches the Mid-based digit checks below, which assume that length.
                    If strValor.Trim.Length <> 13 Then
                        MessageBox.Show(StringLookup.dc(-53327321), String.Empty, MessageBoxButtons.OK, MessageBoxIcon.Information)
                        Return False
                    End If

                    ' The third character selects the checks below.
                    Dim ctrlStrTercerDigito As String = Mid(strValor, 3, 1)
                    ' The third character, a string, is compared with the number 6 through
                    ' implicit conversion. Only when it is below 6 are the first ten digits passed
                    ' to IsValidTenDigitCode, which also requires the first two digits to form 1
                    ' to 22.
                    If ctrlStrTercerDigito < 6 AndAlso Not IsValidTenDigitCode(Mid(strValor, 1, 10)) Then
                        MessageBox.Show(StringLookup.dc(-53327274), String.Empty, MessageBoxButtons.OK, MessageBoxIcon.Information)
                        Return False
                    End If

                    ' Each case runs one checksum over the full string. A third character that
                    ' matches neither case runs no checksum here.
                    Select Case ctrlStrTercerDigito

                        Case StringLookup.dc(-53324257)
                            If Not HasValidNineDigitChecksum(strValor) Then
                                MessageBox.Show(StringLookup.dc(-53327195), String.Empty, MessageBoxButtons.OK, MessageBoxIcon.Information)
                                Return False
                            End If

                        Case StringLookup.dc(-53327203)
                            If Not HasValidTenDigitChecksum(strValor) Then
                                MessageBox.Show(StringLookup.dc(-53327128), String.Empty, MessageBoxButtons.OK, MessageBoxIcon.Information)
                                Return False
                            End If
                    End Select

                    ' This final gate passes a third character of 0 to 5, 6 or 9 and rejects 7 or
                    ' 8, even after the earlier checks succeed.
                    If Not (CDbl(ctrlStrTercerDigito) < 6 Or
                            CDbl(ctrlStrTercerDigito) = 6 Or
                            CDbl(ctrlStrTercerDigito) = 9) Then
                        MessageBox.Show(StringLookup.dc(-53327553), String.Empty, MessageBoxButtons.OK, MessageBoxIcon.Information)
                        Return False
                    End If

                End If

            End If
            Return True
        Catch ex As Exception
            ' The function ends without a Return after this message, so VB returns False.
            MsgBox(StringLookup.dc(-53327466) + ex.Message)
        End Try
    End Function

    'Algorithm: Modulo 11, weight 3, 2, 7, 6, 5, 4, 3, 2.
    Private Shared Function HasValidNineDigitChecksum(ByVal cuil As String) As Boolean
        Try

            ' Digit 9 is the expected check digit. Each Mid result is a string that VB converts to
            ' a number before multiplying, so a non-digit character raises and is caught below.
            Dim item1 As Integer = Mid(cuil, 1, 1) * 3
            Dim item2 As Integer = Mid(cuil, 2, 1) * 2
            Dim item3 As Integer = Mid(cuil, 3, 1) * 7
            Dim item4 As Integer = Mid(cuil, 4, 1) * 6
            Dim item5 As Integer = Mid(cuil, 5, 1) * 5
            Dim item6 As Integer = Mid(cuil, 6, 1) * 4
            Dim item7 As Integer = Mid(cuil, 7, 1) * 3
            Dim item8 As Integer = Mid(cuil, 8, 1) * 2
            Dim Verificador As Integer = Mid(cuil, 9, 1)
            Dim Suma As Integer = (item1 + item2 + item3 + item4 + item5 + item6 + item7 + item8)
            Dim Division As Integer = Suma Mod 11
            ' The check digit is 11 minus the remainder, with 11 mapped to 0. For example, eight
            ' 1s give 3+2+7+6+5+4+3+2 = 32, and 32 Mod 11 = 10, so the check digit is 1. A
            ' remainder of 1 yields 10, which no single digit can equal, so such inputs always
            ' fail.
            Dim Digito As Integer = 11 - Division
            If Digito = 11 Then
                Digito = 0
            End If

            If Verificador = Digito Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            MsgBox(StringLookup.dc(-53327448) + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Uses the same modulo-11 scheme as HasValidNineDigitChecksum, but over nine digits weighted
    ''' 4, 3, 2, 7, 6, 5, 4, 3, 2, with the tenth character as the check digit. Characters after the
    ''' tenth are ignored.
    ''' </summary>
    Private Shared Function HasValidTenDigitChecksum(ByVal cuil As String) As Boolean
        Try

            Dim item1 As Integer = Mid(cuil, 1, 1) * 4
            Dim item2 As Integer = Mid(cuil, 2, 1) * 3
            Dim item3 As Integer = Mid(cuil, 3, 1) * 2
            Dim item4 As Integer = Mid(cuil, 4, 1) * 7
            Dim item5 As Integer = Mid(cuil, 5, 1) * 6
            Dim item6 As Integer = Mid(cuil, 6, 1) * 5
            Dim item7 As Integer = Mid(cuil, 7, 1) * 4
            Dim item8 As Integer = Mid(cuil, 8, 1) * 3
            Dim item9 As Integer = Mid(cuil, 9, 1) * 2
            Dim Verificador As Integer = Mid(cuil, 10, 1)
            Dim Suma As Integer = (item1 + item2 + item3 + item4 + item5 + item6 + item7 + item8 + item9)
            Dim Division As Integer = Suma Mod 11
            ' For example, nine 1s sum to 36, and 36 Mod 11 = 3, so the expected check digit is 11
            ' − 3 = 8. A remainder of 0 gives 11, which is mapped to 0.
            Dim Digito As Integer = 11 - Division
            If Digito = 11 Then
                Digito = 0
            End If

            If Verificador = Digito Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            MsgBox(StringLookup.dc(-53327402) + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Has the same shape as ValidateCitizenRecord, but reads a value under a different key and
    ''' required marker and validates it entirely with IsValidTenDigitCode.
    ''' </summary>
    Private Shared Function ValidateTenDigitRecord(ByVal ctrl As Object, ByVal sender As Object) As Boolean
        Try
            If CallByName(CallByName(ctrl, StringLookup.dc(-53291185), CallType.Get), StringLookup.dc(-53283274), CallType.Get) IsNot Nothing Then
                Dim strValor As String = CallByName(CallByName(CallByName(ctrl, StringLookup.dc(-53291185), CallType.Get), StringLookup.dc(-53283274), CallType.Get), StringLookup.dc(-53282042), CallType.Get, StringLookup.dc(-53327372)).ToString.Trim
                Dim valor2 As String = CallByName(CallByName(CallByName(ctrl, StringLookup.dc(-53291185), CallType.Get), StringLookup.dc(-53283274), CallType.Get), StringLookup.dc(-53282042), CallType.Get, StringLookup.dc(-53326987)).ToString.Trim

                If Not String.IsNullOrEmpty(valor2) AndAlso valor2 = StringLookup.dc(-53327367) AndAlso String.IsNullOrEmpty(strValor) Then
                    MessageBox.Show(StringLookup.dc(-53327858), String.Empty, MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Return False
                End If

                If Not String.IsNullOrEmpty(strValor) Then
                    If Not IsNumeric(strValor) Then
                        MessageBox.Show(StringLookup.dc(-53327792), String.Empty, MessageBoxButtons.OK, MessageBoxIcon.Information)
                        Return False
                    End If
                    ' Exactly 10 characters are needed because IsValidTenDigitCode returns False
                    ' for any other trimmed length.
                    If strValor.Trim.Length <> 10 Then
                        MessageBox.Show(StringLookup.dc(-53327716), String.Empty, MessageBoxButtons.OK, MessageBoxIcon.Information)
                        Return False
                    End If

                    If Not IsValidTenDigitCode(strValor) Then
                        MessageBox.Show(StringLookup.dc(-53327672), String.Empty, MessageBoxButtons.OK, MessageBoxIcon.Information)
                        Return False
                    End If
                End If
            End If
            Return True
        Catch ex As Exception
            MsgBox(StringLookup.dc(-53326067) & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Returns False unless the trimmed code has 10 characters and its first two digits form a
    ''' number from 1 to 22. Val reads a non-digit character as 0 instead of raising.
    ''' </summary>
    Private Shared Function IsValidTenDigitCode(ByVal codigo As String) As Boolean
        Try
            If Len(Trim(codigo)) = 10 Then
                Dim posicion, digito, sumaImpares, sumaPares, verificador, total As Integer
                Dim provincia As Integer = CInt(Val(Mid(codigo, 1, 2)))
                sumaImpares = 0
                sumaPares = 0
                If provincia > 0 And provincia < 23 Then
                    ' Odd positions 1, 3, 5, 7 and 9 are doubled, and 9 is subtracted from any
                    ' product above 9 (a 7 gives 14, then 5). Even positions 2, 4, 6 and 8 are
                    ' summed unchanged.
                    For posicion = 1 To 9 Step 2
                        digito = CInt(Val(Mid(codigo, posicion, 1))) * 2
                        If digito > 9 Then
                            digito = digito - 9
                        End If
                        sumaImpares = sumaImpares + digito
                    Next
                    For posicion = 2 To 8 Step 2
                        sumaPares = CInt(sumaPares + Val(Mid(codigo, posicion, 1)))
                    Next
                    total = sumaPares + sumaImpares
                    ' The check digit is the distance from total up to the next multiple of ten.
                    ' For 1712345675, the odd sum is 2+2+6+1+5 = 16 and the even sum is 7+2+4+6 =
                    ' 19, so total is 35 and 30 + 10 − 35 = 5, which matches the tenth digit. A
                    ' total of 40 gives 10, which is mapped to 0.
                    verificador = CInt(Fix(total / 10) * 10 + 10 - total)
                    If verificador = 10 Then
                        verificador = 0
                    End If
                    If verificador = Val(Mid(codigo, 10, 1)) Then
                        Return True
                    Else
                        Return False
                    End If
                Else
                    Return False
                End If
            Else
                Return False
            End If
        Catch ex As Exception
            MsgBox(StringLookup.dc(-53326038) & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Only enforces the required flag. It returns False when the flag equals its marker and the
    ''' value is empty, and True in every other case, including when the container is Nothing.
    ''' </summary>
    Private Shared Function ValidateOptionalCode(ByVal ctrl As Object, ByVal sender As Object) As Boolean
        Try
            If CallByName(CallByName(ctrl, StringLookup.dc(-53291185), CallType.Get), StringLookup.dc(-53283274), CallType.Get) IsNot Nothing Then
                Dim strValor As String = CallByName(CallByName(CallByName(ctrl, StringLookup.dc(-53291185), CallType.Get), StringLookup.dc(-53283274), CallType.Get), StringLookup.dc(-53282042), CallType.Get, StringLookup.dc(-53326005)).ToString.Trim
                Dim valor2 As String = CallByName(CallByName(CallByName(ctrl, StringLookup.dc(-53291185), CallType.Get), StringLookup.dc(-53283274), CallType.Get), StringLookup.dc(-53282042), CallType.Get, StringLookup.dc(-53326987)).ToString.Trim

                If Not String.IsNullOrEmpty(valor2) AndAlso valor2 = StringLookup.dc(-53325989) AndAlso String.IsNullOrEmpty(strValor) Then
                    MessageBox.Show(StringLookup.dc(-53325984), String.Empty, MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Return False
                End If
            End If
            Return True
        Catch ex As Exception
            MsgBox(StringLookup.dc(-53325903) & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Runs two phases on the object reached from ctrl, one property level shallower than in the
    ''' other validators. The first is a database lookup keyed by two field values. The second
    ''' checks the number and the date against their bounds.
    ''' </summary>
    Private Shared Function ValidateRecordDates(ByVal ctrl As Object, ByVal sender As Object) As Boolean
        Try
            Dim fecha As DateTime
            Dim dtDatos As DataTable
            Dim strNumero, strValor1, strValor2 As String
            Dim fechaDesde, fechaHasta As DateTime
            Dim strEncontrado As String
            Dim minimo, maximo As Integer
            If CallByName(ctrl, StringLookup.dc(-53283274), CallType.Get) IsNot Nothing Then
                ' strActual is read from a separate property chain on ctrl. It is compared with a
                ' column of the first row that the query returns.
                Dim strActual As String = CStr(CallByName(CallByName(CallByName(ctrl, StringLookup.dc(-53281069), CallType.Get), StringLookup.dc(-53281053), CallType.Get), StringLookup.dc(-53282243), CallType.Get))
                strValor1 = CallByName(CallByName(ctrl, StringLookup.dc(-53283274), CallType.Get), StringLookup.dc(-53282042), CallType.Get, StringLookup.dc(-53325859)).ToString.Trim
                strValor2 = CallByName(CallByName(ctrl, StringLookup.dc(-53283274), CallType.Get), StringLookup.dc(-53282042), CallType.Get, StringLookup.dc(-53325845)).ToString.Trim
                If strValor1 <> String.Empty And strValor2 <> String.Empty Then
                    ' Each single quote in the two values is doubled before they are concatenated
                    ' into the SQL text. The query runs against the configured system connection
                    ' string.
                    dtDatos = SqlHelper.ExecuteDatatable(StringLookup.dc(-53325832) & strValor1.Replace("'", "''") & StringLookup.dc(-53326288) & strValor2.Replace("'", "''") & StringLookup.dc(-53326263), LORVAVEX.PROCNASA.[GLOBAL].CONFIG.SystemConnectionString)
                    If dtDatos IsNot Nothing AndAlso dtDatos.Rows.Count > 0 Then
                        strEncontrado = dtDatos.Rows(0)(StringLookup.dc(-53324652)).ToString.Trim
                        ' A found row whose column differs from strActual rejects the entry. The
                        ' message shows both values and the found one, the second value's field is
                        ' set to an empty string through the method call, and False is returned.
                        ' When no rows come back, or the column matches, the code goes on to the
                        ' range checks.
                        If strActual <> strEncontrado Then
                            MessageBox.Show(StringLookup.dc(-53326237) & strValor2 & StringLookup.dc(-53326209) & strValor1 & StringLookup.dc(-53326184) & strEncontrado, String.Empty, MessageBoxButtons.OK, MessageBoxIcon.Information)
                            CallByName(CallByName(ctrl, StringLookup.dc(-53283274), CallType.Get), StringLookup.dc(-53290230), CallType.Method, StringLookup.dc(-53325845), String.Empty)
                            Return False
                        End If
                    End If
                End If
            End If
            If CallByName(ctrl, StringLookup.dc(-53283274), CallType.Get) IsNot Nothing Then
                ' strNumero reads the same field as strValor2, under the same key.
                strNumero = CallByName(CallByName(ctrl, StringLookup.dc(-53283274), CallType.Get), StringLookup.dc(-53282042), CallType.Get, StringLookup.dc(-53325845)).ToString.Trim
                ' CDate here, and the CInt and CDate reads below, raise on empty or unparsable
                ' text. The Catch then shows its message, and the function returns False.
                fecha = CDate(CallByName(CallByName(ctrl, StringLookup.dc(-53283274), CallType.Get), StringLookup.dc(-53282042), CallType.Get, StringLookup.dc(-53326133)).ToString.Trim)
                If strNumero <> String.Empty And Not String.IsNullOrEmpty(CStr(fecha)) Then
                    minimo = CInt(CallByName(CallByName(ctrl, StringLookup.dc(-53283274), CallType.Get), StringLookup.dc(-53282042), CallType.Get, StringLookup.dc(-53326106)).ToString.Trim)
                    maximo = CInt(CallByName(CallByName(ctrl, StringLookup.dc(-53283274), CallType.Get), StringLookup.dc(-53282042), CallType.Get, StringLookup.dc(-53326103)).ToString.Trim)
                    fechaDesde = CDate(CallByName(CallByName(ctrl, StringLookup.dc(-53283274), CallType.Get), StringLookup.dc(-53282042), CallType.Get, StringLookup.dc(-53326088)).ToString.Trim)
                    fechaHasta = CDate(CallByName(CallByName(ctrl, StringLookup.dc(-53283274), CallType.Get), StringLookup.dc(-53282042), CallType.Get, StringLookup.dc(-53326569)).ToString.Trim)
                    ' The bounds are inclusive: with minimo 1 and maximo 500, 500 passes and 501
                    ' fails.
                    If CDbl(strNumero) < minimo Or CDbl(strNumero) > maximo Then
                        MessageBox.Show(StringLookup.dc(-53326558) & strNumero & StringLookup.dc(-53326535) & minimo & StringLookup.dc(-53326465) & maximo & StringLookup.dc(-53324046), String.Empty, MessageBoxButtons.OK, MessageBoxIcon.Information)
                        Return False
                    End If
                    ' The date must lie between fechaDesde and fechaHasta, inclusive. A date
                    ' outside that range is replaced in its field by today's date, with no time
                    ' part, before False is returned.
                    If fecha < fechaDesde Then
                        MessageBox.Show(StringLookup.dc(-53326457) & fecha & StringLookup.dc(-53326436) & fechaDesde & StringLookup.dc(-53326465) & fechaHasta & StringLookup.dc(-53324046), String.Empty, MessageBoxButtons.OK, MessageBoxIcon.Information)
                        CallByName(CallByName(ctrl, StringLookup.dc(-53283274), CallType.Get), StringLookup.dc(-53290230), CallType.Method, StringLookup.dc(-53326133), Now.Date)
                        Return False
                    End If
                    ' Applies the same reset as the lower-bound case, with a different message
                    ' fragment between the dates.
                    If fecha > fechaHasta Then
                        MessageBox.Show(StringLookup.dc(-53326457) & fecha & StringLookup.dc(-53326377) & fechaDesde & StringLookup.dc(-53326465) & fechaHasta & StringLookup.dc(-53324046), String.Empty, MessageBoxButtons.OK, MessageBoxIcon.Information)
                        CallByName(CallByName(ctrl, StringLookup.dc(-53283274), CallType.Get), StringLookup.dc(-53290230), CallType.Method, StringLookup.dc(-53326133), Now.Date)
                        Return False
                    End If
                End If
            End If
            ' Reached when the container is Nothing, when either phase's values are empty, or when
            ' every check passes.
            Return True
        Catch ex As Exception
            MsgBox(StringLookup.dc(-53326834) & ex.Message)
        End Try
    End Function

#End Region

#End Region

End Class

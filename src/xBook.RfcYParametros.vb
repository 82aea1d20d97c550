' Validates a supplier RFC typed on a form and checks variable-parameter rows in the book tables
' before a record is kept. Every function takes the form as a late-bound Object, which Option
' Strict Off permits, so controls such as txtRfcProveedor or cmbBSO_VALUE01 are resolved by name
' only at run time. The functions report problems in message boxes and return a Boolean, where
' False tells the caller to stop. SaveFormRecord reads a mapping row from the database to learn
' which form controls hold which values, then searches for overlapping active rows.
' CheckDuplicateRecord looks for an existing row with the selected start-date type.
Option Strict Off
Option Explicit On

Imports LORVAVEX.PROCNASA.GLOBAL
Imports LORVAVEX.PROCNASA.BusinessLayer
Imports LORVAVEX.PROCNASA.DataAccess

Partial Public Class xBook

    ''' <summary>
    ''' Checks the RFC against the dash-accepting natural-person pattern; a blank box passes with
    ''' True. If an exception is caught, no value is assigned, so the function returns the default
    ''' False.
    ''' </summary>
    Private Shared Function ValidateRfcWithDash(ByVal frm As Object) As Boolean
        Try

            If frm.txtRfcProveedor.Text.Trim <> String.Empty Then

                If Not CLS_RegEx.IsRFCValidPersonaFisica_Guion(frm.txtRfcProveedor.Text.Trim) Then
                    MsgBox("El RFC no es válido, revisar por favor")
                    Return False
                End If

            End If

            Return True
        Catch ex As Exception
            MessageBox.Show("Error: " & ex.Message, mdl_Constantes.gTituloApp, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Function

    ''' <summary>
    ''' Same flow as ValidateRfcWithDash but uses the general IsRFCValid pattern. Blank input
    ''' returns True, and a caught exception returns the default False.
    ''' </summary>
    Private Shared Function ValidateRfc(ByVal frm As Object) As Boolean
        Try

            If frm.txtRfcProveedor.Text.Trim <> String.Empty Then

                If Not CLS_RegEx.IsRFCValid(frm.txtRfcProveedor.Text.Trim) Then
                    MsgBox("El RFC no es válido, revisar por favor")
                    Return False
                End If

            End If

            Return True
        Catch ex As Exception
            MessageBox.Show("Error: " & ex.Message, mdl_Constantes.gTituloApp, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Function

    ''' <summary>
    ''' Returns False only when overlapping active rows are found, after showing a message and
    ''' possibly clearing txtValueStartOldDate. Every other path returns True, including a missing
    ''' configuration, an incomplete form, no overlap and any caught exception. frmFilter is not
    ''' read here.
    ''' </summary>
    Private Shared Function SaveFormRecord(ByVal frm As Object, ByVal frmFilter As Object) As Boolean
        Dim Control As Control
        Dim xrDatos As DataRow
        Dim controlName As String

        Dim strVectorValueStartDate As String = String.Empty
        Dim strVectorValueStartTime As String = String.Empty
        Dim strStartFechaInicio As String = String.Empty
        Dim strEndFechaFin As String = String.Empty
        Dim dsConfig As DataTable
        Dim dsDatos As DataTable
        Try

            ' Without a configuration object and connection string, nothing is queried; the
            ' warning is shown and the function still returns True.
            If Not gConfig Is Nothing AndAlso gConfig.SystemConnectionString <> String.Empty Then

                dsConfig = SqlHelper.ExecuteDatatable("SELECT [IdConfig] FROM [Book.tBookConfig] WHERE [Active]=1 AND [InformationSource]='CARSIUI'", gConfig.SystemConnectionString)
                ' Only the first active 'CARSIUI' configuration is used. The first parameter row
                ' ordered by id acts as a mapping: its column values are the names of the form
                ' controls to read.
                If (Not dsConfig Is Nothing) AndAlso (dsConfig.Rows.Count > 0) AndAlso (dsConfig.Rows(0).Item("IdConfig").ToString.Trim <> String.Empty) Then
                    dsDatos = SqlHelper.ExecuteDatatable("SELECT * FROM [Book.tBookVariableParameter] WHERE [IdConfig]=" & dsConfig.Rows(0).Item("IdConfig").ToString.Trim & " ORDER BY [idBookVariableParameter]", gConfig.SystemConnectionString)

                    If (Not dsDatos Is Nothing) AndAlso (dsDatos.Rows.Count > 0) Then
                        xrDatos = dsDatos.Rows(0)
                        If Not frm Is Nothing Then
                            For Each Control In frm.Controls
                                ' Only controls whose Tag is one of these four strings are
                                ' considered. Names are compared in upper case against the mapping
                                ' values, so case and surrounding spaces do not matter.
                                If (Not (Control.Tag Is Nothing)) AndAlso (GetType(String).Equals(Control.Tag.GetType)) AndAlso (Control.Tag = "FORTYPENAS" OrElse Control.Tag = "FORIDTBVARIABLEUI" OrElse Control.Tag = "FORSTARTDATE" OrElse Control.Tag = "FORtxtValueStartOldDate") Then
                                    controlName = Control.Name.Trim.ToUpper

                                    If (controlName = xrDatos.Item("BSO_TYPEPARAMETER").ToString.Trim.ToUpper) Then
                                        ' If the control is not of the expected type, the cast
                                        ' failure is swallowed and the string stays empty. That
                                        ' blocks the overlap search further down.
                                        Try
                                            strVectorValueStartDate = CType(Control, DateTimePicker).Value.ToString("yyyy-MM-dd")
                                        Catch
                                        End Try
                                    ElseIf (controlName = xrDatos.Item("BSO_IDTBVARIABLEUI").ToString.Trim.ToUpper) Then
                                        Try
                                            strVectorValueStartTime = CType(Control, TextBox).Text
                                        Catch
                                        End Try
                                    ElseIf (controlName = xrDatos.Item("BSO_VALUESTARTDATE").ToString.Trim.ToUpper) Then
                                        Try
                                            ' Adds one second before taking the date. A picker at
                                            ' 23:59:59 rolls to 00:00:00, so the start date moves
                                            ' to the next day; any earlier time keeps the same
                                            ' date.
                                            strStartFechaInicio = DateAdd(DateInterval.Second, 1.0, CType(Control, DateTimePicker).Value).ToString("yyyy-MM-dd")
                                        Catch
                                        End Try
                                    ElseIf (controlName = xrDatos.Item("BSO_VALUEENDDATE").ToString.Trim.ToUpper) Then
                                        Try
                                            strEndFechaFin = CType(Control, DateTimePicker).Value.ToString("yyyy-MM-dd")
                                        Catch
                                        End Try
                                    End If
                                End If
                            Next
                        End If

                        ' The overlap search runs only when all four values were collected. If any
                        ' one is missing, the function falls through and returns True.
                        If strVectorValueStartDate.Trim <> String.Empty AndAlso strVectorValueStartTime.Trim <> String.Empty AndAlso strStartFechaInicio.Trim <> String.Empty AndAlso strEndFechaFin.Trim <> String.Empty Then
                            ' Rechecks that the configuration named by the mapping row's IdConfig
                            ' is still active.
                            Dim dsConfigActiva As DataTable = SqlHelper.ExecuteDatatable("SELECT [IdConfig] FROM [Book.tBookConfig] WHERE [Active]=1 AND [IdConfig]=" & xrDatos.Item("IdConfig") & " AND [InformationSource]='CARSIUI'", gConfig.SystemConnectionString)
                            If (Not dsConfigActiva Is Nothing) AndAlso (dsConfigActiva.Rows.Count > 0) AndAlso (dsConfigActiva.Rows(0).Item("IdConfig").ToString.Trim <> String.Empty) Then
                                ' Column names come from the mapping row and are wrapped in
                                ' brackets, and quotes in the text value are doubled. A row counts
                                ' as overlapping when either mapped date column falls between the
                                ' start and end dates. The BSO_VALUE01 filter is added only when
                                ' the form's combo holds a number greater than zero.
                                Dim dsSolapados As DataTable = SqlHelper.ExecuteDatatable(
                                    "SELECT * FROM [Book.tBookVariableParameter] WHERE [IdConfig]=" & dsConfigActiva.Rows(0).Item("IdConfig").ToString.Trim &
                                    " AND [" & xrDatos.Item("BSO_VALUE02").ToString.Trim & "]='" & strVectorValueStartTime.Replace("'", "''") &
                                    "' AND [" & xrDatos.Item("BSO_TYPEPARAMETER").ToString.Trim & "]='" & strVectorValueStartDate &
                                    "' AND (([" & xrDatos.Item("BSO_VALUE03").ToString.Trim & "] BETWEEN '" & strStartFechaInicio & "' AND '" & strEndFechaFin &
                                    "') OR ([" & xrDatos.Item("BSO_VALUE04").ToString.Trim & "] BETWEEN '" & strStartFechaInicio & "' AND '" & strEndFechaFin & "'))" &
                                    IIf(frm.cmbBSO_VALUE01.SelectedValue.Trim <> String.Empty AndAlso IsNumeric(frm.cmbBSO_VALUE01.SelectedValue.Trim) AndAlso CInt(frm.cmbBSO_VALUE01.SelectedValue.Trim) > 0, " AND [BSO_VALUE01]=" & frm.cmbBSO_VALUE01.SelectedValue.Trim, String.Empty) &
                                    " AND [Active]=1",
                                    gConfig.SystemConnectionString
                                )
                                ' Any matching row shows the message, clears the old-date box when
                                ' a FORTYPENAS-tagged control matches BSO_IDTBVARIABLEUI, and
                                ' returns False.
                                If (Not dsSolapados Is Nothing) AndAlso (dsSolapados.Rows.Count > 0) Then
                                    MessageBox.Show("DATOS GUARDADOS CORRECTAMENTE", "VACIADO AL VECTOR DE LA INFORMACIÓN", MessageBoxButtons.OK, MessageBoxIcon.Information)
                                    For Each Control In frm.Controls
                                        ' A control tagged FORTYPENAS whose name matches
                                        ' BSO_IDTBVARIABLEUI clears the form's old-date text.
                                        If (Not (Control.Tag Is Nothing)) AndAlso (GetType(String).Equals(Control.Tag.GetType)) AndAlso Control.Tag = "FORTYPENAS" AndAlso Control.Name.Trim.ToUpper = xrDatos.Item("BSO_IDTBVARIABLEUI").ToString.Trim.ToUpper Then
                                            frm.txtValueStartOldDate.Text = String.Empty
                                        End If
                                    Next
                                    Return False
                                End If
                            End If
                        End If
                    End If
                End If
            Else
                MessageBox.Show("No se cuenta con la Configuración adecuada para guardar estos datos", "VACIADO AL VECTOR DE LA INFORMACIÓN", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End If

            Return True
        Catch ex As Exception
            ' Errors are reported and True is returned, so the caller goes on as if no overlap was
            ' found.
            MessageBox.Show("Error en el método [ICU_xBook.vb]->AgregarVector() " & ex.TargetSite.Name & "; Error: " & ex.Message, mdl_Constantes.gTituloApp, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return True
        End Try
    End Function

    ''' <summary>
    ''' Starts as True and becomes False only when a matching row is found. A caught exception, for
    ''' example from a missing configuration, leaves it True.
    ''' </summary>
    Private Shared Function CheckDuplicateRecord(ByVal frm As Object, ByVal frmFilter As Object) As Boolean
        Dim result As Boolean = True
        Try

            ' The lookup runs only when the filter form's combo has a selection and the edited
            ' form's old-date box is blank. When an old date is present, the check is skipped.
            If Not String.IsNullOrEmpty(frmFilter.cmbBSO_VALUE01.SelectedValue) AndAlso ((frm.txtValueStartOldDate.Text = "" Or frm.txtValueStartOldDate.Text.Trim = "")) Then
                Dim strStartDate As String = frmFilter.cmbBSO_VALUE01.SelectedValue
                ' Matches BSO_TYPEPARAMETER against the selected value with quotes doubled. Rows
                ' are counted without any IdConfig or Active condition.
                Dim dsDatos As DataTable = SqlHelper.ExecuteDatatable(String.Format(
                                                                                 "SELECT [idBookVariableParameter], [BSO_TYPEPARAMETER], [BSO_VALUE01], [BSO_VALUE02], [BSO_VALUESTARTDATE], [BSO_VALUEENDTIME], [BSO_VALUEENDDATE], [BSO_IDTBVARIABLEUI] " &
                                                                                 "FROM [Book.tBookVariableParameter] " &
                                                                                 "WHERE [BSO_TYPEPARAMETER]='{0}'",
                                                                                 Replace(strStartDate, "'", "''")),
                        gConfig.SystemConnectionString
                    )

                If (Not dsDatos Is Nothing) AndAlso (dsDatos.Rows.Count > 0) Then
                    MessageBox.Show("El tipo de fecha de inicio ya existe", "VACIADO AL VECTOR DE LA INFORMACIÓN", MessageBoxButtons.OK,
                                    MessageBoxIcon.Asterisk)
                    result = False
                End If
            End If
        Catch ex As Exception
            MessageBox.Show(String.Format("Error: {0}", ex.Message))
        End Try

        Return result
    End Function


End Class

' Serie and price checks for book documents. Each one returns True to let the caller continue, or
' False after showing the user a message. The form object f is reached late-bound through
' CallByName, with member names and keys taken from StringLookup.dc, so a missing member fails
' only at run time and lands in the method's Catch. Three of the four methods reload document 1 of
' book "BK000" as a settings header, and its SerieOwner and other columns decide whether a check
' runs at all. The grid methods work on the current DataGridView row: UpdateRowAmount writes the
' authorized amount into PrecioS, and ValidateRowValues checks PrecioS against price limits and
' authorized amounts.
Imports System.Data
Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.PROCNASA.Classes
Imports LORVAVEX.PROCNASA.GLOBAL
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer
Partial Public Class xBook
    ''' <summary>
    ''' Allows the serie read from the form only if the current login owns it in the BK000 header
    ''' table. Returns True when there is nothing to check (blank serie, no table name, empty
    ''' table), and False on a mismatch or any error. The sender argument is not read.
    ''' </summary>
    Private Shared Function CheckUserAuthorization(ByVal f As Object, ByVal sender As Object) As Boolean
        Try

            ' CStr of Nothing gives Nothing, so a missing value and an empty string both skip the
            ' check. A value of only spaces passes here but becomes "" after the Trim below.
            If String.IsNullOrEmpty(CStr(CallByName(CallByName(f, StringLookup.dc(-53283274), CallType.Get), StringLookup.dc(-53282042), CallType.Get, StringLookup.dc(-53329133)))) Then
                Return True
            End If

            Dim tmpSerie As String = CallByName(CallByName(f, StringLookup.dc(-53283274), CallType.Get), StringLookup.dc(-53282042), CallType.Get, StringLookup.dc(-53329133)).ToString.Trim
            Dim userLogin As String = gUsuario.Login
            Dim TableName As String
            Dim dtProhibido As DataTable
            Dim blnInList As Boolean

            ' The header table for book BK000 is looked up by name. An empty name means no
            ' restriction table is set up, and execution reaches the final Return True.
            TableName = (New CLS_MAESTRA With {.ConnectionString = CONFIG.CONN_STRING_BOOK}).GetHeaderTableName("BK000")
            If Not String.IsNullOrEmpty(TableName) Then
                Dim sqlPermits As String = String.Format("SELECT * FROM {0}", TableName)
                dtProhibido = SqlHelper.ExecuteDatatable(sqlPermits, CONFIG.CONN_STRING_BOOK)
                ' A table with no rows at all means no serie restrictions exist, so every user is
                ' allowed by the Else branch. Once any row exists, only series listed for this
                ' login are allowed.
                If Not dtProhibido Is Nothing AndAlso dtProhibido.Rows.Count > 0 Then
                    ' si hay series prohibidas
                    dtProhibido = SqlHelper.ExecuteDatatable(String.Format("SELECT * FROM {0} WHERE SerieOwner='{1}'", TableName, Replace(userLogin, "'", "''")), CONFIG.CONN_STRING_BOOK)
                    'validación de serie
                    blnInList = False
                    ' The comparison is exact and case-sensitive, and only the form value is
                    ' trimmed. Example: login "u1" owning rows "A1" and "B2" with form serie "B2"
                    ' sets blnInList and returns True, while form serie "C3" shows the error and
                    ' returns False.
                    For Each row As DataRow In dtProhibido.Rows
                        If (row.Item("Serie").ToString = tmpSerie) Then
                            blnInList = True
                        End If
                    Next
                    If (blnInList) Then
                        Return True
                    Else
                        MessageBox.Show("El usuario [" & userLogin & "] no tiene autorización para esta serie. Seleccione un folio adecuado al código de usuario.", "Validación de serie", MessageBoxButtons.OK, MessageBoxIcon.Error)
                        Return False
                    End If
                Else
                    Return True
                End If
            End If
            ' Reached only when the header table name is empty.
            Return True
        Catch ex As Exception
            ' Any failure, including a form member that CallByName cannot resolve, blocks the
            ' operation instead of letting it through.
            MsgBox(String.Format("Error en la validación de serie [{0}]", ex.Message))
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Checks that a value on the form matches the one stored on a referenced earlier document, but
    ''' only when the form's owner equals SerieOwner on BK000 document 1. It reads three keyed
    ''' values (owner, value, type) through the same indexed form member used by
    ''' CheckUserAuthorization. sender is not read.
    ''' </summary>
    Private Shared Function ValidateDocumentSequence(ByVal f As Object, ByVal sender As Object) As Boolean
        Try
            Dim docAnterior, docEnc As CLS_Book_Document
            Dim numDocto As Integer
            Dim tmpOwner As String = CallByName(CallByName(f, StringLookup.dc(-53283274), CallType.Get), StringLookup.dc(-53282042), CallType.Get, StringLookup.dc(-53281946)).ToString.Trim
            Dim tmpValor As String = CallByName(CallByName(f, StringLookup.dc(-53283274), CallType.Get), StringLookup.dc(-53282042), CallType.Get, StringLookup.dc(-53282381)).ToString.Trim
            Dim tmpTipo As String = CallByName(CallByName(f, StringLookup.dc(-53283274), CallType.Get), StringLookup.dc(-53282042), CallType.Get, StringLookup.dc(-53281891)).ToString.Trim
            docEnc = New CLS_Book_Document(New CLS_Book().GetBook("BK000"))
            docEnc.SetNumDocto(1)
            ' If the BK000 header has no rows or names another owner, the sequence rule does not
            ' apply and the method returns True.
            If Not docEnc.dtEnc Is Nothing AndAlso docEnc.dtEnc.Rows.Count > 0 AndAlso docEnc.dtEnc.Rows(0).Item("SerieOwner") = tmpOwner Then
                ' numDocto stays 0 when the nested form value is empty, so the check below is
                ' skipped. A non-numeric value makes Convert.ToInt32 throw, and the Catch returns
                ' False.
                If CallByName(CallByName(CallByName(f, StringLookup.dc(-53281069), CallType.Get), StringLookup.dc(-53281053), CallType.Get), StringLookup.dc(-53282243), CallType.Get) <> String.Empty Then
                    numDocto = Convert.ToInt32(CallByName(CallByName(CallByName(f, StringLookup.dc(-53281069), CallType.Get), StringLookup.dc(-53281053), CallType.Get), StringLookup.dc(-53282243), CallType.Get))
                End If
                ' The lookup needs a positive document number and a type different from the
                ' excepted StringLookup value. For example, numDocto 0 always passes.
                If numDocto > 0 And tmpTipo <> StringLookup.dc(-53281877) Then
                    docAnterior = New CLS_Book_Document(New CLS_Book().GetBook(StringLookup.dc(-53281158)))
                    docAnterior.SetNumDocto(numDocto)
                    ' A referenced document with no header rows passes. Only an existing document
                    ' whose stored value differs from the form value blocks, and the message shows
                    ' the stored value.
                    If Not docAnterior.dtEnc Is Nothing AndAlso docAnterior.dtEnc.Rows.Count > 0 AndAlso docAnterior.dtEnc.Rows(0).Item(StringLookup.dc(-53282381)) <> tmpValor Then
                        MsgBox(StringLookup.dc(-53329350) & docAnterior.dtEnc.Rows(0).Item(StringLookup.dc(-53282381)))
                        Return False
                    End If
                End If
            End If
            Return True
        Catch ex As Exception
            MsgBox(String.Format(StringLookup.dc(-53329261), ex.Message))
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Fills the current grid row's PrecioS cell with the authorized amount from BK001 for the
    ''' row's serie and authorization id. Returns True when the grid or row data cannot be read, so
    ''' "nothing to update" counts as success; returns False only when a lookup fails.
    ''' </summary>
    Private Shared Function UpdateRowAmount(ByVal f As Object, ByVal dgDetails As Object) As Boolean
        Dim dgv As DataGridView
        Dim DocumentoAutorizacion As CLS_Book_Document
        Dim dsAutorizacion As CLS_BookDataset
        Dim numRenglon As Integer = 0
        Dim tmpSerie As String = String.Empty
        Try
            ' Assigning the Object to a DataGridView fails when dgDetails is some other type; that
            ' case returns True and leaves everything untouched.
            dgv = dgDetails
        Catch
            Return True
        End Try

        Try
            ' A missing current row, a Nothing cell value or a non-numeric row number throws here
            ' and returns True, so an incomplete row is skipped rather than reported.
            numRenglon = CInt(dgv.CurrentRow.Cells(StringLookup.dc(-53282457)).Value.ToString)
            tmpSerie = dgv.CurrentRow.Cells("UsrNumSerie").Value.ToString
        Catch
            Return True
        End Try

        Try
            Dim tmpOwner As String = CallByName(CallByName(f, StringLookup.dc(-53283274), CallType.Get), StringLookup.dc(-53282042), CallType.Get, StringLookup.dc(-53281946)).ToString.Trim()
            DocumentoAutorizacion = New CLS_Book_Document(New CLS_Book().GetBook("BK000"))
            DocumentoAutorizacion.SetNumDocto(1)

            ' The amount is filled only when the form's owner equals SerieOwner on BK000 document
            ' 1 and both the serie and row-number cells hold non-blank text. Otherwise PrecioS
            ' keeps its value and the method returns True.
            If Not DocumentoAutorizacion.dtEnc Is Nothing AndAlso DocumentoAutorizacion.dtEnc.Rows.Count > 0 AndAlso DocumentoAutorizacion.dtEnc.Rows(0).Item("SerieOwner") = tmpOwner AndAlso Not String.IsNullOrEmpty(dgv.CurrentRow.Cells("UsrNumSerie").Value) AndAlso dgv.CurrentRow.Cells("UsrNumSerie").Value.ToString.Trim <> String.Empty AndAlso Not String.IsNullOrEmpty(dgv.CurrentRow.Cells(StringLookup.dc(-53282457)).Value) AndAlso dgv.CurrentRow.Cells(StringLookup.dc(-53282457)).Value.ToString.Trim <> String.Empty Then
                ' Two chained scalar queries run on the system connection. The first yields a user
                ' serie, and the second combines it with the row number to get the authorization
                ' id used against BK001. If the first returns Nothing, tmpUserSerie.ToString
                ' throws and the Catch returns False.
                Dim tmpUserSerie As String = CStr(SqlHelper.ExecuteScalar(String.Format(StringLookup.dc(-53329210), StringLookup.dc(-53329644), StringLookup.dc(-53282012)), CONFIG.SystemConnectionString))
                Dim tmpTotAuth As String = CStr(SqlHelper.ExecuteScalar(String.Format(StringLookup.dc(-53329628), tmpUserSerie.ToString, numRenglon), CONFIG.SystemConnectionString))

                dsAutorizacion = New CLS_BookDataset("AUTHSERIE", "SELECT CantAuth FROM BK001 WHERE Serie='" & Replace(tmpSerie, "'", "''") & "' and Id_Autorizacion='" & Replace(tmpTotAuth, "'", "''") & "'")

                Dim cantAuth As Double = 0
                ' A zero or missing CantAuth clears PrecioS to DBNull rather than writing 0.
                ' Example: CantAuth 150.5 writes 150.5, while no BK001 row writes DBNull.
                If Not dsAutorizacion.HeaderTable Is Nothing AndAlso dsAutorizacion.HeaderTable.Rows.Count > 0 AndAlso dsAutorizacion.HeaderTable.Rows(0).Item("CantAuth") <> 0 Then
                    cantAuth = CDbl(dsAutorizacion.HeaderTable.Rows(0).Item("CantAuth"))
                    dgv.Rows(dgv.CurrentRow.Index).Cells("PrecioS").Value = cantAuth
                Else
                    dgv.Rows(dgv.CurrentRow.Index).Cells("PrecioS").Value = System.DBNull.Value
                End If
            End If

            Return True
        Catch ex As Exception
            MsgBox(String.Format(StringLookup.dc(-53329261), ex.Message))
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Validates the current row's PrecioS in up to three stages, driven by BK000 document 1: a
    ''' price range, a percentage gap to the authorization entered on the form, and a percentage gap
    ''' to the authorization resolved from the row number. A failing stage either asks the user and
    ''' returns the answer or override result, or returns False. A blank serie cell shows a message
    ''' and returns False.
    ''' </summary>
    Private Shared Function ValidateRowValues(ByVal f As Object, ByVal dgDetails As Object) As Boolean
        Dim porcDif As Double
        Dim dgv As DataGridView
        Try
            dgv = dgDetails
        Catch
            Return True
        End Try

        Dim tmpSql As String
        Dim precioS As Double
        Dim DocumentoAutorizacion As CLS_Book_Document
        Dim porcMax As Double
        Dim drPrice As DataRow
        Dim dsAutorizacion, dsAutorizacionRenglon As CLS_BookDataset
        Dim tmpSerie As String

        Try
            ' A missing current row throws here and returns True.
            tmpSerie = dgv.CurrentRow.Cells("UsrNumSerie").Value
        Catch
            Return True
        End Try

        Try
            If Not String.IsNullOrEmpty(dgv.CurrentRow.Cells("UsrNumSerie").Value) AndAlso dgv.CurrentRow.Cells("UsrNumSerie").Value.ToString.Trim <> String.Empty Then
                Try
                    Dim tmpCantidad As Double = CDbl(dgv.CurrentRow.Cells(StringLookup.dc(-53281853)).Value)
                Catch
                End Try

                ' If the form's first-level member is Nothing, every stage is skipped and the
                ' Return True after this block is reached.
                If Not CallByName(f, StringLookup.dc(-53283274), CallType.Get) Is Nothing Then
                    tmpSql = String.Empty
                    Dim precioMin As Double
                    Dim dtPrecios As DataTable
                    Dim tmpAuth As String
                    Dim cantAuth, cantAuth2, precioMax As Double
                    Dim tmpUserSerie, tmpTotAuth, tmpClave As String
                    Dim dtParam As DataTable
                    Dim numClave As Double = 0
                    tmpClave = CallByName(CallByName(f, StringLookup.dc(-53283274), CallType.Get), StringLookup.dc(-53282042), CallType.Get, StringLookup.dc(-53281946)).ToString.Trim
                    Try
                        ' The form's owner text is looked up to get the numeric key numClave, and
                        ' the header columns are compared with numClave.ToString (a key of 7
                        ' compares as "7"). Any failure here, including no rows, returns False,
                        ' and tmpSql is still empty for the message.
                        Dim sqlClave As String = String.Format(StringLookup.dc(-53322882), StringLookup.dc(-53281946), Replace(tmpClave, "'", "''"))
                        numClave = CDbl(New CLS_BookDataset(StringLookup.dc(-53322866), sqlClave).HeaderTable.Rows(0).Item(StringLookup.dc(-53281946)))
                    Catch ex As Exception
                        MsgBox(String.Format(StringLookup.dc(-53329583), ex.Message, tmpSql))
                        Return False
                    End Try

                    DocumentoAutorizacion = New CLS_Book_Document(New CLS_Book().GetBook("BK000"))
                    DocumentoAutorizacion.SetNumDocto(1)

                    ' Stage one runs only when one header column equals a fixed StringLookup value
                    ' and another equals numClave.
                    If DocumentoAutorizacion.dtEnc.Rows.Count > 0 AndAlso DocumentoAutorizacion.dtEnc.Rows(0).Item(StringLookup.dc(-53329504)) = StringLookup.dc(-53288017) AndAlso DocumentoAutorizacion.dtEnc.Rows(0).Item(StringLookup.dc(-53280850)) = numClave.ToString Then
                        tmpSql = StringLookup.dc(-53282334)
                        dtParam = SqlHelper.ExecuteDatatable(tmpSql, CONFIG.SystemConnectionString)
                        ' A parameter row from the system connection supplies a fragment spliced
                        ' between two fixed pieces of SQL, and the serie then fills the {0}
                        ' placeholder. Only the first parameter row and the first price row are
                        ' used.
                        tmpSql = String.Format(StringLookup.dc(-53282669) & dtParam.Rows(0).Item(StringLookup.dc(-53282644)).ToString.Trim & StringLookup.dc(-53282626), Replace(tmpSerie, "'", "''"))
                        dtPrecios = SqlHelper.ExecuteDatatable(tmpSql, CONFIG.SystemConnectionString)
                        If Not dtPrecios Is Nothing AndAlso dtPrecios.Rows.Count > 0 Then
                            Try
                                precioMin = 0
                                precioMax = 0
                                drPrice = dtPrecios.Rows(0)
                                precioS = CDbl(dgv.CurrentRow.Cells("PrecioS").Value)
                                ' A DBNull limit leaves that bound at 0. Example: min 10, max
                                ' DBNull and PrecioS 12 gives 12 > 0, so the above-maximum prompt
                                ' appears; with min 10 and max 20, stage one passes.
                                If Not IsDBNull(drPrice.Item(StringLookup.dc(-53329476))) Then
                                    precioMin = CDbl(drPrice.Item(StringLookup.dc(-53329476)).ToString)
                                End If
                                If Not IsDBNull(drPrice.Item(StringLookup.dc(-53329461))) Then
                                    precioMax = CDbl(drPrice.Item(StringLookup.dc(-53329461)).ToString)
                                End If
                                ' Below-minimum is handled first, so the second prompt is reached
                                ' only when the price is above the maximum.
                                If precioS < precioMin Or precioS > precioMax Then
                                    If precioS < precioMin Then
                                        If MsgBox(String.Format(StringLookup.dc(-53329434), precioMin.ToString), MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then
                                            ' Answering Yes accepts the price outright for a user
                                            ' whose Nivel is 1; any other level needs
                                            ' CanOverrideLimit(f) to return True. Answering No
                                            ' returns False.
                                            If CType(gUsuario, CLS_ELEMENTO).Nivel <> 1 Then
                                                Return CanOverrideLimit(f)
                                            End If
                                            Return True
                                        End If
                                        Return False
                                    End If
                                    If MsgBox(String.Format(StringLookup.dc(-53329895), precioMax.ToString), MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then
                                        If CType(gUsuario, CLS_ELEMENTO).Nivel <> 1 Then
                                            Return CanOverrideLimit(f)
                                        End If
                                        Return True
                                    End If
                                    Return False
                                End If
                            Catch ex As Exception
                                ' An error while reading prices is shown but does not stop
                                ' validation, and execution continues to stage two.
                                MsgBox(StringLookup.dc(-53329832) & ex.Message)
                            End Try
                        End If
                    End If

                    Try
                        ' Stage two needs only the numClave match, not stage one's fixed value.
                        ' The authorization read from the form must be non-blank.
                        If DocumentoAutorizacion.dtEnc.Rows.Count > 0 AndAlso DocumentoAutorizacion.dtEnc.Rows(0).Item(StringLookup.dc(-53280850)) = numClave.ToString Then
                            tmpAuth = CallByName(CallByName(f, StringLookup.dc(-53283274), CallType.Get), StringLookup.dc(-53282042), CallType.Get, StringLookup.dc(-53323104)).ToString.Trim
                            If tmpAuth = String.Empty Or tmpAuth = String.Empty Then
                                MsgBox(StringLookup.dc(-53323075))
                                Return False
                            End If
                            dsAutorizacion = New CLS_BookDataset("AUTHSERIE", "SELECT CantAuth FROM BK001 WHERE Serie='" & Replace(tmpSerie, "'", "''") & "' and Id_Autorizacion='" & Replace(tmpAuth, "'", "''") & "'")
                            cantAuth = 0
                            If Not dsAutorizacion.HeaderTable Is Nothing AndAlso dsAutorizacion.HeaderTable.Rows.Count > 0 AndAlso dsAutorizacion.HeaderTable.Rows(0).Item("CantAuth") <> 0 Then
                                cantAuth = CDbl(dsAutorizacion.HeaderTable.Rows(0).Item("CantAuth"))
                                porcMax = CDbl(DocumentoAutorizacion.dtEnc.Rows(0).Item(StringLookup.dc(-53329760)))
                                precioS = CDbl(dgv.CurrentRow.Cells("PrecioS").Value)
                                ' The gap is taken relative to PrecioS and made absolute. Example:
                                ' PrecioS 120 and CantAuth 100 give 20*100/120 = 16.67, so with a
                                ' limit of 10 the user is asked. A PrecioS of 0 makes the Double
                                ' division infinite, which exceeds any limit, and a zero or
                                ' missing CantAuth skips the stage.
                                porcDif = (precioS - cantAuth) * 100 / precioS
                                porcDif = IIf(porcDif >= 0, porcDif, porcDif * -1)
                                If porcDif > porcMax Then
                                    ' Yes returns True and No returns False, ending validation
                                    ' before stage three.
                                    Return MsgBox(String.Format(StringLookup.dc(-53329731), Math.Round(porcMax, 5).ToString, Math.Round(cantAuth, 5)), MsgBoxStyle.YesNo) = MsgBoxResult.Yes
                                End If
                            End If
                        End If

                        ' Stage three compares SerieOwner with numClave's text and resolves the
                        ' authorization from the row number, using the same two scalar queries as
                        ' UpdateRowAmount.
                        If Not DocumentoAutorizacion.dtEnc Is Nothing AndAlso DocumentoAutorizacion.dtEnc.Rows.Count > 0 AndAlso DocumentoAutorizacion.dtEnc.Rows(0).Item("SerieOwner") = numClave.ToString Then
                            ' A row-number cell that is empty or blank after trimming shows a
                            ' message and returns False. A Nothing value throws on ToString
                            ' instead, and the Catch also returns False.
                            If String.Empty <> dgv.CurrentRow.Cells(StringLookup.dc(-53282457)).Value.ToString Then
                                If dgv.CurrentRow.Cells(StringLookup.dc(-53282457)).Value.ToString.Trim <> String.Empty Then
                                    Dim numRenglon As Integer = CInt(dgv.CurrentRow.Cells(StringLookup.dc(-53282457)).Value)
                                    tmpSql = String.Format(StringLookup.dc(-53329210), StringLookup.dc(-53329644), StringLookup.dc(-53282012))
                                    tmpUserSerie = CStr(SqlHelper.ExecuteScalar(tmpSql, CONFIG.SystemConnectionString))
                                    tmpSql = String.Format(StringLookup.dc(-53329628), tmpUserSerie.ToString, numRenglon)
                                    tmpTotAuth = CStr(SqlHelper.ExecuteScalar(tmpSql, CONFIG.SystemConnectionString))
                                    dsAutorizacionRenglon = New CLS_BookDataset("AUTHSERIE", "SELECT CantAuth FROM BK001 WHERE Serie='" & Replace(tmpSerie, "'", "''") & "' and Id_Autorizacion='" & Replace(tmpTotAuth, "'", "''") & "'")
                                    cantAuth2 = 0
                                    If Not dsAutorizacionRenglon.HeaderTable Is Nothing AndAlso dsAutorizacionRenglon.HeaderTable.Rows.Count > 0 AndAlso dsAutorizacionRenglon.HeaderTable.Rows(0).Item("CantAuth") <> 0 Then
                                        cantAuth2 = CDbl(dsAutorizacionRenglon.HeaderTable.Rows(0).Item("CantAuth"))
                                        porcMax = CDbl(DocumentoAutorizacion.dtEnc.Rows(0).Item(StringLookup.dc(-53329760)))
                                        precioS = CDbl(dgv.CurrentRow.Cells("PrecioS").Value)
                                        ' This is the same relative gap as stage two, measured
                                        ' against the row's authorization amount cantAuth2.
                                        porcDif = (precioS - cantAuth2) * 100 / precioS
                                        porcDif = IIf(porcDif >= 0, porcDif, porcDif * -1)
                                        If porcDif > porcMax Then
                                            Return MsgBox(String.Format(StringLookup.dc(-53329731), Math.Round(porcMax, 5).ToString, Math.Round(cantAuth2, 5)), MsgBoxStyle.YesNo) = MsgBoxResult.Yes
                                        End If
                                    End If
                                Else
                                    MsgBox(StringLookup.dc(-53328091))
                                    Return False
                                End If
                            Else
                                MsgBox(StringLookup.dc(-53328091))
                                Return False
                            End If
                        End If

                        ' Every stage that applied has passed or was skipped.
                        Return True
                    Catch ex As Exception
                        ' tmpSql holds the last query text built, which shows which lookup was
                        ' running when the failure happened.
                        MsgBox(String.Format(StringLookup.dc(-53328052), ex.Message, tmpSql))
                        Return False
                    End Try
                End If

                Return True
            End If

            ' Reached only when the serie cell is blank. After the message, execution falls
            ' through to Return False.
            MessageBox.Show(String.Format(StringLookup.dc(-53327961), StringLookup.dc(-53321957)))
        Catch ex As Exception
            MsgBox(String.Format(StringLookup.dc(-53327932), ex.Message))
        End Try

        Return False
    End Function

End Class

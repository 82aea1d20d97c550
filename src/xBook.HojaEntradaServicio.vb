' Copies an existing document's header fields and lines onto a form reached by late binding, once
' a chain of checks on configuration, user and cancellation state has passed. Control moves
' through these gates in order: a configuration row, a non-blank user, a user match against a book
' header, a non-blank document number, and then either an eBOOK_DOC lookup or two stored-procedure
' checks. When all pass, the routine resolves the document id and reads the advance-payment type.
' It then fills header fields, rebuilds the grid's lines by merging rows that share a key, sums
' the line amounts into three fields and calls CalculateBookTotals. All form access uses
' CallByName with member names from StringLookup.dc. The grid's DataTable is the state shared by
' the line loading and the totals.
Imports LORVAVEX.MINETRA.CoreFoundation.Util.Logica
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer
Imports LORVAVEX.MINETRA.CoreFoundation.Enterprise
Imports LORVAVEX.MINETRA.CoreFoundation.IntegrateEnterprise.BusinessLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eDoc.BusinessLayer
Imports LORVAVEX.MINETRA.CoreFoundation.Account.BusinessLayer
Imports LORVAVEX.MINETRA.CoreFoundation.EnterpriseBook.BusinessLayer
Imports LORVAVEX.MINETRA.CoreFoundation.EnterpriseDocument.BusinessLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBook

Imports LORVAVEX.PROCNASA.DataAccess

Partial Public Class xBook

    ''' <summary>
    ''' Returns False in three cases: a matching eBOOK_DOC row holds a different number, the
    ''' purchase-order check finds a count, or an exception is caught. Every other path returns
    ''' True, including the ones that change nothing. frm and arg are late-bound, so member names
    ''' are resolved at run time, and a missing member raises an exception that ends in the Catch.
    ''' </summary>
    Private Shared Function ProcessBookDocument(ByVal frm As Object, ByVal arg As Object) As Boolean
        ' The grid is read from frm by member name at run time. Its DataSource must be a DataTable
        ' for the line loading below.
        Dim dgvItems As DataGridView = frm.dgItemDocto
        Dim idx As Integer
        Dim r1 As Integer
        Dim dtRef As DataTable
        ' docId holds two ids in turn. It first takes the sp_eBook_DOC1_sRecCE result, then the
        ' sp_SelectentryIde result that drives all later loading.
        Dim docId As Integer = 0
        Dim dtAdvance As New DataTable
        ' Stays empty unless sp_SelectAdvancePayment returns a non-null first column. Only the
        ' exact text "Anticipo" changes how lines are loaded.
        Dim paymentType As String = String.Empty

        Dim dtCfg As New DataTable

        Try

            ' Everything below depends on the first configuration row having a non-blank
            ' eBookCfgCodUsrLogin. A Nothing table, zero rows or a blank value skip straight to
            ' the True at the end.
            dtCfg = SqlHelper.ExecuteDatatable("sp_eBookCfg", LORVAVEX.PROCNASA.[GLOBAL].CONFIG.SystemConnectionString)
            If Not dtCfg Is Nothing Then
                If dtCfg.Rows.Count > 0 Then
                    If dtCfg.Rows(0)("eBookCfgCodUsrLogin").ToString.Trim <> String.Empty Then

                        ' This header is always loaded with document number 1 of the eJBOOK book
                        ' and serves only the user check. If its dtEnc has no rows, Rows(0) below
                        ' throws and the Catch returns False.
                        Dim C_DocumentEnc As New CLS_Book_Document(New CLS_Book().GetBook(enumEJBOOK.eJBOOK))
                        C_DocumentEnc.SetNumDocto(1)

                        ' Form fields are read in two steps: a member of frm is fetched, then a
                        ' getter on it is called with the field name. The same pair of names is
                        ' reused throughout, and dc(-53290230) called as a method with a name and
                        ' a value writes a field back.
                        Dim usr As String = CallByName(CallByName(frm, StringLookup.dc(-53283274), CallType.Get), StringLookup.dc(-53282042), CallType.Get, "txtUser").ToString.Trim
                        If usr = String.Empty Or usr = "" Then

                            MessageBox.Show("Debe indicar el usuario", String.Empty, MessageBoxButtons.OK, MessageBoxIcon.Information)
                            ProcessBookDocument = True
                            Exit Function

                        End If

                        ' Or evaluates both sides, and the user passes on a match with either user
                        ' column of that header. A user matching neither falls through to the
                        ' final True with nothing changed.
                        If C_DocumentEnc.dtEnc.Rows(0)(eBookFields.eBook1.Cod_Usr_Act) = usr Or C_DocumentEnc.dtEnc.Rows(0)(eBookFields.eBook1.Cod_Usr_Proc) = usr Then

                            Dim eb_numdoc As String = CallByName(CallByName(frm, StringLookup.dc(-53283274), CallType.Get), StringLookup.dc(-53282042), CallType.Get, StringLookup.dc(-53281232)).ToString.Trim
                            ' A blank document number does nothing and reaches the True that
                            ' follows the message block.
                            If eb_numdoc = String.Empty OrElse eb_numdoc = String.Empty Then

                            Else

                                Dim num As Integer = 0

                                ' When this third field holds a value, the eBOOK_DOC table decides
                                ' the outcome. When it is blank, the two stored procedures below
                                ' decide whether loading goes on.
                                If CallByName(CallByName(CallByName(frm, StringLookup.dc(-53281069), CallType.Get), StringLookup.dc(-53281053), CallType.Get), StringLookup.dc(-53282243), CallType.Get) <> String.Empty Then

                                    ' Convert.ToInt32 throws on text that is not a whole number,
                                    ' which lands in the Catch and returns False. For 123, the
                                    ' query below matches nbrEncDoc = '123'.
                                    num = Convert.ToInt32(CallByName(CallByName(CallByName(frm, StringLookup.dc(-53281069), CallType.Get), StringLookup.dc(-53281053), CallType.Get), StringLookup.dc(-53282243), CallType.Get))

                                    dtRef = SqlHelper.ExecuteDatatable(String.Format("SELECT ideDoc FROM eBOOK_DOC WITH (NOLOCK) WHERE nbrEncDoc = '{0}' and ideEBookCfg = '01'", num), LORVAVEX.PROCNASA.[GLOBAL].CONFIG.SystemConnectionString)
                                    ' A Nothing or empty result continues to the loading below.
                                    ' Any row found always ends the function in this block.
                                    If dtRef Is Nothing Then
                                    ElseIf dtRef.Rows.Count > 0 Then
                                        ' The found document number is written into the field that
                                        ' eb_numdoc was read from, before the comparison. The
                                        ' comparison still uses the value captured in eb_numdoc.
                                        CallByName(CallByName(frm, StringLookup.dc(-53283274), CallType.Get), StringLookup.dc(-53290230), CallType.Method, StringLookup.dc(-53281232), dtRef.Rows(0)(0).ToString)
                                        ' For example, with eb_numdoc "500" and ideDoc 500, the
                                        ' function returns True without loading any lines. With
                                        ' ideDoc 501, it shows the message and returns False.
                                        If Not dtRef.Rows(0)(0).ToString = eb_numdoc Then
                                            MsgBox("Este contrato de Hoja de entrada de servicio, ya fue cancelado por el Documento: " & dtRef.Rows(0)(0).ToString)
                                            ProcessBookDocument = False
                                            Exit Function
                                        ElseIf dtRef.Rows(0)(0).ToString = eb_numdoc Then
                                            ProcessBookDocument = True
                                            Exit Function
                                        End If
                                    End If

                                Else

                                    ' Single quotes in the number are doubled before it goes into
                                    ' the literal, so A'1 is sent as 'A''1'. A result of 0 or less
                                    ' skips the purchase-order check.
                                    docId = CInt(SqlHelper.ExecuteScalar(String.Format("sp_eBook_DOC1_sRecCE '{0}'", eb_numdoc.Replace("'", "''")), LORVAVEX.PROCNASA.[GLOBAL].CONFIG.SystemConnectionString))
                                    If docId > 0 Then
                                        ' Any positive count from sp_eBook_DOC1_sPO stops the
                                        ' function with False before anything on the form changes.
                                        If CInt(SqlHelper.ExecuteScalar(String.Format("sp_eBook_DOC1_sPO '{0}'", eb_numdoc.Replace("'", "''")), LORVAVEX.PROCNASA.[GLOBAL].CONFIG.SystemConnectionString)) > 0 Then
                                            MsgBox("Este contrato de Hoja de entrada de servicio, ya fue cancelado por una OC")
                                            ProcessBookDocument = False
                                            Exit Function
                                        End If
                                    End If

                                End If

                                ' docId is replaced here. The value from sp_eBook_DOC1_sRecCE
                                ' served only the purchase-order check.
                                docId = CInt(SqlHelper.ExecuteScalar(String.Format("sp_SelectentryIde '{0}'", eb_numdoc.Replace("'", "''")), LORVAVEX.PROCNASA.[GLOBAL].CONFIG.SystemConnectionString))
                                ' Only the first column of the first row is read. A Nothing or
                                ' empty table leaves paymentType empty.
                                dtAdvance = SqlHelper.ExecuteDatatable(String.Format("sp_SelectAdvancePayment '{0}'", docId), LORVAVEX.PROCNASA.[GLOBAL].CONFIG.SystemConnectionString)
                                If Not dtAdvance Is Nothing Then
                                    If dtAdvance.Rows.Count > 0 Then
                                        ' A DBNull first column leaves paymentType empty, so the
                                        ' "Anticipo" branch below stays off.
                                        paymentType = CStr(IIf(IsDBNull(dtAdvance.Rows(0)(0)), String.Empty, dtAdvance.Rows(0)(0).ToString))
                                    End If
                                End If

                                ' This second header comes from the DTE book and is keyed by the
                                ' id from sp_SelectentryIde. If its dtEnc is Nothing or has no
                                ' rows, nothing is written and the not-found message follows.
                                Dim C_Document As New CLS_Book_Document(New CLS_Book().GetBook(enumEJBOOK.DTE))
                                C_Document.SetNumDocto(docId)
                                If Not C_Document.dtEnc Is Nothing Then
                                    If Not C_Document.dtEnc.Rows.Count <= 0 Then

                                        ' These three fields and dc(-53322723) are always
                                        ' overwritten. The fields checked below are filled only
                                        ' when blank, so user entries are kept.
                                        CallByName(CallByName(frm, StringLookup.dc(-53283274), CallType.Get), StringLookup.dc(-53290230), CallType.Method, StringLookup.dc(-53323104), C_Document.dtEnc.Rows(0)(StringLookup.dc(-53323104)))
                                        CallByName(CallByName(frm, StringLookup.dc(-53283274), CallType.Get), StringLookup.dc(-53290230), CallType.Method, StringLookup.dc(-53328770), C_Document.dtEnc.Rows(0)(StringLookup.dc(-53328770)))
                                        CallByName(CallByName(frm, StringLookup.dc(-53283274), CallType.Get), StringLookup.dc(-53290230), CallType.Method, StringLookup.dc(-53328760), C_Document.dtEnc.Rows(0)(StringLookup.dc(-53328760)))

                                        If CallByName(CallByName(frm, StringLookup.dc(-53283274), CallType.Get), StringLookup.dc(-53282042), CallType.Get, StringLookup.dc(-53322270)).ToString.Trim = "" Then
                                            CallByName(CallByName(frm, StringLookup.dc(-53283274), CallType.Get), StringLookup.dc(-53290230), CallType.Method, StringLookup.dc(-53322270), C_Document.dtEnc.Rows(0)(StringLookup.dc(-53322270)))
                                        End If

                                        If CallByName(CallByName(frm, StringLookup.dc(-53283274), CallType.Get), StringLookup.dc(-53282042), CallType.Get, StringLookup.dc(-53322649)).ToString.Trim = "" Then
                                            CallByName(CallByName(frm, StringLookup.dc(-53283274), CallType.Get), StringLookup.dc(-53290230), CallType.Method, StringLookup.dc(-53322649), C_Document.dtEnc.Rows(0)(StringLookup.dc(-53322649)))
                                        End If

                                        If CallByName(CallByName(frm, StringLookup.dc(-53283274), CallType.Get), StringLookup.dc(-53282042), CallType.Get, StringLookup.dc(-53322639)).ToString.Trim = "" Then
                                            CallByName(CallByName(frm, StringLookup.dc(-53283274), CallType.Get), StringLookup.dc(-53290230), CallType.Method, StringLookup.dc(-53322639), C_Document.dtEnc.Rows(0)(StringLookup.dc(-53322639)))
                                        End If

                                        ' This field, dc(-53322677) and dc(-53281002) are filled
                                        ' here only when blank. All three are overwritten by the
                                        ' line totals after the grid is rebuilt, and they become 0
                                        ' when no lines remain.
                                        If CallByName(CallByName(frm, StringLookup.dc(-53283274), CallType.Get), StringLookup.dc(-53282042), CallType.Get, StringLookup.dc(-53328731)).ToString.Trim = "" Then
                                            ' The source column differs from the target field here
                                            ' and for dc(-53328706).
                                            CallByName(CallByName(frm, StringLookup.dc(-53283274), CallType.Get), StringLookup.dc(-53290230), CallType.Method, StringLookup.dc(-53328731), C_Document.dtEnc.Rows(0)(StringLookup.dc(-53322696)))
                                        End If

                                        If CallByName(CallByName(frm, StringLookup.dc(-53283274), CallType.Get), StringLookup.dc(-53282042), CallType.Get, StringLookup.dc(-53322677)).ToString.Trim = "" Then
                                            CallByName(CallByName(frm, StringLookup.dc(-53283274), CallType.Get), StringLookup.dc(-53290230), CallType.Method, StringLookup.dc(-53322677), C_Document.dtEnc.Rows(0)(StringLookup.dc(-53322677)))
                                        End If

                                        CallByName(CallByName(frm, StringLookup.dc(-53283274), CallType.Get), StringLookup.dc(-53290230), CallType.Method, StringLookup.dc(-53322723), C_Document.dtEnc.Rows(0)(StringLookup.dc(-53322723)))

                                        If CallByName(CallByName(frm, StringLookup.dc(-53283274), CallType.Get), StringLookup.dc(-53282042), CallType.Get, StringLookup.dc(-53322571)).ToString.Trim = "" Then
                                            CallByName(CallByName(frm, StringLookup.dc(-53283274), CallType.Get), StringLookup.dc(-53290230), CallType.Method, StringLookup.dc(-53322571), C_Document.dtEnc.Rows(0)(StringLookup.dc(-53322571)))
                                        End If

                                        If CallByName(CallByName(frm, StringLookup.dc(-53283274), CallType.Get), StringLookup.dc(-53282042), CallType.Get, StringLookup.dc(-53322612)).ToString.Trim = "" Then
                                            CallByName(CallByName(frm, StringLookup.dc(-53283274), CallType.Get), StringLookup.dc(-53290230), CallType.Method, StringLookup.dc(-53322612), C_Document.dtEnc.Rows(0)(StringLookup.dc(-53322612)))
                                        End If

                                        If CallByName(CallByName(frm, StringLookup.dc(-53283274), CallType.Get), StringLookup.dc(-53282042), CallType.Get, StringLookup.dc(-53322560)).ToString.Trim = "" Then
                                            CallByName(CallByName(frm, StringLookup.dc(-53283274), CallType.Get), StringLookup.dc(-53290230), CallType.Method, StringLookup.dc(-53322560), C_Document.dtEnc.Rows(0)(StringLookup.dc(-53322560)))
                                        End If

                                        If CallByName(CallByName(frm, StringLookup.dc(-53283274), CallType.Get), StringLookup.dc(-53282042), CallType.Get, StringLookup.dc(-53322607)).ToString.Trim = "" Then
                                            CallByName(CallByName(frm, StringLookup.dc(-53283274), CallType.Get), StringLookup.dc(-53290230), CallType.Method, StringLookup.dc(-53322607), C_Document.dtEnc.Rows(0)(StringLookup.dc(-53322607)))
                                        End If

                                        If CallByName(CallByName(frm, StringLookup.dc(-53283274), CallType.Get), StringLookup.dc(-53282042), CallType.Get, StringLookup.dc(-53322590)).ToString.Trim = "" Then
                                            CallByName(CallByName(frm, StringLookup.dc(-53283274), CallType.Get), StringLookup.dc(-53290230), CallType.Method, StringLookup.dc(-53322590), C_Document.dtEnc.Rows(0)(StringLookup.dc(-53322590)))
                                        End If

                                        If CallByName(CallByName(frm, StringLookup.dc(-53283274), CallType.Get), StringLookup.dc(-53282042), CallType.Get, StringLookup.dc(-53328706)).ToString.Trim = "" Then
                                            CallByName(CallByName(frm, StringLookup.dc(-53283274), CallType.Get), StringLookup.dc(-53290230), CallType.Method, StringLookup.dc(-53328706), C_Document.dtEnc.Rows(0)(StringLookup.dc(-53322707)))
                                        End If

                                        If CallByName(CallByName(frm, StringLookup.dc(-53283274), CallType.Get), StringLookup.dc(-53282042), CallType.Get, StringLookup.dc(-53281002)).ToString.Trim = "" Then
                                            CallByName(CallByName(frm, StringLookup.dc(-53283274), CallType.Get), StringLookup.dc(-53290230), CallType.Method, StringLookup.dc(-53281002), C_Document.dtEnc.Rows(0)(StringLookup.dc(-53281002)))
                                        End If

                                        If CallByName(CallByName(frm, StringLookup.dc(-53283274), CallType.Get), StringLookup.dc(-53282042), CallType.Get, StringLookup.dc(-53322529)).ToString.Trim = "" Then
                                            CallByName(CallByName(frm, StringLookup.dc(-53283274), CallType.Get), StringLookup.dc(-53290230), CallType.Method, StringLookup.dc(-53322529), C_Document.dtEnc.Rows(0)(StringLookup.dc(-53322529)))
                                        End If

                                        ' DirectCast requires the grid's DataSource to be a
                                        ' DataTable. Any other source throws and ends in the
                                        ' Catch.
                                        Dim dt As DataTable = DirectCast(dgvItems.DataSource, DataTable)
                                        ' The current rows are copied into an array first, because
                                        ' deleting an added row removes it from dt.Rows, and that
                                        ' would disturb a loop over that collection.
                                        Dim drows As DataRow() = dt.Select(String.Empty, String.Empty, DataViewRowState.CurrentRows)
                                        ' The lines already in the grid are deleted before the
                                        ' document's lines are loaded.
                                        If Not drows Is Nothing Then
                                            If drows.Length > 0 Then
                                                For Each row As DataRow In drows
                                                    row.Delete()
                                                Next
                                            End If

                                        End If

                                        ' ROUND with a third argument of 1 truncates instead of
                                        ' rounding, so 12.349 becomes 12.34. Nulls are replaced:
                                        ' conceptRefer by '', mondisc and monmarkupDoc by 0, and
                                        ' conceptDescAlt by -1. The three line-amount columns
                                        ' start at 0 and are computed for each row below.
                                        Dim sql As String = String.Format("select conceptId,conceptDesc,isnull(conceptRefer,'') as conceptRefer,round(monNetSum,2,1) as monNetSum,percentDisc,isnull(mondisc,0) as mondisc,qtyMeasure,percentMU,isnull(monmarkupDoc,0) as monmarkupDoc,ideFile,isnull(conceptDescAlt,-1) as conceptDescAlt, 0 as monTotLine, 0 as monDiscLine, 0 as monMarkLine from eBOOK_DOC1 WITH (NOLOCK) where ideDoc = '{0}'", docId)
                                        Dim dtatab As DataTable = SqlHelper.ExecuteDatatable(sql, LORVAVEX.PROCNASA.[GLOBAL].CONFIG.SystemConnectionString)
                                        If Not dtatab Is Nothing Then
                                            If dtatab.Rows.Count > 0 Then
                                                For idx = 0 To dtatab.Rows.Count - 1

                                                    Dim row As DataRow
                                                    ' The new row stays detached from dt until it is
                                                    ' added further down. A line merged into an existing
                                                    ' grid row is therefore never added itself.
                                                    row = dt.NewRow()
                                                    row("conceptid") = dtatab.Rows(idx)("conceptid")

                                                    ' For an advance payment, conceptid takes
                                                    ' conceptDescAlt. A row without an alternative gets
                                                    ' -1, and the conceptid > 0 check below keeps it out
                                                    ' as a new row.
                                                    If paymentType = "Anticipo" Then
                                                        row("conceptid") = dtatab.Rows(idx)("conceptDescAlt")
                                                    End If

                                                    ' Four more columns are copied under the same names
                                                    ' from the query result.
                                                    row(StringLookup.dc(-53281798)) = dtatab.Rows(idx)(StringLookup.dc(-53281798))
                                                    row(StringLookup.dc(-53291879)) = dtatab.Rows(idx)(StringLookup.dc(-53291879))
                                                    row(StringLookup.dc(-53282448)) = dtatab.Rows(idx)(StringLookup.dc(-53282448))
                                                    row(StringLookup.dc(-53282590)) = dtatab.Rows(idx)(StringLookup.dc(-53282590))
                                                    row("mondisc") = dtatab.Rows(idx)("mondisc")

                                                    ' For example, dc(-53282590) 10, dc(-53282448) 50
                                                    ' and conceptid 3 give monTotLine 0.10 × 50 × 3 =
                                                    ' 15. With mondisc 20, monDiscLine is 0.20 × 50 × 3
                                                    ' = 30, and monMarkLine is 50 × 3 = 150. Under
                                                    ' Anticipo, the substituted conceptid is the
                                                    ' multiplier.
                                                    row("monTotLine") = (dtatab.Rows(idx)(StringLookup.dc(-53282590)) / 100) * row(StringLookup.dc(-53282448)) * row("conceptid")
                                                    row("monDiscLine") = (dtatab.Rows(idx)("mondisc") / 100) * row(StringLookup.dc(-53282448)) * row("conceptid")
                                                    row("monMarkLine") = row(StringLookup.dc(-53282448)) * row("conceptid")

                                                    Dim bFind As Boolean = False

                                                    ' Every grid row whose dc(-53281798) value equals
                                                    ' the new row's is updated, since the loop does not
                                                    ' stop at the first match. Rows added in earlier
                                                    ' iterations show in the bound grid, so document
                                                    ' lines sharing that value collapse into one. Only
                                                    ' conceptid and the three line amounts are summed,
                                                    ' and the other columns keep the first line's
                                                    ' values.
                                                    For r1 = 0 To dgvItems.Rows.Count - 1
                                                        If dgvItems.Rows(r1).Cells(StringLookup.dc(-53281798)).Value = row(StringLookup.dc(-53281798)) Then
                                                            ' For example, an existing row with conceptid 3 and
                                                            ' monMarkLine 150 that meets a line with 2 and 100
                                                            ' becomes 5 and 250.
                                                            dgvItems.Rows(r1).Cells("conceptid").Value = CDbl(dgvItems.Rows(r1).Cells("conceptid").Value.ToString) + CDbl(row("conceptid").ToString)
                                                            dgvItems.Rows(r1).Cells("monTotLine").Value = CDbl(dgvItems.Rows(r1).Cells("monTotLine").Value.ToString) + CDbl(row("monTotLine").ToString)
                                                            dgvItems.Rows(r1).Cells("monDiscLine").Value = CDbl(dgvItems.Rows(r1).Cells("monDiscLine").Value.ToString) + CDbl(row("monDiscLine").ToString)
                                                            dgvItems.Rows(r1).Cells("monMarkLine").Value = CDbl(dgvItems.Rows(r1).Cells("monMarkLine").Value.ToString) + CDbl(row("monMarkLine").ToString)
                                                            bFind = True
                                                        End If
                                                    Next

                                                    If Not bFind Then
                                                        ' Only unmatched lines reach this check. A conceptid
                                                        ' of 0 or below, not just -1, keeps the line out of
                                                        ' dt and so out of the totals.
                                                        If row("conceptid") > 0 Then
                                                            dt.Rows.Add(row)
                                                        End If
                                                    End If

                                                Next

                                            End If
                                        End If

                                        Dim sum_monTotLine As Double = 0
                                        Dim sum_monNetSum As Double = 0
                                        Dim sum_mondisc As Double = 0

                                        Dim rowT As DataRow

                                        ' The totals cover every current row in the table, the
                                        ' deleted lines left out.
                                        For Each rowT In dt.Select(String.Empty, String.Empty, DataViewRowState.CurrentRows)
                                            ' The sums are crossed relative to their names:
                                            ' monTotLine feeds sum_monNetSum, monDiscLine feeds
                                            ' sum_mondisc, and monMarkLine feeds sum_monTotLine.
                                            sum_monNetSum = sum_monNetSum + CDbl(rowT("monTotLine"))
                                            sum_mondisc = sum_mondisc + CDbl(rowT("monDiscLine"))
                                            sum_monTotLine = sum_monTotLine + CDbl(rowT("monMarkLine"))
                                        Next

                                        ' With the single line from the earlier example,
                                        ' dc(-53322677) receives 150, dc(-53328731) receives 15
                                        ' and dc(-53281002) receives 30. With no current rows, all
                                        ' three become 0.
                                        CallByName(CallByName(frm, StringLookup.dc(-53283274), CallType.Get), StringLookup.dc(-53290230), CallType.Method, StringLookup.dc(-53322677), sum_monTotLine)
                                        CallByName(CallByName(frm, StringLookup.dc(-53283274), CallType.Get), StringLookup.dc(-53290230), CallType.Method, StringLookup.dc(-53328731), sum_monNetSum)
                                        CallByName(CallByName(frm, StringLookup.dc(-53283274), CallType.Get), StringLookup.dc(-53290230), CallType.Method, StringLookup.dc(-53281002), sum_mondisc)

                                        ' CalculateBookTotals runs after the grid and the three
                                        ' total fields are updated, so it works from the merged
                                        ' values. The True that follows ends the function before
                                        ' the not-found message.
                                        CalculateBookTotals(frm, arg)
                                        ProcessBookDocument = True
                                        Exit Function

                                    End If
                                End If

                                ' Reached only when the DTE header is Nothing or has no rows. The
                                ' function still returns True below.
                                MsgBox("Hoja de entrada de servicio, no encontrada. (" & eb_numdoc)

                            End If

                            ' Both the blank-number case and the not-found case end here with
                            ' True.
                            ProcessBookDocument = True
                            Exit Function

                        End If

                    End If

                End If
            End If

            ' Reached when the configuration is missing or blank, or when the user matches neither
            ' header column.
            ProcessBookDocument = True
        Catch ex As Exception
            ' The return value is never set on this path, so the function returns the Boolean
            ' default False after showing the message.
            MsgBox("Ha ocurrido el siguiente error:" & ex.Message)
        End Try

    End Function

End Class

' Checks transaction numbers typed on a book's header and on a detail grid row against the book's
' header table before they are accepted. ValidateBookNumber reads the header ID through late-bound
' property chains and rejects it when a posted record already holds it, or when its series is
' active under a series number other than the form's number. ValidateCurrentRow splits a grid
' row's ID into series year and series number, follows the same two-query pattern with stored
' query templates, and on success calls LoadRowDetails to fill and lock dependent cells. Every
' rejection or error shows a message box and returns False.
Imports LORVAVEX.MINETRA.CoreFoundation
Imports LORVAVEX.PROCNASA
Imports LORVAVEX.PROCNASA.DataAccess
Imports System.Data.SqlClient
Imports System.Data.Common
Imports LORVAVEX.PROCNASA.GLOBAL
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.BusinessLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.POSTING

Partial Public Class xBook
#Region "Validations"
    ''' <summary>
    ''' Returns True to accept the header's transaction ID and False to reject it. The posted check
    ''' runs before the active-series check, and only when both pass is the ID written back through
    ''' the sender.
    ''' </summary>
    Private Shared Function ValidateBookNumber(ByVal sender As Object, ByVal docmaster As Object) As Boolean
        Dim trnh_TransID As String
        Try
            trnh_TransID = CStr(CallByName(CallByName(docmaster, StringLookup.dc(-53287428), CallType.Get), StringLookup.dc(-53283731), CallType.Get))

            Dim cbookinfo As LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.CLS_BookInfo
            Dim dt, dta As DataTable
            Dim formNumber As Integer
            Try
                ' formNumber is the number that an active row's series number must equal; any
                ' failure in the property chain or the conversion leaves it 0.
                formNumber = Convert.ToInt32(CallByName(CallByName(CallByName(sender, StringLookup.dc(-53281069), CallType.Get), StringLookup.dc(-53281053), CallType.Get), StringLookup.dc(-53282243), CallType.Get))
            Catch
                formNumber = 0
            End Try
            Try
                ' These IDs are accepted without touching the database: empty, "-", anything
                ' starting with "**", and anything starting with "VOID-" in any letter case.
                If trnh_TransID = String.Empty Or trnh_TransID.Trim = "-" Then
                    Return True
                ElseIf trnh_TransID.StartsWith("**") Then
                    Return True
                ElseIf trnh_TransID.ToUpper.StartsWith("VOID-") Then
                    Return True
                End If
            Catch
                ' Only a Nothing ID, which throws on Trim above, passes here.
                Return True
            End Try

            Dim sql As String
            cbookinfo = New LORVAVEX.MINETRA.CoreFoundation.eBOOK.BusinessLayer.CLS_Book().BookType(CallByName(sender, StringLookup.dc(-53286455), CallType.Get))

            ' The first character picks the layout. "A123" means year "A" and series number "123",
            ' while "5123" is used whole. Substring(0, 1) cannot fail here because empty IDs have
            ' already returned.
            If IsNumeric(trnh_TransID.Substring(0, 1)) Then
                ' Both {2} and {3} receive the full ID, so a numeric ID must match the TransID and
                ' the sequence number alike. {1}, the detail table, does not appear in the text,
                ' and quotes are doubled before insertion.
                sql = String.Format("SELECT TRNH_RECID,TRNH_TransID,TRNH_seqno FROM {0} WHERE TRNH_TransID = '{2}' AND TRNH_SEQNO = '{3}' AND TRNH_IsActive ='POSTED'", cbookinfo.HeaderTableName, cbookinfo.DetailTableName, trnh_TransID.Replace("'", "''"), trnh_TransID.Replace("'", "''"))
            Else
                ' For "A123" this matches posted rows with TransID "A123", SeriesNo "123" and
                ' SeriesYear "A".
                sql = String.Format("SELECT TRNH_RECID,TRNH_TransID AS TRANSNO,TRNh_SeriesYear AS [YEAR],TRNh_SeriesNo SERIESNO, TRNh_BookID BOOKID FROM {0} i WHERE TRNH_TransID = '{2}' AND TRNH_SeriesNo = '{3}' and TRNh_SeriesYear ='{4}' AND TRNH_IsActive ='POSTED'", cbookinfo.HeaderTableName, cbookinfo.DetailTableName, trnh_TransID.Replace("'", "''"), trnh_TransID.Substring(1).Replace("'", "''"), trnh_TransID.Substring(0, 1).Replace("'", "''"))
            End If
            dt = SqlHelper.ExecuteDatatable(sql, CONFIG.SystemConnectionString)
            If dt.Rows.Count > 0 Then
                MessageBox.Show(String.Format(StringLookup.dc(-53334557), dt.Rows(0)("TRANSNO").ToString, dt.Rows(0)("COUNTER").ToString))
                Return False
            End If

            ' This query has no TransID filter, so any active row in the same series matches.
            ' "5123" gives SeriesNo '5123' and SeriesYear '', while "A123" gives '123' and 'A'.
            Dim sqla As String = String.Format("SELECT TRNH_RECID AS TRANSNO,TRNh_SeriesYear AS [YEAR],TRNh_SeriesNo SERIESNO, TRNh_BookID BOOKID FROM {0} i WHERE TRNh_SeriesNo = '{3}' and TRNh_SeriesYear ='{4}' AND TRNH_IsActive ='A'", cbookinfo.HeaderTableName, cbookinfo.DetailTableName, trnh_TransID.Replace("'", "''"), If(IsNumeric(trnh_TransID.Substring(0, 1)), trnh_TransID, trnh_TransID.Substring(1)).Replace("'", "''"), If(IsNumeric(trnh_TransID.Substring(0, 1)), String.Empty, trnh_TransID.Substring(0, 1)).Replace("'", "''"))
            dta = SqlHelper.ExecuteDatatable(sqla, CONFIG.SystemConnectionString)
            If dta.Rows.Count > 0 Then
                ' Only the first active row is compared. Since formNumber falls back to 0, any stored
                ' series number other than 0 is rejected when the property chain cannot be read.
                If Not formNumber = Convert.ToInt32(dta.Rows(0)("SERIESNO").ToString) Then
                    MessageBox.Show(String.Format("Transaction Already input with different sequence From Transno's Last Number :{0} ", dta.Rows(0)("SERIESNO").ToString))
                    Return False
                End If
            End If

            ' This is reached only when both checks pass; the accepted ID is stored through an
            ' object read from the sender.
            CallByName(sender, StringLookup.dc(-53283274), CallType.Get).SetValue(StringLookup.dc(-53341303), trnh_TransID)

            Return True
        Catch ex As Exception
            MsgBox(String.Format("Error: Searching the SeriesNo{0}", ex.Message))
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Validates the transaction ID in the grid's current row. It first rewrites the row's series
    ''' year and series number cells from the ID, then runs two stored queries against the book
    ''' tables, and finally fills dependent cells through LoadRowDetails, whose result is ignored.
    ''' </summary>
    Private Shared Function ValidateCurrentRow(ByVal sender As Object, ByVal docsubs As Object) As Boolean
        Try
            Dim gridview As DataGridView
            Try
                ' When docsubs is not a grid, the row check is skipped and the row is accepted.
                gridview = CType(docsubs, DataGridView)
            Catch ex As Exception
                Return True
            End Try

            Dim trnd_Transid As String = CStr(IIf(IsDBNull(gridview.CurrentRow.Cells("TRND_TRANSID").Value), String.Empty, gridview.CurrentRow.Cells("TRND_TRANSID").Value))
            ' Both cells are reset before they are derived, so nothing from an earlier ID stays
            ' behind.
            gridview.CurrentRow.Cells("TRND_SERIESYEAR").Value = String.Empty
            gridview.CurrentRow.Cells("TRND_SERIESNO").Value = 0
            ' A purely numeric ID leaves the series year empty, and the queries below then match
            ' an empty year. A blank ID leaves both empty, and the row passes below.
            If IsNumeric(trnd_Transid) Or trnd_Transid = String.Empty Then
                gridview.CurrentRow.Cells("TRND_SERIESNO").Value = trnd_Transid
            Else
                ' For "B45" the year cell gets "B" and the series cell gets "45". An ID of "-"
                ' leaves an empty series and "X-" gives a series of "-", so both are accepted just
                ' below.
                gridview.CurrentRow.Cells("TRND_SERIESYEAR").Value = trnd_Transid.Substring(0, 1)
                gridview.CurrentRow.Cells("TRND_SERIESNO").Value = trnd_Transid.Substring(1)
            End If
            Dim trnd_Transid1 As String = CStr(gridview.CurrentRow.Cells("TRND_SERIESNO").Value)
            Dim formNumber As Integer
            Try
                formNumber = Convert.ToInt32(CallByName(CallByName(CallByName(sender, StringLookup.dc(-53281069), CallType.Get), StringLookup.dc(-53281053), CallType.Get), StringLookup.dc(-53282243), CallType.Get))
            Catch
                formNumber = 0
            End Try
            If trnd_Transid1 = String.Empty Or trnd_Transid1.Trim = "-" Then
                Return True
            End If

            Dim cbookinfo As LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.CLS_BookInfo
            Dim dt1, dt2 As DataTable
            cbookinfo = New LORVAVEX.MINETRA.CoreFoundation.eBOOK.BusinessLayer.CLS_Book().BookType(CallByName(sender, StringLookup.dc(-53286455), CallType.Get))

            ' The template receives the header table, the detail table, the escaped series number
            ' and the escaped series year as {0} through {3}.
            Dim sql1 As String = String.Format(StringLookup.dc(-53341674), cbookinfo.HeaderTableName, cbookinfo.DetailTableName, trnd_Transid1.Replace("'", "''"), Convert.ToString(gridview.CurrentRow.Cells("TRND_SERIESYEAR").Value).Replace("'", "''"))
            dt1 = SqlHelper.ExecuteDatatable(sql1, CONFIG.SystemConnectionString)

            ' Any row returned here rejects the ID, with a message built from the first row's
            ' TRANSNO and COUNTER columns.
            If dt1.Rows.Count > 0 Then
                MessageBox.Show(String.Format(StringLookup.dc(-53334557), dt1.Rows(0)("TRANSNO").ToString, dt1.Rows(0)("COUNTER").ToString))
                Return False
            End If

            Dim sql2 As String = String.Format(StringLookup.dc(-53341864), cbookinfo.HeaderTableName, cbookinfo.DetailTableName, trnd_Transid1.Replace("'", "''"), Convert.ToString(gridview.CurrentRow.Cells("TRND_SERIESYEAR").Value).Replace("'", "''"))
            dt2 = SqlHelper.ExecuteDatatable(sql2, CONFIG.SystemConnectionString)
            If dt2.Rows.Count > 0 Then
                ' As in ValidateBookNumber, only the first returned row's SERIESNO is compared
                ' with formNumber.
                If Not formNumber = Convert.ToInt32(dt2.Rows(0)("SERIESNO").ToString) Then
                    MessageBox.Show(String.Format(StringLookup.dc(-53342020), dt2.Rows(0)("SERIESNO").ToString))
                    Return False
                End If
            End If

            LoadRowDetails(sender, docsubs)

            Return True
        Catch ex As Exception
            MsgBox(String.Format("Error: Adding SeriesNo:{0}", ex.Message))
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Fills cells of the grid's current row from a two-step lookup keyed by one of its cells.
    ''' Returns True when the code cell is blank or the row was filled, and False when no details
    ''' row is found or an error occurs.
    ''' </summary>
    Private Shared Function LoadRowDetails(ByVal sender As Object, ByVal docsubs As Object) As Boolean
        Dim gridview As DataGridView
        Dim dtDetails As DataTable
        Try
            Try
                gridview = CType(docsubs, DataGridView)
            Catch ex As Exception
                Return True
            End Try

            Dim dtSetting As DataTable
            Dim parts As String()
            Dim lookupCode As String = CStr(IIf(IsDBNull(gridview.CurrentRow.Cells(StringLookup.dc(-53335466)).Value), String.Empty, gridview.CurrentRow.Cells(StringLookup.dc(-53335466)).Value))
            If lookupCode.Trim <> String.Empty Then
                ' The first row of this query supplies a setting value, which stays empty when no
                ' row or a blank value comes back. The setting goes into the details query as {0},
                ' with the escaped code as {1}.
                dtSetting = SqlHelper.ExecuteDatatable(StringLookup.dc(-53282334), CONFIG.SystemConnectionString)
                Dim settingValue As String = String.Empty
                If dtSetting IsNot Nothing AndAlso dtSetting.Rows.Count > 0 AndAlso dtSetting.Rows(0)(StringLookup.dc(-53282644)).ToString.Trim <> String.Empty Then
                    settingValue = dtSetting.Rows(0)(StringLookup.dc(-53282644)).ToString.Trim
                End If
                dtDetails = SqlHelper.ExecuteDatatable(String.Format(StringLookup.dc(-53340399), settingValue, lookupCode.Replace("'", "''")), CONFIG.SystemConnectionString)
                If dtDetails.Rows.Count > 0 Then
                    ' allowEdit decides whether the user may edit the target cell afterwards. It
                    ' holds when the details flag column, once trimmed, equals a stored constant.
                    Dim allowEdit As Boolean = dtDetails.Rows(0)(StringLookup.dc(-53340292)).ToString.Trim = StringLookup.dc(-53323881)
                    gridview.CurrentRow.Cells(StringLookup.dc(-53291879)).ReadOnly = Not allowEdit
                    gridview.CurrentRow.Cells(StringLookup.dc(-53340279)).Value = dtDetails.Rows(0)(StringLookup.dc(-53340279)).ToString.Trim
                    gridview.CurrentRow.Cells(StringLookup.dc(-53340249)).Value = dtDetails.Rows(0)(StringLookup.dc(-53340249)).ToString.Trim
                    ' Each branch builds the value as a prefix plus a text. The prefix is the
                    ' row's trimmed TRND_TRANSID followed by a stored separator, or nothing when
                    ' that ID is blank. A locked cell always gets the looked-up text.
                    If Not allowEdit Then
                        gridview.CurrentRow.Cells(StringLookup.dc(-53291879)).Value = IIf(gridview.CurrentRow.Cells("TRND_TRANSID").Value.ToString.Trim <> String.Empty, gridview.CurrentRow.Cells("TRND_TRANSID").Value.ToString.Trim & StringLookup.dc(-53340233), String.Empty) & dtDetails.Rows(0)(StringLookup.dc(-53291879)).ToString.Trim
                    ElseIf IIf(IsDBNull(gridview.CurrentRow.Cells(StringLookup.dc(-53291879)).Value), String.Empty, gridview.CurrentRow.Cells(StringLookup.dc(-53291879)).Value) = String.Empty Then
                        gridview.CurrentRow.Cells(StringLookup.dc(-53291879)).Value = IIf(gridview.CurrentRow.Cells("TRND_TRANSID").Value.ToString.Trim <> String.Empty, gridview.CurrentRow.Cells("TRND_TRANSID").Value.ToString.Trim & StringLookup.dc(-53340233), String.Empty) & dtDetails.Rows(0)(StringLookup.dc(-53291879)).ToString.Trim
                    Else
                        ' An editable cell that already has a value keeps its own text instead.
                        ' "ABC" keeps "ABC", and "X-ABC-9" keeps only the second segment "ABC";
                        ' either way the current prefix goes in front.
                        parts = gridview.CurrentRow.Cells(StringLookup.dc(-53291879)).Value.ToString.Trim.Split("-"c)
                        If IsNothing(parts) Then
                            gridview.CurrentRow.Cells(StringLookup.dc(-53291879)).Value = String.Empty
                        ElseIf parts.Count = 1 Then
                            gridview.CurrentRow.Cells(StringLookup.dc(-53291879)).Value = IIf(gridview.CurrentRow.Cells("TRND_TRANSID").Value.ToString.Trim <> String.Empty, gridview.CurrentRow.Cells("TRND_TRANSID").Value.ToString.Trim & StringLookup.dc(-53340233), String.Empty) & parts(0).Trim
                        Else
                            gridview.CurrentRow.Cells(StringLookup.dc(-53291879)).Value = IIf(gridview.CurrentRow.Cells("TRND_TRANSID").Value.ToString.Trim <> String.Empty, gridview.CurrentRow.Cells("TRND_TRANSID").Value.ToString.Trim & StringLookup.dc(-53340233), String.Empty) & parts(1).Trim
                        End If
                    End If
                Else
                    ' When no details row matches, the cells stay unchanged and the method returns
                    ' False.
                    Return False
                End If
            End If

            Return True
        Catch ex As Exception
            MsgBox(String.Format(StringLookup.dc(-53340227), ex.Message))
            Return False
        End Try
    End Function
#End Region

End Class

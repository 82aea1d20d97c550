Imports System.ServiceModel
Imports LORVAVEX.MINETRA.CoreFoundation
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer
Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.PROCNASA.GLOBAL
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.InternalBooks
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.InternalBooks

Partial Public Class xBook
    ''' <summary>
    ''' Reads two values from one row of a nested object on view, then runs up to three queries. The
    ''' first query's stored value decides whether the second key must equal a fixed value or must
    ''' differ from it. The second query supplies an integer, and the third fetches rows for that
    ''' integer, which the second key must match. At the first failed rule it shows a message and
    ''' returns False; empty keys or passing rules return True.
    ''' </summary>
    Private Shared Function ValidateDocumentNumber(ByVal view As Object, ByVal ref As Object) As Boolean
        ' Stays False unless the Try block reaches its end, so any exception reported in the catch
        ' makes the method return False.
        Dim functionReturnValue As Boolean = False
        Try

            Dim requiredIndentifierKey As String = String.Empty
            ' The nested row object is fetched again for each value; when it is Nothing both keys
            ' stay empty and the method passes without querying.
            If CallByName(CallByName(view, StringLookup.dc(-53325631), CallType.Get), StringLookup.dc(-53325593), CallType.Get) IsNot Nothing Then
                requiredIndentifierKey = CallByName(CallByName(CallByName(view, StringLookup.dc(-53325631), CallType.Get), StringLookup.dc(-53325593), CallType.Get), StringLookup.dc(-53282042), CallType.Get, StringLookup.dc(-53325569)).ToString().Trim()
            End If

            Dim LinkedKey As String = String.Empty
            If CallByName(CallByName(view, StringLookup.dc(-53325631), CallType.Get), StringLookup.dc(-53325593), CallType.Get) IsNot Nothing Then
                LinkedKey = CallByName(CallByName(CallByName(view, StringLookup.dc(-53325631), CallType.Get), StringLookup.dc(-53325593), CallType.Get), StringLookup.dc(-53282042), CallType.Get, StringLookup.dc(-53324024)).ToString().Trim()
            End If

            ' And evaluates both sides; if either key is empty, every query is skipped and the
            ' method returns True.
            If Not String.IsNullOrEmpty(requiredIndentifierKey) And Not String.IsNullOrEmpty(LinkedKey) Then

                Dim Required As String = String.Empty

                ' The key is embedded in the query text with its single quotes doubled, and the
                ' query runs on the system connection.
                Dim ds_Required As DataTable = SqlHelper.ExecuteDatatable(StringLookup.dc(-53323998) & StringLookup.dc(-53323954) _
                                                                             & requiredIndentifierKey.Replace("'", "''") & StringLookup.dc(-53325535) _
                                                                             & StringLookup.dc(-53323921), CONFIG.SystemConnectionString)
                If Not ds_Required Is Nothing Then
                    If ds_Required.Rows.Count > 0 Then
                        ' Only the first returned row is read, and only its one column decides the
                        ' rules below.
                        Required = ds_Required.Rows(0).Item(StringLookup.dc(-53323898)).ToString().Trim()
                        ' For any of these three stored values, a second key other than the fixed
                        ' value is rejected; the row is left unchanged.
                        If (Required = StringLookup.dc(-53323881) Or Required = StringLookup.dc(-53323873) Or Required = StringLookup.dc(-53323865)) And LinkedKey <> StringLookup.dc(-53323857) Then
                            MessageBox.Show(StringLookup.dc(-53323852), String.Empty, MessageBoxButtons.OK, MessageBoxIcon.Information)
                            Return False
                        End If
                        ' For the other three stored values the opposite holds: a key equal to the
                        ' fixed value is rejected, and a cell of the row is cleared first.
                        If (Required = StringLookup.dc(-53324273) Or Required = StringLookup.dc(-53324265) Or Required = StringLookup.dc(-53324257)) And LinkedKey = StringLookup.dc(-53323857) Then
                            CallByName(CallByName(CallByName(view, StringLookup.dc(-53325631), CallType.Get), StringLookup.dc(-53325593), CallType.Get), StringLookup.dc(-53290230), CallType.Method, StringLookup.dc(-53324249), String.Empty)
                            MessageBox.Show(StringLookup.dc(-53324239), String.Empty, MessageBoxButtons.OK, MessageBoxIcon.Information)
                            Return False
                        End If
                    End If
                End If
                ' Runs even when the first query returned no row or no rule matched; only its
                ' first row is used.
                Dim ds_detalle As DataTable = SqlHelper.ExecuteDatatable(StringLookup.dc(-53324151) & StringLookup.dc(-53323954) & requiredIndentifierKey.Replace("'", "''") & StringLookup.dc(-53325535) _
                & StringLookup.dc(-53323921), CONFIG.SystemConnectionString)
                If Not ds_detalle Is Nothing AndAlso ds_detalle.Rows.Count > 0 Then
                    ' CInt throws on an empty or non-numeric value, which ends in the catch and
                    ' returns False.
                    Dim cantidadDetailRecords As Integer = CInt(ds_detalle.Rows(0).Item(StringLookup.dc(-53286412)).ToString().Trim())
                    ' The integer is concatenated into the query text as is, with no quoting.
                    Dim ds_HeaderCtaConta As DataTable = SqlHelper.ExecuteDatatable(StringLookup.dc(-53324107) & StringLookup.dc(-53324067) & cantidadDetailRecords & StringLookup.dc(-53324046) _
                                                                & StringLookup.dc(-53323921), CONFIG.SystemConnectionString)
                    If Not ds_HeaderCtaConta Is Nothing Then
                        ' No rows for that integer means there is nothing to match against, so the
                        ' key passes.
                        If ds_HeaderCtaConta.Rows.Count = 0 Then
                            Return True
                        Else

                            ' DataTable.Select builds its filter by appending the key to a fixed
                            ' fragment; a key that does not form a valid expression throws and is
                            ' caught.
                            Dim CtaDetalles() As System.Data.DataRow = ds_HeaderCtaConta.Select(StringLookup.dc(-53324038) & LinkedKey)

                            ' Zero matching rows rejects the key.
                            If CtaDetalles IsNot Nothing AndAlso CtaDetalles.Length <= 0 Then

                                MessageBox.Show(StringLookup.dc(-53324523), String.Empty, MessageBoxButtons.OK, MessageBoxIcon.Information)
                                ' Clears a property on an object taken from ref before rejecting,
                                ' so the caller's field is emptied.
                                CallByName(CallByName(ref, StringLookup.dc(-53287428), CallType.Get), StringLookup.dc(-53283731), CallType.Let, String.Empty)
                                Return False

                            End If
                        End If
                    End If
                End If
            End If
            ' Reached when a query returns Nothing, the second query has no row, or every rule
            ' passes.
            functionReturnValue = True
        Catch ex As Exception

            ' The message is shown and control falls through to return False.
            MessageBox.Show(StringLookup.dc(-53324452) & ex.Message)

        End Try
        Return functionReturnValue
    End Function


    ''' <summary>
    ''' Same header-then-detail match as ValidateDocumentNumber, but the two table names come from a
    ''' book record linked through the accounting settings of the current book, and the
    ''' required-value rules are not applied.
    ''' </summary>
    Private Shared Function ValidateBookAccount(ByVal view As Object, ByVal ref As Object) As Boolean
        Try
            Dim CtaCntbl As CLS_AccountingSystemInfo

            ' A book id of 0 means there are no settings to check, so the method passes; a
            ' non-numeric value throws and is caught.
            Dim BookId As Integer = CInt(CallByName(view, StringLookup.dc(-53324409), CallType.Get))
            If BookId = 0 Then
                Return True
            End If
            Dim oBCtaCntbl As New CLS_AccountingSystemBAL()

            CtaCntbl = oBCtaCntbl.GetEntityObjects(BookId)
            ' Missing settings or a settings record with id 0 also pass.
            If CtaCntbl Is Nothing OrElse CtaCntbl.Id = 0 Then
                Return True
            End If


            ' A linked book value of zero or below turns the check off.
            If CtaCntbl.BookRelacionCuentaDepto <= 0 Then
                Return True
            End If


            Dim requiredIndentifierKey As String = String.Empty
            If CallByName(CallByName(view, StringLookup.dc(-53325631), CallType.Get), StringLookup.dc(-53325593), CallType.Get) IsNot Nothing Then
                requiredIndentifierKey = CallByName(CallByName(CallByName(view, StringLookup.dc(-53325631), CallType.Get), StringLookup.dc(-53325593), CallType.Get), StringLookup.dc(-53282042), CallType.Get, StringLookup.dc(-53325569)).ToString().Trim()
            End If

            Dim LinkedKey As String = String.Empty
            If CallByName(CallByName(view, StringLookup.dc(-53325631), CallType.Get), StringLookup.dc(-53325593), CallType.Get) IsNot Nothing Then
                LinkedKey = CallByName(CallByName(CallByName(view, StringLookup.dc(-53325631), CallType.Get), StringLookup.dc(-53325593), CallType.Get), StringLookup.dc(-53282042), CallType.Get, StringLookup.dc(-53324024)).ToString().Trim()
            End If

            ' Either key empty skips the lookup and passes.
            If Not String.IsNullOrEmpty(requiredIndentifierKey) And Not String.IsNullOrEmpty(LinkedKey) Then

                Dim CatalogReq As CLS_BookInfo
                Dim RequeridCat As New CLS_Book()

                CatalogReq = RequeridCat.GetBook(CtaCntbl.BookRelacionCuentaDepto)
                ' A missing book or an empty header table name throws, which the catch reports,
                ' and the method then returns False.
                If CatalogReq Is Nothing OrElse String.IsNullOrEmpty(CatalogReq.HeaderTableName) Then
                    Throw New Exception(StringLookup.dc(-53324388))
                End If

                ' The table names are placed in the query text unchanged; only the key has its
                ' quotes doubled.
                Dim ds_Required As DataTable = SqlHelper.ExecuteDatatable(StringLookup.dc(-53324329) & CatalogReq.HeaderTableName & StringLookup.dc(-53323954) & requiredIndentifierKey.Replace("'", "''") _
                                                                                 & StringLookup.dc(-53325535) & StringLookup.dc(-53323921), CONFIG.SystemConnectionString)


                If Not ds_Required Is Nothing Then
                    If ds_Required.Rows.Count > 0 Then

                        ' The integer from the first header row selects which detail rows are
                        ' fetched.
                        Dim cantidadDetailRecords As Integer = CInt(ds_Required.Rows(0).Item(StringLookup.dc(-53286412)).ToString().Trim())

                        Dim ds_detalle As DataTable = SqlHelper.ExecuteDatatable(StringLookup.dc(-53324329) & CatalogReq.DetailTableName _
                                                            & StringLookup.dc(-53324067) & cantidadDetailRecords & StringLookup.dc(-53324046) & StringLookup.dc(-53323921), CONFIG.SystemConnectionString)

                        If Not ds_detalle Is Nothing Then
                            ' No detail rows means the key is accepted.
                            If ds_detalle.Rows.Count = 0 Then
                                Return True
                            Else

                                ' Same filter, message and clearing of the ref field as in
                                ' ValidateDocumentNumber.
                                Dim CtaDetalles() As System.Data.DataRow = ds_detalle.Select(StringLookup.dc(-53324038) & LinkedKey)

                                If CtaDetalles IsNot Nothing AndAlso CtaDetalles.Length <= 0 Then

                                    MessageBox.Show(StringLookup.dc(-53324523), String.Empty, MessageBoxButtons.OK, MessageBoxIcon.Information)
                                    CallByName(CallByName(ref, StringLookup.dc(-53287428), CallType.Get), StringLookup.dc(-53283731), CallType.Let, String.Empty)
                                    Return False

                                End If
                            End If
                        End If
                    End If
                End If
            End If
            ' Also reached when the header query returns Nothing or no header row, so those cases
            ' pass.
            Return True

        Catch ex As Exception

            ' No Return follows in the catch, so the function ends with its default value, False.
            MessageBox.Show(String.Format(StringLookup.dc(-53324320), ex.Message))

        End Try
    End Function


    ''' <summary>
    ''' When all three values from one row are present, looks up a stored record and requires its
    ''' code to equal the text held in a nested property of view. A mismatch shows the stored code
    ''' and returns False; missing values or no stored record pass.
    ''' </summary>
    Private Shared Function ValidateAccountCode(ByVal view As Object, ByVal ref As Object) As Boolean
        Dim functionReturnValue As Boolean = False
        Try
            Dim sqlQuery As String
            Dim dt_Cuenta As DataTable

            Dim Status As String = String.Empty
            ' Each value is read only when the row object exists; otherwise it stays empty, and
            ' the query below is skipped.
            If CallByName(view, StringLookup.dc(-53283274), CallType.Get) IsNot Nothing Then
                Status = CallByName(CallByName(view, StringLookup.dc(-53283274), CallType.Get), StringLookup.dc(-53282042), CallType.Get, StringLookup.dc(-53325569)).ToString().Trim()
            End If

            Dim Department As String = String.Empty
            If CallByName(view, StringLookup.dc(-53283274), CallType.Get) IsNot Nothing Then
                Department = CallByName(CallByName(view, StringLookup.dc(-53283274), CallType.Get), StringLookup.dc(-53282042), CallType.Get, StringLookup.dc(-53324024)).ToString().Trim()
            End If

            Dim Collector As String = String.Empty
            If CallByName(view, StringLookup.dc(-53283274), CallType.Get) IsNot Nothing Then
                Collector = CallByName(CallByName(view, StringLookup.dc(-53283274), CallType.Get), StringLookup.dc(-53282042), CallType.Get, StringLookup.dc(-53324303)).ToString().Trim()
            End If

            Dim ExpectedCode As String = String.Empty
            ' An empty expected code is still compared below, so any stored code that is not empty
            ' rejects the record.
            If CallByName(CallByName(CallByName(view, StringLookup.dc(-53281069), CallType.Get), StringLookup.dc(-53281053), CallType.Get), StringLookup.dc(-53282243), CallType.Get) <> String.Empty Then
                ExpectedCode = CStr(CallByName(CallByName(CallByName(view, StringLookup.dc(-53281069), CallType.Get), StringLookup.dc(-53281053), CallType.Get), StringLookup.dc(-53282243), CallType.Get))
            End If

            ' And evaluates all three tests; any empty value skips the query and returns True.
            If Not String.IsNullOrEmpty(Status) And Not String.IsNullOrEmpty(Department) And Not String.IsNullOrEmpty(Collector) Then

                sqlQuery = StringLookup.dc(-53324785)
                ' All three values have their single quotes doubled before concatenation.
                sqlQuery = sqlQuery & StringLookup.dc(-53324756) & Status.Replace("'", "''") & StringLookup.dc(-53324722) & Department.Replace("'", "''") & StringLookup.dc(-53324702) & Collector.Replace("'", "''") & StringLookup.dc(-53324046)
                sqlQuery &= StringLookup.dc(-53324675)

                dt_Cuenta = SqlHelper.ExecuteDatatable(sqlQuery, CONFIG.SystemConnectionString)
                If Not dt_Cuenta Is Nothing Then
                    ' No stored record means there is no code to enforce.
                    If dt_Cuenta.Rows.Count = 0 Then
                        Return True
                    End If

                    ' Only the first row is compared. Example: an expected code of "A1" against a
                    ' stored "A2" rejects, and the message shows "A2".
                    Dim FoundCode As String = dt_Cuenta.Rows(0).Item(StringLookup.dc(-53324652)).ToString().Trim()
                    If ExpectedCode <> FoundCode Then
                        MessageBox.Show(StringLookup.dc(-53324634) & FoundCode & StringLookup.dc(-53324046), String.Empty, MessageBoxButtons.OK, MessageBoxIcon.Information)
                        Return False
                    End If
                End If
            End If

            ' Reached when a value is missing, the query returns Nothing, or the codes match.
            functionReturnValue = True
        Catch ex As Exception

            ' The message is shown and functionReturnValue stays False.
            MessageBox.Show(String.Format(StringLookup.dc(-53324560), ex.Message))

        End Try
        ' Returns True only when the Try block finished without an earlier return.
        Return functionReturnValue

    End Function
End Class

Imports LORVAVEX.PROCNASA.GLOBAL.CONFIG
Imports LORVAVEX.PROCNASA.DataAccess.SqlHelper

Partial Public Class xBook

    Private Shared Function ConfigureControlAccess(ByVal Book As Object, ByVal sender As Object) As Boolean
        Dim datosCorrectos As Boolean
        Try
            Dim tipoDoc As String
            Dim dtDoc As DataTable
            Dim folio As String = String.Empty
            ' Every CallByName chain looks up Book's member dc(-53325631) and then that object's
            ' member dc(-53325593) by name again at each call, with nothing held in a local. If
            ' the inner object is Nothing, folio stays empty and the function does nothing more.
            If CallByName(CallByName(Book, StringLookup.dc(-53325631), CallType.Get), StringLookup.dc(-53325593), CallType.Get) IsNot Nothing Then
                ' The folio comes from the getter dc(-53282042), which takes one argument, the key
                ' dc(-53325569). If the getter yields Nothing, ToString throws and control goes to
                ' the Catch.
                folio = CallByName(CallByName(CallByName(Book, StringLookup.dc(-53325631), CallType.Get), StringLookup.dc(-53325593), CallType.Get), StringLookup.dc(-53282042), CallType.Get, StringLookup.dc(-53325569)).ToString().Trim()
            End If
            If Not String.IsNullOrEmpty(folio) Then

                ' The query text is joined from five pieces with the folio in the middle. Single
                ' quotes in the folio are doubled so they stay inside a SQL string literal, so
                ' O'Neil becomes O''Neil. OpenInvoicePayments builds the same query.
                dtDoc = ExecuteDatatable(StringLookup.dc(-53323998) & StringLookup.dc(-53323954) & folio.Replace("'", "''") & StringLookup.dc(-53325535) & StringLookup.dc(-53323921), SystemConnectionString)

                If dtDoc IsNot Nothing Then

                    If dtDoc.Rows.Count > 0 Then
                        ' tipoSistema starts as the very value it is compared with at the branch
                        ' below. So if the settings query returns no table or no rows, the control
                        ' block runs as if the setting matched.
                        Dim tipoSistema As String = StringLookup.dc(-53288017)
                        Dim CtrlSys As DataTable = ExecuteDatatable(StringLookup.dc(-53218311), SystemConnectionString)
                        If CtrlSys IsNot Nothing Then
                            If CtrlSys.Rows.Count > 0 Then
                                ' Only the first row of the settings table is read.
                                tipoSistema = CtrlSys.Rows(0).Item(StringLookup.dc(-53218761)).ToString().Trim()
                            End If
                        End If

                        If tipoSistema = StringLookup.dc(-53288017) Then
                            ' Only the first document row is used.
                            tipoDoc = dtDoc.Rows(0).Item(StringLookup.dc(-53218732)).ToString().Trim()
                            If tipoDoc.Trim = String.Empty Then
                                ' A blank document type falls back to the first case value, so it
                                ' takes the first branch. A type that matches none of the three
                                ' cases changes nothing.
                                tipoDoc = StringLookup.dc(-53282342)
                            End If
                            ' Each case makes six calls: method dc(-53218698), then method
                            ' dc(-53282419), each with the keys dc(-53342515), dc(-53342503) and
                            ' dc(-53218659) and a Boolean. The cases differ only in those
                            ' Booleans. Here the first method gets False for all three keys and
                            ' the second gets True.
                            Select Case tipoDoc
                                Case StringLookup.dc(-53282342)
                                    CallByName(CallByName(CallByName(Book, StringLookup.dc(-53325631), CallType.Get), StringLookup.dc(-53325593), CallType.Get), StringLookup.dc(-53218698), CallType.Method, StringLookup.dc(-53342515), False)
                                    CallByName(CallByName(CallByName(Book, StringLookup.dc(-53325631), CallType.Get), StringLookup.dc(-53325593), CallType.Get), StringLookup.dc(-53218698), CallType.Method, StringLookup.dc(-53342503), False)
                                    CallByName(CallByName(CallByName(Book, StringLookup.dc(-53325631), CallType.Get), StringLookup.dc(-53325593), CallType.Get), StringLookup.dc(-53218698), CallType.Method, StringLookup.dc(-53218659), False)
                                    CallByName(CallByName(CallByName(Book, StringLookup.dc(-53325631), CallType.Get), StringLookup.dc(-53325593), CallType.Get), StringLookup.dc(-53282419), CallType.Method, StringLookup.dc(-53342515), True)
                                    CallByName(CallByName(CallByName(Book, StringLookup.dc(-53325631), CallType.Get), StringLookup.dc(-53325593), CallType.Get), StringLookup.dc(-53282419), CallType.Method, StringLookup.dc(-53342503), True)
                                    CallByName(CallByName(CallByName(Book, StringLookup.dc(-53325631), CallType.Get), StringLookup.dc(-53325593), CallType.Get), StringLookup.dc(-53282419), CallType.Method, StringLookup.dc(-53218659), True)
                                ' In this case the first two keys get False and True, while the
                                ' third key gets True and False, the reverse.
                                Case StringLookup.dc(-53218706)
                                    CallByName(CallByName(CallByName(Book, StringLookup.dc(-53325631), CallType.Get), StringLookup.dc(-53325593), CallType.Get), StringLookup.dc(-53218698), CallType.Method, StringLookup.dc(-53342515), False)
                                    CallByName(CallByName(CallByName(Book, StringLookup.dc(-53325631), CallType.Get), StringLookup.dc(-53325593), CallType.Get), StringLookup.dc(-53218698), CallType.Method, StringLookup.dc(-53342503), False)
                                    CallByName(CallByName(CallByName(Book, StringLookup.dc(-53325631), CallType.Get), StringLookup.dc(-53325593), CallType.Get), StringLookup.dc(-53218698), CallType.Method, StringLookup.dc(-53218659), True)
                                    CallByName(CallByName(CallByName(Book, StringLookup.dc(-53325631), CallType.Get), StringLookup.dc(-53325593), CallType.Get), StringLookup.dc(-53282419), CallType.Method, StringLookup.dc(-53342515), True)
                                    CallByName(CallByName(CallByName(Book, StringLookup.dc(-53325631), CallType.Get), StringLookup.dc(-53325593), CallType.Get), StringLookup.dc(-53282419), CallType.Method, StringLookup.dc(-53342503), True)
                                    CallByName(CallByName(CallByName(Book, StringLookup.dc(-53325631), CallType.Get), StringLookup.dc(-53325593), CallType.Get), StringLookup.dc(-53282419), CallType.Method, StringLookup.dc(-53218659), False)
                                ' This case mirrors the previous one: the first two keys get True
                                ' and False, and the third key gets False and True.
                                Case StringLookup.dc(-53285265)
                                    CallByName(CallByName(CallByName(Book, StringLookup.dc(-53325631), CallType.Get), StringLookup.dc(-53325593), CallType.Get), StringLookup.dc(-53218698), CallType.Method, StringLookup.dc(-53342515), True)
                                    CallByName(CallByName(CallByName(Book, StringLookup.dc(-53325631), CallType.Get), StringLookup.dc(-53325593), CallType.Get), StringLookup.dc(-53218698), CallType.Method, StringLookup.dc(-53342503), True)
                                    CallByName(CallByName(CallByName(Book, StringLookup.dc(-53325631), CallType.Get), StringLookup.dc(-53325593), CallType.Get), StringLookup.dc(-53218698), CallType.Method, StringLookup.dc(-53218659), False)
                                    CallByName(CallByName(CallByName(Book, StringLookup.dc(-53325631), CallType.Get), StringLookup.dc(-53325593), CallType.Get), StringLookup.dc(-53282419), CallType.Method, StringLookup.dc(-53342515), False)
                                    CallByName(CallByName(CallByName(Book, StringLookup.dc(-53325631), CallType.Get), StringLookup.dc(-53325593), CallType.Get), StringLookup.dc(-53282419), CallType.Method, StringLookup.dc(-53342503), False)
                                    CallByName(CallByName(CallByName(Book, StringLookup.dc(-53325631), CallType.Get), StringLookup.dc(-53325593), CallType.Get), StringLookup.dc(-53282419), CallType.Method, StringLookup.dc(-53218659), True)
                            End Select
                        End If

                        ' The payments type is read from the same first row whether or not the
                        ' system-type branch ran, so this step does not depend on it.
                        Dim tipoDocPagos As String = dtDoc.Rows(0).Item(StringLookup.dc(-53323898)).ToString().Trim()
                        ' Or evaluates all three comparisons. A match on any one of the three
                        ' values triggers the single call below.
                        If tipoDocPagos = StringLookup.dc(-53323881) Or tipoDocPagos = StringLookup.dc(-53323873) Or tipoDocPagos = StringLookup.dc(-53323865) Then
                            ' Method dc(-53290230) is called on the same nested object with two
                            ' fixed string arguments.
                            CallByName(CallByName(CallByName(Book, StringLookup.dc(-53325631), CallType.Get), StringLookup.dc(-53325593), CallType.Get), StringLookup.dc(-53290230), CallType.Method, StringLookup.dc(-53324249), StringLookup.dc(-53323857))
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            ' Failed late-bound calls, failed queries and missing columns all end here with one
            ' formatted message.
            MessageBox.Show(String.Format(StringLookup.dc(-53218644), ex.Message))
        End Try
        ' datosCorrectos is never assigned in this function, so the result is the Boolean default
        ' False on every path.
        Return datosCorrectos
    End Function
    Private Shared Sub RunControlAction(ByVal Book As Object, ByVal sender As Object)
        Try
            ' The parameterless method dc(-53218612) is called only when the nested object exists.
            ' When it is Nothing, the Sub returns quietly.
            If CallByName(CallByName(Book, StringLookup.dc(-53325631), CallType.Get), StringLookup.dc(-53325593), CallType.Get) IsNot Nothing Then
                CallByName(CallByName(CallByName(Book, StringLookup.dc(-53325631), CallType.Get), StringLookup.dc(-53325593), CallType.Get), StringLookup.dc(-53218612), CallType.Method)
            End If
        Catch ex As Exception
            ' A failing call only shows the formatted message, since a Sub has no result to
            ' report.
            MessageBox.Show(String.Format(StringLookup.dc(-53218591), ex.Message))
        End Try

    End Sub
    ''' <summary>
    ''' The function has no Return statement, so it yields False on every path, whether or not the
    ''' value was copied.
    ''' </summary>
    Private Shared Function FetchReferenceValue(ByVal Book As Object, ByVal sender As Object) As Boolean
        Dim fa_claves_presupuestales As String
        Try
            fa_claves_presupuestales = String.Empty
            If CallByName(CallByName(Book, StringLookup.dc(-53325631), CallType.Get), StringLookup.dc(-53325593), CallType.Get) IsNot Nothing Then
                ' The value is read from Book's member dc(-53219057) with the key dc(-53219033).
                fa_claves_presupuestales = CallByName(CallByName(CallByName(Book, StringLookup.dc(-53325631), CallType.Get), StringLookup.dc(-53219057), CallType.Get), StringLookup.dc(-53282042), CallType.Get, StringLookup.dc(-53219033)).ToString().Trim()
            End If
            ' Only a non-empty trimmed value is written back, so a blank source leaves the target
            ' key untouched.
            If Not String.IsNullOrEmpty(fa_claves_presupuestales) Then
                ' The value just read is passed back to the same object's method dc(-53290230)
                ' under the key dc(-53219022).
                CallByName(CallByName(CallByName(Book, StringLookup.dc(-53325631), CallType.Get), StringLookup.dc(-53219057), CallType.Get), StringLookup.dc(-53290230), CallType.Method, StringLookup.dc(-53219022), fa_claves_presupuestales)
            End If
        Catch ex As Exception
            MessageBox.Show(String.Format(StringLookup.dc(-53219007), ex.Message))

        End Try
    End Function

    Private Shared Function OpenInvoicePayments(ByVal Book As Object, ByVal sender As Object) As Boolean
        Try

            Dim folio As String = ""
            Dim cliente As String = ""
            ' This default client type is also restored further down when a lookup returns a blank
            ' value.
            Dim tipoCliente As String = StringLookup.dc(-53281877)
            Dim dtDoc As DataTable
            Dim tipoDocPagos As String
            ' The current time is taken once at the start and handed to the payments form.
            Dim fecha_actual As Date = Now

            If CallByName(CallByName(Book, StringLookup.dc(-53325631), CallType.Get), StringLookup.dc(-53325593), CallType.Get) IsNot Nothing Then
                folio = CallByName(CallByName(CallByName(Book, StringLookup.dc(-53325631), CallType.Get), StringLookup.dc(-53325593), CallType.Get), StringLookup.dc(-53282042), CallType.Get, StringLookup.dc(-53325569)).ToString().Trim()
                ' The client is read through the same getter as the folio, with the key
                ' dc(-53342515).
                cliente = CallByName(CallByName(CallByName(Book, StringLookup.dc(-53325631), CallType.Get), StringLookup.dc(-53325593), CallType.Get), StringLookup.dc(-53282042), CallType.Get, StringLookup.dc(-53342515)).ToString().Trim()
            End If
            ' And evaluates both checks; both folio and client must be non-empty before any query
            ' runs.
            If Not String.IsNullOrEmpty(folio) And Not String.IsNullOrEmpty(cliente) Then

                dtDoc = ExecuteDatatable(StringLookup.dc(-53323998) & StringLookup.dc(-53323954) & folio.Replace("'", "''") & StringLookup.dc(-53325535) & StringLookup.dc(-53323921), SystemConnectionString)
                If dtDoc IsNot Nothing Then
                    If dtDoc.Rows.Count > 0 Then
                        Dim tipoDocActual As String = dtDoc.Rows(0).Item(StringLookup.dc(-53218732)).ToString().Trim()
                        tipoDocPagos = dtDoc.Rows(0).Item(StringLookup.dc(-53323898)).ToString().Trim()

                        ' Only this document type opens the form. Any other type, or an empty
                        ' result, falls through to the final Return True without opening anything.
                        If tipoDocActual = StringLookup.dc(-53285265) Then
                            Dim dtCliente As DataTable = Nothing
                            ' The two payment types use different query prefixes and middle
                            ' pieces. Both escape folio and client the same way and read the
                            ' column dc(-53218857). A payment type that matches neither keeps the
                            ' default client type.
                            If tipoDocPagos = StringLookup.dc(-53323881) Then
                                dtCliente = ExecuteDatatable(StringLookup.dc(-53218974) & folio.Replace("'", "''") & StringLookup.dc(-53218916) & cliente.Replace("'", "''") & StringLookup.dc(-53218907), SystemConnectionString)
                                If dtCliente IsNot Nothing Then
                                    If dtCliente.Rows.Count > 0 Then
                                        tipoCliente = dtCliente.Rows(0).Item(StringLookup.dc(-53218857)).ToString().Trim()
                                    End If
                                End If
                            End If
                            If tipoDocPagos = StringLookup.dc(-53323873) Then
                                dtCliente = ExecuteDatatable(StringLookup.dc(-53218853) & folio.Replace("'", "''") & StringLookup.dc(-53219318) & cliente.Replace("'", "''") & StringLookup.dc(-53218907), SystemConnectionString)
                                If dtCliente IsNot Nothing Then
                                    If dtCliente.Rows.Count > 0 Then
                                        tipoCliente = dtCliente.Rows(0).Item(StringLookup.dc(-53218857)).ToString().Trim()
                                    End If
                                End If
                            End If
                            ' A blank value from the row resets to the default. For example, "  "
                            ' trims to empty and becomes dc(-53281877).
                            If tipoCliente.Trim = String.Empty Then
                                tipoCliente = StringLookup.dc(-53281877)
                            End If
                            ' The form gets the folio, client, resolved client type, the time
                            ' captured at the start, and True.
                            LORVAVEX.PROCNASA.Funciones.frmPagosAfacturas(folio, cliente, tipoCliente, fecha_actual, True)
                            Return True
                        End If
                    End If

                End If


            End If
            ' True is returned both when the form opens and when nothing matches. Only an
            ' exception gives False, because the Catch has no Return.
            Return True

        Catch ex As Exception
            MessageBox.Show(StringLookup.dc(-53219310) & ex.Message)

        End Try

    End Function

    ''' <summary>
    ''' The current row of the grid passed as sender is read. When it holds a product key, the date
    ''' cell drives a cost query, one of three cost columns is picked by folio, and the folio and
    ''' cost are written back into two cells of that row. The function has no Return, so it yields
    ''' False.
    ''' </summary>
    Private Shared Function UpdateGridRowValues(ByVal Book As Object, ByVal sender As Object) As Boolean
        Try

            Dim folio As String
            Dim fecha_actual As String
            Dim tbl_ma_doc_mat As System.Windows.Forms.DataGridView = Nothing
            Dim tbl_mh_doc_mat As System.Data.DataTable
            Dim cla_prod As String
            folio = String.Empty
            cla_prod = String.Empty
            fecha_actual = String.Empty
            Dim costo_mh_nvl As Double
            costo_mh_nvl = 0

            ' The guard checks Book's member dc(-53283274), and the folio is read from it with the
            ' key dc(-53219232).
            If CallByName(Book, StringLookup.dc(-53283274), CallType.Get) IsNot Nothing Then
                Try
                    ' If sender is not a DataGridView, the cast fails and a message shows. The
                    ' grid stays Nothing, so the next CurrentRow access throws into the outer
                    ' Catch, which shows the same message format.
                    tbl_ma_doc_mat = CType(sender, Windows.Forms.DataGridView)
                Catch ex As Exception
                    MessageBox.Show(String.Format(StringLookup.dc(-53219261), ex.Message))
                End Try
                folio = CallByName(CallByName(Book, StringLookup.dc(-53283274), CallType.Get), StringLookup.dc(-53282042), CallType.Get, StringLookup.dc(-53219232)).ToString().Trim()
                ' Convert.ToString turns a Nothing cell value into an empty string. A missing
                ' product key leaves cla_prod empty and skips everything below.
                If Convert.ToString(tbl_ma_doc_mat.CurrentRow.Cells(StringLookup.dc(-53219201)).Value).Trim() <> String.Empty Then
                    cla_prod = tbl_ma_doc_mat.CurrentRow.Cells(StringLookup.dc(-53219201)).Value.ToString().Trim()
                End If
            End If
            If Not String.IsNullOrEmpty(cla_prod) Then
                If String.IsNullOrEmpty(folio) Then
                    ' An empty folio defaults to the first case value, so the first cost column is
                    ' used.
                    folio = StringLookup.dc(-53282012)
                End If
                ' The date cell is read without a Nothing check. An empty cell throws into the
                ' Catch and nothing is written.
                fecha_actual = tbl_ma_doc_mat.CurrentRow.Cells(StringLookup.dc(-53219191)).Value.ToString().Trim()
                ' The date cell's text is appended to the end of the query text, and only the
                ' first returned row is read.
                tbl_mh_doc_mat = ExecuteDatatable(StringLookup.dc(-53219162) & fecha_actual, SystemConnectionString)
                If tbl_mh_doc_mat IsNot Nothing Then
                    If tbl_mh_doc_mat.Rows.Count > 0 Then
                        ' A folio that matches none of the three cases leaves the cost at 0, and
                        ' that 0 is still written into the row.
                        Select Case folio
                            Case StringLookup.dc(-53282012)
                                ' CDbl parses with the current culture. A blank or non-numeric
                                ' cost cell throws into the Catch before any cell is written.
                                costo_mh_nvl = CDbl(tbl_mh_doc_mat.Rows(0).Item(StringLookup.dc(-53335681)).ToString().Trim())
                            Case StringLookup.dc(-53218706)
                                costo_mh_nvl = CDbl(tbl_mh_doc_mat.Rows(0).Item(StringLookup.dc(-53219128)).ToString().Trim())
                            Case StringLookup.dc(-53285265)
                                costo_mh_nvl = CDbl(tbl_mh_doc_mat.Rows(0).Item(StringLookup.dc(-53219099)).ToString().Trim())
                        End Select

                        ' The folio is written back even when it was defaulted above, so a blank
                        ' source folio shows the default value in the row.
                        tbl_ma_doc_mat.CurrentRow.Cells(StringLookup.dc(-53219074)).Value = folio
                        tbl_ma_doc_mat.CurrentRow.Cells(StringLookup.dc(-53282448)).Value = costo_mh_nvl
                    End If
                End If
            End If


        Catch ex As Exception
            ' This message uses the same format as the cast failure, so the two paths show the
            ' same format.
            MessageBox.Show(String.Format(StringLookup.dc(-53219261), ex.Message))
        End Try
    End Function

End Class

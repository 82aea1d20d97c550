' Validates edits to rows of a book grid and fills derived cells of the current row from database
' lookups. The three shared functions take the calling form as a late-bound Object (Sender) and
' the grid as sRef, and they share the same start. Each casts sRef to a DataGridView, returning
' True if that fails. Each then builds a CLS_Book_Document for book COLUNA_BOOK_CODIGO with
' document number 1 and compares header values with fields of row 0 of its dtEnc table.
' LoadRowData fills the count, variation, call-mode and pass-fee cells for the chosen extra item,
' rejects the same extra item on another row, and calls CalculateDocumentTotals for two item
' kinds; ValidateAmount and ValidateRange check the charge value and the entered variation. Errors
' are shown in message boxes and give False.
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataAccessLayer

Partial Public Class xBook

#Region "Handlers (Subs) - Validations"

    ''' <summary>
    ''' Returns True to accept the edit and False to reject it. The header's item code is looked up
    ''' in CONSULTA_ITENS, and the code found is compared, ignoring case, with three fields of
    ''' cdoc.dtEnc row 0. Each match runs its own scalar queries and writes the results into the
    ''' current row. Database or conversion errors inside the main Try are shown in a message box
    ''' and give False.
    ''' </summary>
    Private Shared Function LoadRowData(ByVal Sender As Object, ByVal sRef As Object) As Boolean

        Dim bReturn As Boolean = False

        Dim strSQL As String
        Dim dt_Codigo_SBID As DataTable
        Dim dgw_Book As System.Windows.Forms.DataGridView
        Dim strItemId As String
        Dim StrCodSBId As String
        Dim selBook_Dataset As CLS_BookDataset
        Dim cdoc As CLS_Book_Document

        Dim strAcessoriaExcecaoSQL As String = String.Empty
        ' Starts at 0 and is not reset between branches, so the pass-fee branch writes whatever
        ' the service-record branch left here, or 0, when none of its own lookups assigns a value.
        Dim dblValor_Extra As Double = 0
        Dim dblModoChamada As Double = 0

        strSQL = String.Empty
        StrCodSBId = String.Empty

        ' A sRef that cannot be cast to a DataGridView leaves no grid row to check, so the edit is
        ' accepted with True.
        Try : dgw_Book = CType(sRef, System.Windows.Forms.DataGridView) : Catch : Return True : End Try

        ' Row 0 of cdoc.dtEnc supplies the reference codes the selected item is matched against
        ' below; an empty dtEnc makes those Rows(0) reads throw into the outer catch.
        cdoc = New CLS_Book_Document(New CLS_Book().GetBook(COLUNA_BOOK_CODIGO))
        cdoc.SetNumDocto(1)

        ' Sender is late bound: grdHeader and the other members read from it are resolved at run
        ' time on whatever object the caller passes.
        Dim strCodigoItem As String = Sender.grdHeader.GetValue(COLUNA_CODIGO_ITEM).ToString().Trim()

        ' An empty header item or the CODIGO_ITEM_NULO marker is only reported; bReturn becomes
        ' True, so the edit is not rejected.
        If strCodigoItem = String.Empty Or strCodigoItem = CODIGO_ITEM_NULO Then
            MessageBox.Show(MSG_ITEM_NAO_INFORMADO, String.Empty, MessageBoxButtons.OK, MessageBoxIcon.Information)
            bReturn = True
        Else
            Try
                ' Only a row whose extra-item cell holds non-blank text is processed; a blank cell
                ' falls through to the end and returns False without any message.
                If Not String.IsNullOrEmpty(CStr(dgw_Book.CurrentRow.Cells(GRIDBOOK_COLUNA_ITEM_EXTRA_CODIGO).Value)) AndAlso dgw_Book.CurrentRow.Cells(GRIDBOOK_COLUNA_ITEM_EXTRA_CODIGO).Value.ToString().Trim() <> String.Empty Then

                    'Localizo o Item Extraordinario
                    strItemId = CStr(dgw_Book.CurrentRow.Cells(GRIDBOOK_COLUNA_ITEM_EXTRA_CODIGO).Value)
                    ' Single quotes are doubled before the code goes into SQL text, so a'b becomes
                    ' a''b; the unescaped strItemId is kept for the grid comparisons further down.
                    Dim strItemIdSql As String = strItemId.Replace("'", "''")

                    Dim dblValorItem As Double
                    ' A missing or non-numeric value is swallowed and leaves dblValorItem at 0.
                    Try : dblValorItem = CDbl(dgw_Book.CurrentRow.Cells(GRIDBOOK_COLUNA_VALOR).Value) : Catch : End Try

                    If Sender.grdHeader IsNot Nothing Then

                        Dim strCodigoAcessoria As String = Sender.grdHeader.GetValue(COLUNA_CODIGO_ITEM).ToString().Trim()
                        Dim blnTemDescricao As Boolean = Sender.grdHeader.GetValue(CONTEXTOLIVRO_ARRAY_CADDESC).ToString().Trim() <> String.Empty

                        ' FILTRO_CAMPO_VALOR is formatted with the column name and the escaped
                        ' header code to select the header item's row from CONSULTA_ITENS.
                        Dim strFiltro As String = String.Format(FILTRO_CAMPO_VALOR, COLUNA_CODIGO_ITEM, strCodigoAcessoria.Replace("'", "''"))
                        selBook_Dataset = New CLS_BookDataset(CONSULTA_ITENS, strFiltro)

                        Dim qtd_item_exc_taxa_pass As Integer
                        Dim strCodigo_Item_Exc As String
                        Dim strCodigoLivro As String

                        Try
                            ' A missing dataset or empty header table is turned into an exception
                            ' so that one catch reports it with the filter text and rejects the
                            ' edit; a Nothing HeaderTable reaches the same catch.
                            If selBook_Dataset Is Nothing OrElse selBook_Dataset.HeaderTable.Rows.Count <= 0 Then
                                Throw New Exception(String.Format(MSG_ITEM_NAO_ENCONTRADO, strCodigoAcessoria))
                            End If
                        Catch ex As Exception
                            MsgBox(String.Format(MSG_ERRO_CONSULTA_ITEM, ex.Message, strFiltro))
                            Return False
                        End Try

                        ' The three comparisons below run independently against row 0 of the
                        ' lookup, so an item code equal to more than one dtEnc field runs every
                        ' matching block in order.
                        If String.Compare(CStr(selBook_Dataset.HeaderTable.Rows(0)(COLUNA_CODIGO_ITEM)), CStr(cdoc.dtEnc.Rows(0)(BOOK_ENCARGOS_VALOR)), True) = 0 Then

                            'Localizo o COdigo sbid
                            strSQL = CLS_AccessDB.SQL_SELECT_DOCUMENTTYPEGRID
                            ' The first row of SQL_SELECT_DOCUMENTTYPEGRID gives the procedure
                            ' name spliced between the SQL_SELECT_FN_PROCNASA parts; with no row
                            ' or a blank name, StrCodSBId keeps its previous value, which is empty
                            ' on first use.
                            dt_Codigo_SBID = LORVAVEX.PROCNASA.DataAccess.SqlHelper.ExecuteDatatable(strSQL, LORVAVEX.PROCNASA.[GLOBAL].CONFIG.SystemConnectionString)
                            If dt_Codigo_SBID IsNot Nothing AndAlso dt_Codigo_SBID.Rows.Count > 0 AndAlso dt_Codigo_SBID.Rows(0)(DOCTOSGRID_CODIGO_PROC_NAME).ToString().Trim() <> String.Empty Then
                                StrCodSBId = dt_Codigo_SBID.Rows(0)(DOCTOSGRID_CODIGO_PROC_NAME).ToString().Trim()
                            End If

                            'Funçao de Procnasa para qdade de Doctos por Grupo
                            strSQL = String.Format(CLS_AccessDB.SQL_SELECT_FN_PROCNASA_01 & StrCodSBId & CLS_AccessDB.SQL_SELECT_FN_PROCNASA_011, strItemIdSql)
                            ' The scalar result is stored as text in the count column; a DBNull
                            ' result cannot pass through CStr and ends in the outer catch.
                            strAcessoriaExcecaoSQL = CStr(LORVAVEX.PROCNASA.DataAccess.SqlHelper.ExecuteScalar(strSQL, LORVAVEX.PROCNASA.[GLOBAL].CONFIG.SystemConnectionString))
                            dgw_Book.CurrentRow.Cells(GRIDBOOK_ITEMEXTRA_COUNTDOCUMENTOS).Value = strAcessoriaExcecaoSQL

                        End If

                        ' Repeats the count query, then fills the variation column from
                        ' SQL_SELECT_FN_PROCNASA_03 and the call-mode column from
                        ' SQL_SELECT_FN_PROCNASA_04, using the same procedure name and escaped
                        ' item code.
                        If String.Compare(CStr(selBook_Dataset.HeaderTable.Rows(0)(COLUNA_CODIGO_ITEM)), CStr(cdoc.dtEnc.Rows(0)(BOOK_ENCARGOS_ROTULO_REGISTRO_SERVICO)), True) = 0 Then

                            'Localizo o COdigo sbid
                            strSQL = CLS_AccessDB.SQL_SELECT_DOCUMENTTYPEGRID
                            dt_Codigo_SBID = LORVAVEX.PROCNASA.DataAccess.SqlHelper.ExecuteDatatable(strSQL, LORVAVEX.PROCNASA.[GLOBAL].CONFIG.SystemConnectionString)
                            If dt_Codigo_SBID IsNot Nothing AndAlso dt_Codigo_SBID.Rows.Count > 0 AndAlso dt_Codigo_SBID.Rows(0)(DOCTOSGRID_CODIGO_PROC_NAME).ToString().Trim() <> String.Empty Then
                                StrCodSBId = dt_Codigo_SBID.Rows(0)(DOCTOSGRID_CODIGO_PROC_NAME).ToString().Trim()
                            End If

                            'Funçao de Procnasa para qdade de Doctos por Grupo
                            strSQL = String.Format(CLS_AccessDB.SQL_SELECT_FN_PROCNASA_01 & StrCodSBId & CLS_AccessDB.SQL_SELECT_FN_PROCNASA_011, strItemIdSql)
                            strAcessoriaExcecaoSQL = CStr(LORVAVEX.PROCNASA.DataAccess.SqlHelper.ExecuteScalar(strSQL, LORVAVEX.PROCNASA.[GLOBAL].CONFIG.SystemConnectionString))
                            dgw_Book.CurrentRow.Cells(GRIDBOOK_ITEMEXTRA_COUNTDOCUMENTOS).Value = strAcessoriaExcecaoSQL

                            strSQL = String.Format(CLS_AccessDB.SQL_SELECT_FN_PROCNASA_03 & StrCodSBId & CLS_AccessDB.SQL_SELECT_FN_PROCNASA_011, strItemIdSql)
                            ' CDbl turns a Nothing result into 0, while a DBNull result throws
                            ' into the outer catch.
                            dblValor_Extra = CDbl(LORVAVEX.PROCNASA.DataAccess.SqlHelper.ExecuteScalar(strSQL, LORVAVEX.PROCNASA.[GLOBAL].CONFIG.SystemConnectionString))
                            dgw_Book.CurrentRow.Cells(GRIDBOOK_COLUNA_VARIACAO).Value = dblValor_Extra

                            strSQL = String.Format(CLS_AccessDB.SQL_SELECT_FN_PROCNASA_04 & StrCodSBId & CLS_AccessDB.SQL_SELECT_FN_PROCNASA_011, strItemIdSql)
                            dblModoChamada = CDbl(LORVAVEX.PROCNASA.DataAccess.SqlHelper.ExecuteScalar(strSQL, LORVAVEX.PROCNASA.[GLOBAL].CONFIG.SystemConnectionString))
                            dgw_Book.CurrentRow.Cells(GRIDBOOK_COLUNA_MODO_CHAMADA_QTDADE_PAGINAS).Value = dblModoChamada

                        End If

                        'verifico se eh encargo com taxa de PASSAGEM
                        If String.Compare(CStr(selBook_Dataset.HeaderTable.Rows(0)(COLUNA_CODIGO_ITEM)), CStr(cdoc.dtEnc.Rows(0)(BOOK_ENCARGOS_ROTULO_TAXA_PASSAGEM)), True) = 0 Then

                            ' The header's CONTEXTOLIVRO_ARRAY_CODAUX value is required here; when
                            ' it is blank the edit is rejected before any query runs.
                            Dim StrAcessoriaTaxaPass As String = Sender.grdHeader.GetValue(CONTEXTOLIVRO_ARRAY_CODAUX).ToString().Trim()

                            If StrAcessoriaTaxaPass = String.Empty Or StrAcessoriaTaxaPass = String.Empty Then
                                MsgBox("Favor verificar algum documento com item extraordinário e taxa de passagem")
                                Return False
                            End If

                            'Localizo o COdigo sbid
                            strSQL = CLS_AccessDB.SQL_SELECT_DOCUMENTTYPEGRID
                            dt_Codigo_SBID = LORVAVEX.PROCNASA.DataAccess.SqlHelper.ExecuteDatatable(strSQL, LORVAVEX.PROCNASA.[GLOBAL].CONFIG.SystemConnectionString)
                            If dt_Codigo_SBID IsNot Nothing AndAlso dt_Codigo_SBID.Rows.Count > 0 AndAlso dt_Codigo_SBID.Rows(0)(DOCTOSGRID_CODIGO_PROC_NAME).ToString().Trim() <> String.Empty Then
                                StrCodSBId = dt_Codigo_SBID.Rows(0)(DOCTOSGRID_CODIGO_PROC_NAME).ToString().Trim()
                            End If

                            strSQL = String.Format(CLS_AccessDB.SQL_SELECT_FN_PROCNASA_01 & StrCodSBId & CLS_AccessDB.SQL_SELECT_FN_PROCNASA_011, strItemIdSql)
                            strAcessoriaExcecaoSQL = CStr(LORVAVEX.PROCNASA.DataAccess.SqlHelper.ExecuteScalar(strSQL, LORVAVEX.PROCNASA.[GLOBAL].CONFIG.SystemConnectionString))
                            dgw_Book.CurrentRow.Cells(GRIDBOOK_ITEMEXTRA_COUNTDOCUMENTOS).Value = strAcessoriaExcecaoSQL

                            ' The documents lookup is filtered by the escaped item code and
                            ' escaped header value joined with the three FILTRO_ITEM_VALOR pieces;
                            ' only a returned row overwrites the pass-fee column, from its
                            ' BOOK_ENCARGOS_VALOR2.
                            Dim selDocumentos_Dataset As New CLS_BookDataset(CONSULTA_DOCUMENTOS, FILTRO_ITEM_VALOR_1 & strItemIdSql & FILTRO_ITEM_VALOR_2 & StrAcessoriaTaxaPass.Replace("'", "''") & FILTRO_ITEM_VALOR_3)

                            If Not (selDocumentos_Dataset Is Nothing) AndAlso selDocumentos_Dataset.HeaderTable.Rows.Count > 0 Then
                                dgw_Book.CurrentRow.Cells(GRIDBOOK_COLUNA_TAXA_PASSAGEM).Value = selDocumentos_Dataset.HeaderTable.Rows(0).Item(BOOK_ENCARGOS_VALOR2)
                            End If

                            ' A blank quantity box counts as 0; other text is converted implicitly
                            ' to Integer, and text that is not a number throws into the outer
                            ' catch.
                            If String.IsNullOrWhiteSpace(Sender.txt_ItemExcepcional_taxapassagem.Text) Then
                                qtd_item_exc_taxa_pass = 0
                            Else
                                qtd_item_exc_taxa_pass = Sender.txt_ItemExcepcional_taxapassagem.Text
                            End If

                            ' With a zero quantity the variation comes straight from
                            ' SQL_SELECT_FN_PROCNASA_03; otherwise a book-specific exception item
                            ' code is looked up first.
                            If qtd_item_exc_taxa_pass = 0 Then

                                strSQL = String.Format(CLS_AccessDB.SQL_SELECT_FN_PROCNASA_03 & StrCodSBId & CLS_AccessDB.SQL_SELECT_FN_PROCNASA_011, strItemIdSql)
                                dblValor_Extra = CDbl(LORVAVEX.PROCNASA.DataAccess.SqlHelper.ExecuteScalar(strSQL, LORVAVEX.PROCNASA.[GLOBAL].CONFIG.SystemConnectionString))

                            Else

                                ' Sender.CodigoBook selects the SQL_SELECT_DOCUMENTTYPEGRID_BOOK
                                ' row whose DOCTOSGRID_CODIGO_ITEM_EXC feeds the next query; if
                                ' that code is missing, dblValor_Extra is left untouched.
                                Dim strCodigoBook As String = Sender.CodigoBook.ToString()
                                strCodigo_Item_Exc = String.Empty

                                strSQL = String.Format(CLS_AccessDB.SQL_SELECT_DOCUMENTTYPEGRID_BOOK, strCodigoBook.Replace("'", "''"))
                                dt_Codigo_SBID = LORVAVEX.PROCNASA.DataAccess.SqlHelper.ExecuteDatatable(strSQL, LORVAVEX.PROCNASA.[GLOBAL].CONFIG.SystemConnectionString)
                                If dt_Codigo_SBID IsNot Nothing AndAlso dt_Codigo_SBID.Rows.Count > 0 AndAlso dt_Codigo_SBID.Rows(0)(DOCTOSGRID_CODIGO_ITEM_EXC).ToString().Trim() <> String.Empty Then
                                    strCodigo_Item_Exc = dt_Codigo_SBID.Rows(0)(DOCTOSGRID_CODIGO_ITEM_EXC).ToString().Trim()

                                    Dim strItemEscolhido As String = dgw_Book.CurrentRow.Cells(GRIDBOOK_COLUNA_DOCUMENTO).Value.ToString()

                                    ' SQL_SELECT_ITEMEXTRA_VALOR is formatted with the exception
                                    ' item code, the quantity and the escaped document cell value,
                                    ' in that order.
                                    strSQL = String.Format(CLS_AccessDB.SQL_SELECT_ITEMEXTRA_VALOR, strCodigo_Item_Exc, qtd_item_exc_taxa_pass, strItemEscolhido.Replace("'", "''"))

                                    Dim dt_itemExceP As DataTable = LORVAVEX.PROCNASA.DataAccess.SqlHelper.ExecuteDatatable(strSQL, LORVAVEX.PROCNASA.[GLOBAL].CONFIG.SystemConnectionString)

                                    If dt_itemExceP IsNot Nothing AndAlso dt_itemExceP.Rows.Count > 0 Then
                                        Dim strItemExc As String = dt_itemExceP.Rows(0)(COLUNA_DOCUMENT_TYPE_CODIGO).ToString().Trim()
                                        ' The returned value is used only when the returned code
                                        ' equals the grid's item code; a different code leaves
                                        ' dblValor_Extra untouched, while an empty result falls
                                        ' back to SQL_SELECT_FN_PROCNASA_03.
                                        If strItemId = strItemExc Then
                                            dblValor_Extra = CDbl(dt_itemExceP.Rows(0)(COLUNA_DOCUMENT_TYPE_VALOR2).ToString().Trim())
                                        End If
                                    Else

                                        strSQL = String.Format(CLS_AccessDB.SQL_SELECT_FN_PROCNASA_03 & StrCodSBId & CLS_AccessDB.SQL_SELECT_FN_PROCNASA_011, strItemIdSql)
                                        dblValor_Extra = CDbl(LORVAVEX.PROCNASA.DataAccess.SqlHelper.ExecuteScalar(strSQL, LORVAVEX.PROCNASA.[GLOBAL].CONFIG.SystemConnectionString))

                                    End If
                                End If

                            End If

                            ' Whichever path ran, the variation and call-mode cells are written
                            ' here, so a path that assigned nothing still writes the value
                            ' dblValor_Extra already held.
                            dgw_Book.CurrentRow.Cells(GRIDBOOK_COLUNA_VARIACAO).Value = dblValor_Extra
                            strSQL = String.Format(CLS_AccessDB.SQL_SELECT_FN_PROCNASA_04 & StrCodSBId & CLS_AccessDB.SQL_SELECT_FN_PROCNASA_011, strItemIdSql)
                            dblModoChamada = CDbl(LORVAVEX.PROCNASA.DataAccess.SqlHelper.ExecuteScalar(strSQL, LORVAVEX.PROCNASA.[GLOBAL].CONFIG.SystemConnectionString))
                            dgw_Book.CurrentRow.Cells(GRIDBOOK_COLUNA_MODO_CHAMADA_QTDADE_PAGINAS).Value = dblModoChamada
                        End If

                        strCodigoLivro = Sender.grdHeader.GetValue(CONTEXTOLIVRO_ARRAY_CODIGO).ToString().Trim()

                        Try
                            ' Any other row whose extra-item cell equals strItemId ends validation
                            ' here, and rows holding DBNull are skipped. For the pass-fee item in
                            ' a book whose code is not CODIGO_ITEM_NULO, the duplicate is accepted
                            ' with True and the totals calls below are skipped. Otherwise a
                            ' message is shown and the edit is rejected.
                            For Each dgvr As DataGridViewRow In dgw_Book.Rows
                                If dgvr.Index <> dgw_Book.CurrentRow.Index AndAlso Not IsDBNull(dgvr.Cells(GRIDBOOK_COLUNA_ITEM_EXTRA_CODIGO).Value) AndAlso dgvr.Cells(GRIDBOOK_COLUNA_ITEM_EXTRA_CODIGO).Value = strItemId Then

                                    If String.Compare(CStr(selBook_Dataset.HeaderTable.Rows(0)(COLUNA_CODIGO_ITEM)), CStr(cdoc.dtEnc.Rows(0)(BOOK_ENCARGOS_ROTULO_TAXA_PASSAGEM)), True) = 0 AndAlso strCodigoLivro <> CODIGO_ITEM_NULO Then
                                        Return True
                                    End If

                                    MsgBox(String.Format("Já foi informado item extraordinário '{0}' nesta fase!", strItemId))
                                    Return False

                                End If
                            Next
                        Catch ex As Exception
                            MsgBox(String.Format("Erro na validação da alteração do Item Extra: {0} - {1}", ex.Message, strSQL))
                            Return False
                        End Try

                        ' CalculateDocumentTotals runs only for the pass-fee and service-record
                        ' items, after the row cells above are filled, so it sees the new values;
                        ' an item matching both fields runs it twice.
                        If String.Compare(CStr(selBook_Dataset.HeaderTable.Rows(0)(COLUNA_CODIGO_ITEM)), CStr(cdoc.dtEnc.Rows(0)(BOOK_ENCARGOS_ROTULO_TAXA_PASSAGEM)), True) = 0 Then
                            CalculateDocumentTotals(Sender, sRef)
                        End If

                        If String.Compare(CStr(selBook_Dataset.HeaderTable.Rows(0)(COLUNA_CODIGO_ITEM)), CStr(cdoc.dtEnc.Rows(0)(BOOK_ENCARGOS_ROTULO_REGISTRO_SERVICO)), True) = 0 Then
                            CalculateDocumentTotals(Sender, sRef)
                        End If

                        ' Reaching this line means the item passed every check, so the edit is
                        ' accepted.
                        Return True

                    End If

                    MessageBox.Show(String.Format(MSG_CAMPO_OBRIGATORIO, GRIDBOOK_ROTULO_ITEM_EXTRA))

                End If
            Catch ex As Exception
                ' strSQL holds the last query text assembled before the failure, or is empty if
                ' none was built; bReturn is still False here.
                MsgBox(String.Format("Erro na validação da alteração do Item Extra: {0} - {1}", ex.Message, strSQL))
            End Try
        End If

        Return bReturn

    End Function


    ''' <summary>
    ''' Checks the charge typed in the current row, but only when the header sub-code equals the
    ''' BOOK_ENCARGOS_ROTULO_REGISTRO_SERVICO field of dtEnc row 0 and the charge cell is not blank.
    ''' A negative charge is rejected. Otherwise True is returned, and for a CODIGO_ITEM_NULO book
    ''' the charge is also copied into the value column. Rows not meeting the condition are accepted
    ''' unchanged.
    ''' </summary>
    Private Shared Function ValidateAmount(ByVal Sender As Object, ByVal sRef As Object) As Boolean

        Dim bReturn As Boolean = False

        Dim dgw_Book As System.Windows.Forms.DataGridView

        Try : dgw_Book = CType(sRef, System.Windows.Forms.DataGridView) : Catch : Return True : End Try

        Try

            Dim dTable As New DataTable, dTable2 As New DataTable

            Dim cdoc As CLS_Book_Document
            Dim dblValor As Double

            Dim strSubCodigo As String = Sender.grdHeader.GetValue(GRIDBOOK_COLUNA_SUBCODIGO).ToString().Trim()
            Dim strCodigoBook As String = Sender.grdHeader.GetValue(CONTEXTOLIVRO_ARRAY_CODIGO).ToString().Trim()

            cdoc = New CLS_Book_Document(New CLS_Book().GetBook(COLUNA_BOOK_CODIGO))
            cdoc.SetNumDocto(1)

            ' AndAlso stops at a Nothing or empty dtEnc before Rows(0) is read; the comparison
            ' with strSubCodigo is late bound on an Object value.
            If cdoc.dtEnc IsNot Nothing AndAlso cdoc.dtEnc.Rows.Count > 0 AndAlso cdoc.dtEnc.Rows(0)(BOOK_ENCARGOS_ROTULO_REGISTRO_SERVICO) = strSubCodigo AndAlso Not String.IsNullOrEmpty(Convert.ToString(dgw_Book.CurrentRow.Cells(GRIDBOOK_COLUNA_VALOR_ENCARGO).Value)) AndAlso dgw_Book.CurrentRow.Cells(GRIDBOOK_COLUNA_VALOR_ENCARGO).Value.ToString().Trim() <> String.Empty Then

                dblValor = 0

                ' These conversions run before the sign check, so a DBNull or non-numeric minimum,
                ' maximum or quantity cell throws into the catch and the edit is rejected even
                ' when the charge is valid.
                Dim dblMinimo As Double = CDbl(dgw_Book.CurrentRow.Cells(GRIDBOOK_COLUNA_VARIACAO_MINIMA).Value)
                Dim dblMaximo As Double = CDbl(dgw_Book.CurrentRow.Cells(GRIDBOOK_COLUNA_VARIACAO_MAXIMA).Value)
                Dim dblQtde As Double = CDbl(dgw_Book.CurrentRow.Cells(GRIDBOOK_COLUNA_QTDE).Value)

                dblValor = CDbl(dgw_Book.CurrentRow.Cells(GRIDBOOK_COLUNA_VALOR_ENCARGO).Value)

                ' Zero passes; only values below 0, such as -1, are refused.
                If dblValor < 0 Then
                    MsgBox(MSG_VALOR_NEGATIVO)
                    Return False
                End If

                ' With the book code equal to CODIGO_ITEM_NULO and a charge of 15, the value
                ' column becomes 15; for any other book the value column is left as it was.
                If strCodigoBook = CODIGO_ITEM_NULO Then
                    dgw_Book.CurrentRow.Cells(GRIDBOOK_COLUNA_VALOR).Value = dblValor
                End If

            End If

            bReturn = True

        Catch ex As Exception
            ' Any failure, including a Nothing CurrentRow or an invalid conversion, leaves bReturn
            ' False.
            MsgBox(String.Format("Erro na validação da alteração do Item Extra: {0}", ex.Message))
        End Try

        Return bReturn

    End Function


    ''' <summary>
    ''' Runs only when the header sub-code equals the BOOK_ENCARGOS_VALOR field of dtEnc row 0, the
    ''' original-quantity column is visible, and both the entered-variation and value cells are
    ''' filled. A negative variation rejects the edit. An out-of-range one only shows a message; the
    ''' variation is then copied to the interval column and True returned.
    ''' </summary>
    Private Shared Function ValidateRange(ByVal Sender As Object, ByVal sRef As Object) As Boolean

        Dim bReturn As Boolean = False

        Dim dgw_Book As System.Windows.Forms.DataGridView

        Try : dgw_Book = CType(sRef, System.Windows.Forms.DataGridView) : Catch : Return True : End Try

        Try

            Dim dTable As New DataTable, dTable2 As New DataTable

            Dim dblVariacao, dblQtdeOriginal, dblQtde As Double
            Dim cdoc As CLS_Book_Document
            Dim dblMinimo, dblMaximo As Double

            Dim strSubCodigo As String = Sender.grdHeader.GetValue(GRIDBOOK_COLUNA_SUBCODIGO).ToString().Trim()

            cdoc = New CLS_Book_Document(New CLS_Book().GetBook(COLUNA_BOOK_CODIGO))
            cdoc.SetNumDocto(1)

            If cdoc.dtEnc IsNot Nothing AndAlso cdoc.dtEnc.Rows.Count > 0 AndAlso cdoc.dtEnc.Rows(0)(BOOK_ENCARGOS_VALOR) = strSubCodigo AndAlso dgw_Book.Columns(GRIDBOOK_COLUNA_QTDE_ORIGINAL).Visible AndAlso Not String.IsNullOrEmpty(CStr(dgw_Book.CurrentRow.Cells(GRIDBOOK_COLUNA_VARIACAO_INFORMADA).Value)) AndAlso dgw_Book.CurrentRow.Cells(GRIDBOOK_COLUNA_VARIACAO_INFORMADA).Value.ToString().Trim() <> String.Empty AndAlso Not String.IsNullOrEmpty(CStr(dgw_Book.CurrentRow.Cells(GRIDBOOK_COLUNA_VALOR).Value)) AndAlso dgw_Book.CurrentRow.Cells(GRIDBOOK_COLUNA_VALOR).Value.ToString().Trim() <> String.Empty Then

                dblVariacao = 0
                dblQtdeOriginal = 0
                dblMinimo = 0
                dblMaximo = 0
                dblQtde = 0

                ' A DBNull or non-numeric quantity, original quantity or variation throws into the
                ' catch and rejects the edit.
                dblQtdeOriginal = CDbl(dgw_Book.CurrentRow.Cells(GRIDBOOK_COLUNA_QTDE_ORIGINAL).Value)
                dblQtde = CDbl(dgw_Book.CurrentRow.Cells(GRIDBOOK_COLUNA_QTDE).Value)
                dblVariacao = CDbl(dgw_Book.CurrentRow.Cells(GRIDBOOK_COLUNA_VARIACAO_INFORMADA).Value)

                If dblVariacao < 0 Then
                    MsgBox(MSG_VARIACAO_NEGATIVA)
                    Return False
                End If

                dblMinimo = CDbl(dgw_Book.CurrentRow.Cells(GRIDBOOK_COLUNA_VARIACAO_MINIMA).Value)
                dblMaximo = CDbl(dgw_Book.CurrentRow.Cells(GRIDBOOK_COLUNA_VARIACAO_MAXIMA).Value)

                ' The range test applies only when both limits are above 0, so a row with either
                ' limit at 0 accepts any non-negative variation. The tested amount is the
                ' variation plus the quantity change: quantity 12, original 10, variation 1 and
                ' minimum 4 give 1 + 2 = 3 < 4, and the message shows 4 - 2 = 2, the variation
                ' that reaches the minimum.
                If dblMinimo > 0 AndAlso dblMaximo > 0 Then
                    If dblVariacao + (dblQtde - dblQtdeOriginal) < dblMinimo Then
                        MsgBox(MSG_VARIACAO_RANGE & (dblMinimo - (dblQtde - dblQtdeOriginal)).ToString() & MSG_VARIACAO_RANGE_MENOR)
                    End If
                    ' Same test on the upper side: with maximum 6 and a quantity change of 2, any
                    ' variation above 4 triggers the message showing 6 - 2 = 4.
                    If dblVariacao + (dblQtde - dblQtdeOriginal) > dblMaximo Then
                        MsgBox(MSG_VARIACAO_RANGE & (dblMaximo - (dblQtde - dblQtdeOriginal)).ToString() & MSG_VARIACAO_RANGE_MAIOR)
                    End If
                End If

                ' Out-of-range values are only reported, never rejected, so execution reaches this
                ' line and the entered variation is stored.
                dgw_Book.CurrentRow.Cells(GRIDBOOK_COLUNA_VARIACAO_INTERVALO).Value = dblVariacao

            End If

            bReturn = True

        Catch ex As Exception
            ' Conversion or grid errors are reported with MSG_ERRO_VALIDACAO_VARIACAO and leave
            ' bReturn False.
            MsgBox(String.Format(MSG_ERRO_VALIDACAO_VARIACAO, ex.Message))
        End Try

        Return bReturn

    End Function

#End Region


End Class

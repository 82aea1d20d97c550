' Validates a material typed into a row of an item grid and fills in that row's price data.
' ValidateItemCode, ValidateItemQuantity and ProcessDocumentItem each take the grid as sender, and
' pass at once when sender is not a DataGridView. Each then refuses a material code that another
' row already holds. Each then reads the price list id from SBOCONFIG row 1 and pulls the
' material's price row from CADMAT_PRECOS. From that row they set the unit price, and in the first
' two functions the available quantity. PromptForAmount asks the user for a unit price when the
' looked-up price comes out as zero.
Option Explicit On

Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.PROCNASA.GLOBAL
Partial Public Class xBook

#Region "Campos Grid1"

    ''' <summary>
    ''' Validates the material code on the current grid row. It returns True when sender is not a
    ''' grid or the code is blank. It returns False, and clears the code, when another row already
    ''' holds it. It also returns False when the material has no price row. Otherwise it fills in
    ''' the unit price and the available quantity.
    ''' </summary>
    Private Shared Function ValidateItemCode(Book As Object, sender As Object) As Boolean
        Dim OGrid As DataGridView
        ' The cast throws for any sender that is not a DataGridView, and the Catch turns that into
        ' True, so such callers pass without any check.
        Try
            OGrid = CType(sender, DataGridView)
        Catch
            Return True
        End Try


        Try
            ' The code must be non-empty after the String cast and also non-blank after Trim. A
            ' code of spaces only skips all checks and returns True.
            If Not String.IsNullOrEmpty(CType(OGrid.CurrentRow.Cells(clsBookDocumentItens.IDMaterialColumnName).Value, String)) Then
                If OGrid.CurrentRow.Cells(clsBookDocumentItens.IDMaterialColumnName).Value.ToString().Trim() <> String.Empty Then

                    Dim IDM As String = CType(OGrid.CurrentRow.Cells(clsBookDocumentItens.IDMaterialColumnName).Value, String)
                    Dim VTotal As Double
                    ' If the total cell can't be converted, the error is swallowed and VTotal
                    ' stays 0.
                    Try
                        VTotal = CType(OGrid.CurrentRow.Cells(clsBookDocumentItens.VlrTotalColumnName).Value, Double)
                    Catch
                    End Try

                    Try
                        ' Rows whose material cell is DBNull are skipped. Only rows other than the
                        ' current one are compared, so the row being edited never matches itself.
                        For Each oRow As DataGridViewRow In OGrid.Rows
                            If oRow.Index <> OGrid.CurrentRow.Index AndAlso _
                                Not IsDBNull(oRow.Cells(clsBookDocumentItens.IDMaterialColumnName).Value) Then
                                If (oRow.Cells(clsBookDocumentItens.IDMaterialColumnName).Value = IDM) Then
                                    MsgBox(String.Format("Erro, O Recurso :'{0}' já foi lançado!", IDM))
                                    ' The code is cleared before returning False, so the current
                                    ' row does not keep a duplicate. For example, if rows 0 and 2
                                    ' both hold "A1" while row 2 is edited, row 2 is left blank.
                                    OGrid.CurrentRow.Cells(clsBookDocumentItens.IDMaterialColumnName).Value = String.Empty
                                    Return False
                                End If
                            End If
                        Next
                    Catch exRows As Exception
                        MsgBox(String.Format(StringLookup.dc(-53331699), exRows.Message))
                        Return False
                    End Try

                    ' When this lookup gives no row or a blank IDPreco, the whole pricing block is
                    ' skipped and the function still returns True with no price filled in.
                    Dim Sql As String = "SELECT IDPreco FROM SBOCONFIG WHERE IDCONFIG = 1"
                    Dim dtConfig As DataTable
                    Dim drPrecio As DataRow
                    dtConfig = SqlHelper.ExecuteDatatable(Sql, CONFIG.SystemConnectionString)
                    If Not (dtConfig Is Nothing) AndAlso dtConfig.Rows.Count > 0 AndAlso dtConfig.Rows(0)("IDPreco").ToString.Trim <> String.Empty Then
                        Dim IdPreco As String = dtConfig.Rows(0)("IDPreco").ToString.Trim
                        ' A self-join: tb1 is the material's row in price list 0, and tb2 is the
                        ' same material's row in the configured list, which supplies Quant and
                        ' Unitario. IdPreco is joined into the text as it stands, while quotes in
                        ' the material code are doubled.
                        Dim dtPrecios As DataTable = SqlHelper.ExecuteDatatable _
                                                        (String.Format("SELECT tb1.IDPreco, tb1.IDMaterial, tb1.IDGrupo, tb1.IDSubGrupo, " & _
                                                                       "tb1.Descricao, tb1.UND, tb1.DescUnid, tb1.aliquota_ISSQN, tb2.Quant, " & _
                                                                       "tb2.Unitario FROM  CADMAT_PRECOS tb1 INNER JOIN CADMAT_PRECOS tb2 ON " & _
                                                                       "tb1.IDMaterial = tb2.IDMaterial AND tb2.IDPreco = " & IdPreco & _
                                                                       " WHERE tb1.IDPreco = 0 AND tb1.IDMaterial = '{0}'", IDM.Replace("'", "''")), _
                                                                       CONFIG.SystemConnectionString)
                        If Not (dtPrecios Is Nothing) AndAlso dtPrecios.Rows.Count > 0 Then
                            drPrecio = dtPrecios.Rows(0)

                            ' Unitario is written first as the fallback. It is replaced below only
                            ' when Quant is positive.
                            OGrid.CurrentRow.Cells(clsBookDocumentItens.VlrUnitarioColumnName).Value = CType(drPrecio("Unitario").ToString, Double)

                            ' The price is per unit of the price row's quantity. For example,
                            ' Unitario 100 and Quant 3 give 33.33333 after rounding to 5 places.
                            If (CType(drPrecio("Quant"), Double)) > 0 Then
                                OGrid.CurrentRow.Cells(clsBookDocumentItens.VlrUnitarioColumnName).Value = _
                                    Math.Round(drPrecio("Unitario") / drPrecio("Quant"), 5)
                            End If

                            ' A zero result, from a zero Unitario or a rounding to 0, makes the
                            ' user type a price.
                            If OGrid.CurrentRow.Cells(clsBookDocumentItens.VlrUnitarioColumnName).Value = 0 Then
                                PromptForAmount(OGrid)
                            End If

                            ' Here the available quantity is the raw Quant of the price row, with
                            ' nothing subtracted. ValidateItemQuantity subtracts the quantity
                            ' already used.
                            OGrid.CurrentRow.Cells(clsBookDocumentItens.infeQntDisponivelColumnName).Value = drPrecio("Quant")
                        Else
                            ' No price row for this material and price list means validation
                            ' fails, but the code stays in the cell.
                            Return False
                        End If


                    End If
                End If
            End If

            Return True
        Catch ex As Exception
            ' After the message the function ends without a Return, which gives False.
            MsgBox(String.Format("Erro: '{0}'" & Environment.NewLine & _
                                 "Tente novamente!", ex.Message))
        End Try
    End Function

    ''' <summary>
    ''' Asks for a unit price until the user enters a positive number, calling itself again after
    ''' each rejected input. The prompt starts with the cell's current value.
    ''' </summary>
    Private Shared Sub PromptForAmount(OGrid As DataGridView)
        Dim value As Double
        Dim input As String = InputBox("Informar o Valor Unitário", "Valor Unitário", CType(OGrid.CurrentRow.Cells.Item(clsBookDocumentItens.VlrUnitarioColumnName).Value, String))

        ' InputBox returns an empty string both for blank input and for Cancel, so the user cannot
        ' leave without giving a value.
        If input = String.Empty Then
            MsgBox(StringLookup.dc(-53331842))
            PromptForAmount(OGrid)
            Exit Sub
        End If

        ' Text that does not convert to Double throws here. Nothing in this Sub catches it, so it
        ' reaches the caller's Try.
        value = CType(input, Double)
        If value <= 0 Then
            MsgBox("O valor unitário não pode ser R$ 0,00 ")
            PromptForAmount(OGrid)
            Exit Sub
        End If

        OGrid.CurrentRow.Cells(clsBookDocumentItens.VlrUnitarioColumnName).Value = value

    End Sub

    ''' <summary>
    ''' Repeats the cast, blank and duplicate checks of ValidateItemCode, then looks up the same
    ''' price row by a query text taken from StringLookup. When Quant is positive, it copies one
    ''' price-row column to the grid and sets the unit price. It sets the available quantity to
    ''' Quant minus a used amount from a scalar query. A price row with Quant of zero or less shows
    ''' a message and returns False.
    ''' </summary>
    Private Shared Function ValidateItemQuantity(Book As Object, sender As Object) As Boolean

        Dim OGrid As DataGridView
        Try
            OGrid = CType(sender, DataGridView)
        Catch
            Return True
        End Try

        Try

            If Not String.IsNullOrEmpty(CType(OGrid.CurrentRow.Cells(clsBookDocumentItens.IDMaterialColumnName).Value, String)) Then
                If OGrid.CurrentRow.Cells(clsBookDocumentItens.IDMaterialColumnName).Value.ToString().Trim() <> String.Empty Then

                    Dim IDM As String = CType(OGrid.CurrentRow.Cells(clsBookDocumentItens.IDMaterialColumnName).Value, String)

                    Try
                        For Each oRow As DataGridViewRow In OGrid.Rows
                            If oRow.Index <> OGrid.CurrentRow.Index AndAlso
                                Not IsDBNull(oRow.Cells(clsBookDocumentItens.IDMaterialColumnName).Value) Then
                                If (oRow.Cells(clsBookDocumentItens.IDMaterialColumnName).Value = IDM) Then
                                    MsgBox(String.Format("Erro, O Recurso :'{0}' já foi lançado!", IDM))
                                    OGrid.CurrentRow.Cells(clsBookDocumentItens.IDMaterialColumnName).Value = String.Empty
                                    Return False
                                End If
                            End If
                        Next
                    Catch exRows As Exception
                        MsgBox(String.Format(StringLookup.dc(-53331766), exRows.Message))
                        Return False
                    End Try


                    ' If the price list id is missing or blank, no price or quantity is set and
                    ' the function returns True.
                    Dim Sql As String = "SELECT IDPreco FROM SBOCONFIG WHERE IDCONFIG = 1"
                    Dim dtConfig As DataTable
                    Dim dtPrecios As DataTable
                    Dim drPrecio As DataRow
                    dtConfig = SqlHelper.ExecuteDatatable(Sql, CONFIG.SystemConnectionString)
                    If Not (dtConfig Is Nothing) AndAlso dtConfig.Rows.Count > 0 AndAlso dtConfig.Rows(0)("IDPreco").ToString.Trim <> String.Empty Then
                        Dim IdPreco As String = dtConfig.Rows(0)("IDPreco").ToString.Trim

                        dtPrecios = SqlHelper.ExecuteDatatable _
                                (String.Format(StringLookup.dc(-53330146) & IdPreco &
                                               " WHERE tb1.IDPreco = 0 AND tb1.IDMaterial = '{0}'", IDM.Replace("'", "''")),
                                               CONFIG.SystemConnectionString)
                        If Not (dtPrecios Is Nothing) AndAlso dtPrecios.Rows.Count > 0 Then
                            drPrecio = dtPrecios.Rows(0)

                            If drPrecio("Quant") > 0 Then
                                ' The grid column and the price-row column come from the same
                                ' lookup key, so the value is copied across by name.
                                OGrid.CurrentRow.Cells(StringLookup.dc(-53291879)).Value = drPrecio(StringLookup.dc(-53291879))
                                OGrid.CurrentRow.Cells(clsBookDocumentItens.VlrUnitarioColumnName).Value =
                                    Math.Round(drPrecio("Unitario") / drPrecio("Quant"), 5)

                                ' The material code, with quotes doubled, is formatted into the
                                ' query along with two looked-up names. The scalar is read as a
                                ' Double.
                                Dim UsedQuantity As Double = CType(SqlHelper.ExecuteScalar(
                                    String.Format(StringLookup.dc(-53330042), StringLookup.dc(-53330380), StringLookup.dc(-53330359), IDM.Replace("'", "''")),
                                    CONFIG.SystemConnectionString), Double)

                                ' Available quantity equals the price row's Quant minus the used
                                ' amount. For example, Quant 50 with 12 used gives 38.
                                OGrid.CurrentRow.Cells(clsBookDocumentItens.infeQntDisponivelColumnName).Value = drPrecio("Quant") - UsedQuantity
                            Else
                                MsgBox(String.Format(StringLookup.dc(-53330326), IDM, drPrecio("Quant").ToString))
                                Return False
                            End If
                        Else
                            Return False
                        End If
                    End If ' dtConfig
                End If
            End If

            Return True
        Catch ex As Exception
            ' The function ends after this message with no Return, so it gives False.
            MsgBox(String.Format(StringLookup.dc(-53330275), ex.Message))
        End Try


    End Function

    ''' <summary>
    ''' Prices the current row against the book that Book refers to. It reads a key and a sub-key
    ''' through late binding and checks that a matching header row exists. It runs scalar queries
    ''' and writes one result into a grid cell, then rejects duplicates. It finally sets the unit
    ''' price and calls CalculateLineTotals.
    ''' </summary>
    Private Shared Function ProcessDocumentItem(Book As Object, sender As Object) As Boolean
        Dim ItemValue As String = String.Empty
        Dim Sql As String = String.Empty
        Dim IdPreco As String = String.Empty
        Dim OGrid As DataGridView
        Dim IDM As String
        Dim dtConfig As DataTable
        Dim dtPrecios As DataTable
        Dim drPrecio As DataRow
        Dim BookKey As String
        Dim BookSubKey As String

        Try
            OGrid = CType(sender, DataGridView)
        Catch
            Return True
        End Try

        Dim oDocument As New LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.CLS_Book_Document(
            New LORVAVEX.MINETRA.CoreFoundation.eBOOK.BusinessLayer.CLS_Book().GetBook(StringLookup.dc(-53281204)))
        oDocument.SetNumDocto(1)

        ' These are late-bound property reads on Book outside any Try. If a member is missing,
        ' the exception goes to the caller. When the property returns Nothing, the check further
        ' down tells the user.
        Dim BookKeyCheck As String = If(CallByName(Book, StringLookup.dc(-53283274), CallType.Get) Is Nothing, Nothing, CallByName(CallByName(Book, StringLookup.dc(-53283274), CallType.Get),
                                                StringLookup.dc(-53282042), CallType.Get, StringLookup.dc(-53281946)).ToString().Trim())

        ' A key that is blank, or equal to the same value used as the default sub-key, shows an
        ' information message. The function then returns True without pricing the row.
        If BookKeyCheck IsNot Nothing AndAlso (BookKeyCheck = String.Empty Or BookKeyCheck = StringLookup.dc(-53281877)) Then
            MessageBox.Show(StringLookup.dc(-53322948), String.Empty, MessageBoxButtons.OK, MessageBoxIcon.Asterisk)
            Return True
        Else
            Try
                ' This function finds its columns by names from StringLookup, not by the
                ' clsBookDocumentItens names the other two functions use.
                If Not String.IsNullOrEmpty(CType(OGrid.CurrentRow.Cells(StringLookup.dc(-53281798)).Value, String)) AndAlso
                    OGrid.CurrentRow.Cells(StringLookup.dc(-53281798)).Value.ToString().Trim() <> String.Empty Then

                    IDM = CType(OGrid.CurrentRow.Cells(StringLookup.dc(-53281798)).Value, String)
                    Dim ItemAmount As Double
                    Try
                        ItemAmount = CType(OGrid.CurrentRow.Cells(StringLookup.dc(-53281853)).Value, Double)
                    Catch
                    End Try

                    If CallByName(Book, StringLookup.dc(-53283274), CallType.Get) IsNot Nothing Then
                        BookKey = CallByName(CallByName(Book, StringLookup.dc(-53283274), CallType.Get),
                                             StringLookup.dc(-53282042), CallType.Get, StringLookup.dc(-53281946)).ToString().Trim()
                        BookSubKey = CallByName(CallByName(Book, StringLookup.dc(-53283274), CallType.Get),
                                                StringLookup.dc(-53282042), CallType.Get, StringLookup.dc(-53322898)).ToString().Trim()
                        ' A blank sub-key falls back to the same looked-up value that the check
                        ' above treats as "no key".
                        If BookSubKey = String.Empty Then
                            BookSubKey = StringLookup.dc(-53281877)
                        End If

                        ' The dataset lookup acts as an existence check. If no header row matches
                        ' the filter, Rows(0) throws, and the function shows the filter and
                        ' returns False.
                        Dim Filter As String = String.Format(StringLookup.dc(-53322882), StringLookup.dc(-53281946), BookKey)
                        Try
                            Dim HeaderValue As String = CType(New LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.CLS_BookDataset(
                                StringLookup.dc(-53333428), Filter).HeaderTable.Rows(0)(StringLookup.dc(-53333404)), String)
                        Catch exHeader As Exception
                            MsgBox(String.Format(StringLookup.dc(-53330232), exHeader.Message, Filter))
                            Return False
                        End Try

                        ' When the configuration has no price list id, IdPreco stays empty and the
                        ' queries below are built with nothing after their prefix.
                        Sql = "SELECT IDPreco FROM SBOCONFIG WHERE IDCONFIG = 1"
                        dtConfig = SqlHelper.ExecuteDatatable(Sql, CONFIG.SystemConnectionString)
                        If dtConfig IsNot Nothing AndAlso dtConfig.Rows.Count > 0 AndAlso dtConfig.Rows(0)("IDPreco").ToString.Trim <> String.Empty Then
                            IdPreco = dtConfig.Rows(0)("IDPreco").ToString.Trim
                        End If

                        ' Sub-key, material code and key each have their single quotes doubled
                        ' before being formatted into the query.
                        Sql = String.Format(StringLookup.dc(-53333300), BookSubKey.Replace("'", "''"), IDM.Replace("'", "''"), BookKey.Replace("'", "''"))
                        Dim Value1 As Double = CType(SqlHelper.ExecuteScalar(Sql, CONFIG.SystemConnectionString), Double)

                        Sql = String.Format(StringLookup.dc(-53333570) & IdPreco & " WHERE tb1.IDPreco = 0 AND tb1.IDMaterial = '{0}'", IDM.Replace("'", "''"))
                        Dim Value2 As Double = CType(SqlHelper.ExecuteScalar(Sql, CONFIG.SystemConnectionString), Double)

                        Sql = String.Format(StringLookup.dc(-53323221) & IdPreco & " WHERE tb1.IDPreco = 0 AND tb1.IDMaterial = '{0}'", IDM.Replace("'", "''"))
                        ' The scalar result is converted to String and written into a grid cell
                        ' before the duplicate check below runs.
                        ItemValue = CType(SqlHelper.ExecuteScalar(Sql, CONFIG.SystemConnectionString), String)
                        OGrid.CurrentRow.Cells(StringLookup.dc(-53323190)).Value = ItemValue

                        ' Unlike the other two functions, a duplicate here is reported without
                        ' clearing the current row's code.
                        Try
                            For Each oRow As DataGridViewRow In OGrid.Rows
                                If oRow.Index <> OGrid.CurrentRow.Index AndAlso
                                    Not IsDBNull(oRow.Cells(StringLookup.dc(-53281798)).Value) AndAlso
                                    oRow.Cells(StringLookup.dc(-53281798)).Value = IDM Then
                                    MsgBox(String.Format("Erro, O Recurso :'{0}' já foi lançado!", IDM))
                                    Return False
                                End If
                            Next
                        Catch exRows As Exception
                            MsgBox(String.Format(StringLookup.dc(-53330645), exRows.Message, Sql))
                            Return False
                        End Try

                        Sql = String.Format(StringLookup.dc(-53282669) & IdPreco & " WHERE tb1.IDPreco = 0 AND tb1.IDMaterial = '{0}'", IDM.Replace("'", "''"))
                        dtPrecios = SqlHelper.ExecuteDatatable(Sql, CONFIG.SystemConnectionString)
                        If dtPrecios IsNot Nothing AndAlso dtPrecios.Rows.Count > 0 Then
                            drPrecio = dtPrecios.Rows(0)
                            ' When Quant is positive, the price is per unit (Unitario 90, Quant 4
                            ' gives 22.5). Otherwise Unitario is used as is, rounded to 5 places.
                            ' Both branches then recompute the line through CalculateLineTotals
                            ' with the same Book and sender.
                            If CType(drPrecio("Quant"), Double) > 0 Then
                                OGrid.CurrentRow.Cells(StringLookup.dc(-53282448)).Value =
                                    Math.Round(CType(drPrecio("Unitario"), Double) / CType(drPrecio("Quant"), Double), 5)
                                CalculateLineTotals(Book, sender)
                            Else
                                OGrid.CurrentRow.Cells(StringLookup.dc(-53282448)).Value =
                                    Math.Round(CType(drPrecio("Unitario"), Double), 5)
                                CalculateLineTotals(Book, sender)
                            End If
                        Else
                            ' No price row means False, even though a value was already written
                            ' into the row above.
                            Return False
                        End If

                        Return True
                    End If

                    ' Reached when Book's property returns Nothing. The function then ends
                    ' without a Return, which gives False.
                    MessageBox.Show(String.Format(StringLookup.dc(-53330557), StringLookup.dc(-53321957)))
                End If
            Catch ex As Exception
                ' The message includes the last SQL text built, which shows how far the function
                ' got before the error. Control then falls out of the function with False.
                MsgBox(String.Format(StringLookup.dc(-53330507), ex.Message, Sql))
            End Try
        End If

    End Function

#End Region

End Class

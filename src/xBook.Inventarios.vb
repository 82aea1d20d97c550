Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.PROCNASA.Classes
Imports LORVAVEX.PROCNASA.[GLOBAL]
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.BusinessLayer

Partial Public Class xBook

    ''' <summary>
    ''' Returns True to let the row edit stand and False to reject it. The stock check runs only
    ''' when the current row has both Cantidad and UC filled. It compares Cantidad with the sum of
    ''' two looked-up quantities and, when the request is larger, caps the cell at that sum. Missing
    ''' data and non-matching branches return True without checking.
    ''' </summary>
    Public Shared Function Inventarios_ValidaUnidadSalida(ClientForm As Object, ClaveControl As Object) As Boolean

        Dim dblCntPend As Double

        Dim strNumMon As String

        Dim strUniDeSuc As String

        Dim strTipoServicio As String = String.Empty
        Dim dtResult As DataTable
        Dim grdDat As DataGridView


        Try
            ' DirectCast throws when the sender is not a DataGridView; that case is treated as
            ' nothing to validate and the edit passes.
            grdDat = DirectCast(ClaveControl, DataGridView)

        Catch ex As Exception

            Return True

        End Try
        'Validar solo no llenar cantidad cuando hay UC
        If Not String.IsNullOrEmpty(grdDat.CurrentRow.Cells("Cantidad").Value) AndAlso grdDat.CurrentRow.Cells("Cantidad").Value.ToString().Trim <> String.Empty AndAlso Not String.IsNullOrEmpty(grdDat.CurrentRow.Cells("UC").Value) AndAlso grdDat.CurrentRow.Cells("UC").Value.ToString().Trim <> String.Empty Then

            ' Holds the row's UC value, which serves as the article key in both quantity queries.
            Dim strNumArt As String

            ' Loads a document from the book named by the looked-up key and selects document 1;
            ' its dtEnc header row supplies INUMUNIDADES further down.
            Dim objDoc As CLS_Book_Document = New CLS_Book_Document(New CLS_Book().GetBook(StringLookup.dc(-53281204)))
            objDoc.SetNumDocto(1)

            Dim strNumMonDoc As String = ClientForm.Core.GetControl("Enc_Moneda").ToString().Trim

            ' Empty currency text or the literal "No Disponible" shows a notice but still returns
            ' True, so the edit is accepted unchecked.
            If strNumMonDoc = String.Empty Or strNumMonDoc = "No Disponible" Then
                MessageBox.Show("No hay moneda de registro, favor de verificar la información", String.Empty, MessageBoxButtons.OK, MessageBoxIcon.Information)
                Return True
            End If

            Try

                ' Read again inside the Try, so a failing control lookup here is reported by the
                ' outer handler and rejects the edit.
                strNumMon = ClientForm.Core.GetControl("Enc_Moneda").ToString().Trim
                strUniDeSuc = ClientForm.Core.GetControl("Enc_UnidadDeVentaSuc").ToString().Trim

                ' An empty branch unit becomes "No Disponible", so the quantity query never
                ' receives an empty unit value.
                If strUniDeSuc = String.Empty Then strUniDeSuc = "No Disponible"

                Dim strSqlCvtrUn As String

                strSqlCvtrUn = String.Format("EXECUTE procGET_CVTRUNVTA @NumMon = '{0}'", strNumMon)

                Dim dblCnt As Double
                Dim strFechaInicio As String

                Try
                    ' Any failure building the dataset or reading FECHAINICIO from row 0,
                    ' including an empty result, shows the message with the SQL text and rejects
                    ' the edit.
                    Dim objDatsCVt As CLS_BookDataset = New CLS_BookDataset(StringLookup.dc(-53333428), strSqlCvtrUn)
                    strFechaInicio = objDatsCVt.HeaderTable.Rows(0)("FECHAINICIO")

                Catch ex As Exception

                    MsgBox(String.Format(StringLookup.dc(-53330456), ex.Message, strSqlCvtrUn))

                    Return False

                End Try

                ' Only "NO" in any case, untrimmed, enters the quantity check; every other
                ' FECHAINICIO value returns True.
                If strFechaInicio.ToUpper() = "NO" Then

                    Dim iNumUn As Integer = objDoc.dtEnc.Rows(0)("INUMUNIDADES")

                    'Validar iuecapturada == iunumunidades del control de docto No se acepta conversión de unidades en el doctp
                    If CDbl(strNumMon) = iNumUn Then


                        ' Repeats the Cantidad test from the enclosing condition, so inside this
                        ' branch it holds.
                        If Not String.IsNullOrEmpty(grdDat.CurrentRow.Cells("Cantidad").Value) AndAlso grdDat.CurrentRow.Cells("Cantidad").Value.ToString().Trim <> String.Empty Then
                            strNumArt = grdDat.CurrentRow.Cells("UC").Value

                            ' The first config row's iNumEsc is spliced directly after "from" in
                            ' the pending-quantity query. With no row or blank text,
                            ' strTipoServicio stays String.Empty.
                            dtResult = SqlHelper.ExecuteDatatable("SELECT iNumEsc FROM STRUCTURA_EMPRESA_CONFIG", CONFIG.SystemConnectionString)

                            If Not dtResult Is Nothing AndAlso dtResult.Rows.Count > 0 AndAlso dtResult.Rows(0)("iNumEsc").ToString().Trim <> String.Empty Then

                                strTipoServicio = dtResult.Rows(0)("iNumEsc").ToString().Trim
                            End If


                            ' The unit, article and currency each have single quotes doubled
                            ' before they are placed into the looked-up query format.
                            dblCnt = SqlHelper.ExecuteScalar(String.Format(StringLookup.dc(-53333300), strUniDeSuc.Replace("'", "''"), Replace(strNumArt, "'", "''"), strNumMon.Replace("'", "''")), CONFIG.SystemConnectionString)
                            ' With no pending documents the sum is NULL, which counts as 0.
                            Dim objCntPend As Object = SqlHelper.ExecuteScalar(String.Format(String.Concat("SELECT SUM(iNumUds) as Cantidad FROM Enc_Docs edo inner join cfgdoctos cfg on edo.iNumTDo = cfg.iNumTDo where iNumNom in (select iNumNom from ", strTipoServicio, StringLookup.dc(-53282626)), Replace(strNumArt, "'", "''")), CONFIG.SystemConnectionString)
                            dblCntPend = If(IsDBNull(objCntPend), 0, objCntPend)


                            ' Both sides are rounded to 4 decimals first. Example: Cantidad 10,
                            ' dblCnt 6, dblCntPend 3 gives 10 > 9, so the user is told 9 and the
                            ' cell becomes 9. A non-numeric Cantidad makes CDbl throw, and the
                            ' outer Catch rejects the edit.
                            If Math.Round(CDbl(grdDat.CurrentRow.Cells("Cantidad").Value), 4) > Math.Round(dblCntPend + dblCnt, 4) Then


                                MsgBox(String.Format("La unidad de salida que se está intentando surtir está rebasando el existente de {0}, por favor verifique su existente, movimientos pendientes, SCDs en tránsito, pendientes de surtir, etc.", Math.Round(dblCntPend + dblCnt, 4)))


                                ' The cell is overwritten with the allowed maximum before
                                ' rejecting, so the row is left holding a value within the limit.
                                grdDat.CurrentRow.Cells("Cantidad").Value = Math.Round(dblCntPend + dblCnt, 4)

                                Return False

                            End If

                        End If

                        Return True

                    Else
                        Return True
                    End If

                Else

                    Return True

                End If

            Catch ex As Exception
                ' Any failure in the lookup steps is shown and rejects the edit.
                MsgBox(String.Format(StringLookup.dc(-53330829), ex.Message))
                Return False
            End Try
            Return True

        End If

        ' Rows lacking Cantidad or UC pass without any database access.
        Return True

    End Function

    ''' <summary>
    ''' Rejects the row when the quantity in the column named by the looked-up key exceeds UESug,
    ''' with both values rounded to 4 decimals. Example: 5.00004 against 5 rounds to 5.0000 and
    ''' passes, while 5.0001 fails.
    ''' </summary>
    Private Shared Function ValidateRowQuantity(ClientForm As Object, ClaveControl As Object) As Boolean

        Dim grdDat As DataGridView
        Dim dblUniCnt As Double
        Dim dblUEReq As Double

        Try
            grdDat = DirectCast(ClaveControl, DataGridView)
        Catch ex As Exception
            Return True
        End Try

        Try
            ' An empty quantity cell skips the comparison and passes.
            If Not String.IsNullOrEmpty(grdDat.CurrentRow.Cells(StringLookup.dc(-53288536)).Value) AndAlso grdDat.CurrentRow.Cells(StringLookup.dc(-53288536)).Value.ToString().Trim <> String.Empty Then
                dblUniCnt = CDbl(grdDat.CurrentRow.Cells(StringLookup.dc(-53288536)).Value)
                dblUEReq = CDbl(grdDat.CurrentRow.Cells("UESug").Value)
                If Math.Round(dblUniCnt, 4) > Math.Round(dblUEReq, 4) Then
                    MsgBox(String.Format("La cantidad a surtir no debe ser mayor a {0}", Math.Round(dblUEReq, 4)))
                    Return False
                End If
            End If

            Return True

        Catch ex As Exception
            MsgBox(String.Format(StringLookup.dc(-53330275), ex.Message))
        End Try

        ' Reached only through the Catch, so any conversion or cell error rejects the edit.
        Return False
    End Function

    ''' <summary>
    ''' Returns True when the row's price lies within the suggested minimum and maximum for the UC
    ''' article, or when the user answers Yes to the authorization prompt. The range is checked only
    ''' when FECHAINICIO is "SI". Other values, a Nothing Core, or an article query with no rows all
    ''' end at the final Return False.
    ''' </summary>
    Private Shared Function ConfirmPriceRange(ClientForm As Object, ClaveControl As Object) As Boolean

        Dim lsCad As String
        Dim dblPrecio As Double
        Dim dtResult As DataTable
        Dim dblMinSug As Double

        Dim objGrid As DataGridView

        Try
            objGrid = DirectCast(ClaveControl, DataGridView)

        Catch ex As Exception

            ' A sender that is not a grid passes unchecked.
            Return True

        End Try

        Dim strNumMon As String
        Dim dblMaxSug As Double
        Dim strFechaInicio As String
        Dim strNumArt As String

        Try
            strNumArt = objGrid.CurrentRow.Cells("UC").Value

        Catch ex As Exception

            ' If the UC cell cannot be read, the row passes unchecked.
            Return True

        End Try

        If Not ClientForm.Core Is Nothing Then

            lsCad = String.Empty

            strNumMon = ClientForm.Core.GetControl("Enc_Moneda").ToString().Trim

            Dim dtEsc As DataTable

            Try
                Dim strSqlCvtrUn As String = String.Format("EXECUTE procGET_CVTRUNVTA @NumMon = '{0}'", strNumMon)
                Dim objDatsCVt As CLS_BookDataset = New CLS_BookDataset(StringLookup.dc(-53333428), strSqlCvtrUn)
                strFechaInicio = objDatsCVt.HeaderTable.Rows(0)("FECHAINICIO")

            Catch ex As Exception

                MsgBox(String.Format("Error al validar la moneda: {0}" & vbNewLine & vbNewLine & "Script SQL Generado: " & vbNewLine & "{1}", ex.Message, lsCad))

                Return False

            End Try

            ' This comparison trims the value and tests for "SI", whereas
            ' Inventarios_ValidaUnidadSalida tests untrimmed text for "NO".
            If strFechaInicio.ToUpper().Trim = "SI" Then

                lsCad = "SELECT iNumEsc FROM STRUCTURA_EMPRESA_CONFIG"

                dtEsc = SqlHelper.ExecuteDatatable(lsCad, CONFIG.SystemConnectionString)

                ' The query is a looked-up prefix, then the config's iNumEsc, then a looked-up
                ' suffix. The article, with quotes doubled, fills the format placeholder.
                lsCad = String.Format(StringLookup.dc(-53282669) & dtEsc.Rows(0)("iNumEsc").ToString().Trim & StringLookup.dc(-53282626), Replace(strNumArt, "'", "''"))

                dtResult = SqlHelper.ExecuteDatatable(lsCad, CONFIG.SystemConnectionString)

                If Not dtResult Is Nothing AndAlso dtResult.Rows.Count > 0 Then

                    Try
                        Dim loRow As DataRow = dtResult.Rows(0)

                        dblPrecio = CDbl(objGrid.CurrentRow.Cells("Precio").Value)
                        dblMinSug = CDbl(loRow(StringLookup.dc(-53329476)).ToString())
                        dblMaxSug = CDbl(loRow(StringLookup.dc(-53329461)).ToString())

                        ' Prices below the minimum get the "menores" prompt and prices above the
                        ' maximum get the "mayores" prompt. A price equal to either bound passes.
                        ' Example: with min 80 and max 120, a price of 75 asks about 80, while 120
                        ' returns True. Yes returns True and No returns False.
                        If dblPrecio < dblMinSug Or dblPrecio > dblMaxSug Then

                            If dblPrecio < dblMinSug Then

                                Return MsgBox(String.Format("Es necesaria la autorización del Gerente de esta Sucursal para  poder operar precios  " &
                                                          "menores a {0}", dblMinSug.ToString()), MsgBoxStyle.YesNo) = MsgBoxResult.Yes

                            End If

                            Return MsgBox(String.Format("Es necesaria la autorización del Gerente de esta Sucursal para  poder operar precios  " &
                                                      "mayores a {0}", dblMaxSug.ToString()), MsgBoxStyle.YesNo) = MsgBoxResult.Yes

                        End If

                        Return True

                    Catch ex As Exception

                        ' A conversion failure, such as a non-numeric price or bound, is shown and
                        ' falls through to Return False.
                        MsgBox(StringLookup.dc(-53329832) & ex.Message)

                    End Try

                End If

            End If

        End If

        Return False
    End Function

    ''' <summary>
    ''' Returns False in every case, so a user whose Nivel is not 1 is refused even after answering
    ''' Yes.
    ''' </summary>
    Private Shared Function CanOverrideLimit(ClientForm As Object) As Boolean

        Return False

    End Function

    ''' <summary>
    ''' Runs up to three checks on the current row. First the price range, only when FECHAINICIO is
    ''' "SI" and the document header field reads "NO". Then a cost lookup. Then a check of the
    ''' margin between price and cost against the document's maximum. It returns True when every
    ''' check that runs passes. An empty UC shows a message and returns False.
    ''' </summary>
    Private Shared Function ValidateOutputRow(ClientForm As Object, ClaveControl As Object) As Boolean

        Dim sCon As String
        Dim loRow As DataRow
        Dim dtResult As DataTable
        Dim grdDat As DataGridView

        Try
            grdDat = DirectCast(ClaveControl, DataGridView)

        Catch ex As Exception
            Return True
        End Try

        Dim dblPrecio As Double
        Dim dblCosto As Double
        Dim dblDif As Double
        Dim strFechaInicio As String
        Dim dblMinSug As Double
        Dim dtEsc As DataTable
        Dim strNumArt As String

        Try
            strNumArt = grdDat.CurrentRow.Cells("UC").Value

        Catch ex As Exception
            Return True
        End Try

        Dim dblMaxSug As Double
        Dim strNumMon As String
        Dim dblMargenMax As Double
        Dim strSqlCvtrUn As String
        Dim dblCantidad As Double

        Try

            If Not String.IsNullOrEmpty(grdDat.CurrentRow.Cells("UC").Value) AndAlso grdDat.CurrentRow.Cells("UC").Value.ToString().Trim <> String.Empty Then

                Try
                    ' An empty or non-numeric Cantidad is swallowed, leaving dblCantidad at 0.
                    dblCantidad = CDbl(grdDat.CurrentRow.Cells("Cantidad").Value)
                Catch ex As Exception
                End Try

                ' With Core Nothing, all checks are skipped and the method returns True at the end
                ' of the UC branch.
                If Not ClientForm.Core Is Nothing Then

                    sCon = String.Empty

                    strNumMon = ClientForm.Core.GetControl("Enc_Moneda").ToString().Trim

                    Try
                        strSqlCvtrUn = String.Format("EXECUTE procGET_CVTRUNVTA @NumMon = '{0}'", strNumMon)

                        Dim objDatsCVt As CLS_BookDataset = New CLS_BookDataset(StringLookup.dc(-53333428), strSqlCvtrUn)
                        strFechaInicio = objDatsCVt.HeaderTable.Rows(0)("FECHAINICIO")

                    Catch ex As Exception

                        MsgBox(String.Format("Error al validar la moneda: {0}" & vbNewLine & vbNewLine & "Script SQL Generado: " & vbNewLine & "{1}", ex.Message, sCon))

                        Return False

                    End Try

                    If strFechaInicio IsNot Nothing AndAlso strFechaInicio.ToUpper().Trim = "SI" Then

                        Dim objDoc As CLS_Book_Document = New CLS_Book_Document(New CLS_Book().GetBook(StringLookup.dc(-53281204)))
                        objDoc.SetNumDocto(1)

                        ' The header field named by the looked-up key must read "NO" for the range
                        ' check to run.
                        If objDoc.dtEnc.Rows(0)(StringLookup.dc(-53329504)) = "NO" Then

                            sCon = "SELECT iNumEsc FROM STRUCTURA_EMPRESA_CONFIG"

                            dtEsc = SqlHelper.ExecuteDatatable(sCon, CONFIG.SystemConnectionString)

                            sCon = String.Format(String.Concat(StringLookup.dc(-53282669), dtEsc.Rows(0)("iNumEsc").ToString().Trim, StringLookup.dc(-53282626)), Replace(strNumArt, "'", "''"))

                            dtResult = SqlHelper.ExecuteDatatable(sCon, CONFIG.SystemConnectionString)

                            If Not dtResult Is Nothing AndAlso dtResult.Rows.Count > 0 Then

                                Try
                                    ' Both bounds start at 0 and stay 0 when their column is
                                    ' DBNull. With both at 0, any positive price exceeds the
                                    ' maximum and triggers the "mayores" prompt.
                                    dblMinSug = 0
                                    dblMaxSug = 0

                                    loRow = dtResult.Rows(0)

                                    dblPrecio = CDbl(grdDat.CurrentRow.Cells("Precio").Value)

                                    If Not IsDBNull(loRow(StringLookup.dc(-53329476))) Then
                                        dblMinSug = CDbl(loRow(StringLookup.dc(-53329476)).ToString())
                                    End If

                                    If Not IsDBNull(loRow(StringLookup.dc(-53329461))) Then
                                        dblMaxSug = CDbl(loRow(StringLookup.dc(-53329461)).ToString())
                                    End If

                                    If dblPrecio < dblMinSug Or dblPrecio > dblMaxSug Then

                                        If dblPrecio < dblMinSug Then

                                            If MsgBox(String.Format("Es necesaria la autorización del Gerente de esta Sucursal para  poder operar precios  " &
                                                                  "menores a {0}", dblMinSug.ToString()), MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then

                                                ' After a Yes, a user of Nivel 1 is accepted and any
                                                ' other level defers to CanOverrideLimit. DirectCast
                                                ' throws unless gUsuario is a CLS_ELEMENTO; the
                                                ' handler below catches it.
                                                If DirectCast(gUsuario, CLS_ELEMENTO).Nivel <> 1 Then

                                                    Return CanOverrideLimit(ClientForm)

                                                Else

                                                    Return True

                                                End If

                                            Else

                                                Return False

                                            End If

                                        Else

                                            If MsgBox(String.Format("Es necesaria la autorización del Gerente de esta Sucursal para  poder operar precios  " &
                                                                     "mayores a {0}", dblMaxSug.ToString()), MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then

                                                If DirectCast(gUsuario, CLS_ELEMENTO).Nivel <> 1 Then

                                                    Return CanOverrideLimit(ClientForm)

                                                Else

                                                    Return True

                                                End If

                                            Else

                                                Return False

                                            End If

                                        End If

                                    End If

                                Catch ex As Exception

                                    ' A failure in the range check is shown, and execution
                                    ' continues into the cost and margin checks instead of
                                    ' returning.
                                    MsgBox(StringLookup.dc(-53329832) & ex.Message)

                                End Try

                            End If

                        End If

                    End If

                    Try
                        ' The cost lookup runs whatever FECHAINICIO holds, using the same prefix,
                        ' iNumEsc and suffix query shape as the range check.
                        sCon = "SELECT iNumEsc FROM STRUCTURA_EMPRESA_CONFIG"

                        dtEsc = SqlHelper.ExecuteDatatable(sCon, CONFIG.SystemConnectionString)

                        sCon = String.Format(String.Concat(StringLookup.dc(-53282669), dtEsc.Rows(0)("iNumEsc").ToString().Trim, StringLookup.dc(-53282626)), Replace(strNumArt, "'", "''"))

                        dtResult = SqlHelper.ExecuteDatatable(sCon, CONFIG.SystemConnectionString)

                        If Not dtResult Is Nothing AndAlso dtResult.Rows.Count > 0 Then

                            loRow = dtResult.Rows(0)

                            Try
                                ' Cost starts as one looked-up column. When a second column is
                                ' positive, cost becomes a third column divided by it, for example
                                ' 500 / 4 = 125. Any conversion failure sets cost to 0, which
                                ' skips the margin check.
                                dblCosto = CDbl(loRow(StringLookup.dc(-53331499)).ToString())

                                If CDbl(loRow(StringLookup.dc(-53337307)).ToString()) > 0 Then
                                    dblCosto = CDbl(loRow(StringLookup.dc(-53337294)).ToString()) / CDbl(loRow(StringLookup.dc(-53337307)).ToString())
                                End If

                            Catch ex As Exception

                                dblCosto = 0

                            End Try

                        Else

                            ' An article with no lookup row rejects the edit without any message.
                            Return False

                        End If

                    Catch ex As Exception

                        MsgBox(String.Format(StringLookup.dc(-53337277), ex.Message, sCon))

                        Return False

                    End Try

                    Try
                        If strFechaInicio IsNot Nothing AndAlso strFechaInicio.ToUpper().Trim = "SI" AndAlso dblCosto > 0 Then

                            Dim objDocMargen As CLS_Book_Document = New CLS_Book_Document(New CLS_Book().GetBook(StringLookup.dc(-53281204)))
                            objDocMargen.SetNumDocto(1)

                            dblMargenMax = CDbl(objDocMargen.dtEnc.Rows(0)(StringLookup.dc(-53329760)))

                            dblPrecio = CDbl(grdDat.CurrentRow.Cells("Precio").Value)

                            ' The margin is the price-cost difference as a percent of price, made
                            ' positive. Example: price 100 and cost 125 give -25, then 25; against
                            ' a maximum of 20 the user is asked to confirm. A price of 0 gives an
                            ' infinite Double, which exceeds any finite maximum.
                            dblDif = (dblPrecio - dblCosto) * 100 / dblPrecio
                            dblDif = IIf(dblDif >= 0, dblDif, dblDif * -1)

                            If dblDif > dblMargenMax Then

                                ' Yes accepts and No rejects. A margin within the maximum falls
                                ' through to Return True.
                                Return MsgBox(String.Format(StringLookup.dc(-53337198), Math.Round(dblCosto, 5).ToString()), MsgBoxStyle.YesNo) = MsgBoxResult.Yes

                            End If

                        End If

                    Catch ex As Exception

                        MsgBox(String.Format(StringLookup.dc(-53337144), ex.Message, sCon))

                        Return False

                    End Try

                End If

                Return True

            End If

            ' Reached only when UC is empty; after the message the method falls to Return False.
            MessageBox.Show(String.Format(StringLookup.dc(-53337554), StringLookup.dc(-53321957)))

        Catch ex As Exception

            ' Any error outside the inner handlers is shown and the edit is rejected.
            MsgBox(String.Format(StringLookup.dc(-53337525), ex.Message))

        End Try

        Return False

    End Function

End Class

' Validates one container detail row of a book document as it is entered in a grid, reading
' balances from the database and writing derived values back into the current grid row.
' SaveBookRow takes the edit entity (linea) and the view, requires a movement type, looks up the
' process type for it and branches on "ENTRADA" or "SALIDA". Configuration, count, weight and
' stowage lookups run before the branch, and a duplicate-code check across all grid rows runs
' before any balance check. Rejections return False, usually after a message box. True keeps the
' row, sometimes after its quantity cell has been lowered to what is available.
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer

Partial Public Class xBook

    ''' <summary>
    ''' Valida los datos de un detalle
    ''' </summary>
    ''' <param name="linea">entity que representa la fila de una entity</param>
    ''' <param name="vista">vista donde se ejecutó el evento</param>
    ''' <returns>True/False según se realice la validación</returns>
    Private Shared Function SaveBookRow(ByVal linea As Object, ByVal vista As Object) As Boolean
        Dim vDgv As DataGridView
        ' vCont holds the count from the first scalar query. In an ENTRADA process it is added to
        ' the stock quantity to give the receivable balance.
        Dim vCont As Double = 0
        Dim vCant As Double = 0
        Dim vEstivas As String = String.Empty
        Dim vPesoNet As Double = 0
        Dim vPesoBruto As Double = 0
        ' vPesoTar is first loaded by a scalar query. In the ENTRADA branch it is overwritten with
        ' the available balance before it is compared or shown.
        Dim vPesoTar As Double = 0
        Dim vSql As String = String.Empty
        ' vSCDL stays empty unless the document text configuration supplies a non-blank
        ' doc_doctos. It is concatenated between looked-up SQL fragments, so when it is empty the
        ' fragments are simply joined.
        Dim vSCDL As String = String.Empty
        Dim vDataTable As DataTable
        Dim vDataTableDest As DataTable
        Dim vRow As DataRow
        Dim vRowDest As DataRow

        Try
            ' If the view is not a DataGridView the cast fails and the row is accepted without any
            ' validation.
            vDgv = CType(vista, DataGridView)
        Catch
            Return True
        End Try

        ' The current document's header is read later through dtEnc.Rows(0). If that table has no
        ' rows, those reads throw into the outer Catch, which rejects the row.
        Dim vobj As New BusinessLayer.CLS_Book_Document(New CLS_Book().GetBook(StringLookup.GetString(-53281204)))
        vobj.SetNumDocto(1) 'para obtener solo una hoja
        ' Without an edit entity row the check below, after the container code, tells the user.
        Dim vss As String = If(linea.EditEntityRow Is Nothing, Nothing, linea.EditEntityRow.Item("ssol_ntipos").ToString.Trim)
        ' "-99" counts as no movement type chosen. The row is rejected after the message.
        If vss IsNot Nothing AndAlso (vss = String.Empty Or vss = "-99") Then
            MessageBox.Show("Debe escoger un Tipo de Movimiento antes de agregar el detalle del documento.", String.Empty, MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return False
        End If
        Try
            ' Only a row with a non-blank container code is validated. A blank code skips
            ' everything and falls through to the final Return False with no message.
            If (Not String.IsNullOrEmpty(vDgv.CurrentRow.Cells("ccod_conte").Value)) AndAlso vDgv.CurrentRow.Cells("ccod_conte").Value.ToString.Trim <> String.Empty Then
                Dim vCodtain As String = vDgv.CurrentRow.Cells("ccod_conte").Value
                ' Single quotes are doubled because the code is placed inside SQL text built with
                ' String.Format. The unescaped vCodtain is kept for messages and for the grid
                ' duplicate check.
                Dim vCodtainSql As String = vCodtain.Replace("'", "''")
                Try
                    ' If the quantity cell cannot convert to Double, as with an empty or DBNull
                    ' value, the quantity counts as 0.
                    vCant = vDgv.CurrentRow.Cells("nnum_conte").Value
                Catch
                    vCant = 0
                End Try

                ' If the row gets here with no edit entity row, the message after this block is
                ' shown and the row is rejected.
                If linea.EditEntityRow IsNot Nothing Then
                    Dim vssoltipo As String = linea.EditEntityRow.Item("ssol_ntipos").ToString.Trim
                    Dim vsSolModo As String = linea.EditEntityRow.Item("ssub_nmodo").ToString.Trim

                    ' An empty mode is sent to the queries as "-99", the same marker used for an
                    ' unchosen movement type.
                    If vsSolModo = String.Empty Then vsSolModo = "-99"

                    Dim vsSql As String = String.Format(StringLookup.GetString(-53322882), "ssol_ntipos", vssoltipo)
                    Dim vTipoProc As String

                    Try
                        ' The process type is read from the first header row for the selected
                        ' movement type. An empty result throws here, is reported together with
                        ' the query text, and rejects the row.
                        vTipoProc = New LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.CLS_BookDataset(
                                                                StringLookup.GetString(-53333428), vsSql).HeaderTable.Rows(0)("stip_nproc")
                    Catch ex As Exception
                        MsgBox(String.Format("Ocurrió un error al obtener datos para la validación de este detalle: {0} [{1}]", ex.Message, vsSql))
                        Return False
                    End Try

                    vSql = "select comprobante_ingreso,comprobante_salida,A.doc_doctos,B.doc_nro" & _
                            " from PARAMETRIZACION_DOCUMENTO_TXT A , COD_BOOK B where A.idphase=B.idphase AND A.idbook=B.idbook"
                    Dim dtConfDocTxt As DataTable = ProcLorvavex.DataAccess.SqlHelper.ExecuteDatatable(vSql, ProcLorvavex.[GLOBAL].CONFIG.SystemConnectionString)
                    ' Only the first configuration row is read, and only when its doc_doctos is
                    ' non-blank.
                    If dtConfDocTxt IsNot Nothing AndAlso dtConfDocTxt.Rows.Count > 0 AndAlso dtConfDocTxt.Rows(0)("doc_doctos").ToString.Trim <> String.Empty Then
                        vSCDL = dtConfDocTxt.Rows(0)("doc_doctos").ToString.Trim
                    End If
                    vSql = String.Format(StringLookup.GetString(-53333300), vsSolModo.Replace("'", "''"), vCodtainSql, vssoltipo.Replace("'", "''"))
                    ' Each scalar result passes through CDbl or CStr. A DBNull result throws, and
                    ' the outer handler reports whatever query text vSql last held.
                    vCont = CDbl(ProcLorvavex.DataAccess.SqlHelper.ExecuteScalar(vSql, ProcLorvavex.[GLOBAL].CONFIG.SystemConnectionString))
                    vSql = String.Format(StringLookup.GetString(-53333570) & vSCDL & StringLookup.GetString(-53282626), vCodtainSql)
                    vPesoTar = CDbl(ProcLorvavex.DataAccess.SqlHelper.ExecuteScalar(vSql, ProcLorvavex.[GLOBAL].CONFIG.SystemConnectionString))
                    vSql = String.Format(StringLookup.GetString(-53323221) & vSCDL & StringLookup.GetString(-53282626), vCodtainSql)
                    vEstivas = CStr(ProcLorvavex.DataAccess.SqlHelper.ExecuteScalar(vSql, ProcLorvavex.[GLOBAL].CONFIG.SystemConnectionString))
                    ' The stowage value is always written to the grid. The net and gross weights
                    ' below are written only in two cases.
                    vDgv.CurrentRow.Cells(StringLookup.GetString(-53323190)).Value = vEstivas
                    vSql = String.Format(StringLookup.GetString(-53323176) & vSCDL & StringLookup.GetString(-53282626), vCodtainSql)
                    vPesoNet = CDbl(ProcLorvavex.DataAccess.SqlHelper.ExecuteScalar(vSql, ProcLorvavex.[GLOBAL].CONFIG.SystemConnectionString))
                    vSql = String.Format(StringLookup.GetString(-53323134) & vSCDL & StringLookup.GetString(-53282626), vCodtainSql)
                    vPesoBruto = CDbl(ProcLorvavex.DataAccess.SqlHelper.ExecuteScalar(vSql, ProcLorvavex.[GLOBAL].CONFIG.SystemConnectionString))
                    Dim vTablaEnc As String = LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.Functions.GetHeaderTableName(StringLookup.GetString(-53281158))
                    Dim vValorEnc As String = linea.EditEntityRow.Item(StringLookup.GetString(-53281232)).ToString.Trim
                    ' Weights are copied into the row when no header table name is found or when
                    ' the header value is blank. When both are present, any weights already in the
                    ' row are left as they are.
                    If String.IsNullOrEmpty(vTablaEnc) Then
                        vDgv.CurrentRow.Cells(StringLookup.GetString(-53282590)).Value = vPesoNet
                        vDgv.CurrentRow.Cells(StringLookup.GetString(-53281017)).Value = vPesoBruto
                    ElseIf vValorEnc.Length = 0 Then
                        vDgv.CurrentRow.Cells(StringLookup.GetString(-53282590)).Value = vPesoNet
                        vDgv.CurrentRow.Cells(StringLookup.GetString(-53281017)).Value = vPesoBruto
                    End If
                    Try
                        For Each vFila As DataGridViewRow In vDgv.Rows
                            ' Any other grid row with the same container code rejects this one;
                            ' rows whose code cell is DBNull are skipped. The comparison uses the
                            ' unescaped code.
                            If vFila.Index <> vDgv.CurrentRow.Index AndAlso Not IsDBNull(vFila.Cells("ccod_conte").Value) AndAlso vFila.Cells("ccod_conte").Value = vCodtain Then
                                MsgBox(String.Format(StringLookup.GetString(-53323646), vCodtain))
                                Return False
                            End If
                        Next
                    Catch ex As Exception
                        MsgBox(String.Format(StringLookup.GetString(-53333528), ex.Message, vSql))
                        Return False
                    End Try
                    'Valida cantidades con saldos
                    If vTipoProc.ToUpper = "ENTRADA" Then
                        ' The stock row for the code is required. Without one, the receipt is
                        ' rejected with no message at the Else below.
                        vSql = String.Format(StringLookup.GetString(-53333955) & vSCDL & StringLookup.GetString(-53282626), vCodtainSql)
                        vDataTable = ProcLorvavex.DataAccess.SqlHelper.ExecuteDatatable(vSql, ProcLorvavex.[GLOBAL].CONFIG.SystemConnectionString)
                        If vDataTable IsNot Nothing AndAlso vDataTable.Rows.Count > 0 Then
                            vRow = vDataTable.Rows(0)
                            'Si la cantidad afectada es mayor a la que hay en inventario no debe de dejar avanzar
                            vPesoTar = CType(vRow("Dpe_ncan"), Double) + vCont
                            ' The available balance is the stock quantity plus vCont. For example,
                            ' Dpe_ncan 5 and vCont 2 give 7: a quantity of 9 is refused and the
                            ' cell is reset to 7. A balance of 0 or less resets the cell to 0.
                            If vCant > vPesoTar Then
                                MessageBox.Show(String.Format("No existe saldos suficientes para recibir [{0}]" & vbCrLf & "El saldo actual es de:{1}", vCodtain, vPesoTar), _
                                                "Saldos", MessageBoxButtons.OK, MessageBoxIcon.Information)
                                vDgv.CurrentRow.Cells("nnum_conte").Value = vPesoTar
                                If vPesoTar <= 0 Then
                                    vDgv.CurrentRow.Cells("nnum_conte").Value = 0
                                End If
                                Return False
                            End If
                            ' The unit value is the stock's Dpe_ncanpro divided by Dpe_ncan,
                            ' rounded to five decimals. For example, 10 and 3 give 3.33333.
                            vDgv.CurrentRow.Cells("ncanuni_ent").Value = Math.Round(CType(vRow("Dpe_ncanpro"), Double) / CType(vRow("Dpe_ncan"), Double), 5)
                            'cuando el valor afactar es el mismo que el invtario por medio de divido da 0.999999999999..13874287483
                            'para evitar que cambie y quede el mismo valor se hace este caso especial.
                            If vPesoTar = vCant Then
                                vDgv.CurrentRow.Cells("ncanuni_ent").Value = CType(vRow("Dpe_ncanpro"), Double) / vCant
                            End If
                            ' Line totals are recalculated only on this accepted receipt path,
                            ' after the unit value cell has been set.
                            CalculateLineTotals(linea, vista)
                        Else
                            Return False
                        End If
                        'traslado entidades
                        Dim vid_bodorig As Integer = CType(vobj.dtEnc.Rows(0).Item("iid_borige").ToString, Integer)
                        If CType(vssoltipo, Double) = vid_bodorig Then
                            Dim vId_bodDest As Integer = CInt(linea.EditEntityRow.Item("iid_bodest").ToString.Trim)
                            vSql = String.Format(StringLookup.GetString(-53332201), vId_bodDest.ToString, vCodtainSql, vobj.dtEnc.Rows(0).Item("iid_modorig"))
                            vDataTable = ProcLorvavex.DataAccess.SqlHelper.ExecuteDatatable(vSql, ProcLorvavex.[GLOBAL].CONFIG.SystemConnectionString)
                            If vDataTable IsNot Nothing AndAlso vDataTable.Rows.Count > 0 Then
                                Dim vQtySaldoBodDest_Transparente As Double = 0
                                Dim vtotalSaldosBodOrig As Double = 0 'total de saldos de un codigo en bodega origen (suma de las subbodegas)
                                Dim vcantNogestionados As Double = 0 'saldos q no han sido gestionados
                                vRow = vDataTable.Rows(0)
                                ' The origin total comes from the first row of the origin query.
                                ' The destination query is optional, and its quantity defaults to
                                ' 0 when there is no row or the value cannot be converted.
                                vtotalSaldosBodOrig = CType(vRow.Item("nnum_conte"), Double)
                                vSql = String.Format(StringLookup.GetString(-53332453), vId_bodDest.ToString, vCodtainSql, vid_bodorig.ToString, vsSolModo.Replace("'", "''"))
                                vDataTableDest = ProcLorvavex.DataAccess.SqlHelper.ExecuteDatatable(vSql, ProcLorvavex.[GLOBAL].CONFIG.SystemConnectionString)
                                If vDataTableDest IsNot Nothing AndAlso vDataTableDest.Rows.Count > 0 Then
                                    vRowDest = vDataTableDest.Rows(0)
                                    Try
                                        vQtySaldoBodDest_Transparente = CType(vRowDest.Item("nnum_conte"), Double)
                                    Catch
                                        vQtySaldoBodDest_Transparente = 0
                                    End Try
                                End If
                                'validacion al digitar la cantidad REQ por la bodega no puede ser mayor a lo q hay
                                vcantNogestionados = vtotalSaldosBodOrig - vQtySaldoBodDest_Transparente
                                ' Pending is the origin total minus the destination quantity. With
                                ' 10 and 4 pending is 6: a quantity of 8 is lowered to 6 in the
                                ' cell and the row is still accepted, but a pending amount of 0 or
                                ' less rejects it.
                                If vCant > vcantNogestionados Then
                                    If vcantNogestionados > 0 Then
                                        MsgBox(String.Format("No hay pendientes por gestionar suficientes. Disponibles: {0}", vcantNogestionados.ToString))
                                        ' Only the grid cell is lowered here. vCant keeps the
                                        ' typed amount, and the function goes on to accept the
                                        ' row.
                                        vDgv.CurrentRow.Cells("nnum_conte").Value = vcantNogestionados
                                    Else
                                        MsgBox("No hay pendientes para gestionar")
                                        Return False
                                    End If
                                End If
                                ' This overwrites the unit value computed from stock above with
                                ' the origin balance row's value, rounded to five decimals.
                                vDgv.CurrentRow.Cells("ncanuni_ent").Value = Math.Round(vRow("ncanuni_ent"), 5)
                            Else
                                MsgBox(StringLookup.GetString(-53332577))
                                Return False
                            End If
                        End If
                    End If
                    If vTipoProc.ToUpper = "SALIDA" Then
                        ' A blank header id becomes 0 before CInt, so it matches only a movement
                        ' type that converts to 0.
                        Dim vIdBodEnvio As Integer = CInt(IIf(vobj.dtEnc.Rows(0).Item(StringLookup.GetString(-53332527)).ToString.Trim = String.Empty, 0, vobj.dtEnc.Rows(0).Item(StringLookup.GetString(-53332527)).ToString))
                        Dim vIdModOrig As Integer = CInt(IIf(vobj.dtEnc.Rows(0).Item("iid_modorig").ToString.Trim = String.Empty, 0, vobj.dtEnc.Rows(0).Item("iid_modorig").ToString))
                        Dim vIdModDest As Integer = CInt(IIf(vobj.dtEnc.Rows(0).Item(StringLookup.GetString(-53281179)).ToString.Trim = String.Empty, 0, vobj.dtEnc.Rows(0).Item(StringLookup.GetString(-53281179)).ToString))
                        Dim vModoEspecial1 As Integer = 14
                        Dim vModoEspecial2 As Integer = 15
                        ' The three checks that follow are separate Ifs, so a type that matches
                        ' more than one of them runs each matching check in turn.
                        If CType(vssoltipo, Double) = vIdBodEnvio Then 'traslado entidades
                            ' This follows the same pending-balance rule as the receipt transfer,
                            ' but the destination column, mode column and query texts come from
                            ' other lookup keys.
                            Dim vId_bodDest As Integer = CInt(linea.EditEntityRow.Item(StringLookup.GetString(-53332507)).ToString.Trim)
                            vSql = String.Format(StringLookup.GetString(-53332495), vId_bodDest.ToString, vCodtainSql, vobj.dtEnc.Rows(0).Item(StringLookup.GetString(-53332741)))
                            vDataTable = ProcLorvavex.DataAccess.SqlHelper.ExecuteDatatable(vSql, ProcLorvavex.[GLOBAL].CONFIG.SystemConnectionString)
                            If vDataTable IsNot Nothing AndAlso vDataTable.Rows.Count > 0 Then
                                Dim vQtySaldoBodDest_Transparente As Double = 0
                                Dim vtotalSaldosBodOrig As Double = 0
                                Dim vcantNogestionados As Double = 0
                                vRow = vDataTable.Rows(0)
                                vtotalSaldosBodOrig = CType(vRow.Item("nnum_conte"), Double)
                                ' The mode is read again from the edit row before the destination
                                ' query. This replaces the earlier value and its "-99" default, so
                                ' a blank mode stays blank here.
                                vsSolModo = linea.EditEntityRow.Item(StringLookup.GetString(-53331185)).ToString.Trim
                                vSql = String.Format(StringLookup.GetString(-53331169), vId_bodDest.ToString, vCodtainSql, vIdBodEnvio.ToString, vsSolModo.Replace("'", "''"))
                                vDataTableDest = ProcLorvavex.DataAccess.SqlHelper.ExecuteDatatable(vSql, ProcLorvavex.[GLOBAL].CONFIG.SystemConnectionString)
                                If vDataTableDest IsNot Nothing AndAlso vDataTableDest.Rows.Count > 0 Then
                                    vRowDest = vDataTableDest.Rows(0)
                                    Try
                                        vQtySaldoBodDest_Transparente = CType(vRowDest.Item("nnum_conte"), Double)
                                    Catch
                                        vQtySaldoBodDest_Transparente = 0
                                    End Try
                                End If
                                vcantNogestionados = vtotalSaldosBodOrig - vQtySaldoBodDest_Transparente
                                ' As in the receipt transfer, nothing left pending rejects the row.
                                If vCant > vcantNogestionados Then
                                    If vcantNogestionados > 0 Then
                                        MsgBox(String.Format("No hay pendientes por gestionar suficientes. Disponibles: {0}", vcantNogestionados.ToString))
                                        vDgv.CurrentRow.Cells("nnum_conte").Value = vcantNogestionados
                                    Else
                                        MsgBox("No hay pendientes para gestionar")
                                        Return False
                                    End If
                                End If
                                vDgv.CurrentRow.Cells("ncanuni_ent").Value = Math.Round(vRow("ncanuni_ent"), 5)
                            Else
                                MsgBox(StringLookup.GetString(-53331410))
                                Return False
                            End If
                        End If
                        If CType(vssoltipo, Double) = vIdModOrig Or CType(vssoltipo, Double) = vIdModDest Then
                            ' When the type equals the header's origin or destination mode, a
                            ' value is looked up by document configuration and code. It fills the
                            ' unit value cell only when that cell is blank. A missing row rejects
                            ' the line with no message.
                            vSql = String.Format(StringLookup.GetString(-53331357), vSCDL, vCodtainSql)
                            vDataTable = ProcLorvavex.DataAccess.SqlHelper.ExecuteDatatable(vSql, ProcLorvavex.[GLOBAL].CONFIG.SystemConnectionString)
                            Dim vValorUnitario As Double = 0
                            If vDataTable IsNot Nothing AndAlso vDataTable.Rows.Count > 0 Then
                                If vDgv.CurrentRow.Cells("ncanuni_ent").Value.ToString.Trim = String.Empty Then
                                    vValorUnitario = CDbl(vDataTable.Rows(0)(0).ToString)
                                    vDgv.CurrentRow.Cells("ncanuni_ent").Value = vValorUnitario
                                End If
                            Else
                                Return False
                            End If
                        End If
                        If CType(vssoltipo, Double) = vModoEspecial1 Or CType(vssoltipo, Double) = vModoEspecial2 Then
                            Dim vId_bodDest As Integer = CInt(linea.EditEntityRow.Item(StringLookup.GetString(-53332507)).ToString.Trim)
                            ' Unlike the transfer above, this origin query takes a looked-up
                            ' constant as its third argument instead of a header value.
                            vSql = String.Format(StringLookup.GetString(-53332495), vId_bodDest.ToString, vCodtainSql, StringLookup.GetString(-53331287))
                            vDataTable = ProcLorvavex.DataAccess.SqlHelper.ExecuteDatatable(vSql, ProcLorvavex.[GLOBAL].CONFIG.SystemConnectionString)
                            If vDataTable IsNot Nothing AndAlso vDataTable.Rows.Count > 0 Then
                                Dim vQtySaldoBodDest_Transparente As Double = 0
                                Dim vtotalSaldosBodOrig As Double = 0
                                Dim vcantNogestionados As Double = 0
                                vRow = vDataTable.Rows(0)
                                vtotalSaldosBodOrig = CType(vRow.Item("nnum_conte"), Double)
                                vsSolModo = linea.EditEntityRow.Item(StringLookup.GetString(-53331185)).ToString.Trim
                                ' The special type itself, 14 or 15, is passed as the origin.
                                vSql = String.Format(StringLookup.GetString(-53331169), vId_bodDest.ToString, vCodtainSql, CType(vssoltipo, Double), vsSolModo.Replace("'", "''"))
                                vDataTableDest = ProcLorvavex.DataAccess.SqlHelper.ExecuteDatatable(vSql, ProcLorvavex.[GLOBAL].CONFIG.SystemConnectionString)
                                If vDataTableDest IsNot Nothing AndAlso vDataTableDest.Rows.Count > 0 Then
                                    vRowDest = vDataTableDest.Rows(0)
                                    Try
                                        vQtySaldoBodDest_Transparente = CType(vRowDest.Item("nnum_conte"), Double)
                                    Catch
                                        vQtySaldoBodDest_Transparente = 0
                                    End Try
                                End If
                                vcantNogestionados = vtotalSaldosBodOrig - vQtySaldoBodDest_Transparente
                                If vCant > vcantNogestionados Then
                                    If vcantNogestionados > 0 Then
                                        MsgBox(String.Format("No hay pendientes por gestionar suficientes. Disponibles: {0}", vcantNogestionados.ToString))
                                        vDgv.CurrentRow.Cells("nnum_conte").Value = vcantNogestionados
                                    Else
                                        MsgBox("No hay pendientes para gestionar")
                                        Return False
                                    End If
                                End If
                                vDgv.CurrentRow.Cells("ncanuni_ent").Value = Math.Round(vRow("ncanuni_ent"), 5)
                            Else
                                MsgBox(StringLookup.GetString(-53331410))
                                Return False
                            End If
                        End If
                    End If
                    ' Every path that passes the process-specific checks accepts the row. This
                    ' includes types that match none of them and process types other than ENTRADA
                    ' and SALIDA.
                    Return True
                End If
                ' This message is shown only when a container code is present but there is no edit
                ' entity row. Control then reaches the final Return False.
                MessageBox.Show(String.Format("Debe escoger un {0} antes de agregar el detalle del documento.", StringLookup.GetString(-53321957)))
            End If
        Catch ex As Exception
            ' Any unexpected error is shown with whatever query text vSql last held, and the row
            ' is then rejected.
            MsgBox(String.Format("Ocurrió un error al validar este detalle: {0} [{1}]", ex.Message, vSql))
            Return False
        End Try
        ' Reached when the container code is blank, or after the missing-header message.
        Return False
    End Function
End Class

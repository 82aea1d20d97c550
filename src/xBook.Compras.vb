' Validates and totals the current row of a purchase document grid. Header values come through the
' late-bound owner's Fields object, and control data comes from document 1 of the BoCtrl book.
' ValidateDocumentAmounts and ValidatePositiveQuantity check the price and amount cells of the
' current row, showing a message and returning False when a rule fails. CalculateDocumentTotals
' recomputes the current row's line values, sums them over every grid row, applies the header
' discounts and writes the footer totals and net payable back to the owner. All three return True
' when grid is not a DataGridView, and return the default False after reporting a caught
' exception.
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer

Partial Public Class xBook
    ''' <summary>
    ''' Checks the current row's unit price only when the BoCtrl header's nproveedor_id equals the
    ''' NIT typed in cIngred_C, the precio_unitario column is visible, and both precio_unitario and
    ''' monto hold non-blank text; otherwise it returns True without checking.
    ''' </summary>
    Private Shared Function ValidateDocumentAmounts(ByVal owner As Object, ByVal grid As Object) As Boolean
        'Validaciones de la grilla principal
        Dim do_DGV As DataGridView
        Try
            ' A grid of any other type makes the cast throw, and validation is skipped by
            ' returning True.
            do_DGV = DirectCast(grid, DataGridView)
        Catch ex As Exception
            Return True
        End Try
        Try
            Dim dt As New DataTable
            Dim dtDetalle As New DataTable
            Dim Nit As String = owner.Fields.GetText("cIngred_C").ToString.Trim
            Dim cbc As New CLS_Book_Document(New CLS_Book().GetBook("BoCtrl"))
            ' Document 1 of the BoCtrl book supplies the header row dtEnc whose provider id is
            ' compared with the NIT below.
            cbc.SetNumDocto(1)
            If Not (cbc.dtEnc Is Nothing) Then
                If cbc.dtEnc.Rows.Count > 0 Then
                    If cbc.dtEnc.Rows(0).Item("nproveedor_id") = Nit Then
                        If do_DGV.Columns("precio_unitario").Visible Then
                            If Not String.IsNullOrEmpty(do_DGV.CurrentRow.Cells("precio_unitario").Value) Then
                                If Not do_DGV.CurrentRow.Cells("precio_unitario").Value.ToString.Trim = String.Empty Then
                                    If Not String.IsNullOrEmpty(do_DGV.CurrentRow.Cells("monto").Value) Then
                                        If Not do_DGV.CurrentRow.Cells("monto").Value.ToString.Trim = String.Empty Then
                                            'variables
                                            Dim PrecioUnitario As Double = 0.0
                                            Dim Monto As Double = 0.0
                                            Dim PrecioOriginal As Double = 0.0

                                            PrecioUnitario = do_DGV.CurrentRow.Cells("precio_unitario").Value 'Precio unitario
                                            'Precio unitario menor a 0
                                            If PrecioUnitario < 0 Then
                                                MsgBox("El precio unitario no puede ser menor a 0.")
                                                Return False
                                            End If
                                            Monto = do_DGV.CurrentRow.Cells("monto").Value
                                            ' The price may not exceed precio_unitario_ori; on
                                            ' failure the price cell is overwritten with the monto
                                            ' value before returning False.
                                            PrecioOriginal = do_DGV.CurrentRow.Cells("precio_unitario_ori").Value 'Precio unitario original
                                            'Precio unitario mayor al precio original

                                            If PrecioUnitario > PrecioOriginal Then
                                                MsgBox("El valor del precio unitario no puede ser mayor al precio original.")
                                                do_DGV.CurrentRow.Cells("precio_unitario").Value = Monto
                                                Return False
                                            End If
                                            ' When the price passes, the net price and the
                                            ' difference are stored, e.g. monto 100 and price 90
                                            ' give precio_unitario_neto 90 and por_desc_fin 10.
                                            do_DGV.CurrentRow.Cells("precio_unitario_neto").Value = PrecioUnitario
                                            do_DGV.CurrentRow.Cells("por_desc_fin").Value = Monto - PrecioUnitario
                                        End If
                                    End If
                                End If
                            End If
                        End If


                    End If
                End If

            End If
            ' Reached also when any precondition above fails, so a skipped check counts as valid.
            Return True

        Catch ex As Exception
            ' After the message the function ends without a Return, so Visual Basic returns the
            ' default False.
            MsgBox(String.Format("Validaciones : {0}", ex.Message))
        End Try

    End Function

    ''' <summary>
    ''' Rejects a monto of zero or less in the current row, resetting the cell to 0; a blank monto
    ''' passes.
    ''' </summary>
    Private Shared Function ValidatePositiveQuantity(ByVal owner As Object, ByVal grid As Object) As Boolean
        Dim do_DGV As DataGridView
        Try
            do_DGV = DirectCast(grid, DataGridView)
        Catch ex As Exception
            Return True
        End Try
        Try
            If Not String.IsNullOrEmpty(do_DGV.CurrentRow.Cells("monto").Value) Then
                If Not do_DGV.CurrentRow.Cells("monto").Value.ToString.Trim = String.Empty Then
                    Dim valor As Double = do_DGV.CurrentRow.Cells("monto").Value
                    If valor <= 0 Then
                        MsgBox("El valor del precio unitario debe ser mayor a 0")
                        do_DGV.CurrentRow.Cells("monto").Value = 0
                        Return False
                    End If
                End If

            End If
            ' Reached for a positive or blank monto.
            Return True

        Catch ex As Exception
            MsgBox(String.Format("Validaciones: {0}", ex.Message))
        End Try

    End Function

    ''' <summary>
    ''' Recomputes the current row and the document footer; nothing is calculated until the provider
    ''' NIT is filled and the current row has non-blank, non-DBNull monto and cantidad.
    ''' </summary>
    Private Shared Function CalculateDocumentTotals(ByVal owner As Object, ByVal grid As Object) As Boolean

        Dim do_DGV As DataGridView
        Try
            Try
                do_DGV = DirectCast(grid, DataGridView)
            Catch ex As Exception
                Return True
            End Try
            ' The BoCtrl header row maps NIT values to the grid column that acts as the taxable
            ' base.
            Dim cbc As New CLS_Book_Document(New CLS_Book().GetBook("BoCtrl"))
            cbc.SetNumDocto(1)
            Dim Nit As String = owner.Fields.GetText("cIngred_C").ToString.Trim
            Dim Descuento_Comercial As String = owner.Fields.GetText("cIngred_D").ToString.Trim
            'Validar Nit
            If Nit = String.Empty Or Nit = "-" Then
                ' A missing NIT is reported but still returns True, so the caller is not blocked.
                MessageBox.Show("Falta digitar el nit del proveedor", String.Empty, MessageBoxButtons.OK, MessageBoxIcon.Information)
                Return True
            End If

            Dim DPF As Double = 0.0
            Dim TotalDescFin1 As Double = 0.0
            Dim TotalDescFin2 As Double = 0.0
            Dim DescuentoComercial As Double = 0.0
            Dim DFA As Double = 0.0
            Dim Subtotal As Double = 0.0
            Dim TotalGeneral As Double = 0.0
            Dim TotalDescComercial As Double = 0.0
            Dim ValorDescComercial As Double = 0.0
            ' cIngred_D3 selects how cIngred_D1 is applied as the header commercial discount in
            ' the Select Case further down.
            Dim TipoDescComercial As String = owner.Fields.GetText("cIngred_D3").ToString.Trim
            If Not String.IsNullOrEmpty(owner.Fields.GetText("cIngred_D1")) Then
                ValorDescComercial = owner.Fields.GetText("cIngred_D1")
            End If

            Dim SubtotalImponible As Double = 0.0
            Dim Cantidad As Double = 0.0
            Dim TotalLinea As Double = 0.0

            'Procesar detalle
            If Not Convert.ToString(do_DGV.CurrentRow.Cells("monto").Value).Trim = String.Empty Then
                ' Both checks guard against blank text first and DBNull next; if either fails, no
                ' totals are recomputed and True is returned.
                If Not Convert.ToString(do_DGV.CurrentRow.Cells("cantidad").Value).Trim = String.Empty Then

                    If Not IsDBNull(do_DGV.CurrentRow.Cells("monto").Value) Then
                        If Not IsDBNull(do_DGV.CurrentRow.Cells("cantidad").Value) Then
                            'Realizar validaciones
                            If ValidateRowValues(owner, grid) = False Then
                                ' ValidateRowValues can stop the calculation; its False result is
                                ' passed through unchanged.
                                Return False
                            End If
                            ' The base is monto when the NIT matches ningred_1, 2, 4 or 5, costo
                            ' when it matches ningred_3, and stays 0 for any other NIT.
                            If cbc.dtEnc.Rows(0).Item("ningred_1") = Nit OrElse cbc.dtEnc.Rows(0).Item("ningred_2") = Nit OrElse cbc.dtEnc.Rows(0).Item("ningred_4") = Nit OrElse cbc.dtEnc.Rows(0).Item("ningred_5") = Nit Then
                                SubtotalImponible = do_DGV.CurrentRow.Cells("monto").Value
                            Else
                                If cbc.dtEnc.Rows(0).Item("ningred_3") = Nit Then
                                    SubtotalImponible = do_DGV.CurrentRow.Cells("costo").Value
                                End If
                            End If

                            Cantidad = do_DGV.CurrentRow.Cells("cantidad").Value
                            Dim DesF As String = owner.Fields.GetText("cIngred_D2").ToString.Trim

                            Dim DesFinAdi As Double
                            ' A blank or non-numeric cIngred_E makes CDbl throw, which is treated
                            ' as a 0 percent extra discount.
                            Try
                                DesFinAdi = CDbl(owner.Fields.GetText("cIngred_E").ToString.Trim)
                            Catch ex As Exception
                                DesFinAdi = 0.0
                            End Try
                            Try
                                ' DPF starts from the value already shown in N_DESC_FINAN; only
                                ' the DTS and DCT modes below replace it.
                                DPF = CDbl(owner.Fields.GetText("N_DESC_FINAN").ToString.Trim)
                            Catch ex As Exception
                                DPF = 0.0
                            End Try
                            ' The line total is the base times the quantity, e.g. 50 × 4 = 200.
                            TotalLinea = SubtotalImponible * Cantidad

                            do_DGV.CurrentRow.Cells("por_desc_fin_total").Value = Math.Round(TotalLinea, 5)

                            Dim PDD As Double = 0.0
                            Dim PDC As Double = 0.0
                            If Not IsDBNull(do_DGV.CurrentRow.Cells("por_descuento_comer").Value) Then
                                PDD = do_DGV.CurrentRow.Cells("por_descuento_comer").Value
                            End If
                            If Not IsDBNull(do_DGV.CurrentRow.Cells("por_desc_fin_adi").Value) Then
                                PDC = do_DGV.CurrentRow.Cells("por_desc_fin_adi").Value
                            End If
                            ' Both line discounts are percentages of the line total: with 200,
                            ' por_descuento_comer 10 gives desc_fin_1 20 and por_desc_fin_adi 5
                            ' gives desc_fin_2 10.
                            DescuentoComercial = Math.Round(((PDD / 100) * (SubtotalImponible * Cantidad)), 5)
                            DFA = Math.Round(((PDC / 100) * (SubtotalImponible * Cantidad)), 5)
                            '=====================================
                            do_DGV.CurrentRow.Cells("desc_fin_1").Value = DescuentoComercial
                            do_DGV.CurrentRow.Cells("desc_fin_2").Value = DFA

                            Dim TDC As Double
                            Dim TPI As Double = 0.0
                            Dim TPD As Double = 0.0

                            ' Totals are rebuilt from every grid row, so rows not being edited
                            ' keep the values they were given when they were current.
                            For Each fil As DataGridViewRow In do_DGV.Rows
                                ' A cell that cannot be converted counts as 0, so empty or new
                                ' rows do not stop the sum.
                                Try
                                    TDC = fil.Cells("por_desc_fin_total").Value
                                Catch ex As Exception
                                    TDC = 0
                                End Try

                                Try
                                    TPI = fil.Cells("desc_fin_1").Value
                                Catch ex As Exception
                                    TPI = 0
                                End Try
                                Try
                                    TPD = fil.Cells("desc_fin_2").Value
                                Catch ex As Exception
                                    TPD = 0
                                End Try


                                Subtotal += TDC
                                TotalDescFin1 += TPI
                                TotalDescFin2 += TPD

                            Next

                            ' DTS applies cIngred_D1 as a percentage of the subtotal, DCT uses it
                            ' as a fixed amount, and any other type leaves the commercial discount
                            ' at 0.
                            Select Case TipoDescComercial
                                Case " - "
                                    TotalDescComercial = 0.0
                                Case "DTS"
                                    TotalDescComercial = Subtotal * (ValorDescComercial / 100)
                                Case "DCT"
                                    TotalDescComercial = ValorDescComercial
                            End Select

                            ' DTS computes the financial discount as cIngred_E percent of the
                            ' subtotal after the commercial discount, e.g. (1000 − 100) × 2% = 18.
                            If DesF = "DTS" Then
                                DPF = (Subtotal - TotalDescComercial) * (DesFinAdi / 100)
                                owner.Fields.SetEnabled("N_DESC_FINAN", True)
                            End If
                            ' DCT takes the sum of desc_fin_1 over all rows as the financial
                            ' discount.
                            If DesF = "DCT" Then
                                DPF = TotalDescFin1
                                owner.Fields.SetEnabled("N_DESC_FINAN", True)
                            End If
                            ' DSC locks N_DESC_FINAN and keeps the value read from it; any other
                            ' mode keeps that value too without changing the field's enabled
                            ' state.
                            If DesF = "DSC" Then
                                owner.Fields.SetEnabled("N_DESC_FINAN", False)
                            End If

                            ' Continuing the example, a subtotal of 1000, financial discount 18,
                            ' commercial discount 100 and desc_fin_2 total 10 give 1000 + 18 − 100
                            ' + 10 = 928.
                            TotalGeneral = Subtotal + DPF - TotalDescComercial + TotalDescFin2

                            ' Footer values are written rounded to five decimals, matching the
                            ' rounding applied to the row cells.
                            owner.Fields.SetText("N_LIB_DESC_CONT", Math.Round(Subtotal, 5).ToString)
                            owner.Fields.SetText("N_TOT_LIB_DESC", Math.Round(TotalDescComercial, 5).ToString)
                            owner.Fields.SetText("N_DESC_FINAN", Math.Round(DPF, 5).ToString)
                            owner.Fields.SetText("N_TOT_DESC", Math.Round(TotalGeneral, 5).ToString)
                            owner.Fields.SetText("N_LIB_DESC_ULT_PROTE", Math.Round(TotalDescFin2, 5).ToString)

                            ' The total is read back from the field just written, so the net uses
                            ' the rounded value.
                            Dim ValorTotal As Double = owner.Fields.GetText("N_TOT_DESC")
                            ' Each deduction field counts as 0 when it is empty.
                            Dim ValorIva As Double = CDbl(IIf(String.IsNullOrEmpty(owner.Fields.GetText("N_IVA")), 0, owner.Fields.GetText("N_IVA")))
                            Dim ValorDesCom As Double = CDbl(IIf(String.IsNullOrEmpty(owner.Fields.GetText("N_DES_COM")), 0, owner.Fields.GetText("N_DES_COM")))
                            Dim ValorDesCom2 As Double = CDbl(IIf(String.IsNullOrEmpty(owner.Fields.GetText("N_DES_COM_2")), 0, owner.Fields.GetText("N_DES_COM_2")))
                            Dim ValorDesFin2 As Double = CDbl(IIf(String.IsNullOrEmpty(owner.Fields.GetText("N_DES_FIN_2")), 0, owner.Fields.GetText("N_DES_FIN_2")))
                            Dim ValorRetIca As Double = CDbl(IIf(String.IsNullOrEmpty(owner.Fields.GetText("N_RET_ICA")), 0, owner.Fields.GetText("N_RET_ICA")))
                            ' The net payable is the total minus IVA, both commercial discounts,
                            ' the second financial discount and the ICA retention, e.g. 928 − 50 −
                            ' 0 − 0 − 0 − 8 = 870.
                            Dim Neto_Pagar As Double = ValorTotal - ValorIva - ValorDesCom - ValorDesCom2 - ValorDesFin2 - ValorRetIca
                            owner.Fields.SetText("N_NETO", Neto_Pagar.ToString)
                        End If
                    End If
                End If
            End If

            ' Also reached when monto or cantidad is blank, leaving the footer unchanged.
            Return True

        Catch ex As Exception
            ' As in the other validators, a caught exception ends the function with the default
            ' False.
            MsgBox(String.Format("Validaciones Campos inferiores {0}", ex.Message))
        End Try

    End Function

End Class

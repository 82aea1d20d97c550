' Recalculates the current grid row's line amounts and then the order-level totals of a book
' object, all through late-bound CallByName calls. Header values are read through one indexed
' getter on the object returned by Book's first property. They are written back as rounded strings
' through one setter method on that same object, so the grid and that header object share the
' running state. Two validation routines must pass before any value is written. The header total
' is written first and then read back to derive the subtotal, so those steps must stay in that
' order.
Imports System.Data.SqlClient
Imports MinetraLogic.MinetraLogic.UtilitariosLogic
Imports MinetraLogic.MinetraLogic.MaestroItemsLogic
Imports MinetraLogic.MinetraLogic.SeguridadLogic
Imports System.Windows.Forms

Partial Public Class xBook

#Region "Entradas"
#Region "Cache"

#End Region

#Region "Metodos"
    ''' <summary>
    ''' Returns True in four cases: the sender is not a grid, the current row lacks the required
    ''' cells, a header value blocks the calculation (after a message), or all totals are written.
    ''' Returns False when either validation fails or any exception is raised, after showing the
    ''' error text. Header totals are recomputed from the full grid on each call rather than
    ''' adjusted by the change in one row.
    ''' </summary>
    Private Shared Function CalculateLineTotals(ByVal Book As Object, ByVal sender As Object) As Boolean

        Dim _Grid As DataGridView
        Try
            Try
                ' With late binding, this implicit cast throws for a non-grid sender, and the
                ' inner handler turns that into True so the caller proceeds. A Nothing sender
                ' passes here and fails at CurrentRow, reaching the outer handler instead.
                _Grid = sender
            Catch ex As Exception
                Return True
            End Try

            ' Both named cells must be non-empty and not DBNull before anything happens; otherwise
            ' the method falls through to True without touching the grid or the header.
            If _Grid.CurrentRow.Cells(StringLookup.dc(-53281853)).ToString.Trim <> String.Empty AndAlso Not IsDBNull(_Grid.CurrentRow.Cells(StringLookup.dc(-53281853)).Value) AndAlso _Grid.CurrentRow.Cells(StringLookup.dc(-53281798)).ToString.Trim <> String.Empty AndAlso Not IsDBNull(_Grid.CurrentRow.Cells(StringLookup.dc(-53281798)).Value) Then

                If Inventarios_ValidaUnidadSalida(Book, sender) = False Then
                    Return False
                End If

                ' Every header read follows this pattern: the first CallByName fetches the object
                ' behind Book's property, and the second calls its indexed getter with a lookup
                ' key.
                Dim _UnidadSalida As String = CallByName(CallByName(Book, StringLookup.dc(-53283274), CallType.Get), StringLookup.dc(-53282042), CallType.Get, StringLookup.dc(-53281946)).ToString.Trim

                ' A blank value, or the key that also selects the zero branch of the Select below,
                ' stops the calculation with an information message. True is returned so the
                ' caller is not blocked.
                If _UnidadSalida = String.Empty Or _UnidadSalida = StringLookup.dc(-53281877) Then
                    MessageBox.Show(StringLookup.dc(-53322948), String.Empty, MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Return True
                End If

                Dim _TotalArancel As Double = 0
                Dim _iOtros As Double = 0

                Dim _TotalAranceles As Double = 0
                Dim _TotalIVAs As Double = 0

                Dim _TotalOrdenGeneral As Double = 0
                Dim _Seguro As Double = 0
                Dim _TotalOrden As Double = 0
                Dim _iTotalGastosOrden As Double = 0

                Dim _FleteDistribuido As String = CallByName(CallByName(Book, StringLookup.dc(-53283274), CallType.Get), StringLookup.dc(-53282042), CallType.Get, StringLookup.dc(-53322282)).ToString.Trim

                Dim _TotalGastosOrden As Double = 0

                ' The header value stays 0 when empty; otherwise its implicit conversion to Double
                ' throws for non-numeric text and ends in the outer handler.
                If String.IsNullOrEmpty(CallByName(CallByName(Book, StringLookup.dc(-53283274), CallType.Get), StringLookup.dc(-53282042), CallType.Get, StringLookup.dc(-53322270))) = False Then
                    _TotalGastosOrden = CallByName(CallByName(Book, StringLookup.dc(-53283274), CallType.Get), StringLookup.dc(-53282042), CallType.Get, StringLookup.dc(-53322270))
                End If

                Dim _Cantidad As Double = 0
                Dim _Costo As Double = 0
                Dim _TotalFOB As Double = 0
                Dim _SeguroPorcentaje As Double = 0

                ' Adds the cost cell to the earlier checks; only with all three cells filled is
                ' the row priced.
                If _Grid.CurrentRow.Cells(StringLookup.dc(-53281853)).ToString.Trim <> String.Empty AndAlso _Grid.CurrentRow.Cells(StringLookup.dc(-53282448)).ToString.Trim <> String.Empty AndAlso Not IsDBNull(_Grid.CurrentRow.Cells(StringLookup.dc(-53281853)).Value) AndAlso Not IsDBNull(_Grid.CurrentRow.Cells(StringLookup.dc(-53282448)).Value) AndAlso _Grid.CurrentRow.Cells(StringLookup.dc(-53281798)).ToString.Trim <> String.Empty AndAlso Not IsDBNull(_Grid.CurrentRow.Cells(StringLookup.dc(-53281798)).Value) Then

                    If ValidateOutputRow(Book, sender) = False Then
                        Return False
                    End If

                    _Cantidad = CDbl(_Grid.CurrentRow.Cells(StringLookup.dc(-53281853)).Value)
                    _Costo = CDbl(_Grid.CurrentRow.Cells(StringLookup.dc(-53282448)).Value)

                    Dim _SeguroDistribuido As String = CallByName(CallByName(Book, StringLookup.dc(-53283274), CallType.Get), StringLookup.dc(-53282042), CallType.Get, StringLookup.dc(-53322723)).ToString.Trim

                    Try
                        ' Non-numeric or missing header values fall back to 0 here rather than
                        ' aborting the recalculation.
                        _SeguroPorcentaje = CDbl(CallByName(CallByName(Book, StringLookup.dc(-53283274), CallType.Get), StringLookup.dc(-53282042), CallType.Get, StringLookup.dc(-53328706)).ToString.Trim)
                    Catch
                        _SeguroPorcentaje = 0
                    End Try

                    Try
                        _Seguro = CDbl(CallByName(CallByName(Book, StringLookup.dc(-53283274), CallType.Get), StringLookup.dc(-53282042), CallType.Get, StringLookup.dc(-53328731)).ToString.Trim)
                    Catch
                        _Seguro = 0
                    End Try

                    ' For example, a row with _Cantidad 4 and _Costo 2.5 gives 10, stored rounded
                    ' to five decimals.
                    _TotalFOB = _Cantidad * _Costo

                    _Grid.CurrentRow.Cells(StringLookup.dc(-53281622)).Value = System.Math.Round(_TotalFOB, 5)

                    Dim _nTotalArancel As Double = 0
                    Dim _nTotalIVA As Double = 0

                    'Aranceles
                    '---------------------------------------------------------------
                    If IsDBNull(_Grid.CurrentRow.Cells(StringLookup.dc(-53282590)).Value) = False Then
                        _nTotalArancel = _Grid.CurrentRow.Cells(StringLookup.dc(-53282590)).Value
                    End If

                    'IVA
                    '---------------------------------------------------------------
                    If IsDBNull(_Grid.CurrentRow.Cells(StringLookup.dc(-53281017)).Value) = False Then
                        _nTotalIVA = _Grid.CurrentRow.Cells(StringLookup.dc(-53281017)).Value
                    End If
                    '---------------------------------------------------------------

                    _TotalAranceles = System.Math.Round(((_nTotalArancel / 100) * (_Cantidad * _Costo)), 5)
                    ' Both cell values act as percentages of _Cantidad * _Costo: a rate of 15 on
                    ' 10 gives 1.5, and a rate of 12 gives 1.2, each rounded to five decimals
                    ' before being stored back in the row.
                    _TotalIVAs = System.Math.Round(((_nTotalIVA / 100) * (_Cantidad * _Costo)), 5)

                    _Grid.CurrentRow.Cells(StringLookup.dc(-53281672)).Value = _TotalAranceles
                    _Grid.CurrentRow.Cells(StringLookup.dc(-53281653)).Value = _TotalIVAs

                    Dim _TotArancel As Double = 0
                    Dim _TotIva As Double = 0

                    ' Sums every row, including the one just updated, so header totals reflect the
                    ' whole grid. Cells that fail CDbl, such as empty or DBNull ones, count as 0.
                    ' _TotArancel and _TotIva are reassigned on each pass, not carried between
                    ' rows.
                    For Each Fila As DataGridViewRow In _Grid.Rows
                        Dim _TotalLinea As Double

                        Try
                            _TotalLinea = CDbl(Fila.Cells(StringLookup.dc(-53281622)).Value)
                        Catch
                            _TotalLinea = 0
                        End Try

                        Try
                            _TotArancel = CDbl(Fila.Cells(StringLookup.dc(-53281672)).Value)
                        Catch
                            _TotArancel = 0
                        End Try

                        Try
                            _TotIva = CDbl(Fila.Cells(StringLookup.dc(-53281653)).Value)
                        Catch
                            _TotIva = 0
                        End Try

                        _TotalOrdenGeneral += _TotalLinea
                        _TotalArancel += _TotArancel
                        _iOtros += _TotIva
                    Next

                    ' Three modes apply here. The first key sets the charge to 0. The second
                    ' treats _TotalGastosOrden as a percentage of the grid total, so 200 at 5
                    ' gives 10. The third uses it as a fixed amount. An unmatched value leaves the
                    ' charge at 0.
                    Select Case _FleteDistribuido
                        Case StringLookup.dc(-53281877)
                            _iTotalGastosOrden = 0
                        Case StringLookup.dc(-53323881)
                            _iTotalGastosOrden = _TotalOrdenGeneral * (_TotalGastosOrden / 100)
                        Case StringLookup.dc(-53323873)
                            _iTotalGastosOrden = _TotalGastosOrden
                    End Select

                    ' Same key as the percentage branch above, so insurance becomes a percentage
                    ' of the grid total net of the charge; for example, (200 - 10) at 2 gives 3.8.
                    ' The following call passes the insurance key and True to a method on the
                    ' header object.
                    If _SeguroDistribuido = StringLookup.dc(-53323881) Then
                        _Seguro = (_TotalOrdenGeneral - _iTotalGastosOrden) * (_SeguroPorcentaje / 100)
                        CallByName(CallByName(Book, StringLookup.dc(-53283274), CallType.Get), StringLookup.dc(-53282419), CallType.Method, StringLookup.dc(-53328731), True)
                    End If

                    ' In the fixed mode the insurance stays the header amount read above.

                    _TotalOrden = (_TotalOrdenGeneral + _Seguro) - _iTotalGastosOrden + _iOtros

                    ' With the numbers above, _TotalOrden is 200 + 3.8 - 10 + _iOtros. These four
                    ' header values are written as strings rounded to five decimals through the
                    ' same setter method.
                    CallByName(CallByName(Book, StringLookup.dc(-53283274), CallType.Get), StringLookup.dc(-53290230), CallType.Method, StringLookup.dc(-53322677), System.Math.Round(_TotalOrdenGeneral, 5).ToString)
                    CallByName(CallByName(Book, StringLookup.dc(-53283274), CallType.Get), StringLookup.dc(-53290230), CallType.Method, StringLookup.dc(-53322649), System.Math.Round(_iTotalGastosOrden, 5).ToString)
                    CallByName(CallByName(Book, StringLookup.dc(-53283274), CallType.Get), StringLookup.dc(-53290230), CallType.Method, StringLookup.dc(-53328731), System.Math.Round(_Seguro, 5).ToString)
                    CallByName(CallByName(Book, StringLookup.dc(-53283274), CallType.Get), StringLookup.dc(-53290230), CallType.Method, StringLookup.dc(-53322639), System.Math.Round(_TotalOrden, 5).ToString)

                    ' _iOtros is the sum of the second per-row computed cell across all rows.
                    CallByName(CallByName(Book, StringLookup.dc(-53283274), CallType.Get), StringLookup.dc(-53290230), CallType.Method, StringLookup.dc(-53281002), System.Math.Round(_iOtros, 5).ToString)

                    ' Reads back the total just written, so it is the rounded string converted
                    ' again. Unlike the following reads it has no empty check, so a failing
                    ' conversion reaches the outer handler.
                    Dim _TransporteFinal As Double = CDbl(CallByName(CallByName(Book, StringLookup.dc(-53283274), CallType.Get), StringLookup.dc(-53282042), CallType.Get, StringLookup.dc(-53322639)))
                    ' Each of these header reads yields 0 when empty. IIf evaluates both branches,
                    ' so the getter is called twice whether or not the value is empty.
                    Dim _iArancel As Double = CDbl(IIf(String.IsNullOrEmpty(CallByName(CallByName(Book, StringLookup.dc(-53283274), CallType.Get), StringLookup.dc(-53282042), CallType.Get, StringLookup.dc(-53322612))), 0, CallByName(CallByName(Book, StringLookup.dc(-53283274), CallType.Get), StringLookup.dc(-53282042), CallType.Get, StringLookup.dc(-53322612))))
                    Dim _iIVA As Double = CDbl(IIf(String.IsNullOrEmpty(CallByName(CallByName(Book, StringLookup.dc(-53283274), CallType.Get), StringLookup.dc(-53282042), CallType.Get, StringLookup.dc(-53322607))), 0, CallByName(CallByName(Book, StringLookup.dc(-53283274), CallType.Get), StringLookup.dc(-53282042), CallType.Get, StringLookup.dc(-53322607))))
                    Dim _iOtrosImpuestos As Double = CDbl(IIf(String.IsNullOrEmpty(CallByName(CallByName(Book, StringLookup.dc(-53283274), CallType.Get), StringLookup.dc(-53282042), CallType.Get, StringLookup.dc(-53322590))), 0, CallByName(CallByName(Book, StringLookup.dc(-53283274), CallType.Get), StringLookup.dc(-53282042), CallType.Get, StringLookup.dc(-53322590))))
                    Dim _iFobTransportado As Double = CDbl(IIf(String.IsNullOrEmpty(CallByName(CallByName(Book, StringLookup.dc(-53283274), CallType.Get), StringLookup.dc(-53282042), CallType.Get, StringLookup.dc(-53322571))), 0, CallByName(CallByName(Book, StringLookup.dc(-53283274), CallType.Get), StringLookup.dc(-53282042), CallType.Get, StringLookup.dc(-53322571))))
                    Dim _iDescuentoCompras As Double = CDbl(IIf(String.IsNullOrEmpty(CallByName(CallByName(Book, StringLookup.dc(-53283274), CallType.Get), StringLookup.dc(-53282042), CallType.Get, StringLookup.dc(-53322560))), 0, CallByName(CallByName(Book, StringLookup.dc(-53283274), CallType.Get), StringLookup.dc(-53282042), CallType.Get, StringLookup.dc(-53322560))))

                    ' Subtracts these five header values from the read-back total; the result is
                    ' written unrounded, unlike the other header values.
                    Dim _iSubtotal As Double = _TransporteFinal - _iArancel - _iIVA - _iOtrosImpuestos - _iFobTransportado - _iDescuentoCompras

                    CallByName(CallByName(Book, StringLookup.dc(-53283274), CallType.Get), StringLookup.dc(-53290230), CallType.Method, StringLookup.dc(-53322529), _iSubtotal.ToString)

                End If

            End If

            Return True

        Catch ex As Exception
            ' Any exception, including a failed conversion in the reads above, is shown through a
            ' formatted message, and the method then returns False.
            MsgBox(String.Format(StringLookup.dc(-53337476), ex.Message), MsgBoxStyle.OkOnly, Nothing)
        End Try

        Return False

    End Function

#End Region

#End Region

End Class

' Computes invoice totals for a book object through late-bound calls. CalculateInvoice reads text
' values by key from an object reached through one property of Book, derives discount, tax and
' total, and writes the rounded amounts back under their keys. It then reads the stored total back
' and subtracts five payment and withholding amounts to get a final balance. That nested object is
' the only state shared between input and output. IsValid performs no checks.
Partial Public Class xBook

    ''' <summary>
    ''' Returns False without an explicit assignment when any step throws, because a Boolean
    ''' function's implicit result defaults to False.
    ''' </summary>
    Private Shared Function CalculateInvoice(ByVal Book As Object, ByVal sender As Object) As Boolean
        Try
            ' Every amount starts at zero, so a failed parse in the guarded reads below leaves a
            ' neutral value instead of stopping the calculation.
            Dim montoImponible As Double = 0
            Dim montoImpuesto As Double = 0
            Dim total As Double = 0
            Dim montoDescuento As Double = 0
            Dim tasaImpuesto As Double = 0
            Dim montoAdicional As Double = 0

            ' Each read fetches the nested object anew through Book and then calls its indexed
            ' getter with a key. ToString.Trim on a Nothing value throws, which ends the
            ' calculation through the outer handler.
            Dim tipoDescuento As String = CallByName(CallByName(Book, StringLookup.dc(-53283274), CallType.Get), StringLookup.dc(-53282042), CallType.Get, StringLookup.dc(-53322282)).ToString.Trim()
            Dim valorDescuento As Double = 0
            ' An empty value means no discount. A non-numeric value aborts the whole calculation.
            Dim textoDescuento As String = CallByName(CallByName(Book, StringLookup.dc(-53283274), CallType.Get), StringLookup.dc(-53282042), CallType.Get, StringLookup.dc(-53322270)).ToString.Trim()
            If textoDescuento <> String.Empty Then valorDescuento = CDbl(textoDescuento)

            Dim tipoImpuesto As String = CallByName(CallByName(Book, StringLookup.dc(-53283274), CallType.Get), StringLookup.dc(-53282042), CallType.Get, StringLookup.dc(-53322723)).ToString.Trim()

            Try
                ' montoImponible, montoAdicional, tasaImpuesto and montoImpuesto are each parsed
                ' inside their own Try, so empty or non-numeric text becomes 0 rather than
                ' failing. CDbl follows the current culture's number format.
                montoImponible = CDbl(CallByName(CallByName(Book, StringLookup.dc(-53283274), CallType.Get), StringLookup.dc(-53282042), CallType.Get, StringLookup.dc(-53322677)).ToString.Trim())
            Catch
                montoImponible = 0
            End Try
            Try
                montoAdicional = CDbl(CallByName(CallByName(Book, StringLookup.dc(-53283274), CallType.Get), StringLookup.dc(-53282042), CallType.Get, StringLookup.dc(-53281002)).ToString.Trim())
            Catch
                montoAdicional = 0
            End Try
            Try
                tasaImpuesto = CDbl(CallByName(CallByName(Book, StringLookup.dc(-53283274), CallType.Get), StringLookup.dc(-53282042), CallType.Get, StringLookup.dc(-53322707)).ToString.Trim())
            Catch
                tasaImpuesto = 0
            End Try
            Try
                montoImpuesto = CDbl(CallByName(CallByName(Book, StringLookup.dc(-53283274), CallType.Get), StringLookup.dc(-53282042), CallType.Get, StringLookup.dc(-53322696)).ToString.Trim())
            Catch
                montoImpuesto = 0
            End Try

            ' Three discount types are recognized, and any other type leaves montoDescuento at 0.
            ' Example: montoImponible 1000 with a percentage value of 10 gives 100. The fixed type
            ' takes valorDescuento as is, with no cap against the base.
            If tipoDescuento = StringLookup.dc(-53281877) Then
                montoDescuento = 0
            ElseIf tipoDescuento = StringLookup.dc(-53323881) Then
                montoDescuento = montoImponible * (valorDescuento / 100)
            ElseIf tipoDescuento = StringLookup.dc(-53323873) Then
                montoDescuento = valorDescuento
            End If

            ' The first branch uses the same marker as the percentage discount and recomputes tax
            ' on the discounted base: (1000 - 100) * 16 / 100 = 144. The other two branches keep
            ' the tax amount read earlier and differ only in the Boolean passed with the tax key.
            If tipoImpuesto = StringLookup.dc(-53323881) Then
                montoImpuesto = (montoImponible - montoDescuento) * (tasaImpuesto / 100)
                CallByName(CallByName(Book, StringLookup.dc(-53283274), CallType.Get), StringLookup.dc(-53282419), CallType.Method, StringLookup.dc(-53322696), True)
            ElseIf tipoImpuesto = StringLookup.dc(-53323865) Then
                CallByName(CallByName(Book, StringLookup.dc(-53283274), CallType.Get), StringLookup.dc(-53282419), CallType.Method, StringLookup.dc(-53322696), False)
            Else
                CallByName(CallByName(Book, StringLookup.dc(-53283274), CallType.Get), StringLookup.dc(-53282419), CallType.Method, StringLookup.dc(-53322696), True)
            End If

            ' The discount is subtracted once here; in the recomputed-tax case it has already
            ' reduced the taxable base. With the figures above and montoAdicional 5: 1000 + 144 -
            ' 100 + 5 = 1049.
            total = montoImponible + montoImpuesto - montoDescuento + montoAdicional

            ' Values are rounded to five decimals with Math.Round's default banker's rounding and
            ' stored as culture-formatted strings.
            CallByName(CallByName(Book, StringLookup.dc(-53283274), CallType.Get), StringLookup.dc(-53290230), CallType.Method, StringLookup.dc(-53322677), Math.Round(montoImponible, 5).ToString())
            CallByName(CallByName(Book, StringLookup.dc(-53283274), CallType.Get), StringLookup.dc(-53290230), CallType.Method, StringLookup.dc(-53322649), Math.Round(montoDescuento, 5).ToString())
            CallByName(CallByName(Book, StringLookup.dc(-53283274), CallType.Get), StringLookup.dc(-53290230), CallType.Method, StringLookup.dc(-53322696), Math.Round(montoImpuesto, 5).ToString())
            CallByName(CallByName(Book, StringLookup.dc(-53283274), CallType.Get), StringLookup.dc(-53290230), CallType.Method, StringLookup.dc(-53322639), Math.Round(total, 5).ToString())

            ' subtotal is read back from the key the total was just written to, so the balance
            ' builds on the stored text rather than the local total.
            Dim subtotal As Double = CDbl(CallByName(CallByName(Book, StringLookup.dc(-53283274), CallType.Get), StringLookup.dc(-53282042), CallType.Get, StringLookup.dc(-53322639)))
            ' An empty or Nothing entry counts as 0. IIf evaluates both branches, so each getter
            ' runs twice, and non-numeric text makes CDbl throw.
            Dim pagodeudaclientes As Double = CDbl(IIf(String.IsNullOrEmpty(CStr(CallByName(CallByName(Book, StringLookup.dc(-53283274), CallType.Get), StringLookup.dc(-53282042), CallType.Get, StringLookup.dc(-53322612)))), 0, CallByName(CallByName(Book, StringLookup.dc(-53283274), CallType.Get), StringLookup.dc(-53282042), CallType.Get, StringLookup.dc(-53322612))))
            Dim vueltageneral As Double = CDbl(IIf(String.IsNullOrEmpty(CStr(CallByName(CallByName(Book, StringLookup.dc(-53283274), CallType.Get), StringLookup.dc(-53282042), CallType.Get, StringLookup.dc(-53322607)))), 0, CallByName(CallByName(Book, StringLookup.dc(-53283274), CallType.Get), StringLookup.dc(-53282042), CallType.Get, StringLookup.dc(-53322607))))
            Dim pagotarjeta As Double = CDbl(IIf(String.IsNullOrEmpty(CStr(CallByName(CallByName(Book, StringLookup.dc(-53283274), CallType.Get), StringLookup.dc(-53282042), CallType.Get, StringLookup.dc(-53322590)))), 0, CallByName(CallByName(Book, StringLookup.dc(-53283274), CallType.Get), StringLookup.dc(-53282042), CallType.Get, StringLookup.dc(-53322590))))
            Dim retencioniva As Double = CDbl(IIf(String.IsNullOrEmpty(CStr(CallByName(CallByName(Book, StringLookup.dc(-53283274), CallType.Get), StringLookup.dc(-53282042), CallType.Get, StringLookup.dc(-53322571)))), 0, CallByName(CallByName(Book, StringLookup.dc(-53283274), CallType.Get), StringLookup.dc(-53282042), CallType.Get, StringLookup.dc(-53322571))))
            Dim retencionislr As Double = CDbl(IIf(String.IsNullOrEmpty(CStr(CallByName(CallByName(Book, StringLookup.dc(-53283274), CallType.Get), StringLookup.dc(-53282042), CallType.Get, StringLookup.dc(-53322560)))), 0, CallByName(CallByName(Book, StringLookup.dc(-53283274), CallType.Get), StringLookup.dc(-53282042), CallType.Get, StringLookup.dc(-53322560))))
            ' Example: a total of 1049 minus payments 500, 20 and 300 and withholdings 10 and 5
            ' leaves 214. The result can go negative and is written unrounded.
            Dim saldofinal As Double = subtotal - pagodeudaclientes - vueltageneral - pagotarjeta - retencioniva - retencionislr
            CallByName(CallByName(Book, StringLookup.dc(-53283274), CallType.Get), StringLookup.dc(-53290230), CallType.Method, StringLookup.dc(-53322529), saldofinal.ToString())

            CalculateInvoice = True

        Catch ex As Exception
            ' Only the exception message is shown, and values written before the failure stay in
            ' place.
            MsgBox(String.Format(StringLookup.dc(-53327891), ex.Message))
        End Try
    End Function

    ''' <summary>
    ''' Accepts every book: it returns True without inspecting either argument.
    ''' </summary>
    Private Shared Function IsValid(ByVal Book As Object, ByVal sender As Object) As Boolean
        Return True
    End Function

End Class

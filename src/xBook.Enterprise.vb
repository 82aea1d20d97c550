' These routines compute and fill values on an object reached through late binding on the sender.
' Each routine reads a property of sender, reads named values from the returned object through one
' member and writes values back through another. The totals routine derives an adjustment, a
' percentage amount and a total from those values, writes them back, then reads the total again to
' work out an available amount. The two header routines take a code from the sender, load a book
' document to get a column number, query a CLS_BookDataset and copy fields of its first header row
' onto the sender. Each returns True on success; on an exception it shows a message box and
' returns the Boolean default, False.
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer

Partial Public Class xBook
#Region "Enterprise"
    ''' <summary>
    ''' Works only through CallByName, so a member missing on sender or its property raises an
    ''' exception and ends in the Catch below; e is never used.
    ''' </summary>
    Private Shared Function CalculateBookTotals(ByVal sender As Object, ByVal e As Object) As Boolean
        Try
            Dim dArea As Double = 0
            Dim dPercentage As Double = 0
            Dim dExtValue As Double = 0
            Dim dPercentageTot As Double = 0
            Dim dFixedAmountTot As Double = 0
            Dim dTotAreaPlanBudge As Double = 0
            ' These three reads have no local guard: a failure, or a value that cannot convert to
            ' Double for dPercentageManager, goes straight to the outer Catch.
            Dim strTypeAdjustmentManager As String = CallByName(CallByName(sender, StringLookup.dc(-53283274), CallType.Get), StringLookup.dc(-53282042), CallType.Get, StringLookup.dc(-53322282)).ToString().Trim()
            Dim dPercentageManager As Double = CallByName(CallByName(sender, StringLookup.dc(-53283274), CallType.Get), StringLookup.dc(-53282042), CallType.Get, StringLookup.dc(-53322270)).ToString().Trim()
            Dim strTypeValueManager As String = CallByName(CallByName(sender, StringLookup.dc(-53283274), CallType.Get), StringLookup.dc(-53282042), CallType.Get, StringLookup.dc(-53322723)).ToString().Trim()
            ' Each guarded read falls back to 0 on any failure, including an empty string, because
            ' converting "" to Double throws in Visual Basic.
            Try
                dArea = CallByName(CallByName(sender, StringLookup.dc(-53283274), CallType.Get), StringLookup.dc(-53282042), CallType.Get, StringLookup.dc(-53322677)).ToString().Trim()
            Catch
                dArea = 0
            End Try
            Try
                dTotAreaPlanBudge = CallByName(CallByName(sender, StringLookup.dc(-53283274), CallType.Get), StringLookup.dc(-53282042), CallType.Get, StringLookup.dc(-53281002)).ToString().Trim()
            Catch
                dTotAreaPlanBudge = 0
            End Try
            Try
                dPercentage = CallByName(CallByName(sender, StringLookup.dc(-53283274), CallType.Get), StringLookup.dc(-53282042), CallType.Get, StringLookup.dc(-53328706)).ToString().Trim()
            Catch
                dPercentage = 0
            End Try
            Try
                dPercentageTot = CallByName(CallByName(sender, StringLookup.dc(-53283274), CallType.Get), StringLookup.dc(-53282042), CallType.Get, StringLookup.dc(-53328731)).ToString().Trim()
            Catch
                dPercentageTot = 0
            End Try
            ' A type that matches no case leaves dExtValue at 0. With dArea 1000 and
            ' dPercentageManager 10, the second case gives 1000 * 0.10 = 100, while the third case
            ' takes 10 as a fixed amount.
            Select Case strTypeAdjustmentManager
                Case StringLookup.dc(-53281877)
                    'valor inicial
                    dExtValue = 0
                Case StringLookup.dc(-53323881)
                    dExtValue = dArea * (dPercentageManager / 100)
                Case StringLookup.dc(-53323873)
                    dExtValue = dPercentageManager
            End Select
            ' Only the first branch recomputes dPercentageTot, on the area left after the
            ' adjustment: (1000 - 100) * (5 / 100) = 45. Any other type keeps the value read
            ' above. The call after it passes the percentage-total key with True here and False in
            ' the second branch.
            If (strTypeValueManager = StringLookup.dc(-53323881)) Then
                dPercentageTot = (dArea - dExtValue) * (dPercentage / 100)
                CallByName(CallByName(sender, StringLookup.dc(-53283274), CallType.Get), StringLookup.dc(-53282419), CallType.Method, StringLookup.dc(-53328731), True)
            ElseIf (strTypeValueManager = StringLookup.dc(-53323865)) Then
                CallByName(CallByName(sender, StringLookup.dc(-53283274), CallType.Get), StringLookup.dc(-53282419), CallType.Method, StringLookup.dc(-53328731), False)
            End If
            ' Continuing the example with dTotAreaPlanBudge 200: 1000 + 45 - 100 + 200 = 1145.
            dFixedAmountTot = dArea + dPercentageTot - dExtValue + dTotAreaPlanBudge
            ' The four results are written as strings rounded to 5 decimal places, so what is
            ' stored can differ slightly from the unrounded doubles used in the sums.
            CallByName(CallByName(sender, StringLookup.dc(-53283274), CallType.Get), StringLookup.dc(-53290230), CallType.Method, StringLookup.dc(-53322677), Math.Round(dArea, 5).ToString())
            CallByName(CallByName(sender, StringLookup.dc(-53283274), CallType.Get), StringLookup.dc(-53290230), CallType.Method, StringLookup.dc(-53322649), Math.Round(dExtValue, 5).ToString())
            CallByName(CallByName(sender, StringLookup.dc(-53283274), CallType.Get), StringLookup.dc(-53290230), CallType.Method, StringLookup.dc(-53328731), Math.Round(dPercentageTot, 5).ToString())
            CallByName(CallByName(sender, StringLookup.dc(-53283274), CallType.Get), StringLookup.dc(-53290230), CallType.Method, StringLookup.dc(-53322639), Math.Round(dFixedAmountTot, 5).ToString())
            ' This reads back the key written just above, so it must stay after that write. It is
            ' not guarded, so a value that cannot convert to Double ends in the outer Catch.
            Dim dPresupBudgets As Double = CallByName(CallByName(sender, StringLookup.dc(-53283274), CallType.Get), StringLookup.dc(-53282042), CallType.Get, StringLookup.dc(-53322639))
            ' IIf evaluates both branches, so the named value is read twice. An empty value counts
            ' as 0, and any other value is converted to Double.
            Dim dBudgetsAdj As Double = IIf(String.IsNullOrEmpty(CallByName(CallByName(sender, StringLookup.dc(-53283274), CallType.Get), StringLookup.dc(-53282042), CallType.Get, StringLookup.dc(-53322612))), 0, CallByName(CallByName(sender, StringLookup.dc(-53283274), CallType.Get), StringLookup.dc(-53282042), CallType.Get, StringLookup.dc(-53322612)))
            Dim dPatronal As Double = IIf(String.IsNullOrEmpty(CallByName(CallByName(sender, StringLookup.dc(-53283274), CallType.Get), StringLookup.dc(-53282042), CallType.Get, StringLookup.dc(-53322607))), 0, CallByName(CallByName(sender, StringLookup.dc(-53283274), CallType.Get), StringLookup.dc(-53282042), CallType.Get, StringLookup.dc(-53322607)))
            Dim dApropiations As Double = IIf(String.IsNullOrEmpty(CallByName(CallByName(sender, StringLookup.dc(-53283274), CallType.Get), StringLookup.dc(-53282042), CallType.Get, StringLookup.dc(-53322590))), 0, CallByName(CallByName(sender, StringLookup.dc(-53283274), CallType.Get), StringLookup.dc(-53282042), CallType.Get, StringLookup.dc(-53322590)))
            Dim dAdministratives As Double = IIf(String.IsNullOrEmpty(CallByName(CallByName(sender, StringLookup.dc(-53283274), CallType.Get), StringLookup.dc(-53282042), CallType.Get, StringLookup.dc(-53322571))), 0, CallByName(CallByName(sender, StringLookup.dc(-53283274), CallType.Get), StringLookup.dc(-53282042), CallType.Get, StringLookup.dc(-53322571)))
            Dim dOthers As Double = IIf(String.IsNullOrEmpty(CallByName(CallByName(sender, StringLookup.dc(-53283274), CallType.Get), StringLookup.dc(-53282042), CallType.Get, StringLookup.dc(-53322560))), 0, CallByName(CallByName(sender, StringLookup.dc(-53283274), CallType.Get), StringLookup.dc(-53282042), CallType.Get, StringLookup.dc(-53322560)))
            ' Example: 1145 - 100 - 50 - 0 - 20 - 0 = 975. The result is written unrounded, unlike
            ' the totals above.
            Dim DisponibleImport As Double = dPresupBudgets - dBudgetsAdj - dPatronal - dApropiations - dAdministratives - dOthers
            CallByName(CallByName(sender, StringLookup.dc(-53283274), CallType.Get), StringLookup.dc(-53290230), CallType.Method, StringLookup.dc(-53322529), DisponibleImport.ToString())
            Return True
        Catch ex As Exception
            ' No Return follows, so the function returns False after the message.
            MsgBox(String.Format(StringLookup.dc(-53337428), ex.Message))
        End Try
    End Function 'CalculateBookTotals

    ''' <summary>
    ''' Fills header fields on the sender from a dataset row found by a code read from the sender; e
    ''' is never used.
    ''' </summary>
    Private Shared Function PopulateDocumentHeader(ByVal sender As Object, ByVal e As Object) As Boolean
        Try
            Dim dataSou As CLS_BookDataset
            Dim cod As String = CallByName(CallByName(sender, StringLookup.dc(-53283274), CallType.Get), StringLookup.dc(-53282042), CallType.Get, StringLookup.dc(-53333763)).ToString().Trim()
            ' An empty code skips the lookup entirely and still counts as success.
            If (cod <> String.Empty) Then
                ' The document number must be set before dtEnc is read. Rows(0) throws when dtEnc
                ' has no rows, and that ends in the Catch.
                Dim clbo As New CLS_Book_Document(New CLS_Book().GetBook(StringLookup.dc(-53281204)))
                clbo.SetNumDocto(1)
                Dim numColPresReg As Integer = CInt(clbo.dtEnc.Rows(0).Item(StringLookup.dc(-53281162)))
                ' Single quotes in the code are doubled before it is formatted into the query
                ' text, so an apostrophe cannot end the quoted value early.
                dataSou = New CLS_BookDataset(StringLookup.dc(-53337380), String.Format(StringLookup.dc(-53337357), cod.Replace("'", "''"), numColPresReg.ToString()))
                ' Only the first row is used and any further rows are ignored; each field is
                ' copied under the same name it has in the row.
                If Not (dataSou.HeaderTable Is Nothing) AndAlso (dataSou.HeaderTable.Rows.Count > 0) Then
                    CallByName(CallByName(sender, StringLookup.dc(-53283274), CallType.Get), StringLookup.dc(-53290230), CallType.Method, StringLookup.dc(-53323104), dataSou.HeaderTable.Rows(0).Item(StringLookup.dc(-53323104)))
                    CallByName(CallByName(sender, StringLookup.dc(-53283274), CallType.Get), StringLookup.dc(-53290230), CallType.Method, StringLookup.dc(-53328770), dataSou.HeaderTable.Rows(0).Item(StringLookup.dc(-53328770)))
                    CallByName(CallByName(sender, StringLookup.dc(-53283274), CallType.Get), StringLookup.dc(-53290230), CallType.Method, StringLookup.dc(-53337821), dataSou.HeaderTable.Rows(0).Item(StringLookup.dc(-53337821)))
                    CallByName(CallByName(sender, StringLookup.dc(-53283274), CallType.Get), StringLookup.dc(-53290230), CallType.Method, StringLookup.dc(-53281232), dataSou.HeaderTable.Rows(0).Item(StringLookup.dc(-53281232)))
                    CallByName(CallByName(sender, StringLookup.dc(-53283274), CallType.Get), StringLookup.dc(-53290230), CallType.Method, StringLookup.dc(-53328706), dataSou.HeaderTable.Rows(0).Item(StringLookup.dc(-53328706)))
                    Return True
                Else
                    ' No matching row means a message and False, so the caller can tell a failed
                    ' lookup apart from an empty code.
                    MsgBox(StringLookup.dc(-53337803))
                    Return False
                End If
            End If
            Return True
        Catch ex As Exception
            MsgBox(String.Format(StringLookup.dc(-53337755), ex.Message))
        End Try
    End Function 'PopulateDocumentHeader

    ''' <summary>
    ''' Follows the same lookup path as PopulateDocumentHeader, but it is keyed by a different
    ''' sender value and uses a different column of the document header.
    ''' </summary>
    Private Shared Function UpdateDocumentHeader(ByVal sender As Object, ByVal e As Object) As Boolean
        Try
            Dim strNoContract As String = CallByName(CallByName(sender, StringLookup.dc(-53283274), CallType.Get), StringLookup.dc(-53282042), CallType.Get, StringLookup.dc(-53337707)).ToString().Trim()
            Dim strCodeOP As String = CallByName(CallByName(sender, StringLookup.dc(-53283274), CallType.Get), StringLookup.dc(-53282042), CallType.Get, StringLookup.dc(-53282381)).ToString().Trim()
            Dim dataSou As CLS_BookDataset
            If (strNoContract <> String.Empty) Then
                Dim clbo As New CLS_Book_Document(New CLS_Book().GetBook(StringLookup.dc(-53281204)))
                clbo.SetNumDocto(1)
                Dim numColPresReg As Integer = CInt(clbo.dtEnc.Rows(0).Item(StringLookup.dc(-53332741)))
                dataSou = New CLS_BookDataset(StringLookup.dc(-53337380), String.Format(StringLookup.dc(-53337695), strNoContract.Replace("'", "''"), numColPresReg))
                If Not (dataSou.HeaderTable Is Nothing) AndAlso (dataSou.HeaderTable.Rows.Count > 0) Then
                    ' The two fields are copied only when the first one is blank on the sender, so
                    ' a value already entered there is never overwritten.
                    If (strCodeOP.Trim() = String.Empty) Then
                        CallByName(CallByName(sender, StringLookup.dc(-53283274), CallType.Get), StringLookup.dc(-53290230), CallType.Method, StringLookup.dc(-53282381), dataSou.HeaderTable.Rows(0).Item(StringLookup.dc(-53282381)))
                        CallByName(CallByName(sender, StringLookup.dc(-53283274), CallType.Get), StringLookup.dc(-53290230), CallType.Method, StringLookup.dc(-53337634), dataSou.HeaderTable.Rows(0).Item(StringLookup.dc(-53337634)))
                    End If
                    ' Returns True when a row is found even if nothing was copied because the
                    ' field was already filled.
                    Return True
                Else
                    MsgBox(StringLookup.dc(-53337624))
                    Return False
                End If
            End If
            Return True
        Catch ex As Exception
            ' As in the other routines, the function returns False after showing the message.
            MsgBox(String.Format(StringLookup.dc(-53338086), ex.Message))
        End Try
    End Function 'UpdateDocumentHeader

    ''' <summary>
    ''' Ignores both arguments and accepts every call unconditionally.
    ''' </summary>
    Private Shared Function Validate(ByVal sender As Object, ByVal e As Object) As Boolean
        Return True
    End Function 'Validate

#End Region
End Class

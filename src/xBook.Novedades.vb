' Three shared handlers take late-bound sender and e objects and reach everything through
' CallByName, with member, column and message names resolved through StringLookup. LoadBookHeader
' reads two values from the sender's record, queries the header tables of two books found through
' CLS_Book and SqlHelper, and writes the results back into that record. ApplyEditState reads one
' code from a nested record and uses it to switch two targets between two opposite flag settings.
' CalculateDiscount reads values from a child record reached through e, computes an amount in one
' of two ways and writes it back. Each handler catches its own exceptions and shows the message in
' a MessageBox instead of rethrowing.
Imports System.Windows.Forms
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK
Imports LORVAVEX.PROCNASA.DataAccess

Partial Public Class xBook

    ''' <summary>
    ''' Reads two values from the sender's record. It then fills seven targets from the first book's
    ''' header row, and one more target from the second book's header row filtered by both values.
    ''' </summary>
    Private Shared Function LoadBookHeader(sender As Object, e As Object) As Boolean
        Try
            ' All later reads and writes go through this property of the sender; when it is
            ' Nothing the handler does nothing.
            If CallByName(sender, StringLookup.GetString(-53283274), CallType.Get) IsNot Nothing Then
                ' Both values come from the property's indexed getter and are trimmed; an item
                ' that comes back as Nothing throws at ToString and is reported by the Catch
                ' block.
                Dim strSAE As String = CallByName(CallByName(sender, StringLookup.GetString(-53283274), CallType.Get), StringLookup.GetString(-53282042), CallType.Get, StringLookup.GetString(-53216481)).ToString.Trim
                Dim strCorrelativo As String = CallByName(CallByName(sender, StringLookup.GetString(-53283274), CallType.Get), StringLookup.GetString(-53282042), CallType.Get, StringLookup.GetString(-53216471)).ToString.Trim

                ' Only the first value gates the work; the second may be empty and is still used
                ' as a filter in the second query.
                If Not String.IsNullOrEmpty(strSAE) Then
                    Dim x_cod_libro As String = StringLookup.GetString(-53216451)
                    Dim objBook As New CoreFoundation.eBOOK.BusinessLayer.CLS_Book
                    ' The book code is a fixed looked-up value; a missing book comes back as
                    ' Nothing.
                    Dim libro As CoreFoundation.eBook.EntityObjects.CLS_BookInfo = objBook.GetBook(x_cod_libro)

                    If libro Is Nothing Then
                        MessageBox.Show(StringLookup.GetString(-53216759) & x_cod_libro & StringLookup.GetString(-53216735), String.Empty, MessageBoxButtons.OK, MessageBoxIcon.Information)
                        ' Leaving here also skips the second book, so nothing at all is written
                        ' back.
                        Exit Function
                    End If

                    ' The query text wraps the book's header table name in looked-up fragments and
                    ' runs on the global system connection string.
                    Dim dtLibros As DataTable = SqlHelper.ExecuteDatatable(StringLookup.GetString(-53324329) & libro.HeaderTableName & StringLookup.GetString(-53216430), LORVAVEX.PROCNASA.[GLOBAL].CONFIG.SystemConnectionString)

                    ' With no rows, none of the seven targets is written and control moves
                    ' straight on to the second book.
                    If dtLibros IsNot Nothing AndAlso dtLibros.Rows.Count > 0 Then
                        Dim CodigoTituloPrincipal As String = String.Empty
                        Dim Contrato As String = String.Empty
                        Dim NumeroLicitacion As String = String.Empty
                        ' Unassigned dates keep Date's default, the minimum date value, and are
                        ' written back as that when the first value is not 1.
                        Dim dtmFechaEjecucionInicial As Date
                        Dim dtmFechaEjecucionFinal As Date
                        Dim Fase As String = String.Empty
                        Dim Seccion As String = String.Empty

                        ' CDbl makes a non-numeric first value such as 'A1' throw, and the Catch
                        ' reports it; '1' and '01' both convert to 1.0 and take this branch, while
                        ' any other number leaves all seven values at their defaults.
                        If CDbl(strSAE) = 1 Then
                            CodigoTituloPrincipal = dtLibros.Rows(0).Item(StringLookup.GetString(-53218043)).ToString.Trim
                            Contrato = dtLibros.Rows(0).Item(StringLookup.GetString(-53216471)).ToString.Trim
                            NumeroLicitacion = dtLibros.Rows(0).Item(StringLookup.GetString(-53216405)).ToString.Trim
                            ' The cell becomes text and is then converted implicitly to Date; an
                            ' empty or unparseable cell throws before any write-back happens.
                            dtmFechaEjecucionInicial = dtLibros.Rows(0).Item(StringLookup.GetString(-53216379)).ToString.Trim
                            dtmFechaEjecucionFinal = dtLibros.Rows(0).Item(StringLookup.GetString(-53216366)).ToString.Trim
                            Fase = dtLibros.Rows(0).Item(StringLookup.GetString(-53216338)).ToString.Trim
                            Seccion = dtLibros.Rows(0).Item(StringLookup.GetString(-53216323)).ToString.Trim
                        End If

                        ' Each of the seven calls invokes the same method with a target name and a
                        ' value, in fixed order; a failure partway leaves the earlier writes in
                        ' place.
                        CallByName(CallByName(sender, StringLookup.GetString(-53283274), CallType.Get), StringLookup.GetString(-53290230), CallType.Method, StringLookup.GetString(-53216310), CodigoTituloPrincipal)
                        CallByName(CallByName(sender, StringLookup.GetString(-53283274), CallType.Get), StringLookup.GetString(-53290230), CallType.Method, StringLookup.GetString(-53216285), Contrato)
                        CallByName(CallByName(sender, StringLookup.GetString(-53283274), CallType.Get), StringLookup.GetString(-53290230), CallType.Method, StringLookup.GetString(-53216271), NumeroLicitacion)
                        CallByName(CallByName(sender, StringLookup.GetString(-53283274), CallType.Get), StringLookup.GetString(-53290230), CallType.Method, StringLookup.GetString(-53216379), dtmFechaEjecucionInicial)
                        CallByName(CallByName(sender, StringLookup.GetString(-53283274), CallType.Get), StringLookup.GetString(-53290230), CallType.Method, StringLookup.GetString(-53216366), dtmFechaEjecucionFinal)
                        CallByName(CallByName(sender, StringLookup.GetString(-53283274), CallType.Get), StringLookup.GetString(-53290230), CallType.Method, StringLookup.GetString(-53216338), Fase)
                        CallByName(CallByName(sender, StringLookup.GetString(-53283274), CallType.Get), StringLookup.GetString(-53290230), CallType.Method, StringLookup.GetString(-53216323), Seccion)

                    End If

                    libro = Nothing
                    x_cod_libro = StringLookup.GetString(-53216668)
                    ' The variable is reused for a second book looked up by another fixed code;
                    ' unlike the first book, a missing one here is skipped with no message.
                    libro = objBook.GetBook(x_cod_libro)

                    If libro IsNot Nothing Then
                        Dim strQuery As String = StringLookup.GetString(-53324329) & libro.HeaderTableName

                        ' Single quotes in both values are doubled so each can sit inside a quoted
                        ' literal in the filter text; for example O'B becomes O''B.
                        strQuery &= StringLookup.GetString(-53216656) & strSAE.Replace("'", "''") & StringLookup.GetString(-53216620) & strCorrelativo.Replace("'", "''") & StringLookup.GetString(-53216608)

                        Dim dtSol As DataTable = SqlHelper.ExecuteDatatable(strQuery, LORVAVEX.PROCNASA.[GLOBAL].CONFIG.SystemConnectionString)

                        ' Only the first matching row is used; with no rows the target keeps
                        ' whatever it held before.
                        If dtSol IsNot Nothing AndAlso dtSol.Rows.Count > 0 Then
                            Dim CodigoVale As String = dtSol.Rows(0).Item(StringLookup.GetString(-53216584)).ToString.Trim

                            CallByName(CallByName(sender, StringLookup.GetString(-53283274), CallType.Get), StringLookup.GetString(-53290230), CallType.Method, StringLookup.GetString(-53216568), CodigoVale)
                        End If
                    End If
                End If

            End If
        Catch ex As Exception
            ' Errors are not rethrown; the message is inserted into a looked-up format template.
            MessageBox.Show(String.Format(StringLookup.GetString(-53216538), ex.Message))
        End Try
    End Function
    ''' <summary>
    ''' Reads a code from a record nested two properties deep in the sender. The code chooses
    ''' between two opposite settings for the same two targets. When it equals one looked-up value,
    ''' the first method gets False, the second gets True, and both targets are cleared. Any other
    ''' non-empty code gets the reverse flags and keeps the current values.
    ''' </summary>
    Private Shared Function ApplyEditState(sender As Object, e As Object) As Boolean
        Try
            ' If the nested record is Nothing nothing changes; if the outer property is Nothing,
            ' the inner CallByName throws and the Catch reports it.
            If CallByName(CallByName(sender, StringLookup.GetString(-53291185), CallType.Get), StringLookup.GetString(-53283274), CallType.Get) IsNot Nothing Then
                Dim strCodigoNovedad As String = CallByName(CallByName(CallByName(sender, StringLookup.GetString(-53291185), CallType.Get), StringLookup.GetString(-53283274), CallType.Get), StringLookup.GetString(-53282042), CallType.Get, StringLookup.GetString(-53340178)).ToString.Trim

                ' An empty code leaves both targets in whatever state they already had.
                If Not String.IsNullOrEmpty(strCodigoNovedad) Then
                    If strCodigoNovedad = StringLookup.GetString(-53340632) Then
                        CallByName(CallByName(CallByName(sender, StringLookup.GetString(-53291185), CallType.Get), StringLookup.GetString(-53283274), CallType.Get), StringLookup.GetString(-53218698), CallType.Method, StringLookup.GetString(-53217024), False)
                        CallByName(CallByName(CallByName(sender, StringLookup.GetString(-53291185), CallType.Get), StringLookup.GetString(-53283274), CallType.Get), StringLookup.GetString(-53218698), CallType.Method, StringLookup.GetString(-53216998), False)
                        CallByName(CallByName(CallByName(sender, StringLookup.GetString(-53291185), CallType.Get), StringLookup.GetString(-53283274), CallType.Get), StringLookup.GetString(-53282419), CallType.Method, StringLookup.GetString(-53217024), True)
                        CallByName(CallByName(CallByName(sender, StringLookup.GetString(-53291185), CallType.Get), StringLookup.GetString(-53283274), CallType.Get), StringLookup.GetString(-53282419), CallType.Method, StringLookup.GetString(-53216998), True)
                        ' Clearing happens only in this branch, and only after both flags have
                        ' been set.
                        CallByName(CallByName(CallByName(sender, StringLookup.GetString(-53291185), CallType.Get), StringLookup.GetString(-53283274), CallType.Get), StringLookup.GetString(-53290230), CallType.Method, StringLookup.GetString(-53217024), String.Empty)
                        CallByName(CallByName(CallByName(sender, StringLookup.GetString(-53291185), CallType.Get), StringLookup.GetString(-53283274), CallType.Get), StringLookup.GetString(-53290230), CallType.Method, StringLookup.GetString(-53216998), String.Empty)
                    Else
                        ' This branch only reverses the flags; it does not restore values that the
                        ' other branch cleared.
                        CallByName(CallByName(CallByName(sender, StringLookup.GetString(-53291185), CallType.Get), StringLookup.GetString(-53283274), CallType.Get), StringLookup.GetString(-53218698), CallType.Method, StringLookup.GetString(-53217024), True)
                        CallByName(CallByName(CallByName(sender, StringLookup.GetString(-53291185), CallType.Get), StringLookup.GetString(-53283274), CallType.Get), StringLookup.GetString(-53218698), CallType.Method, StringLookup.GetString(-53216998), True)
                        CallByName(CallByName(CallByName(sender, StringLookup.GetString(-53291185), CallType.Get), StringLookup.GetString(-53283274), CallType.Get), StringLookup.GetString(-53282419), CallType.Method, StringLookup.GetString(-53217024), False)
                        CallByName(CallByName(CallByName(sender, StringLookup.GetString(-53291185), CallType.Get), StringLookup.GetString(-53283274), CallType.Get), StringLookup.GetString(-53282419), CallType.Method, StringLookup.GetString(-53216998), False)
                    End If
                End If
            End If
        Catch ex As Exception
            ' Errors are shown through a separate looked-up template and are not rethrown.
            MessageBox.Show(String.Format(StringLookup.GetString(-53216972), ex.Message))
        End Try
    End Function
    ''' <summary>
    ''' Works on a child object reached through two nested properties of e; sender is never used.
    ''' The type code chooses between two formulas: a percentage of a rate taken from the child's
    ''' table, or the percentage times a base amount. The result goes into one target, which is then
    ''' passed to the second method with True.
    ''' </summary>
    Private Shared Function CalculateDiscount(sender As Object, e As Object) As Boolean
        Dim objHija As Object
        Dim dblPorcentaje, dblSalarioDiarioFinal As Double
        Dim drHijaRow() As DataRow
        Try
            ' When the child is Nothing the handler ends without touching anything.
            objHija = CallByName(CallByName(e, StringLookup.GetString(-53340164), CallType.Get), StringLookup.GetString(-53340164), CallType.Get)
            If objHija IsNot Nothing Then
                ' IIf evaluates both branches, so the cell is read twice; an empty value becomes
                ' 0, and a non-numeric one throws on conversion to Double and is reported by the
                ' Catch.
                dblPorcentaje = IIf(CallByName(CallByName(objHija, StringLookup.GetString(-53283274), CallType.Get), StringLookup.GetString(-53282042), CallType.Get, StringLookup.GetString(-53281853)).ToString.Trim = String.Empty, 0, CallByName(CallByName(objHija, StringLookup.GetString(-53283274), CallType.Get), StringLookup.GetString(-53282042), CallType.Get, StringLookup.GetString(-53281853)))
                dblSalarioDiarioFinal = IIf(CallByName(CallByName(objHija, StringLookup.GetString(-53283274), CallType.Get), StringLookup.GetString(-53282042), CallType.Get, StringLookup.GetString(-53216943)).ToString.Trim = String.Empty, 0, CallByName(CallByName(objHija, StringLookup.GetString(-53283274), CallType.Get), StringLookup.GetString(-53282042), CallType.Get, StringLookup.GetString(-53216943)))

                Dim Monto As Double = 0

                ' These reads convert implicitly to String; a Nothing result compares equal to
                ' String.Empty under VB string comparison.
                Dim strAplicaIncidencia As String = CallByName(CallByName(objHija, StringLookup.GetString(-53283274), CallType.Get), StringLookup.GetString(-53282042), CallType.Get, StringLookup.GetString(-53340671))
                Dim strCodigoConcepto As String = CallByName(CallByName(objHija, StringLookup.GetString(-53283274), CallType.Get), StringLookup.GetString(-53282042), CallType.Get, StringLookup.GetString(-53340641))
                Dim strTipoPorcentaje As String = CallByName(CallByName(objHija, StringLookup.GetString(-53283274), CallType.Get), StringLookup.GetString(-53282042), CallType.Get, StringLookup.GetString(-53288536))

                ' An empty type code skips both formulas and both write-backs, so the amount
                ' target is left untouched.
                If strTipoPorcentaje <> String.Empty Then
                    If strTipoPorcentaje = StringLookup.GetString(-53216915) Then
                        CallByName(CallByName(objHija, StringLookup.GetString(-53283274), CallType.Get), StringLookup.GetString(-53218698), CallType.Method, StringLookup.GetString(-53216943), False)
                        CallByName(CallByName(objHija, StringLookup.GetString(-53283274), CallType.Get), StringLookup.GetString(-53282419), CallType.Method, StringLookup.GetString(-53216943), True)
                        ' The base-amount target is set to 0 here, so the value already read into
                        ' dblSalarioDiarioFinal plays no part in this branch.
                        CallByName(CallByName(objHija, StringLookup.GetString(-53283274), CallType.Get), StringLookup.GetString(-53290230), CallType.Method, StringLookup.GetString(-53216943), 0)

                        ' And evaluates both comparisons; if either fails, the amount stays 0 and
                        ' that 0 is still written below.
                        If strAplicaIncidencia = StringLookup.GetString(-53340901) And strCodigoConcepto = StringLookup.GetString(-53340486) Then
                            Dim dblPorcentajeCalculo As Double = 0
                            Dim dtTabla As DataTable = CType(CallByName(CallByName(objHija, StringLookup.GetString(-53283195), CallType.Get), StringLookup.GetString(-53340882), CallType.Get), DataTable)

                            If dtTabla IsNot Nothing Then
                                ' The filter is a fixed looked-up expression; only the first
                                ' matching row counts.
                                drHijaRow = dtTabla.Select(StringLookup.GetString(-53340868))
                                If drHijaRow IsNot Nothing AndAlso drHijaRow.Length > 0 Then
                                    dblPorcentajeCalculo = drHijaRow(0).Item(StringLookup.GetString(-53287845))
                                End If
                                ' The rate found replaces the 0 written above, or 0 stays when no
                                ' row matched.
                                CallByName(CallByName(objHija, StringLookup.GetString(-53283274), CallType.Get), StringLookup.GetString(-53290230), CallType.Method, StringLookup.GetString(-53216943), dblPorcentajeCalculo)
                                ' For example, a percentage of 10 and a rate of 25 give 10 * 25 /
                                ' 100 = 2.5.
                                Monto = dblPorcentaje * dblPorcentajeCalculo / 100
                            End If
                        End If
                    Else
                        CallByName(CallByName(objHija, StringLookup.GetString(-53283274), CallType.Get), StringLookup.GetString(-53218698), CallType.Method, StringLookup.GetString(-53216943), True)
                        CallByName(CallByName(objHija, StringLookup.GetString(-53283274), CallType.Get), StringLookup.GetString(-53282419), CallType.Method, StringLookup.GetString(-53216943), False)

                        ' There is no division here: a percentage of 10 and a base of 50 give 500.
                        Monto = dblPorcentaje * dblSalarioDiarioFinal
                    End If

                    ' The amount is written under the same column name that was used to read the
                    ' rate from the table.
                    CallByName(CallByName(objHija, StringLookup.GetString(-53283274), CallType.Get), StringLookup.GetString(-53290230), CallType.Method, StringLookup.GetString(-53287845), Monto)
                    CallByName(CallByName(objHija, StringLookup.GetString(-53283274), CallType.Get), StringLookup.GetString(-53282419), CallType.Method, StringLookup.GetString(-53287845), True)
                End If

            End If
        Catch ex As Exception
            ' Errors are shown through this handler's own looked-up template and are not rethrown.
            MessageBox.Show(String.Format(StringLookup.GetString(-53216911), ex.Message))
        End Try
    End Function
End Class

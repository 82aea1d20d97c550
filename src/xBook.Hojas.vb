' Shared handlers on the xBook partial class react to sheet and grid events, and each takes a
' late-bound Book and the sender that raised the event. They read named ranges or bound controls
' on the active sheet or grid row, derive a value and write it back. The derived values are the
' visibility and value of cell "6" from the NoFactura text, a product key looked up in the
' database, an amount spelled out in words, and a count of event days between two times. Most
' handlers catch their own errors and show them in a message box rather than passing them on.
Imports System.Drawing.Printing

Imports LORVAVEX.MINETRA
Imports LORVAVEX.PROCNASA
Imports LORVAVEX.PROCNASA.GLOBAL
Imports LORVAVEX.PROCNASA.UI
Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.PROCNASA.BusinessEntities
Imports LORVAVEX.PROCNASA.BusinessLayer
Imports LORVAVEX.PROCNASA.DataAccess.SqlHelper
Imports LORVAVEX.PROCNASA.BLWinControls.Validators
Imports LORVAVEX.MODULES.ControlesPlus
Imports LORVAVEX.MODULES.ServiceProcess
Imports System.Text

Partial Public Class xBook
    ''' <summary>
    ''' A trimmed NoFactura of "NO FACTURAR", in any letter case, shows cell "6". Any other
    ''' non-empty text hides that cell and sets it to 1. Empty text leaves it untouched.
    ''' </summary>
    Public Shared Function Aldevia_NoFacturar(ByVal Book As Object, ByVal sender As Object) As Boolean
        Try
            If Book.ActiveSheet IsNot Nothing Then
                If Not String.IsNullOrEmpty(Book.ActiveSheet.Range("NoFactura").ToString.Trim) Then
                    If Book.ActiveSheet.Range("NoFactura").ToString.Trim.ToUpper = "NO FACTURAR" Then
                        Book.ActiveSheet.SetHidden("6", False)
                    Else
                        Book.ActiveSheet.SetHidden("6", True)
                        Book.ActiveSheet.SetValue("6", 1)
                    End If
                End If
            End If
        Catch ex As Exception
            MessageBox.Show(String.Format("Aldevia: {0}", ex.Message))
        End Try
    End Function
    Private Shared Function FillCellFromQuery(ByVal book As Object, ByVal sender As Object) As Boolean
        Try
            If book.ActiveSheet IsNot Nothing Then
                ' The sender must be a DataGridView; any other type lands in the Catch and only
                ' shows a message.
                Dim grid As DataGridView = CType(sender, DataGridView)
                Dim producto As String = grid.CurrentRow.Cells("Producto").Value
                Dim value As String = grid.CurrentCell.Value
                Dim sql As New StringBuilder
                ' When the row has no Producto, the lookup is skipped and ClaveProducto keeps its
                ' old value.
                If producto IsNot Nothing Then
                    sql.Append("Select ConceptClaveSAT From CPCopa")
                    sql.Append(" Where vwProductKey")
                    sql.Append(" Like")
                    ' The prefix joins Producto and the current cell, so "AB" and "12" give Like
                    ' 'AB12%'. Quotes are doubled so they stay inside the literal. A null cell
                    ' adds nothing.
                    sql.AppendFormat("'{0}{1}%'", producto.Replace("'", "''"), If(value, String.Empty).Replace("'", "''"))
                    ' ExecuteScalar yields only the first column of the first matching row.
                    Dim clave As String = SqlHelper.ExecuteScalar(sql.ToString, LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString)
                    ' With no matching row the key cell is cleared.
                    grid.CurrentRow.Cells("ClaveProducto").Value = If(clave, String.Empty)
                End If
            End If
        Catch ex As Exception
            MessageBox.Show(String.Format("Claves de Productos y Servicios: {0}", ex.Message))
        End Try
    End Function
    Public Shared Function TotalAPagarALetra(ByVal Book As Object, ByVal sender As Object) As Boolean
        Try
            If Book.ActiveSheet IsNot Nothing Then
                ' The total is rounded to two places first. A zero or negative amount writes
                ' nothing.
                Dim numero As Decimal = Math.Round(CDbl(Book.ActiveSheet.Range("TotalAPagar")), 2)
                Dim n_Len As Integer
                Dim n_Decimal As String
                Dim numeroALetras As String
                If numero > 0 Then
                    n_Len = Len(Format(numero, "000000000.00"))
                    ' For 1234.5 the padded text is "000001234.50", length 12. Mid from position
                    ' 10 gives ".50".
                    n_Decimal = Mid(Format(numero, "000000000.00"), (n_Len - 2))
                    ' Subtracting the fraction leaves a whole 1234, so CLng has nothing to round.
                    ' The last two characters of ".50" give "50/100 M.N.".
                    numeroALetras = CLS_Numeric.Num2Text(CLng(CDbl(numero) - CDbl(n_Decimal))) + " pesos " + Mid(n_Decimal, Len(n_Decimal) - 1) + "/100 M.N."
                    If numeroALetras.Trim <> String.Empty Then
                        ' The words go into the very cell whose event called this handler.
                        Book.ActiveSheet.SetValue(sender.Cell.Address, numeroALetras)
                        Return True
                    End If
                End If
            End If

        Catch ex As Exception
            MessageBox.Show(String.Format("TotalALetra_Event: {0}", ex.Message))
        End Try
    End Function


    ''' <summary>
    ''' Coversion de numerosaLetras Aldevia NumALetra
    ''' </summary>
    Public Shared Function NumeroALetra(Book As Object, Sender As Object) As Boolean
        Try
            Dim args As String() = Sender.Cell.Properties.Args("Args")

            ' The first entry of the cell's "Args" property must name the range to convert.
            ' Without it the user is told and False is returned.
            If args Is Nothing OrElse args.Count <= 0 OrElse String.IsNullOrEmpty(args(0)) Then
                MessageBox.Show("No se encontró el nombre del rango de la celda a convertir")
                Return False
            End If
            Dim rng As String = args(0)
            ' The $P$ and $N$ markers are removed so that only the bare range name reaches the
            ' sheet's NumeroALetra.
            rng = rng.Replace("$P$", String.Empty).Replace("$N$", String.Empty)
            If Book.ActiveSheet IsNot Nothing Then
                Book.ActiveSheet.NumeroALetra(Sender.Cell.Address, rng)
                Return True
            End If
        Catch ex As Exception
            MessageBox.Show($"NumeroALetra_Event: { ex.Message}")
        End Try
        Return False
    End Function
    ''' <summary>
    ''' The three handlers run in this fixed order. There is no Try block here, so anything they
    ''' throw reaches the caller.
    ''' </summary>
    Public Shared Function EventoDuracPrecio(ByVal Book As Object, ByVal sender As Object) As Boolean
        xBook.DuracionEvento(Book, sender)
        RentaSalon(Book, sender)
        Totales(Book, sender)
    End Function
    Public Shared Function TecmDuracionEvento(ByVal Book As Object, ByVal sender As Object) As Boolean
        Try
            Dim ctrl As Object = Nothing
            Dim FechIniEvento As Date
            Dim FechFinEvento As Date
            If Book IsNot Nothing Then
                ' Every control on every sheet is scanned. If two controls share a data source
                ' name, the last one found wins.
                For Each HJ As Object In Book.Workbook.Sheets
                    For Each oCtrl As Object In HJ.Controls
                        ' Controls are matched by the name of their base type, so only direct
                        ' subclasses of LorvavexNumericBox are considered.
                        If oCtrl.GetType.BaseType.Name.ToString.Trim = "LorvavexNumericBox" Then
                            ' The name of the bound data source decides whether a control supplies
                            ' the start time, the end time or the target for the day count.
                            Dim CampoOrigen As Object = oCtrl.dataBinding.metadata.dataSource.name
                            Select Case CampoOrigen
                                Case "HoraInicEvento"
                                    Try
                                        FechIniEvento = CType(oCtrl.InnerControl, DateTimePicker).Value
                                    Catch ex As Exception
                                        MessageBox.Show("Hora de Inicio de Evento: " + ex.Message)
                                        Return False
                                    End Try
                                Case "HoraFinEvento"
                                    Try
                                        FechFinEvento = CType(oCtrl.InnerControl, DateTimePicker).Value
                                    Catch ex As Exception
                                        MessageBox.Show("Hora de Termino de Evento: " + ex.Message)
                                        Return False
                                    End Try
                                Case "DiasEvento"
                                    Try
                                        ctrl = oCtrl
                                    Catch ex As Exception
                                        MessageBox.Show("Dias de Evento: " + ex.Message)
                                    End Try
                            End Select
                        End If
                    Next
                Next
            End If
            ' An end earlier than the start is moved one day later, so an event that runs past
            ' midnight is not counted as negative.
            If FechIniEvento > FechFinEvento Then
                FechFinEvento = DateAdd(DateInterval.Day, 1, FechFinEvento)
            End If
            Dim Dias As Integer = DateDiff("d", FechIniEvento, FechFinEvento)
            ' With no DiasEvento control the count is computed but never stored, and True is still
            ' returned. A missing time control leaves its date at the Date default.
            If Not IsNothing(ctrl) Then
                ctrl.Binding.Value = Dias
            End If
            Return True
        Catch ex As Exception
            MessageBox.Show("Datos de Evento Mibevan: " + ex.Message + vbCrLf + ex.StackTrace)
            Return False
        End Try
    End Function

End Class

' Stand-in for the host's framework library (LORVAVEX.PROCNASA): the globals, the data access
' helper, the user, the RFC rules, numbers in words, titles and the F4 picker, with only the
' members that xBook calls. The host itself is not here.
Imports System.Text.RegularExpressions

Namespace LORVAVEX.PROCNASA

    ''' <summary>The host's globals, set by whoever starts the host.</summary>
    Public Module [GLOBAL]

        Public Class CONFIG
            Public Shared Property SystemConnectionString As String = String.Empty
            Public Shared Property CONN_STRING_BOOK As String = String.Empty
        End Class

        Public gUsuario As New Classes.CLS_ELEMENTO

    End Module

    ''' <summary>The host's helper windows.</summary>
    Public Module Funciones

        ''' <summary>
        ''' F4 picker: a modal window listing the table's rows under the given captions (pairs of
        ''' column name and caption; an empty name ends the list). Returns the row picked, or
        ''' Nothing when the window is cancelled.
        ''' </summary>
        Public Function ayudaF4x__CxC(ByVal dt As DataTable, ByVal filtro As String, ByVal separador As String, ByVal modal As Boolean, ByVal ParamArray columnas() As String) As DataRow
            Dim vista As New DataView(dt)
            If Not String.IsNullOrEmpty(filtro) Then vista.RowFilter = filtro
            Using frm As New Form With {.Text = "F4", .Width = 640, .Height = 400, .StartPosition = FormStartPosition.CenterScreen}
                Dim grid As New DataGridView With {.Dock = DockStyle.Fill, .ReadOnly = True, .AutoGenerateColumns = False, .SelectionMode = DataGridViewSelectionMode.FullRowSelect, .AllowUserToAddRows = False}
                For i As Integer = 0 To columnas.Length - 2 Step 2
                    If String.IsNullOrEmpty(columnas(i)) Then Exit For
                    grid.Columns.Add(New DataGridViewTextBoxColumn With {.DataPropertyName = columnas(i), .HeaderText = columnas(i + 1)})
                Next
                grid.DataSource = vista
                Dim aceptar As New Button With {.Text = "Aceptar", .DialogResult = DialogResult.OK, .Dock = DockStyle.Bottom}
                frm.Controls.Add(grid)
                frm.Controls.Add(aceptar)
                frm.AcceptButton = aceptar
                If frm.ShowDialog() = DialogResult.OK AndAlso grid.CurrentRow IsNot Nothing Then
                    Return CType(grid.CurrentRow.DataBoundItem, DataRowView).Row
                End If
            End Using
            Return Nothing
        End Function

        ''' <summary>Opens the host's "payments to invoices" window (a plain stand-in form).</summary>
        Public Sub frmPagosAfacturas(ByVal folio As String, ByVal cliente As String, ByVal tipo As String, ByVal fecha As Date, ByVal modal As Boolean)
            Dim frm As New Form With {.Text = String.Format("Pagos a facturas {0} {1} {2} {3:d}", folio, cliente, tipo, fecha)}
            If modal Then frm.ShowDialog() Else frm.Show()
        End Sub

    End Module

End Namespace

Namespace LORVAVEX.PROCNASA.Classes

    ''' <summary>The signed-in user.</summary>
    Public Class CLS_ELEMENTO
        Public Property Login As String = String.Empty
        Public Property Password As String = String.Empty
        Public Property Nivel As Integer
    End Class

End Namespace

Namespace LORVAVEX.PROCNASA.BusinessLayer

    Public Module mdl_Constantes
        Public gTituloApp As String = "xBook"
    End Module

    ''' <summary>Mexican RFC (tax id) formats: letters, a real YYMMDD date and a 3-character key.</summary>
    Public Class CLS_RegEx

        Private Shared Function Matches(ByVal rfc As String, ByVal pattern As String) As Boolean
            If rfc Is Nothing Then Return False
            Dim m As Match = Regex.Match(rfc.Trim.ToUpper, pattern)
            Dim fecha As Date
            Return m.Success AndAlso Date.TryParseExact(m.Groups(2).Value, "yyMMdd", Globalization.CultureInfo.InvariantCulture, Globalization.DateTimeStyles.None, fecha)
        End Function

        ''' <summary>A company (12 characters) or a person (13 characters).</summary>
        Public Shared Function IsRFCValid(ByVal rfc As String) As Boolean
            Return Matches(rfc, "^([A-ZÑ&]{3,4})(\d{6})([A-Z0-9]{3})$")
        End Function

        ''' <summary>A person: 4 letters, date, key (13 characters).</summary>
        Public Shared Function IsRFCValidPersonaFisica(ByVal rfc As String) As Boolean
            Return Matches(rfc, "^([A-ZÑ&]{4})(\d{6})([A-Z0-9]{3})$")
        End Function

        ''' <summary>A person with dashes between the parts: AAAA-YYMMDD-XXX.</summary>
        Public Shared Function IsRFCValidPersonaFisica_Guion(ByVal rfc As String) As Boolean
            Return Matches(rfc, "^([A-ZÑ&]{4})-(\d{6})-([A-Z0-9]{3})$")
        End Function

    End Class

    ''' <summary>Whole numbers in Spanish words, as a cheque or an invoice writes them.</summary>
    Public Class CLS_Numeric

        Private Shared ReadOnly Unidades As String() = {"cero", "uno", "dos", "tres", "cuatro", "cinco", "seis", "siete", "ocho", "nueve", "diez",
            "once", "doce", "trece", "catorce", "quince", "dieciséis", "diecisiete", "dieciocho", "diecinueve", "veinte",
            "veintiuno", "veintidós", "veintitrés", "veinticuatro", "veinticinco", "veintiséis", "veintisiete", "veintiocho", "veintinueve"}
        Private Shared ReadOnly Decenas As String() = {"", "", "", "treinta", "cuarenta", "cincuenta", "sesenta", "setenta", "ochenta", "noventa"}
        Private Shared ReadOnly Centenas As String() = {"", "ciento", "doscientos", "trescientos", "cuatrocientos", "quinientos", "seiscientos", "setecientos", "ochocientos", "novecientos"}

        Public Shared Function Num2Text(ByVal n As Long) As String
            If n < 0 Then Return "menos " & Num2Text(-n)
            If n = 0 Then Return "cero"
            Dim millones As Long = n \ 1000000
            Dim resto As Long = n Mod 1000000
            Dim partes As New List(Of String)
            If millones = 1 Then
                partes.Add("un millón")
            ElseIf millones > 1 Then
                partes.Add(Miles(millones, True) & " millones")
            End If
            If resto > 0 Then partes.Add(Miles(resto, False))
            Return String.Join(" ", partes)
        End Function

        ' Below a million; "un" stands for "uno" before a noun (mil, millones).
        Private Shared Function Miles(ByVal n As Long, ByVal apocope As Boolean) As String
            Dim m As Long = n \ 1000
            Dim c As Long = n Mod 1000
            Dim partes As New List(Of String)
            If m = 1 Then
                partes.Add("mil")
            ElseIf m > 1 Then
                partes.Add(Cientos(CInt(m), True) & " mil")
            End If
            If c > 0 Then partes.Add(Cientos(CInt(c), apocope))
            Return String.Join(" ", partes)
        End Function

        Private Shared Function Cientos(ByVal n As Integer, ByVal apocope As Boolean) As String
            If n = 100 Then Return "cien"
            Dim d As Integer = n Mod 100
            Dim texto As String = Centenas(n \ 100)
            If d > 0 Then
                Dim decena As String
                If d < 30 Then
                    decena = Unidades(d)
                Else
                    decena = Decenas(d \ 10) & If(d Mod 10 > 0, " y " & Unidades(d Mod 10), "")
                End If
                If apocope AndAlso decena.EndsWith("uno") Then decena = decena.Substring(0, decena.Length - 3) & If(d = 21, "ún", "un")
                texto = (texto & " " & decena).Trim
            End If
            Return texto
        End Function

    End Class

End Namespace

Namespace LORVAVEX.MINETRA.MinetraLogic

    Public Class Cat_App
        Public Shared Property TituloButton As String = "xBook"
    End Class

End Namespace

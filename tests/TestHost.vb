Imports System.Reflection

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>
<Assembly: TestCollectionOrderer("xBook.Tests.ParameterRecordsFirst", "xBook.Tests")>

''' <summary>
''' Runs the parameter-record tests first, so that their rules meet xBook as a host's first call
''' does, before any function has run.
''' </summary>
Public Class ParameterRecordsFirst
    Implements ITestCollectionOrderer

    Public Function OrderTestCollections(ByVal collections As IEnumerable(Of Abstractions.ITestCollection)) As IEnumerable(Of Abstractions.ITestCollection) Implements ITestCollectionOrderer.OrderTestCollections
        Return collections.OrderBy(Function(c) Not c.DisplayName.EndsWith(".ParameterRecordTests"))
    End Function
End Class

''' <summary>
''' What a test needs of the host: a fresh stand-in database made from the schema file, set as
''' the host's configuration, and answers to the dialogs that a handler opens.
''' </summary>
Public Module TestHost

    Public Function NewDatabase() As String
        Dim archivo As String = IO.Path.Combine(IO.Path.GetTempPath(), "xbook-test-" & Guid.NewGuid.ToString("N") & ".db")
        Dim cs As String = "Data Source=" & archivo
        [GLOBAL].CONFIG.SystemConnectionString = cs
        [GLOBAL].CONFIG.CONN_STRING_BOOK = cs
        SqlHelper.ExecuteNonQuery(IO.File.ReadAllText(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "schema.sql")), cs)
        Return cs
    End Function

    Public Sub Exec(ByVal sql As String)
        SqlHelper.ExecuteNonQuery(sql, [GLOBAL].CONFIG.SystemConnectionString)
    End Sub

    Public Function Scalar(ByVal sql As String) As Object
        Return SqlHelper.ExecuteScalar(sql, [GLOBAL].CONFIG.SystemConnectionString)
    End Function

    ''' <summary>
    ''' Runs the action, closing each dialog it opens with the next of the given answers (the
    ''' last one repeats): a DialogResult, or a text typed into an input box before OK. Returns
    ''' the caption and text of each dialog, in order.
    ''' </summary>
    Public Function Answering(ByVal action As Action, ParamArray answers() As Object) As List(Of String)
        Dim vistos As New List(Of String)
        Dim timer As New Timer With {.Interval = 50}
        AddHandler timer.Tick, Sub()
                                   For Each frm As Form In Application.OpenForms.Cast(Of Form).ToList
                                       If Not frm.Modal Then Continue For
                                       vistos.Add(frm.Text & "|" & DialogText(frm))
                                       Dim respuesta As Object = answers(Math.Min(vistos.Count, answers.Length) - 1)
                                       If TypeOf respuesta Is String Then
                                           For Each caja As TextBox In frm.Controls.OfType(Of TextBox)
                                               caja.Text = CStr(respuesta)
                                           Next
                                           respuesta = DialogResult.OK
                                       End If
                                       frm.DialogResult = CType(respuesta, DialogResult)
                                   Next
                               End Sub
        timer.Start()
        Try
            action()
        Finally
            timer.Stop()
            timer.Dispose()
        End Try
        Return vistos
    End Function

    Public Function Answering(ByVal action As Action) As List(Of String)
        Return Answering(action, New Object() {DialogResult.OK})
    End Function

    ''' <summary>Runs a validation rule through the dispatcher, answering its dialogs with OK.</summary>
    Public Function Validate(ByVal book As Object, ByVal sender As Object, ByVal rule As String, ByRef dialogs As List(Of String)) As Boolean
        Dim resultado As Boolean
        dialogs = Answering(Sub() resultado = LORVAVEX.MINETRA.xBook.xBook.Validacion_Avanzada_(book, sender, rule))
        Return resultado
    End Function

    ''' <summary>A grid (on a form, not shown) with the columns and rows given; the current row is the one at "current".</summary>
    Public Function NewGrid(ByVal columns As String, ByVal current As Integer, ParamArray rows As Object()()) As DataGridView
        Dim grid As New DataGridView With {.AllowUserToAddRows = False}
        Dim frm As New Form
        frm.Controls.Add(grid)
        For Each nombre As String In columns.Split(","c)
            grid.Columns.Add(nombre, nombre)
        Next
        For Each fila As Object() In rows
            grid.Rows.Add(fila)
        Next
        grid.CreateControl()
        grid.CurrentCell = grid.Rows(current).Cells(0)
        Return grid
    End Function

    Private Function DialogText(ByVal frm As Form) As String
        Dim campo As FieldInfo = frm.GetType.GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)
        If campo IsNot Nothing Then Return CStr(campo.GetValue(frm))
        Return String.Join(" ", frm.Controls.Cast(Of Control).Select(Function(c) c.Text))
    End Function

End Module

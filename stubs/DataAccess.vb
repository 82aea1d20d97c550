' Stand-in for the host's data access (LORVAVEX.PROCNASA.DataAccess) on SQLite. The given SQL
' runs as it is written; the stand-in adds only what SQLite lacks: the xbook schema prefix (the
' same database attached as "xbook") and stored procedure calls (exec/execute NAME args, or NAME
' args alone at the start of a batch), whose bodies are rows of the table sys_procedures with the
' call's literal arguments bound as @p1..@pn (and a named argument under its own name too).
Imports System.Text
Imports Mono.Data.Sqlite

Namespace LORVAVEX.PROCNASA.DataAccess

    Public Class SqlHelper

        Public Shared Function ExecuteDatatable(ByVal sql As String, ByVal connectionString As String) As DataTable
            Dim resultado As DataTable = Nothing
            Run(sql, connectionString, resultado)
            Return If(resultado, New DataTable)
        End Function

        Public Shared Function ExecuteScalar(ByVal sql As String, ByVal connectionString As String) As Object
            Dim resultado As DataTable = Nothing
            Run(sql, connectionString, resultado)
            If resultado Is Nothing OrElse resultado.Rows.Count = 0 OrElse resultado.Columns.Count = 0 Then Return Nothing
            Return resultado.Rows(0)(0)
        End Function

        Public Shared Function ExecuteNonQuery(ByVal sql As String, ByVal connectionString As String) As Integer
            Return Run(sql, connectionString, Nothing)
        End Function

        ''' <summary>Runs the batch in order; the first result set goes to resultado. Returns the rows changed.</summary>
        Private Shared Function Run(ByVal sql As String, ByVal connectionString As String, ByRef resultado As DataTable) As Integer
            Dim cambiadas As Integer = 0
            Using cn As New SqliteConnection(connectionString)
                cn.Open()
                Using attach As New SqliteCommand("ATTACH DATABASE @file AS xbook", cn)
                    attach.Parameters.AddWithValue("@file", New SqliteConnectionStringBuilder(connectionString).DataSource)
                    attach.ExecuteNonQuery()
                End Using
                ' As on SQL Server, a batch may begin with a procedure's name alone, without exec.
                If Cuerpo(cn, RegularExpressions.Regex.Match(sql, "^\s*(\w+)").Groups(1).Value) IsNot Nothing Then sql = "exec " & sql
                For Each sentencia As Sentencia In Split(sql)
                    Using cmd As New SqliteCommand(sentencia.Texto, cn)
                        If sentencia.Procedimiento IsNot Nothing Then
                            Dim texto As String = Cuerpo(cn, sentencia.Procedimiento)
                            If texto Is Nothing Then Throw New DataException(String.Format("Could not find stored procedure '{0}'.", sentencia.Procedimiento))
                            cmd.CommandText = texto
                            For Each p As KeyValuePair(Of String, Object) In sentencia.Parametros
                                cmd.Parameters.AddWithValue(p.Key, p.Value)
                            Next
                        End If
                        Using reader As SqliteDataReader = cmd.ExecuteReader()
                            Do
                                If reader.FieldCount > 0 AndAlso resultado Is Nothing Then resultado = Leer(reader)
                            Loop While reader.NextResult()
                            If reader.RecordsAffected > 0 Then cambiadas += reader.RecordsAffected
                        End Using
                    End Using
                Next
            End Using
            Return cambiadas
        End Function

        ''' <summary>The body of the procedure in sys_procedures, or Nothing when it (or the table, as the schema is made) isn't there.</summary>
        Private Shared Function Cuerpo(ByVal cn As SqliteConnection, ByVal nombre As String) As String
            Using buscar As New SqliteCommand("SELECT name FROM sqlite_master WHERE name = 'sys_procedures'", cn)
                If buscar.ExecuteScalar() Is Nothing Then Return Nothing
                buscar.CommandText = "SELECT body FROM sys_procedures WHERE name = @name COLLATE NOCASE"
                buscar.Parameters.AddWithValue("@name", nombre)
                Dim valor As Object = buscar.ExecuteScalar()
                Return If(valor Is Nothing OrElse IsDBNull(valor), Nothing, CStr(valor))
            End Using
        End Function

        Private Class Sentencia
            Public Texto As String
            Public Procedimiento As String
            Public Parametros As New List(Of KeyValuePair(Of String, Object))
        End Class

        ''' <summary>
        ''' Splits a batch at ";" and before each exec/execute word outside quotes and brackets, and
        ''' reads the name and the literal arguments of each procedure call.
        ''' </summary>
        Private Shared Function Split(ByVal sql As String) As List(Of Sentencia)
            Dim trozos As New List(Of String)
            Dim actual As New StringBuilder
            Dim i As Integer = 0
            While i < sql.Length
                Dim c As Char = sql(i)
                If c = "'"c OrElse c = "["c OrElse c = """"c Then
                    Dim cierre As Char = If(c = "["c, "]"c, c)
                    Dim j As Integer = sql.IndexOf(cierre, i + 1)
                    While j >= 0 AndAlso c = "'"c AndAlso j + 1 < sql.Length AndAlso sql(j + 1) = "'"c
                        j = sql.IndexOf(cierre, j + 2)
                    End While
                    If j < 0 Then j = sql.Length - 1
                    actual.Append(sql, i, j - i + 1)
                    i = j + 1
                    Continue While
                End If
                If c = ";"c Then
                    trozos.Add(actual.ToString) : actual.Clear()
                ElseIf Char.IsLetter(c) AndAlso (i = 0 OrElse Not (Char.IsLetterOrDigit(sql(i - 1)) OrElse sql(i - 1) = "_"c OrElse sql(i - 1) = "@"c)) Then
                    Dim fin As Integer = i
                    While fin < sql.Length AndAlso (Char.IsLetterOrDigit(sql(fin)) OrElse sql(fin) = "_"c)
                        fin += 1
                    End While
                    Dim palabra As String = sql.Substring(i, fin - i)
                    If palabra.Equals("exec", StringComparison.OrdinalIgnoreCase) OrElse palabra.Equals("execute", StringComparison.OrdinalIgnoreCase) Then
                        trozos.Add(actual.ToString) : actual.Clear()
                    End If
                    actual.Append(palabra)
                    i = fin
                    Continue While
                Else
                    actual.Append(c)
                End If
                i += 1
            End While
            trozos.Add(actual.ToString)

            Dim sentencias As New List(Of Sentencia)
            For Each trozo As String In trozos
                If trozo.Trim = String.Empty Then Continue For
                ' Only a bare name is read as the procedure. For exec dbo.Proc the name taken is
                ' dbo, and .Proc fails the argument pattern and throws. exec [Proc] and exec @r =
                ' Proc don't match, so they go to SQLite as written, though SQL Server accepts all
                ' three.
                Dim m As RegularExpressions.Match = RegularExpressions.Regex.Match(trozo, "^\s*exec(?:ute)?\s+(\w+)\s*(.*)$", RegularExpressions.RegexOptions.IgnoreCase Or RegularExpressions.RegexOptions.Singleline)
                Dim s As New Sentencia With {.Texto = trozo}
                If m.Success Then
                    s.Procedimiento = m.Groups(1).Value
                    Dim argumentos As String = m.Groups(2).Value.Trim
                    If argumentos <> String.Empty Then
                        Dim n As Integer = 0
                        For Each arg As String In PartirArgumentos(argumentos)
                            ' Only constants reach the procedure here. An N'...' string, an
                            ' @variable value or an OUTPUT mark fails this pattern and throws.
                            ' DEFAULT matches as a bare word and is bound as the text DEFAULT. SQL
                            ' Server's EXEC accepts all four, and takes DEFAULT as the parameter's
                            ' default.
                            Dim a As RegularExpressions.Match = RegularExpressions.Regex.Match(arg, "^\s*(?:(@\w+)\s*=\s*)?('(?:[^']|'')*'|[-+]?\d+(?:\.\d+)?|\w+)\s*$", RegularExpressions.RegexOptions.IgnoreCase)
                            If Not a.Success Then Throw New DataException(String.Format("Incorrect syntax near '{0}'.", trozo.Trim))
                            Dim valor As Object = Literal(a.Groups(2).Value)
                            n += 1
                            s.Parametros.Add(New KeyValuePair(Of String, Object)("@p" & n, valor))
                            If a.Groups(1).Success Then s.Parametros.Add(New KeyValuePair(Of String, Object)(a.Groups(1).Value, valor))
                        Next
                    End If
                End If
                sentencias.Add(s)
            Next
            Return sentencias
        End Function

        ''' <summary>The arguments of a call, split at the commas outside quotes.</summary>
        Private Shared Function PartirArgumentos(ByVal texto As String) As List(Of String)
            Dim lista As New List(Of String)
            Dim inicio As Integer = 0
            Dim enComillas As Boolean = False
            For i As Integer = 0 To texto.Length - 1
                If texto(i) = "'"c Then
                    enComillas = Not enComillas
                ElseIf texto(i) = ","c AndAlso Not enComillas Then
                    lista.Add(texto.Substring(inicio, i - inicio))
                    inicio = i + 1
                End If
            Next
            lista.Add(texto.Substring(inicio))
            Return lista
        End Function

        ''' <summary>The rows of the reader's current result set.</summary>
        Private Shared Function Leer(ByVal reader As SqliteDataReader) As DataTable
            Dim tabla As New DataTable
            For k As Integer = 0 To reader.FieldCount - 1
                Dim nombre As String = reader.GetName(k)
                If tabla.Columns.Contains(nombre) Then nombre &= (k + 1).ToString
                tabla.Columns.Add(nombre, If(reader.GetFieldType(k), GetType(Object)))
            Next
            While reader.Read()
                Dim valores(reader.FieldCount - 1) As Object
                reader.GetValues(valores)
                tabla.Rows.Add(valores)
            End While
            Return tabla
        End Function

        Private Shared Function Literal(ByVal texto As String) As Object
            If texto.StartsWith("'") Then Return texto.Substring(1, texto.Length - 2).Replace("''", "'")
            If texto.Equals("NULL", StringComparison.OrdinalIgnoreCase) Then Return DBNull.Value
            If Not RegularExpressions.Regex.IsMatch(texto, "^[-+]?\d+(\.\d+)?$") Then Return texto
            ' A literal with a point is bound as a Double, whereas SQL Server types such a
            ' constant as numeric (0.1 is numeric(1,1)).
            If texto.Contains(".") Then Return Double.Parse(texto, Globalization.CultureInfo.InvariantCulture)
            ' A whole number beyond the Long range, e.g. 99999999999999999999, makes Long.Parse
            ' throw OverflowException, where SQL Server types it as numeric.
            Return Long.Parse(texto)
        End Function

    End Class

    ''' <summary>Column names of the host's document item grid.</summary>
    Public Class clsBookDocumentItens
        Public Const IDMaterialColumnName As String = "IDMaterial"
        Public Const VlrTotalColumnName As String = "VlrTotal"
        Public Const VlrUnitarioColumnName As String = "VlrUnitario"
        Public Const infeQntDisponivelColumnName As String = "QntDisponivel"
    End Class

End Namespace

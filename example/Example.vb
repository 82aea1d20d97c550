' The start: a short host that loads xBook on the stand-in host and runs it.
'   Example DATABASE [PROJECT] [--rfc TEXT] [--total AMOUNT]
Imports LORVAVEX.PROCNASA
Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.MINETRA.Host
Imports LORVAVEX.MINETRA.xBook

''' <summary>
''' Console program that sets up a database, prints the xBook catalogues for a project, and can run
''' one RFC check and one total-to-text function. Arguments are parsed first. They set the database
''' file and two options. The global connection strings and user must be set before any xBook call,
''' because the catalogue and validation code read them from [GLOBAL]. A missing database file is
''' created from schema.sql. The RFC and total steps run only when their option is given.
''' </summary>
Module Example

    Function Main(ByVal args As String()) As Integer
        If args.Length = 0 Then
            Console.WriteLine("Example DATABASE [PROJECT] [--rfc TEXT] [--total AMOUNT]")
            Return 1
        End If
        Dim opciones As New Dictionary(Of String, String)
        Dim proyecto As String = String.Empty
        ' A "--name value" pair fills one option and skips its value. Any other argument becomes
        ' the project, and the last one wins. For "db P1 --rfc ABC", proyecto is P1 and --rfc is
        ' ABC. A trailing "--rfc" with no value is taken as the project.
        For i As Integer = 1 To args.Length - 1
            If args(i).StartsWith("--") AndAlso i + 1 < args.Length Then
                opciones(args(i)) = args(i + 1)
                i += 1
            Else
                proyecto = args(i)
            End If
        Next

        ' What the host does at start-up: its database, its configuration and its user.
        Dim archivo As String = IO.Path.GetFullPath(args(0))
        ' Existence is checked before anything opens the file, so the schema runs only for a
        ' database that did not exist yet.
        Dim nueva As Boolean = Not IO.File.Exists(archivo)
        [GLOBAL].CONFIG.SystemConnectionString = "Data Source=" & archivo
        [GLOBAL].CONFIG.CONN_STRING_BOOK = [GLOBAL].CONFIG.SystemConnectionString
        ' schema.sql is read from the executable's folder, not from the working directory.
        If nueva Then SqlHelper.ExecuteNonQuery(IO.File.ReadAllText(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "schema.sql")), [GLOBAL].CONFIG.SystemConnectionString)
        [GLOBAL].gUsuario.Login = Environment.UserName
        [GLOBAL].gUsuario.Nivel = 1

        Dim validaciones As DataTable = xBook.Get_Validacion_Avanzada_(proyecto)
        Console.WriteLine("Validaciones ({0})", validaciones.Rows.Count)
        For Each fila As DataRow In validaciones.Rows
            ' Columns are read by position, so the catalogue's column order must stay fixed.
            Console.WriteLine("  {0,3}  {1}  {2}", fila(0), fila(1), fila(2))
        Next
        Dim funciones As DataTable = xBook.Get_Funcion_Avanzada_(proyecto)
        Console.WriteLine("Funciones ({0})", funciones.Rows.Count)
        For Each fila As DataRow In funciones.Rows
            Console.WriteLine("  {0,3}  {1}", fila("id"), fila("title"))
        Next

        ' First throws if no validation row has id "6".
        If opciones.ContainsKey("--rfc") Then
            ' Rule 6 of the catalogue is the RFC rule (PersonaFisica_RFC).
            Dim regla As String = validaciones.Rows.Cast(Of DataRow).First(Function(r) r(0).ToString = "6")(1).ToString
            ' The form and text box are never shown. They only give the validator a client form
            ' and a sender to read.
            Dim forma As New Form
            Dim caja As New TextBox With {.Text = opciones("--rfc")}
            forma.Controls.Add(caja)
            Dim pasa As Boolean = xBook.Validacion_Avanzada_(forma, caja, regla)
            Console.WriteLine("RFC {0}: {1}", caja.Text, If(pasa, "pasa", "no pasa"))
        End If

        If opciones.ContainsKey("--total") Then
            Dim hoja As New SheetBook
            ' InvariantCulture makes "1234.50" parse with a dot decimal on any machine locale.
            hoja.ActiveSheet.Ranges("TotalAPagar") = Double.Parse(opciones("--total"), Globalization.CultureInfo.InvariantCulture)
            Dim celda As New CellSender
            celda.Cell.Address = "TotalConLetra"
            xBook.Funcion_Avanzada_(hoja, celda, StringLookup.GetString(-53312418))
            Dim texto As Object = Nothing
            ' If the function wrote nothing at that address, texto stays Nothing and the total
            ' prints blank.
            hoja.ActiveSheet.Cells.TryGetValue(celda.Cell.Address, texto)
            Console.WriteLine("Total {0}: {1}", opciones("--total"), texto)
        End If
        Return 0
    End Function

End Module

''' <summary>
''' Runs document-level functions of Funcion_Avanzada_ against a DocumentBook and a DocumentControl
''' bound to it, each on a fresh database. A test seeds rows with Exec and sets the book's or
''' control's text, type or grid. It then calls a function by its key and reads the result through
''' Doc, NumDoc, a table value or the messages Answering collects. Some calls pass Nothing for the
''' book or the control, which shows which of the two a function reads.
''' </summary>
Public Class DocumentTests

    Private ReadOnly libro As New DocumentBook
    ''' <summary>
    ''' The control points back at the same book, so a function given only the control still writes
    ''' into libro.
    ''' </summary>
    Private ReadOnly control As New DocumentControl With {.Book = libro}

    Public Sub New()
        ' xUnit builds a new instance for each test, so every test starts on an empty database.
        NewDatabase()
    End Sub

    Private Function Doc(ByVal columna As String) As Object
        Return libro.CurrentDocument.GetColValue(columna)
    End Function

    <Fact>
    Public Sub PrefacturaGetsCountryAndState()
        ' The book's text 7 matches the CLIE row, which gives the country "MEX"; the state "JAL"
        ' comes from SACEmpresa, while the customer's third column is NULL.
        Exec("INSERT INTO SACEmpresa VALUES ('JAL'); INSERT INTO CLIE VALUES (7, 'MEX', NULL)")
        libro.Text = "7"
        XB.Funcion_Avanzada_(libro, control, "-53312379")
        Assert.Equal("MEX", Doc("Pais"))
        Assert.Equal("JAL", Doc("Estado"))
    End Sub

    <Fact>
    Public Sub ReferencedAccountsOfTheCompany()
        ' The account values are stored with spaces around them, and the test expects ' 1105 ' to
        ' come back trimmed to "1105".
        Exec("INSERT INTO EMPR (PlaceMasterID, AsentCxCxObten, AsentCxCxPagar) VALUES (3, ' 1105 ', '2205')")
        libro.Text = "3"
        XB.Funcion_Avanzada_(libro, control, "-53312329")
        Assert.Equal("1105", Doc("AsentCxCxObten"))
        Assert.Equal("2205", Doc("AsentCxCxPagar"))
    End Sub

    <Fact>
    Public Sub ProjectOfEachOrderType()
        Exec("INSERT INTO ProyectOrden VALUES (5, 'PORD', 'P-A', 'Obra A', 'CA'), (5, 'POCI', 'P-B', 'Obra B', 'CB'), " &
             "(5, 'POCIF', 'P-C', 'Fase C', 'CC'), (5, 'POCIT', 'P-D', 'Tarea D', 'CD')")
        control.Text = "5"
        ' Each case reads as type, project id, two description words and number. The type "pord"
        ' is lower case yet still finds the PORD row, so the test expects the type match to ignore
        ' case.
        For Each caso In {"pord P-A Obra A CA", "POCI P-B Obra B CB", "POCIF P-C Fase C CC", "POCIT P-D Tarea D CD"}
            Dim partes = caso.Split(" "c)
            libro.TipoDocEnc = partes(0)
            XB.Funcion_Avanzada_(libro, control, "-53312299")
            Assert.Equal({partes(1), partes(2) & " " & partes(3), partes(4)}, {Doc("ProyectID"), Doc("ProyectTaskDesc"), Doc("ProyectNum")})
        Next
        ' A control text with no project row gives one message mentioning "Descripción de la
        ' Asignala" rather than an exception.
        control.Text = "x"
        Dim dialogos = Answering(Sub() XB.Funcion_Avanzada_(libro, control, "-53312299"))
        Assert.Contains("Descripción de la Asignala", dialogos.Single)
    End Sub

    <Fact>
    Public Sub NextEstimateNumberIsAssignedAndTheCounterAdvanced()
        Exec("INSERT INTO EMPR (ClasifEmpr, DatosAdicionales) VALUES (60, ' spEstimaConsec ');" &
             "INSERT INTO DocConsec VALUES ('spEstimaConsec', 'ESTCCD', '41')")
        ' No book is passed, yet the number 41 lands in libro.NumDoc through control.Book, and the
        ' stored counter moves to 42.
        Assert.True(XB.Funcion_Avanzada_(Nothing, control, "-53310703"))
        Assert.Equal("41", libro.NumDoc)
        Assert.Equal("42", Scalar("SELECT Consecutivo FROM DocConsec"))

        ' With NumDoc already 41, a second call must leave the counter at 42.
        Assert.True(XB.Funcion_Avanzada_(Nothing, control, "-53310703"))
        Assert.Equal("42", Scalar("SELECT Consecutivo FROM DocConsec"))

        Exec("UPDATE EMPR SET DatosAdicionales = 'spNoExiste'")
        ' NumDoc is cleared so that the next call looks the counter up again. A procedure name
        ' that does not exist gives False and one message naming it.
        libro.NumDoc = Nothing
        Dim dialogos = Answering(Sub() Assert.False(XB.Funcion_Avanzada_(Nothing, control, "-53310703")))
        Assert.Contains("spNoExiste", dialogos.Single)
    End Sub

    <Fact>
    Public Sub CustomerInvoicesNeedTheCustomer()
        ' Without Parte1 the function asks for the customer. Once Parte1 is 8 it reaches its
        ' query, whose failure on this database is reported in a message, not thrown.
        Dim dialogos = Answering(Sub() XB.Funcion_Avanzada_(libro, Nothing, "-53312270"))
        Assert.Contains("Selecciona el cliente", dialogos.Single)
        libro.CurrentDocument.SetColValue("Parte1", "8")
        dialogos = Answering(Sub() XB.Funcion_Avanzada_(libro, Nothing, "-53312270"))
        Assert.Contains("cuentas por cobrar del cliente: Incorrect syntax", dialogos.Single)
    End Sub

    <Fact>
    Public Sub EstimateDetailIsImportedWhenConfirmed()
        Exec("INSERT INTO PRD_EstimacionCC VALUES (1, 2); INSERT INTO PRD_EstimacionC VALUES (5, 77, 2);" &
             "INSERT INTO PRD_EstimacionD VALUES (5, 'A', 3, 'PN1'); INSERT INTO INVConcepto VALUES (3, 100)")
        Dim datos As New DataTable
        For Each columna In {"ApuntadorE", "NumEst", "ProyectNum", "Cant", "PrecioBase"}
            datos.Columns.Add(columna)
        Next
        ' The row "viejo" lets the test see whether the import replaced the grid's rows.
        datos.Rows.Add("viejo")
        libro.MyDataGrid = New DataGridView With {.DataSource = datos}
        libro.CurrentDocument.SetColValue("NumEstProy", "77")

        ' The second argument to Answering is the reply given to the confirmation. No keeps the
        ' old row.
        Dim dialogos = Answering(Sub() XB.Funcion_Avanzada_(libro, Nothing, "-53310680"), DialogResult.No)
        Assert.Contains("estimación: 77", dialogos.Single)
        Assert.Equal("viejo", datos.Rows(0)("ApuntadorE"))

        ' After Yes, a single imported row replaces "viejo", and its PrecioBase of 33.33333 equals
        ' INVConcepto's 100 divided by 3.
        Answering(Sub() XB.Funcion_Avanzada_(libro, Nothing, "-53310680"), DialogResult.Yes)
        Dim fila As DataRow = datos.Select().Single
        Assert.Equal({"A", "3", "PN1", "3", "33.33333"}, fila.ItemArray.Select(Function(v) v.ToString).ToArray)
    End Sub

End Class

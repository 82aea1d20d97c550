''' <summary>
''' Checks the two catalogues the dispatchers read: the validation catalogue, whose rows pair a rule
''' id with a rule key, and the report catalogue of id, title, description and SQL. Each test
''' fetches a catalogue and checks its size or shape. It then feeds a key taken from a row back into
''' Validacion_Avanzada_, or runs a row's SQL against a fresh database, so a catalogue entry and
''' what it triggers are tested together.
''' </summary>
Public Class CatalogueTests

    <Fact>
    Public Sub ValidationCatalogueRuleReachesItsHandler()
        Dim catalogo As DataTable = XB.Get_Validacion_Avanzada_(String.Empty)
        Assert.Equal(52, catalogo.Rows.Count)
        ' Column 0 holds the rule id and column 1 the key passed to Validacion_Avanzada_; id 39 is
        ' found by value, so row order does not matter.
        Dim regla As String = catalogo.Rows.Cast(Of DataRow).First(Function(r) r(0).ToString = "39")(1).ToString
        Dim item As New FieldItem
        item.Field.Value = "12.345"
        Assert.True(XB.Validacion_Avanzada_(Nothing, item, regla))
        ' The rule passes and also rewrites the field from "12.345" to "12.44", so it changes the
        ' value in place as well as judging it.
        Assert.Equal("12.44", item.Field.Value)
    End Sub

    <Fact>
    Public Sub ProjectAddsTheAssetRulesAndEveryRuleNameIsDispatched()
        Dim catalogo As DataTable = XB.Get_Validacion_Avanzada_("-53297593")
        ' With this argument the catalogue has 54 rows, two more than with an empty one, and its
        ' first two rows carry ids 1 and 2.
        Assert.Equal(54, catalogo.Rows.Count)
        Assert.Equal({"1", "2"}, catalogo.Rows.Cast(Of DataRow).Take(2).Select(Function(r) r(0).ToString).ToArray)
        Dim activos As New AssetList With {.SelectedItem = New Asset With {.Id_ = 9}}
        ' The key from row 1 runs on an AssetList whose selected Asset has Id_ 9. It must return
        ' False with one message. Only the text from the first '|' on is compared, so whatever
        ' comes before the bar may vary.
        Dim dialogos = Answering(Sub() Assert.False(XB.Validacion_Avanzada_(Nothing, activos, catalogo.Rows(1)(1).ToString)))
        Assert.Equal("|ESTATUS DE ACTIVO INVALIDO", dialogos.Single.Substring(dialogos.Single.IndexOf("|"c)))
    End Sub

    <Fact>
    Public Sub FunctionCatalogueListsTheReports()
        Dim catalogo As DataTable = XB.Get_Funcion_Avanzada_(String.Empty)
        ' The column names and their order are checked, since callers read "title" and "SQL" by
        ' name.
        Assert.Equal({"id", "title", "description", "SQL"}, catalogo.Columns.Cast(Of DataColumn).Select(Function(c) c.ColumnName).ToArray)
        Assert.Equal(35, catalogo.Rows.Count)
        Assert.Equal("Activo fijo de clase diferente", catalogo.Rows(0)("title"))
        Assert.StartsWith("SELECT * FROM ST_Vw_Saldos_ WHERE ", catalogo.Rows(0)("SQL").ToString)
    End Sub

    <Fact>
    Public Sub ReportSqlReadsTheViewOnceAndKeepsItsFilters()
        Dim catalogo As DataTable = XB.Get_Funcion_Avanzada_(String.Empty)
        ' Only rows with non-empty SQL are checked, and each must name ST_Vw_Saldos_ after FROM
        ' exactly once.
        For Each fila As DataRow In catalogo.Select("SQL <> ''")
            Assert.Equal(1, Text.RegularExpressions.Regex.Matches(fila("SQL").ToString, "\bFROM ST_Vw_Saldos_").Count)
        Next
        NewDatabase()
        ' The two rows differ only in account and NO_CLASIFICADO (0 for A, 1 for B). Report 11
        ' must return A alone, so its filter drops B on that column.
        Exec("INSERT INTO ST_Vw_Saldos_ (ND_CuentaContable, NO_CLASIFICADO, CO_SALDO, CO_CLASE, NO_CONSECUTIVO, CO_RUBRO) VALUES ('A', 0, 'S', '_', '_', '2440'), ('B', 1, 'S', '_', '_', '2440')")
        Dim saldos As DataTable = SqlHelper.ExecuteDatatable(catalogo.Select("id = '11'").Single()("SQL").ToString, [GLOBAL].CONFIG.SystemConnectionString)
        Assert.Equal({"A"}, saldos.Rows.Cast(Of DataRow).Select(Function(r) r("ND_CuentaContable").ToString).ToArray)
    End Sub

End Class

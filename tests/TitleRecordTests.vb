''' <summary>
''' Tests handlers on a RecordForm's master-detail and current records. They cover picking an amount
''' from ct_logic by the header's base and filling that base from a short name. They also cover
''' looking up an imputation amount by cost center, copying a new title on request, computing an age
''' in years, reading a value from an XML file and starting a document viewer. Each test gets a new
''' database seeded with one ct_logic row and one job_hours row.
''' </summary>
Public Class TitleRecordTests

    ''' <summary>
    ''' Instance field, so each test has a fresh form and fresh records.
    ''' </summary>
    Private ReadOnly forma As New RecordForm

    Public Sub New()
        NewDatabase()
        Exec("INSERT INTO xbook.ct_logic VALUES ('L1', 'corto', 'ct_short_name', 100, 80, 60);" &
             "INSERT INTO xbook.job_hours VALUES ('ABC', '012', '345', 75.45)")
    End Sub

    <Fact>
    Public Sub AmountFollowsTheHeaderBase()
        forma.MasterDetail.DetailRecord.SetValue("ct_logic", "L1")
        ' Each 'base=amount' pair sets ct_base and expects total_amount from L1's row. A blank
        ' base or 'ct_logic' gives 100, 'ct_base' gives 80 and 'ct_short_name' gives 60.
        For Each caso In {"=100", "ct_logic=100", "ct_base=80", "ct_short_name=60"}
            forma.MasterDetail.HeaderRecord.SetValue("ct_base", caso.Split("="c)(0))
            Assert.True(XB.Funcion_Avanzada_(forma, Nothing, "-53310528"))
            Assert.Equal(CDbl(caso.Split("="c)(1)), forma.MasterDetail.DetailRecord("total_amount"))
        Next
    End Sub

    <Fact>
    Public Sub HeaderBaseComesFromTheShortName()
        forma.MasterDetail.HeaderRecord.SetValue("ct_base", "")
        ' The short name 'corto' matches L1, whose ct_short_name column value 'ct_short_name' is
        ' written as the header base.
        forma.MasterDetail.DetailRecord.SetValue("ct_short_name", "corto")
        XB.Funcion_Avanzada_(forma, Nothing, "-53310882")
        Assert.Equal("ct_short_name", forma.MasterDetail.HeaderRecord("ct_base"))
    End Sub

    <Fact>
    Public Sub ImputationAmountFromTheCostCenter()
        ' 'ABC-012-000000345' is expected to match the job_hours row ('ABC', '012', '345') despite
        ' the leading zeros, and that row's 75.45 becomes the amount.
        forma.CurrentRecord.SetValue("cost_center", "ABC-012-000000345")
        XB.Funcion_Avanzada_(forma, Nothing, "-53310799")
        Assert.Equal(75.45, forma.CurrentRecord("imputation_amount"))
    End Sub

    <Fact>
    Public Sub NewTitleIsCopiedOnlyWhenAsked()
        Dim registro = forma.Entity.CurrentRecord
        ' With update_title 'n' the old title stays; after 's', both the name and the number are
        ' copied.
        For Each campo In {"update_title=n", "new_title_name=Nuevo", "new_title_number=9", "title_name=Viejo"}
            registro.SetValue(campo.Split("="c)(0), campo.Split("="c)(1))
        Next
        XB.Funcion_Avanzada_(forma, Nothing, "-53310484")
        Assert.Equal("Viejo", registro("title_name"))
        registro.SetValue("update_title", "s")
        XB.Funcion_Avanzada_(forma, Nothing, "-53310484")
        Assert.Equal("Nuevo", registro("title_name"))
        Assert.Equal("9", registro("title_number"))
    End Sub

    <Fact>
    Public Sub AgeInYearsOfTheCorrectiveDate()
        ' Thirty months before today counts as two whole years.
        forma.Entity.CurrentRecord.SetValue("corrective_date", Date.Today.AddMonths(-30))
        XB.Funcion_Avanzada_(forma, Nothing, "-53310954")
        Assert.Equal(2, forma.Entity.CurrentRecord("corrective_years"))
    End Sub

    <Fact>
    Public Sub XmlSettingIsReadFromTheFile()
        Dim archivo As String = IO.Path.GetTempFileName()
        ' The value is read from the idx element under config/root_file in the file named by
        ' doc_idx.
        IO.File.WriteAllText(archivo, "<config><root_file><idx>IDX-7</idx></root_file></config>")
        forma.CurrentRecord.SetValue("doc_idx", archivo)
        XB.Funcion_Avanzada_(forma, Nothing, "-53310931")
        Assert.Equal("IDX-7", forma.CurrentRecord("IDx"))

        IO.File.Delete(archivo)
        ' Once the file is deleted, one dialog with an empty caption names the missing path.
        Dim dialogos = Answering(Sub() XB.Funcion_Avanzada_(forma, Nothing, "-53310931"))
        Assert.Equal("|No se encontro el archivo " & archivo, dialogos.Single)
    End Sub

    <Fact>
    Public Sub ExternalToolStartsTheViewerWithTheDocument()
        ' Login and password are set because the viewer's command line carries them, comma-joined
        ' with the document path.
        [GLOBAL].gUsuario.Login = "ana"
        [GLOBAL].gUsuario.Password = "clave"
        Dim documento As String = IO.Path.Combine(IO.Path.GetTempPath(), "titulo-" & Guid.NewGuid.ToString("N") & ".txt")
        forma.CurrentRecord.SetValue("document_path", documento)
        Environment.CurrentDirectory = AppDomain.CurrentDomain.BaseDirectory
        Dim dialogos = Answering(Sub() XB.Funcion_Avanzada_(forma, Nothing, "-53310829"))
        Assert.Empty(dialogos)
        Dim visor As String = Nothing
        ' The viewer may appear after the call returns, so the /proc command lines are polled up
        ' to 50 times at 100 ms intervals, about five seconds.
        For intento As Integer = 1 To 50
            visor = IO.Directory.GetDirectories("/proc").Where(Function(d) IsNumeric(IO.Path.GetFileName(d))).Select(Function(d) ReadCommandLine(d)).FirstOrDefault(Function(c) c.Contains(documento))
            If visor IsNot Nothing Then Exit For
            Threading.Thread.Sleep(100)
        Next
        Assert.NotNull(visor)
        Assert.Contains("DocumentViewer.exe ana,clave," & documento, visor)

        ' An empty document path shows one dialog instead of starting a viewer.
        forma.CurrentRecord.SetValue("document_path", "")
        dialogos = Answering(Sub() XB.Funcion_Avanzada_(forma, Nothing, "-53310829"))
        Assert.Contains("No hay documento asociado", dialogos.Single)
    End Sub

    ''' <summary>
    ''' Reads a /proc entry's cmdline, whose arguments are NUL-separated and become spaces here. It
    ''' kills any DocumentViewer.exe process it sees, so none is left running. An entry that
    ''' vanishes or cannot be read gives an empty string.
    ''' </summary>
    Private Shared Function ReadCommandLine(ByVal carpeta As String) As String
        Try
            Dim texto As String = IO.File.ReadAllText(IO.Path.Combine(carpeta, "cmdline")).Replace(ChrW(0), " ")
            If texto.Contains("DocumentViewer.exe") Then Process.GetProcessById(CInt(IO.Path.GetFileName(carpeta))).Kill()
            Return texto
        Catch
            Return String.Empty
        End Try
    End Function

End Class

''' <summary>
''' Tests two save checks of a ParameterForm against Book.tBookVariableParameter. One compares the
''' form's start and end pickers with the stored active record's range; the other rejects a start
''' type that is already stored. Configuration row 1 holds control names and column names, and Form
''' builds controls with those names, tagged FORTYPENAS or FORSTARTDATE. The ParameterRecordsFirst
''' orderer runs this class before the others, so these calls are the first in the run.
''' </summary>
Public Class ParameterRecordTests

    Public Sub New()
        NewDatabase()
        ' Row 1 maps the form's controls to the columns; row 2 is an active record from 5 to 20 March.
        Exec("INSERT INTO [Book.tBookConfig] VALUES (1, 1, 'CARSIUI');" &
             "INSERT INTO [Book.tBookVariableParameter] (idBookVariableParameter, IdConfig, BSO_TYPEPARAMETER, BSO_IDTBVARIABLEUI, BSO_VALUESTARTDATE, BSO_VALUEENDDATE, BSO_VALUE02, BSO_VALUE03, BSO_VALUE04, Active) " &
             "VALUES (1, 1, 'BSO_VALUEENDTIME', 'txtVariable', 'dtpInicio', 'dtpFin', 'BSO_IDTBVARIABLEUI', 'BSO_VALUESTARTDATE', 'BSO_VALUEENDDATE', 1);" &
             "INSERT INTO [Book.tBookVariableParameter] (idBookVariableParameter, IdConfig, BSO_TYPEPARAMETER, BSO_VALUEENDTIME, BSO_IDTBVARIABLEUI, BSO_VALUESTARTDATE, BSO_VALUEENDDATE, Active) " &
             "VALUES (2, 1, 'INICIO', '2026-01-01', 'V1', '2026-03-05', '2026-03-20', 1)")
    End Sub

    ''' <summary>
    ''' The combo's single entry is the type value checked for duplicates. CreateControl is called
    ''' so the form's controls, and with them the combo's data source, are set up before the handler
    ''' reads them.
    ''' </summary>
    Private Function Form(ByVal inicio As Date, ByVal fin As Date, ByVal combo As String) As ParameterForm
        Dim frm As New ParameterForm
        ' These names match the values in configuration row 1 (txtVariable, dtpInicio, dtpFin),
        ' which ties each control to a column.
        frm.Controls.Add(New DateTimePicker With {.Name = "BSO_VALUEENDTIME", .Tag = "FORTYPENAS", .Value = #1/1/2026#})
        frm.Controls.Add(New TextBox With {.Name = "txtVariable", .Tag = "FORTYPENAS", .Text = "V1"})
        frm.Controls.Add(New DateTimePicker With {.Name = "dtpInicio", .Tag = "FORSTARTDATE", .Value = inicio})
        frm.Controls.Add(New DateTimePicker With {.Name = "dtpFin", .Tag = "FORSTARTDATE", .Value = fin})
        frm.cmbBSO_VALUE01.DataSource = {combo}
        frm.CreateControl()
        Return frm
    End Function

    <Fact>
    Public Sub SaveFormRecordFindsAnOverlappingRecord()
        Dim resultado As Boolean = True
        ' This range starts inside the stored record's range and ends after it. It overlaps, so
        ' the call returns False, shows one message and clears txtValueStartOldDate.
        Dim frm As ParameterForm = Form(#3/10/2026#, #3/25/2026#, "0")
        frm.txtValueStartOldDate.Text = "2026-03-01"
        Dim dialogos = Answering(Sub() resultado = XB.Validacion_Avanzada_(frm, frm, "-53299784"))
        Assert.False(resultado)
        Assert.Equal("VACIADO AL VECTOR DE LA INFORMACIÓN|DATOS GUARDADOS CORRECTAMENTE", dialogos.Single)
        Assert.Equal(String.Empty, frm.txtValueStartOldDate.Text)

        ' A range lying wholly after the stored one passes with no dialog.
        frm = Form(#4/1/2026#, #4/30/2026#, "0")
        dialogos = Answering(Sub() resultado = XB.Validacion_Avanzada_(frm, frm, "-53299784"))
        Assert.True(resultado)
        Assert.Empty(dialogos)
    End Sub

    <Fact>
    Public Sub CheckDuplicateRecordRejectsAnExistingStartType()
        Dim resultado As Boolean = True
        ' 'INICIO' is already row 2's type and is rejected; 'OTRO' has no row and passes.
        Dim frm As ParameterForm = Form(Date.Today, Date.Today, "INICIO")
        Dim dialogos = Answering(Sub() resultado = XB.Validacion_Avanzada_(frm, frm, "-53299746"))
        Assert.False(resultado)
        Assert.Contains("El tipo de fecha de inicio ya existe", dialogos.Single)

        frm = Form(Date.Today, Date.Today, "OTRO")
        Assert.True(XB.Validacion_Avanzada_(frm, frm, "-53299746"))
    End Sub

End Class

''' <summary>
''' Exercises the event-duration chain: start and end dates give a day count, days times a rate give
''' the rent, and rent plus an extra gives the total. TaggedEvent builds the inputs on a TaggedBook
''' split into two control groups, and Field finds a control's Field by its configured name. The
''' workbook test builds the same inputs on the second sheet of a WorkbookBook. Keys differ in how
''' far along the chain they run: one only counts days, others go on to rent and total.
''' </summary>
Public Class EventTests

    Private Shared Function Picker(ByVal fecha As Date) As DateTimePicker
        Return New DateTimePicker With {.Value = fecha}
    End Function

    ''' <summary>A tagged-control book: dates 10 to 14 March, a daily rate of 100 and an extra of 50.</summary>
    Private Shared Function TaggedEvent() As TaggedBook
        Dim libro As New TaggedBook
        Dim fechas As New ControlGroup, importes As New ControlGroup
        ' From 10 March 09:00 to 14 March 18:00 is 4 days and 9 hours. The tests expect 4, so the
        ' extra hours do not add a day.
        fechas.Controls.Add(New TaggedControl("DateOne", Picker(#3/10/2026 9:00:00 AM#)))
        fechas.Controls.Add(New TaggedControl("DateTwo", Picker(#3/14/2026 6:00:00 PM#)))
        For Each nombre In {"Resultado", "Tarifa", "Extra", "Renta", "Total"}
            importes.Controls.Add(New TaggedControl(nombre, New TextBox))
        Next
        libro.Collections.Add("fechas", fechas)
        libro.Collections.Add("importes", importes)
        Field(libro, "Tarifa").Value = 100
        Field(libro, "Extra").Value = 50
        Return libro
    End Function

    Private Shared Function Field(ByVal libro As TaggedBook, ByVal nombre As String) As Field
        ' Last with a predicate throws when no control has the name, so a misspelt name fails the
        ' test instead of returning Nothing.
        Return libro.Collections.Values.SelectMany(Function(g) g.Controls).Cast(Of ControlTag).Last(Function(c) c.Tag.Config.Properties.PositiveNames = nombre).Field
    End Function

    <Fact>
    Public Sub DuracionEventoCountsTheDays()
        Dim libro As TaggedBook = TaggedEvent()
        Assert.True(XB.Funcion_Avanzada_(libro, Nothing, "-53312150"))
        ' The days-only key writes 4 and leaves Renta empty.
        Assert.Equal(4, Field(libro, "Resultado").Value)
        Assert.Null(Field(libro, "Renta").Value)
    End Sub

    <Theory>
    <InlineData("-53312108")>
    <InlineData("-53312064")>
    <InlineData("-53312029")>
    Public Sub EventChainWritesDaysRentAndTotal(ByVal funcion As String)
        Dim libro As TaggedBook = TaggedEvent()
        ' Each key runs the whole chain: 4 days, rent 4 × 100 = 400 and total 400 + 50 = 450, both
        ' as Decimal.
        XB.Funcion_Avanzada_(libro, Nothing, funcion)
        Assert.Equal(4, Field(libro, "Resultado").Value)
        Assert.Equal(400D, Field(libro, "Renta").Value)
        Assert.Equal(450D, Field(libro, "Total").Value)
    End Sub

    <Fact>
    Public Sub RentStepReportsABadRate()
        Dim libro As TaggedBook = TaggedEvent()
        ' A rate of "cien" makes the rent step show one error message. The total is still written
        ' as 50, the extra alone, so the chain goes on past the failed step.
        Field(libro, "Tarifa").Value = "cien"
        Dim dialogos = Answering(Sub() XB.Funcion_Avanzada_(libro, Nothing, "-53312108"))
        Assert.Contains("Ocurrio un error en RentaSalon", dialogos.Single)
        Assert.Equal(50D, Field(libro, "Total").Value)
    End Sub

    <Fact>
    Public Sub TecmEventChainWorksOnTheWorkbook()
        Dim libro As New WorkbookBook
        Dim hoja As New ControlGroup
        hoja.Controls.Add(New NumericBox("HoraInicEvento", Picker(#3/10/2026 9:00:00 AM#)))
        hoja.Controls.Add(New NumericBox("HoraFinEvento", Picker(#3/14/2026 6:00:00 PM#)))
        For Each nombre In {"DiasEvento", "TarifaEvento", "ExtraEvento", "RentaEvento", "TotalEvento"}
            hoja.Controls.Add(New NumericBox(nombre, Nothing))
        Next
        libro.Workbook.Sheets.Add(New ControlGroup)
        ' The empty first sheet puts the event controls at sheet index 1, and binding finds each
        ' one by its data-source name.
        libro.Workbook.Sheets.Add(hoja)
        Dim binding = Function(nombre As String) hoja.Controls.Cast(Of NumericBox).Single(Function(c) c.dataBinding.metadata.dataSource.name = nombre).Binding
        binding("TarifaEvento").Value = 100
        binding("ExtraEvento").Value = 50

        ' Called directly, TecmDuracionEvento only counts days (4, rent still empty). The key that
        ' follows adds rent 400 and total 450.
        Assert.True(XB.TecmDuracionEvento(libro, Nothing))
        Assert.Equal(4, binding("DiasEvento").Value)
        Assert.Null(binding("RentaEvento").Value)

        Assert.True(XB.Funcion_Avanzada_(libro, Nothing, "-53312084"))
        Assert.Equal(400D, binding("RentaEvento").Value)
        Assert.Equal(450D, binding("TotalEvento").Value)
    End Sub

    <Fact>
    Public Sub TestDateRuleGivesTodayAndPasses()
        Dim item As New FieldItem
        ' On a FieldItem the rule writes today's date and passes. On a plain Object it returns
        ' False with one message naming PRUEBA_ObtenerFecha.
        Assert.True(XB.Validacion_Avanzada_(Nothing, item, "-53298464"))
        Assert.Equal(Date.Today, item.Field.Value)
        Dim dialogos = Answering(Sub() Assert.False(XB.Validacion_Avanzada_(Nothing, New Object, "-53298464")))
        Assert.Contains("PRUEBA_ObtenerFecha", dialogos.Single)
    End Sub

End Class

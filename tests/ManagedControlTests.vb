''' <summary>
''' Exercises three handlers called through XB.Funcion_Avanzada_ with a rule code string. The first
''' copies trimmed attribute values from a selected manager into the sender's grandparent. The
''' second sets upper-cased flags from a boolean field, with an optional '!' negation. The third
''' checks a field's text against a regular expression. The gestor field carries the ManagerControl
''' whose Attributes and Flags the tests write and read, and dialogs are captured with Answering as
''' 'caption|text' strings.
''' </summary>
Public Class ManagedControlTests

    ''' <summary>
    ''' Instance field, so xUnit gives each test a fresh manager; within one test method, successive
    ''' calls share its Flags and Attributes.
    ''' </summary>
    Private ReadOnly gestor As New ObjetoSimple With {.ManagerControl = New ManagerControl}

    ''' <summary>
    ''' The tests put the rule text (a field list or a pattern) into Data, and the object whose
    ''' Value or Text the handler reads into FieldManager.
    ''' </summary>
    Private Shared Function Element(ByVal datos As String, ByVal manager As Object) As ObjetoSimple
        Return New ObjetoSimple With {.Data = New ElementData With {.Data = datos}, .FieldManager = manager}
    End Function

    <Fact>
    Public Sub RecordFieldsAreCopiedToTheGrandParent()
        ' The source's SelectedItem is the shared manager whose Attributes supply the values; the
        ' destination is reached as control.Parent.Parent.
        Dim origen As New ObjetoSimple With {.SelectedItem = gestor}
        ' The padded ' 1000 ' is expected back as '1000', so values are trimmed when copied.
        gestor.ManagerControl.Attributes("Capital") = " 1000 "
        gestor.ManagerControl.Attributes("Interes") = "50"
        Dim destino As New ObjetoSimple With {.ManagerControl = New ManagerControl}
        Dim control As New ObjetoSimple With {.Parent = New ObjetoSimple With {.Parent = destino}}
        XB.Funcion_Avanzada_(origen, control, "-53311153")
        Assert.Equal("1000", destino.ManagerControl.Values("Capital"))
        Assert.Equal("50", destino.ManagerControl.Values("Interes"))

        ' Once a needed attribute is removed, the same call is expected to show exactly one dialog
        ' naming extraerValoresAfectacion.
        gestor.ManagerControl.Attributes.Remove("Interes")
        Dim dialogos = Answering(Sub() XB.Funcion_Avanzada_(origen, control, "-53311153"))
        Assert.Contains("extraerValoresAfectacion", dialogos.Single)
    End Sub

    <Fact>
    Public Sub FieldFlagsFollowTheFieldValueAndTheNegationMarker()
        Dim campo As New GestorControles With {.Value = True}
        ' Entries split on '|' still work with the space in ' !campoB'. A leading '!' stores the
        ' negated field value, and keys are upper-cased, so campoA becomes CAMPOA.
        Assert.True(XB.Funcion_Avanzada_(gestor, Element("campoA| !campoB", campo), "-53311117"))
        Assert.True(gestor.ManagerControl.Flags("CAMPOA"))
        Assert.False(gestor.ManagerControl.Flags("CAMPOB"))

        ' Flipping the field value flips both flags, so they are recomputed on every call rather
        ' than set once.
        campo.Value = False
        XB.Funcion_Avanzada_(gestor, Element("campoA|!campoB", campo), "-53311117")
        Assert.False(gestor.ManagerControl.Flags("CAMPOA"))
        Assert.True(gestor.ManagerControl.Flags("CAMPOB"))

        ' With an ElementData as FieldManager, no CAMPOC key is added at all.
        XB.Funcion_Avanzada_(gestor, Element("campoC", New ElementData), "-53311117")
        Assert.False(gestor.ManagerControl.Flags.ContainsKey("CAMPOC"))

        ' A source with no ManagerControl yields one warning about regular-expression validation,
        ' yet the call still returns True.
        Dim dialogos = Answering(Sub() Assert.True(XB.Funcion_Avanzada_(New ObjetoSimple, Element("campoA", campo), "-53311117")))
        Assert.StartsWith("Advertencia|Error en la validación con expresión regular", dialogos.Single)
    End Sub

    <Fact>
    Public Sub PatternValidationShowsItsMessageAndRefocuses()
        Dim campo As New GestorControles With {.Text = "12a"}
        ' Text inside <MSG:...> after the pattern replaces the default message. The dialog text
        ' after '|' is exactly that message, and the element is focused again.
        Dim elemento As ObjetoSimple = Element("^\d+$<MSG:Solo numeros>", campo)
        Dim dialogos = Answering(Sub() XB.Funcion_Avanzada_(Nothing, elemento, "-53311073"))
        Assert.Equal("Solo numeros", dialogos.Single.Split("|"c)(1))
        Assert.True(elemento.Focused)

        elemento = Element("^\d+$", campo)
        dialogos = Answering(Sub() XB.Funcion_Avanzada_(Nothing, elemento, "-53311073"))
        Assert.Contains("El valor no tiene un formato válido: ^\d+$", dialogos.Single)

        ' ' 123 ' passes ^\d+$ despite its padding, so the text is trimmed before matching.
        campo.Text = " 123 "
        dialogos = Answering(Sub() XB.Funcion_Avanzada_(Nothing, elemento, "-53311073"))
        Assert.Empty(dialogos)

        ' An unparsable pattern such as '([' is reported in a dialog instead of being matched.
        dialogos = Answering(Sub() XB.Funcion_Avanzada_(Nothing, Element("([", campo), "-53311073"))
        Assert.Contains("No es válida la expresión regular", dialogos.Single)
    End Sub

End Class

''' <summary>
''' Covers a page rule that limits what can be done with ESTADO and LOCALIDAD values, plus several
''' helpers that write a FieldItem's Field.Value. EventState writes the async, campo1 and campo2
''' fields of one Page and makes that page the SelectedPage of a PageBook. It then runs the rule
''' with a control two Owners below the page and returns the result, handing back the dialogs
''' through the ByRef list. Because the same Page is reused, Data.Localidades set by one call stays
''' for the later ones.
''' </summary>
Public Class PageAndFieldTests

    Private Function EventState(ByVal accion As String, ByVal campo1 As String, ByVal campo2 As String, ByVal pagina As Page, ByRef dialogos As List(Of String)) As Boolean
        ' async carries the action the rule reacts to. Every call rewrites all three fields, which
        ' undoes any blanking done by the previous call.
        pagina.Fields.SetValue("async", accion)
        pagina.Fields.SetValue("campo1", campo1)
        pagina.Fields.SetValue("campo2", campo2)
        Dim libro As New PageBook With {.SelectedPage = pagina}
        ' The page is reached as the sender's Owner.Owner.
        Dim control As New PageControl With {.Owner = New PageControl With {.Owner = pagina}}
        Dim resultado As Boolean
        dialogos = Answering(Sub() resultado = XB.Validacion_Avanzada_(libro, control, "-53297170"))
        Return resultado
    End Function

    <Fact>
    Public Sub EventStateBlocksNewStatesAndWarnsOnLocalities()
        Dim pagina As New Page
        Dim dialogos As List(Of String) = Nothing
        Assert.False(EventState("Nuevo", "000", "Estados", pagina, dialogos))
        Assert.Contains("No puede crear un nuevo ESTADO", dialogos.Single)
        Assert.Equal(String.Empty, pagina.Fields("campo2"))

        Assert.False(EventState("Lista", "Primero", "Estados", pagina, dialogos))
        Assert.Contains("Solamente puede buscar un ESTADO", dialogos.Single)

        ' A Localidades row with soloLectura 'true' turns the Guardar case into a warning that
        ' still returns True.
        pagina.Data.Localidades = New DataTable
        pagina.Data.Localidades.Columns.Add("soloLectura")
        pagina.Data.Localidades.Rows.Add("true")
        Assert.True(EventState("Guardar", "Primero", "Estados", pagina, dialogos))
        Assert.Contains("Solamente puede Crear una LOCALIDAD", dialogos.Single)

        ' An action matching no case, here a blank, reports an error in Campo1 or Campo2, clears
        ' campo1 and returns True.
        Assert.True(EventState(" ", "Primero", "Estados", pagina, dialogos))
        Assert.Contains("Hay un error en el Campo1 o Campo2", dialogos.Single)
        Assert.Equal(String.Empty, pagina.Fields("campo1"))

        ' Nuevo passes silently once campo1 is 'Otro' instead of '000', so the block depends on
        ' campo1 as well as on the action.
        Assert.True(EventState("Nuevo", "Otro", "Estados", pagina, dialogos))
        Assert.Empty(dialogos)
    End Sub

    <Fact>
    Public Sub FieldHelpersWriteTheFieldValue()
        Dim item As New FieldItem
        ' With nothing bound, the field is expected to end as 'Read' while a DataBind error is
        ' shown and True returned.
        Dim dialogos = Answering(Sub() Assert.True(XB.Funcion_Avanzada_(Nothing, item, "-53312183")))
        Assert.Equal("Read", item.Field.Value)
        Assert.Contains("Hay un error en el DataBind", dialogos.Single)

        ' A TextBox held as the value is replaced by its Text. Run again on the plain string that
        ' is left, the copy fails with a dialog and returns False.
        item.Field.Value = New TextBox With {.Text = "anidado"}
        Assert.True(XB.Funcion_Avanzada_(Nothing, item, "-53312509"))
        Assert.Equal("anidado", item.Field.Value)
        dialogos = Answering(Sub() Assert.False(XB.Funcion_Avanzada_(Nothing, item, "-53312509")))
        Assert.Contains("Hay un error al copiar el valor", dialogos.Single)

        ' Results keep two decimals in the current culture: '0.005' becomes '0.10', and under
        ' es-ES, 12.345 becomes '12,44' with a comma.
        item.Field.Value = "0.005"
        Assert.True(XB.Validacion_Avanzada_(Nothing, item, "-53299167"))
        Assert.Equal("0.10", item.Field.Value)
        ' The culture is restored in Finally so later tests keep the original number format.
        Dim cultura As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("es-ES")
        Try
            item.Field.Value = 12.345D
            Assert.True(XB.Validacion_Avanzada_(Nothing, item, "-53299167"))
            Assert.Equal("12,44", item.Field.Value)
        Finally
            Threading.Thread.CurrentThread.CurrentCulture = cultura
        End Try
        ' A non-numeric value reports a SetFormatoPage error and returns False.
        item.Field.Value = "x"
        dialogos = Answering(Sub() Assert.False(XB.Validacion_Avanzada_(Nothing, item, "-53299167")))
        Assert.Contains("ERROR EN SetFormatoPage", dialogos.Single)

        ' Even with a null sender the call returns True and only shows a ResetListValue dialog.
        dialogos = Answering(Sub() Assert.True(XB.Funcion_Avanzada_(Nothing, Nothing, "-53312204")))
        Assert.Contains("ResetListValue", dialogos.Single)
    End Sub

End Class

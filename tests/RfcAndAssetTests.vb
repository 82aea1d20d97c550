''' <summary>
''' Tests RFC format rules on plain text boxes and on a ParameterForm's txtRfcProveedor, plus an
''' asset status rule and an informational rule. Each is run through Validate, so every dialog is
''' answered with OK and returned. Supplier builds a form with only the RFC text set.
''' </summary>
Public Class RfcAndAssetTests

    Private Function Supplier(ByVal rfc As String) As ParameterForm
        Dim frm As New ParameterForm
        frm.txtRfcProveedor.Text = rfc
        Return frm
    End Function

    <Fact>
    Public Sub PersonaFisicaRfcNeedsAPersonRfcWithARealDate()
        Dim dialogos As List(Of String) = Nothing
        ' Thirteen characters with a valid date part 561231 pass, and eight characters fail on
        ' length.
        Assert.True(Validate(Nothing, New TextBox With {.Text = "GODE561231GR8"}, "-53299825", dialogos))
        Assert.Empty(dialogos)
        Assert.False(Validate(Nothing, New TextBox With {.Text = "GODE5612"}, "-53299825", dialogos))
        Assert.Contains("13 dígitos", dialogos.Single)
        ' Same length, but month 13 in 561331 fails with a single dialog.
        Assert.False(Validate(Nothing, New TextBox With {.Text = "GODE561331GR8"}, "-53299825", dialogos))
        Assert.Single(dialogos)
    End Sub

    <Fact>
    Public Sub SupplierRfcRules()
        Dim dialogos As List(Of String) = Nothing
        ' Twelve characters pass and an empty RFC is accepted, but eight characters fail.
        Assert.True(Validate(Nothing, Supplier("ABC010115AB1"), "-53299855", dialogos))
        Assert.True(Validate(Nothing, Supplier(""), "-53299855", dialogos))
        Assert.False(Validate(Nothing, Supplier("ABC01011"), "-53299855", dialogos))
        Assert.Contains("El RFC no es válido", dialogos.Single)
        ' This rule accepts the hyphenated form and rejects the same characters without hyphens.
        Assert.True(Validate(Nothing, Supplier("GODE-561231-GR8"), "-53299801", dialogos))
        Assert.Empty(dialogos)
        Assert.False(Validate(Nothing, Supplier("GODE561231GR8"), "-53299801", dialogos))
        Assert.Contains("El RFC no es válido", dialogos.Single)
    End Sub

    <Fact>
    Public Sub RegexFieldRejectsAMalformedRfc()
        Dim dialogos As List(Of String) = Nothing
        ' 'ABC' plus six digits plus three characters passes. Month 33 in '013315' fails, an empty
        ' box passes, and 'ABC' alone fails with the format message.
        Assert.True(Validate(Nothing, New TextBox With {.Text = "ABC0101150A1"}, "-53299867", dialogos))
        Assert.True(Validate(Nothing, New TextBox With {.Text = "ABC150430XY1"}, "-53299867", dialogos))
        Assert.False(Validate(Nothing, New TextBox With {.Text = "ABC013315XY1"}, "-53299867", dialogos))
        Assert.True(Validate(Nothing, New TextBox, "-53299867", dialogos))
        Assert.False(Validate(Nothing, New TextBox With {.Text = "ABC"}, "-53299867", dialogos))
        Assert.Contains("Formato de RFC no valido", dialogos.Single)
    End Sub

    <Fact>
    Public Sub AssetStatusBelowFivePasses()
        Dim dialogos As List(Of String) = Nothing
        ' Id_ 4 passes silently and 5 fails, a cut-off at five. With no SelectedItem, the error
        ' dialog's caption is xBook and its text starts with Valida_Estatus_Activo.
        Assert.True(Validate(Nothing, New AssetList With {.SelectedItem = New Asset With {.Id_ = 4}}, "-53299893", dialogos))
        Assert.Empty(dialogos)
        Assert.False(Validate(Nothing, New AssetList With {.SelectedItem = New Asset With {.Id_ = 5}}, "-53299893", dialogos))
        Assert.Contains("ESTATUS DE ACTIVO INVALIDO", dialogos.Single)
        Assert.False(Validate(Nothing, New AssetList, "-53299893", dialogos))
        Assert.StartsWith("xBook|Valida_Estatus_Activo", dialogos.Single)
    End Sub

    <Fact>
    Public Sub InfoRuleInformsAndPasses()
        Dim dialogos As List(Of String) = Nothing
        ' Null book and sender still return True after one informational dialog.
        Assert.True(Validate(Nothing, Nothing, "-53299919", dialogos))
        Assert.Contains("misma vida útil", dialogos.Single)
    End Sub

End Class

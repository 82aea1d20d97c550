' Shared helpers of the partial xBook class that react to form events through late-bound Object
' parameters. They check the action in a page's "async" field against that page's campo1 and
' campo2 values, rewrite or adjust a control's bound field value, and count the days between two
' date pickers. Members such as Fields, Field.Value and Controls are resolved at run time, so a
' missing member raises an exception that each routine catches and reports in a message box. In
' ValidateEventState, ResetControlText, CopyNestedValue and AddAndRoundAmount the Catch block has
' no Return, so a caught exception yields the default Boolean result, False.
#Region " Imports "

Imports LORVAVEX.MINETRA
Imports LORVAVEX.MINETRA.Common
Imports LORVAVEX.MINETRA.utilidades
Imports System.Data
Imports System.Runtime.InteropServices
Imports System.Data.SqlClient
Imports System.ComponentModel.TypeConverter
Imports System.Resources

Imports LORVAVEX.MINETRA.xForms
Imports System.Data.OleDb


#End Region

Partial Public Class xBook

#Region " Properties "

#End Region

#Region " Methods "

#Region " Public "

#End Region

#Region " Protected "

#End Region

#Region " Private "

    ''' <summary>
    ''' Returns False for only three combinations: Nuevo with 000/Estados, Nuevo with 000/Causales,
    ''' and Lista with Primero/Estados. Before returning it clears campo2 so the user must choose
    ''' again. Every other match only shows a notice and still ends in True.
    ''' </summary>
    Private Shared Function ValidateEventState(ByVal source As Object, ByVal target As Object) As Boolean
        Try
            ' When source has no Fields on its selected page, no check runs and the method returns
            ' True.
            If source.SelectedPage.Fields IsNot Nothing Then

                Dim accion As String = source.SelectedPage.Fields.Item("async").ToString().Trim
                ' The page whose campo1, campo2 and Data.Localidades are examined sits two Owner
                ' levels above target.
                Dim page As Object = target.Owner.Owner

                If page IsNot Nothing Then
                    If Not String.IsNullOrEmpty(accion) Then

                        Dim campo1 As String = page.Fields.Item("campo1")
                        Dim campo2 As String = page.Fields.Item("campo2")

                        Select Case accion
                            Case "Nuevo"
                                ' And evaluates both comparisons, so a rule applies only when
                                ' campo1 and campo2 both match exactly.
                                If campo1 = "000" And campo2 = "Estados" Then
                                    MessageBox.Show("No puede crear un nuevo ESTADO, vaya a las OPCIONES DEL menu principal para crear ESTADOS", String.Empty, MessageBoxButtons.OK, MessageBoxIcon.Information)
                                    page.Fields.SetValue("campo2", String.Empty)
                                    Return False
                                ElseIf campo1 = "000" And campo2 = "Causales" Then
                                    MessageBox.Show("No puede crear nuevas CAUSALES, vaya a las OPCIONES DEL menu principal para crear CAUSALES", String.Empty, MessageBoxButtons.OK, MessageBoxIcon.Information)
                                    page.Fields.SetValue("campo2", String.Empty)
                                    Return False
                                ElseIf campo1 = "Primero" And campo2 = "Estados" Then
                                    ' Any Localidades row whose soloLectura is 'true' triggers the
                                    ' one-locality notice, but the action is not stopped.
                                    Dim grids As DataTable = page.Data.Localidades
                                    If Not grids Is Nothing Then
                                        Dim row() As DataRow = grids.Select("soloLectura = 'true'")
                                        If row IsNot Nothing AndAlso row.Length > 0 Then
                                            MessageBox.Show("Solamente puede Crear una LOCALIDAD por ACTIVIDAD", String.Empty, MessageBoxButtons.OK, MessageBoxIcon.Information)
                                        End If
                                    End If
                                End If
                            Case "Lista"
                                If campo1 = "Primero" And campo2 = "Estados" Then
                                    MessageBox.Show("Solamente puede buscar un ESTADO que esté asociado a una ACTIVIDAD", String.Empty, MessageBoxButtons.OK, MessageBoxIcon.Information)
                                    page.Fields.SetValue("campo2", String.Empty)
                                    Return False
                                ElseIf campo1 = "000" And campo2 = "Estados" Then
                                    Dim grids As DataTable = page.Data.Localidades
                                    If Not grids Is Nothing Then
                                        ' This uses the opposite filter from the Nuevo branch:
                                        ' rows with soloLectura = 'false' trigger the search
                                        ' notice, again without returning False.
                                        Dim row() As DataRow = grids.Select("soloLectura = 'false'")
                                        If row IsNot Nothing AndAlso row.Length > 0 Then
                                            MessageBox.Show("Solamente puede buscar una LOCALIDAD por ACTIVIDAD", String.Empty, MessageBoxButtons.OK, MessageBoxIcon.Information)
                                        End If
                                    End If
                                End If
                            ' The two Ifs below are separate, but their campo1 tests exclude each
                            ' other, so a save shows at most one notice.
                            Case "Guardar"
                                If campo1 = "Primero" And campo2 = "Estados" Then
                                    Dim grids As DataTable = page.Data.Localidades
                                    If Not grids Is Nothing Then
                                        Dim row() As DataRow = grids.Select("soloLectura = 'true'")
                                        If row IsNot Nothing AndAlso row.Length > 0 Then
                                            MessageBox.Show("Solamente puede Crear una LOCALIDAD por ACTIVIDAD", String.Empty, MessageBoxButtons.OK, MessageBoxIcon.Information)
                                        End If
                                    End If
                                End If
                                If campo1 = "000" And campo2 = "Estados" Then
                                    Dim grids As DataTable = page.Data.Localidades
                                    If Not grids Is Nothing Then
                                        Dim row() As DataRow = grids.Select("soloLectura = 'false'")
                                        If row IsNot Nothing AndAlso row.Length > 0 Then
                                            MessageBox.Show("Solamente puede buscar una LOCALIDAD por ACTIVIDAD", String.Empty, MessageBoxButtons.OK, MessageBoxIcon.Information)
                                        End If
                                    End If
                                End If
                        End Select
                    Else
                        ' This branch runs when the async action is empty. It clears both fields
                        ' and then falls through to Return True.
                        MessageBox.Show("Hay un error en el Campo1 o Campo2, no llene los dos campos con Nada" _
                        , String.Empty, MessageBoxButtons.OK, MessageBoxIcon.Information)

                        page.Fields.SetValue("campo1", String.Empty)
                        page.Fields.SetValue("campo2", String.Empty)

                    End If
                End If
            End If

            Return True

        Catch ex As Exception
            ' With no Return after the message, the function result stays False.
            MessageBox.Show(String.Format("Hay un error en ValidarPageClass, error: {0}", ex.Message))
        End Try
    End Function

    ''' <summary>
    ''' Shows a fixed message and always returns True.
    ''' </summary>
    Private Shared Function ShowNotice() As Boolean
        MsgBox("Hay un error en el ResetListValue")
        Return True
    End Function

    Private Shared Function ResetControlText(ByVal item As Object) As Boolean
        Try
            MsgBox("Hay un error en el DataBind")
            ' After the message, the bound field is overwritten with the literal "Read". The
            ' method returns True, or False if the late-bound assignment throws.
            item.Field.Value = "Read"

            Return True
        Catch ex As Exception
            MessageBox.Show("Hay un error en el DataBind, error: " & ex.Message)
        End Try
    End Function

    Private Shared Function CopyNestedValue(ByVal item As Object) As Boolean
        Try
            ' A Nothing item leaves everything unchanged and returns True.
            If item IsNot Nothing Then
                ' Replaces the field's value with that value's own Text member, so the current
                ' value must expose Text. A plain String value has no such member, so the call
                ' throws and the method returns False.
                item.Field.Value = item.Field.Value.Text
            End If

            Return True
        Catch ex As Exception
            MessageBox.Show("Hay un error al copiar el valor, error: " & ex.Message)
        End Try
    End Function

    Private Shared Function AddAndRoundAmount(ByVal book As Object, ByVal item As Object) As Boolean
        Try
            If item IsNot Nothing Then
                ' Adds 0.1 and rounds to two decimals with Decimal.Round's default to-even rule.
                ' For example, 12.345 becomes 12.445, then 12.44, and 5 becomes 5.1.
                Dim importe As Decimal = Decimal.Round(Convert.ToDecimal(item.Field.Value) + 0.1D, 2)
                ' The result is stored as text in the current culture's format, the same culture
                ' Convert.ToDecimal uses to read a string value.
                item.Field.Value = importe.ToString()
            End If

            Return True
        Catch ex As Exception
            MessageBox.Show("ERROR EN SetFormatoPage. " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Calcular la duracion
    ''' </summary>
    ''' <param name="Book"></param>
    ''' <param name="sender"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function DuracionEvento(ByVal Book As Object, ByVal sender As Object) As Boolean

        Dim nombre As Object
        ' If no DateOne or DateTwo picker is found, the date keeps DateTime's default value, so
        ' missing both gives a count of 0.
        Dim dateOne As DateTime
        Dim dateTwo As DateTime
        Dim campo As Object = Nothing
        Dim control As Object

        Try

            If Book IsNot Nothing Then

                ' Every control of every collection in the book is scanned. When several controls
                ' share a name, the last one visited wins.
                For Each coleccion As Object In Book.Collections.Values

                    For Each control In coleccion.Controls

                        ' Only controls whose immediate base class is named ControlTag take part;
                        ' deeper subclasses are skipped.
                        If control.GetType.BaseType.Name.ToString.Trim = "ControlTag" Then

                            nombre = control.Tag.Config.Properties.PositiveNames

                            If nombre = "DateOne" Then
                                Try
                                    ' If the wrapped control is not a DateTimePicker, the cast
                                    ' fails, a message is shown, and the earlier value is kept.
                                    dateOne = CType(control.Control, DateTimePicker).Value
                                Catch ex As Exception
                                    MessageBox.Show("Ocurrio un error, " + ex.Message)
                                End Try
                            ElseIf nombre = "DateTwo" Then
                                Try
                                    dateTwo = CType(control.Control, DateTimePicker).Value
                                Catch ex As Exception
                                    MessageBox.Show("Ocurrio un error, " + ex.Message)
                                End Try
                            ElseIf nombre = "Resultado" Then
                                Try
                                    campo = control
                                Catch ex As Exception
                                    MessageBox.Show("Ocurrio un error, " + ex.Message)
                                End Try
                            End If


                        End If
                    Next
                Next

            End If

            Dim dif As Integer

            ' A DateTwo earlier than DateOne is pushed one day later. For example, DateOne on the
            ' 11th at 08:00 and DateTwo on the 10th at 08:00 becomes the 11th at 08:00, giving 0.
            If dateOne > dateTwo Then
                dateTwo = DateAdd(DateInterval.Day, 1, dateTwo)
            End If

            ' Counts the days from dateOne to dateTwo. The week arguments are passed only because
            ' this overload requires them.
            dif = DateDiff("d", dateOne, dateTwo, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1)


            ' Without a Resultado control the difference is computed but written nowhere, and the
            ' method still returns True.
            If Not IsNothing(campo) Then
                campo.Field.Value = dif
            End If

            Return True

        Catch ex As Exception
            ' Any other failure, such as a missing late-bound member on Book or a control, is
            ' reported with its stack trace and returns False.
            MessageBox.Show("Ocurrio un error en DuracionEvento, " + ex.Message + "  " + ex.StackTrace)
            Return False
        End Try

    End Function

#End Region

#End Region

End Class

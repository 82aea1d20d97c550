' Private shared helpers on xBook that act on late-bound Object arguments, so every member call is
' resolved at run time. One copies the capital and interest attributes from a source's selected
' item onto a destination's grandparent. Another turns a pipe-separated list of expressions into
' true or false settings that follow a field's current value. The last checks a field's text
' against a regular expression stored with it. Each helper reports errors in a message box instead
' of throwing.
Imports LORVAVEX.MINETRA.xBook.COM.DBCommand
Imports LORVAVEX.MINETRA.xBook.COM.DBCommand.xComando
Imports LORVAVEX.MINETRA.xBook.COM.Process
Imports LORVAVEX.MINETRA.xBook.COM.Process.Trace
Imports lorvavex.minetra.xbook.com.resources
Imports System.Text.RegularExpressions
Imports LORVAVEX.MINETRA.xBook.COM.Proyectos

Partial Public Class xBook
    ''' <summary>
    ''' para extraer los valores buscados en el xml de la afectacion
    ''' </summary>
    Private Shared Function CopyRecordFields(origen As Object, destino As Object) As Boolean
        Try
            ' With no ManagerControl on the selected item, nothing is copied and the function
            ' still returns True.
            If origen.SelectedItem.ManagerControl IsNot Nothing Then
                Dim capital As String = origen.SelectedItem.ManagerControl.GetValueAttribute(gc.xConstantes.z_Capital).ToString.Trim
                Dim interes As String = origen.SelectedItem.ManagerControl.GetValueAttribute(gc.xConstantes.z_Interes).ToString.Trim
                ' Values land on the destination's grandparent. If Parent is Nothing, the
                ' exception goes to the handler below.
                Dim referencia As Object = destino.Parent.Parent
                If referencia IsNot Nothing Then
                    referencia.ManagerControl.setValue(gc.xConstantes.z_Capital, capital)
                    referencia.ManagerControl.setValue(gc.xConstantes.z_Interes, interes)
                End If
            End If
            Return True
        Catch ex As Exception
            ' This handler shows the message and falls through without a Return, so the function
            ' yields the Boolean default, False.
            MessageBox.Show(String.Format("extraerValoresAfectacion {0}", ex.Message))
        End Try
    End Function

    ''' <summary>
    ''' Aplica cada expresión registrada en el objeto simple al gestor de controles,
    ''' con el valor del campo o su negación
    ''' </summary>
    ''' <param name="gestor">objeto que contiene el ManagerControl</param>
    ''' <param name="elemento">objeto simple con las expresiones separadas por pipes</param>
    Private Shared Function ApplyFieldFlags(gestor As Object, elemento As Object) As Boolean
        Try
            ' A missing or blank expression list is not an error, and the function returns True
            ' without changing anything.
            If elemento IsNot Nothing AndAlso elemento.Data IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(elemento.Data.Data) Then
                ' Empty pieces are dropped, so "A||B" yields the two expressions "A" and "B".
                Dim regexes As String() = elemento.Data.Data.Split({gc.xConstantes.Pipes}, StringSplitOptions.RemoveEmptyEntries)
                Dim tipoDeElemento As String = elemento.GetType.Name

                ' Both checks compare runtime type names against constants, so only a simple
                ' object whose FieldManager is the control-manager type is processed. Any other
                ' pair passes through and returns True.
                If tipoDeElemento = gc.xConstantes.xOBJETO_SIMPLE AndAlso elemento.FieldManager IsNot Nothing AndAlso elemento.FieldManager.GetType.Name = gc.xConstantes.xOBJETO_GESTOR_CONTROLES Then
                    For Each reg As String In regexes
                        Dim bandera As Boolean = True
                        Dim expresion As String = reg.Trim.ToUpper

                        ' The marker may appear anywhere in the expression, and Replace strips
                        ' every occurrence before the name is used.
                        If expresion.Contains(gc.xConstantes.IDENTIFICADOR_DE_NEGACION) Then
                            bandera = False
                            expresion = expresion.Replace(gc.xConstantes.IDENTIFICADOR_DE_NEGACION, String.Empty)
                        End If

                        ' The value set is the field's value XOR the negation. A negated
                        ' expression with a False field value is set to True.
                        If elemento.FieldManager.getValue() Then
                            gestor.ManagerControl.setmanagerControlTextValueValue(expresion, bandera)
                        Else
                            gestor.ManagerControl.setmanagerControlTextValueValue(expresion, Not bandera)
                        End If
                    Next
                End If
            End If

            Return True
        Catch ex As Exception
            MessageBox.Show(String.Format(VALROLIX.strsMessage.ERROR_VALIDACION_CON_REGEX_STRSMESSAGE, ex.Message), strsSystem.ADVERTENCIA, MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' validar texto controlado con RegEX
    ''' </summary>
    ''' <param name="elemento">objeto con la expresión regular y el campo a validar</param>
    Private Shared Function ValidateAgainstPattern(elemento As Object) As Boolean
        Try
            If elemento IsNot Nothing AndAlso elemento.Data IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(elemento.Data.Data) Then
                Dim strRegex As String = elemento.Data.Data.Trim
                Dim coincidencia As Match
                Dim mensaje As String
                ' Blank field text skips validation entirely and passes.
                Dim text As String = elemento.FieldManager.Text.Trim

                If Not String.IsNullOrWhiteSpace(text) Then
                    mensaje = String.Empty
                    ' The lazy match takes only the first <...> segment. Singleline lets the
                    ' message inside it span line breaks.
                    coincidencia = System.Text.RegularExpressions.Regex.Match(strRegex, "\<(.*?)\>", RegexOptions.Singleline)
                    If coincidencia IsNot Nothing AndAlso coincidencia.Success Then
                        ' This drops the first five characters and the closing bracket. A match
                        ' "<msg:Hello>" of length 11 gives Substring(5, 5) = "Hello". A match
                        ' shorter than six characters throws and reaches the outer handler.
                        mensaje = coincidencia.Value.Trim().Substring(5, coincidencia.Length - 6)
                        ' The bracketed message is removed so that only the pattern is matched
                        ' against the text.
                        strRegex = strRegex.Replace(coincidencia.Value, String.Empty)
                    Else
                        mensaje = String.Format(VALROLIX.strsMessage.EL_VALOR_NO_TIENE_UN_FORMATO_VALIDO_STRSMESSAGE, strRegex)
                    End If

                    Dim isMatch As Boolean = True

                    ' The inner handler tells an invalid pattern apart from other failures and
                    ' reports it with its own message.
                    Try

                        ' IsMatch is unanchored, so the pattern may match anywhere in the text
                        ' unless it uses ^ and $.
                        isMatch = System.Text.RegularExpressions.Regex.IsMatch(text, strRegex)

                    Catch ex As Exception
                        MsgBox(String.Format("No es válida la expresión regular {0}", ex.Message))
                        Return False
                    End Try

                    If Not isMatch Then
                        MsgBox(mensaje)
                        ' Focus goes back to the failing element before False is returned.
                        elemento.SetFocus()

                        Return False
                    End If
                End If
            End If

            Return True
        Catch ex As Exception
            MessageBox.Show(String.Format("Validar Texto de Field controlado por RegEx {0}", ex.Message))
            Return False
        End Try
    End Function

End Class

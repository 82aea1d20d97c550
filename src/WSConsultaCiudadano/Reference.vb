'------------------------------------------------------------------------------
' Client of the ConsultaCiudadano service, in the form of a generated WCF client: the message
' classes that the contract names, the ciudadano record and ConsultaCiudadanoClient. The
' endpoint comes from the host's configuration (contract "WSConsultaCiudadano.ConsultaCiudadano").
'------------------------------------------------------------------------------

Namespace WSConsultaCiudadano

    <System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.registrocivil.gob.ec")> _
    Partial Public Class ciudadano
        ''' <summary>
        ''' Every field is a String. FechaNacimiento and CodigoError arrive as text and are not
        ''' parsed.
        ''' </summary>
        Public Property Nombre As String
        Public Property FechaNacimiento As String
        Public Property Sexo As String
        Public Property Calle As String
        Public Property NumeroCasa As String
        Public Property Domicilio As String
        Public Property Instruccion As String
        Public Property LugarNacimiento As String
        Public Property EstadoCivil As String
        Public Property Profesion As String
        Public Property CodigoError As String
    End Class

    <System.ServiceModel.MessageContractAttribute(WrapperName:="BusquedaPorNuiIndividual", WrapperNamespace:="http://www.registrocivil.gob.ec", IsWrapped:=True)> _
    Partial Public Class BusquedaPorNuiIndividual
    End Class

    <System.ServiceModel.MessageContractAttribute(WrapperName:="BusquedaPorNuiIndividualResponse", WrapperNamespace:="http://www.registrocivil.gob.ec", IsWrapped:=True)> _
    Partial Public Class BusquedaPorNuiIndividualResponse
    End Class

    <System.ServiceModel.MessageContractAttribute(WrapperName:="BusquedaPorNui", WrapperNamespace:="http://www.registrocivil.gob.ec", IsWrapped:=True)> _
    Partial Public Class BusquedaPorNui
        ''' <summary>
        ''' Order fixes the element sequence inside the wrapper: Parametro1 to Parametro4, then Nui.
        ''' Changing it changes the message the service receives.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://www.registrocivil.gob.ec", Order:=0)> Public Parametro1 As String
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://www.registrocivil.gob.ec", Order:=1)> Public Parametro2 As String
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://www.registrocivil.gob.ec", Order:=2)> Public Parametro3 As String
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://www.registrocivil.gob.ec", Order:=3)> Public Parametro4 As String
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://www.registrocivil.gob.ec", Order:=4)> Public Nui As String

        ''' <summary>
        ''' Parameterless constructor for serialization. All five fields start as Nothing.
        ''' </summary>
        Public Sub New()
        End Sub

        ''' <summary>
        ''' Arguments are assigned in the same order as the body members.
        ''' </summary>
        Public Sub New(ByVal Parametro1 As String, ByVal Parametro2 As String, ByVal Parametro3 As String, ByVal Parametro4 As String, ByVal Nui As String)
            Me.Parametro1 = Parametro1
            Me.Parametro2 = Parametro2
            Me.Parametro3 = Parametro3
            Me.Parametro4 = Parametro4
            Me.Nui = Nui
        End Sub
    End Class

    <System.ServiceModel.MessageContractAttribute(WrapperName:="BusquedaPorNuiResponse", WrapperNamespace:="http://www.registrocivil.gob.ec", IsWrapped:=True)> _
    Partial Public Class BusquedaPorNuiResponse
        ''' <summary>
        ''' The brackets escape the keyword Return. This member holds the one ciudadano record of
        ''' the reply.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://www.registrocivil.gob.ec", Order:=0)> Public [return] As ciudadano
    End Class

    <System.ServiceModel.MessageContractAttribute(WrapperName:="BusquedaPorNombre", WrapperNamespace:="http://www.registrocivil.gob.ec", IsWrapped:=True)> _
    Partial Public Class BusquedaPorNombre
    End Class

    <System.ServiceModel.MessageContractAttribute(WrapperName:="BusquedaPorNombreResponse", WrapperNamespace:="http://www.registrocivil.gob.ec", IsWrapped:=True)> _
    Partial Public Class BusquedaPorNombreResponse
    End Class

    Partial Public Class ConsultaCiudadanoClient
        Inherits System.ServiceModel.ClientBase(Of ConsultaCiudadano)
        Implements ConsultaCiudadano

        ''' <summary>
        ''' With no arguments, ClientBase takes the endpoint from configuration for this contract.
        ''' It throws if no endpoint, or more than one, is configured for it.
        ''' </summary>
        Public Sub New()
            MyBase.New()
        End Sub

        ''' <summary>
        ''' Each contract method forwards the whole message object to Channel, which is created on
        ''' first use. Communication errors and faults surface as exceptions from these calls.
        ''' </summary>
        Function BusquedaPorNuiIndividual(ByVal request As BusquedaPorNuiIndividual) As BusquedaPorNuiIndividualResponse Implements ConsultaCiudadano.BusquedaPorNuiIndividual
            Return MyBase.Channel.BusquedaPorNuiIndividual(request)
        End Function

        Function BusquedaPorNui(ByVal request As BusquedaPorNui) As BusquedaPorNuiResponse Implements ConsultaCiudadano.BusquedaPorNui
            Return MyBase.Channel.BusquedaPorNui(request)
        End Function

        ''' <summary>
        ''' Convenience form that packs the five strings into a request, calls the contract method,
        ''' and hands back only the ciudadano from the reply.
        ''' </summary>
        Public Function BusquedaPorNui(ByVal Parametro1 As String, ByVal Parametro2 As String, ByVal Parametro3 As String, ByVal Parametro4 As String, ByVal Nui As String) As ciudadano
            Dim inValue As New BusquedaPorNui(Parametro1, Parametro2, Parametro3, Parametro4, Nui)
            Return CType(Me, ConsultaCiudadano).BusquedaPorNui(inValue).[return]
        End Function

        ''' <summary>
        ''' Both message classes for this operation declare no body members, so request and reply
        ''' carry only their wrapper elements.
        ''' </summary>
        Function BusquedaPorNombre(ByVal request As BusquedaPorNombre) As BusquedaPorNombreResponse Implements ConsultaCiudadano.BusquedaPorNombre
            Return MyBase.Channel.BusquedaPorNombre(request)
        End Function
    End Class
End Namespace

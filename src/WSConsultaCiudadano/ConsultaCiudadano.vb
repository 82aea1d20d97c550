' Declares a WCF service contract with three search operations: by NUI for one individual, by NUI,
' and by name. Each takes a request message object and returns its matching response object, and
' the operations are bound to SOAP action URIs in the contract's namespace.
Namespace WSConsultaCiudadano
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ServiceModel.ServiceContractAttribute(ConfigurationName:="WSConsultaCiudadano.ConsultaCiudadano", [Namespace]:="http://www.registrocivil.gob.ec")>  _
    Public Interface ConsultaCiudadano
        
        ''' <summary>
        ''' XmlSerializerFormat makes the request and response classes serialize with XmlSerializer
        ''' instead of the data-contract serializer, and SupportFaults makes declared fault details
        ''' use XmlSerializer too.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://www.registrocivil.gob.ec/BusquedaPorNuiIndividual", ReplyAction:="*"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Function BusquedaPorNuiIndividual(ByVal request As BusquedaPorNuiIndividual) As <System.ServiceModel.MessageParameterAttribute(Name:="return")> BusquedaPorNuiIndividualResponse
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://www.registrocivil.gob.ec/BusquedaPorNui", ReplyAction:="*"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Function BusquedaPorNui(ByVal request As BusquedaPorNui) As <System.ServiceModel.MessageParameterAttribute(Name:="return")> BusquedaPorNuiResponse
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://www.registrocivil.gob.ec/BusquedaPorNombre", ReplyAction:="*"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Function BusquedaPorNombre(ByVal request As BusquedaPorNombre) As <System.ServiceModel.MessageParameterAttribute(Name:="return")> BusquedaPorNombreResponse
    End Interface
End Namespace

Option Strict Off
Option Explicit On

Namespace XMLGenerador.ConsultaTimbres
''' <summary>
''' Contract with an explicit XML namespace, so its operations and message elements are qualified by
''' that namespace instead of the WCF default; ConfigurationName links it to the endpoint entry in
''' configuration.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")>  _
<System.ServiceModel.ServiceContractAttribute([Namespace]:="http://consulta.services.ws.forcogsa.com/", ConfigurationName:="ConsultaTimbres.WSConsulta")>  _
Public Interface WSConsulta
    
    ''' <summary>
    ''' XmlSerializer, not DataContractSerializer, reads and writes the request and response
    ''' classes, so their Xml attributes decide the wire shape; SupportFaults lets SOAP faults reach
    ''' the caller as FaultException, and the return value is named "return" on the wire.
    ''' </summary>
    <System.ServiceModel.OperationContractAttribute(Action:="http://consulta.services.ws.forcogsa.com/WSConsulta/ConsultaTransaccionesRequest", ReplyAction:="http://consulta.services.ws.forcogsa.com/WSConsulta/ConsultaTransaccionesResponse")>  _
    <System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
    Function ConsultaTransacciones(ByVal request As ConsultaTransaccionesRequest) As <System.ServiceModel.MessageParameterAttribute(Name:="return")> ConsultaTransaccionesResponse
    
    ''' <summary>
    ''' Same serializer, fault handling and return naming as ConsultaTransacciones; only the action
    ''' pair and the request and response types differ.
    ''' </summary>
    <System.ServiceModel.OperationContractAttribute(Action:="http://consulta.services.ws.forcogsa.com/WSConsulta/ConsultaCFDIRequest", ReplyAction:="http://consulta.services.ws.forcogsa.com/WSConsulta/ConsultaCFDIResponse")>  _
    <System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
    Function ConsultaCFDI(ByVal request As ConsultaCFDIRequest) As <System.ServiceModel.MessageParameterAttribute(Name:="return")> ConsultaCFDIResponse
    
End Interface
End Namespace

' Declares a WCF service contract with two operations, each sending a request object and getting
' back a response object; both operations use XmlSerializer rather than the default data contract
' serializer.
Option Strict Off
Option Explicit On

Imports System
Imports System.CodeDom.Compiler
Imports System.ServiceModel
Imports System.Xml.Serialization

Namespace XMLGenerador.ConsultaTimbres
  
  ''' <summary>
  ''' The Namespace given here sets the XML namespace of the contract's messages, so it must agree
  ''' with what the service expects.
  ''' </summary>
  <GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
   ServiceContractAttribute(ConfigurationName:="ConsultaTimbres.WSConsulta", [Namespace]:="http://consulta.services.ws.forcogsa.com/")>  _
  Public Interface WSConsulta
    
    ''' <summary>
    ''' MessageParameter names the reply's body element return, and SupportFaults makes SOAP fault
    ''' details go through XmlSerializer as well.
    ''' </summary>
    <OperationContractAttribute(Action:="http://consulta.services.ws.forcogsa.com/WSConsulta/ConsultaTransaccionesRequest", ReplyAction:="http://consulta.services.ws.forcogsa.com/WSConsulta/ConsultaTransaccionesResponse"),  _
     XmlSerializerFormatAttribute(SupportFaults:=true)>  _
    Function ConsultaTransacciones(ByVal request As ConsultaTransaccionesRequest) As <MessageParameterAttribute(Name:="return")> ConsultaTransaccionesResponse
    
    <OperationContractAttribute(Action:="http://consulta.services.ws.forcogsa.com/WSConsulta/ConsultaCFDIRequest", ReplyAction:="http://consulta.services.ws.forcogsa.com/WSConsulta/ConsultaCFDIResponse"),  _
     XmlSerializerFormatAttribute(SupportFaults:=true)>  _
    Function ConsultaCFDI(ByVal request As ConsultaCFDIRequest) As <MessageParameterAttribute(Name:="return")> ConsultaCFDIResponse
  End Interface
  
End Namespace

Option Strict Off
Option Explicit On

Namespace XMLGenerador.WSCancelacionService
''' <summary>
''' Every operation here repeats the same three known types and the XmlSerializer format, so a new
''' operation needs the same attribute block to read the shared result types.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")>  _
<System.ServiceModel.ServiceContractAttribute([Namespace]:="http://wservicios/", ConfigurationName:="WSCancelacionService.WSCancelacion")>  _
Public Interface WSCancelacion
    
    ''' <summary>
    ''' The ServiceKnownType entries add ConsultaRelacionados, AcusePeticionesPendientes and
    ''' AcuseAceptacionRechazo to the serializer, so those types can be read or written where a
    ''' message member declares a more general type; without them such payloads fail to serialize.
    ''' </summary>
    <System.ServiceModel.OperationContractAttribute(Action:="http://wservicios/WSCancelacion/Cancelacion_2Request", ReplyAction:="http://wservicios/WSCancelacion/Cancelacion_2Response")>  _
    <System.ServiceModel.ServiceKnownTypeAttribute(GetType(ConsultaRelacionados)),  _
     System.ServiceModel.ServiceKnownTypeAttribute(GetType(AcusePeticionesPendientes)),  _
     System.ServiceModel.ServiceKnownTypeAttribute(GetType(AcuseAceptacionRechazo)),  _
     System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
    Function Cancelacion_2(ByVal request As Cancelacion_2Request) As <System.ServiceModel.MessageParameterAttribute(Name:="return")> Cancelacion_2Response
    
    ''' <summary>
    ''' Each call blocks until the reply arrives or the binding's timeout passes; the request class
    ''' is the single message wrapper, so all inputs travel inside Cancelacion_1Request.
    ''' </summary>
    <System.ServiceModel.OperationContractAttribute(Action:="http://wservicios/WSCancelacion/Cancelacion_1Request", ReplyAction:="http://wservicios/WSCancelacion/Cancelacion_1Response")>  _
    <System.ServiceModel.ServiceKnownTypeAttribute(GetType(ConsultaRelacionados)),  _
     System.ServiceModel.ServiceKnownTypeAttribute(GetType(AcusePeticionesPendientes)),  _
     System.ServiceModel.ServiceKnownTypeAttribute(GetType(AcuseAceptacionRechazo)),  _
     System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
    Function Cancelacion_1(ByVal request As Cancelacion_1Request) As <System.ServiceModel.MessageParameterAttribute(Name:="return")> Cancelacion_1Response
    
    ''' <summary>
    ''' SupportFaults makes a SOAP fault from this operation surface as FaultException rather than
    ''' an unreadable reply, so callers should catch it separately from communication errors.
    ''' </summary>
    <System.ServiceModel.OperationContractAttribute(Action:="http://wservicios/WSCancelacion/ConsultarEstatusCFDI_1Request", ReplyAction:="http://wservicios/WSCancelacion/ConsultarEstatusCFDI_1Response")>  _
    <System.ServiceModel.ServiceKnownTypeAttribute(GetType(ConsultaRelacionados)),  _
     System.ServiceModel.ServiceKnownTypeAttribute(GetType(AcusePeticionesPendientes)),  _
     System.ServiceModel.ServiceKnownTypeAttribute(GetType(AcuseAceptacionRechazo)),  _
     System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
    Function ConsultarEstatusCFDI_1(ByVal request As ConsultarEstatusCFDI_1Request) As <System.ServiceModel.MessageParameterAttribute(Name:="return")> ConsultarEstatusCFDI_1Response
    
    ''' <summary>
    ''' Shares the request and response pattern of ConsultarEstatusCFDI_1 but has its own action
    ''' pair and message types, so the two are not interchangeable on the wire.
    ''' </summary>
    <System.ServiceModel.OperationContractAttribute(Action:="http://wservicios/WSCancelacion/ConsultarEstatusCFDI_2Request", ReplyAction:="http://wservicios/WSCancelacion/ConsultarEstatusCFDI_2Response")>  _
    <System.ServiceModel.ServiceKnownTypeAttribute(GetType(ConsultaRelacionados)),  _
     System.ServiceModel.ServiceKnownTypeAttribute(GetType(AcusePeticionesPendientes)),  _
     System.ServiceModel.ServiceKnownTypeAttribute(GetType(AcuseAceptacionRechazo)),  _
     System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
    Function ConsultarEstatusCFDI_2(ByVal request As ConsultarEstatusCFDI_2Request) As <System.ServiceModel.MessageParameterAttribute(Name:="return")> ConsultarEstatusCFDI_2Response
    
    ''' <summary>
    ''' The result is named "return" on the wire; the response class must match that element name or
    ''' the returned value is left empty after deserialization.
    ''' </summary>
    <System.ServiceModel.OperationContractAttribute(Action:="http://wservicios/WSCancelacion/ConsultarCFDIRelacionado_1Request", ReplyAction:="http://wservicios/WSCancelacion/ConsultarCFDIRelacionado_1Response")>  _
    <System.ServiceModel.ServiceKnownTypeAttribute(GetType(ConsultaRelacionados)),  _
     System.ServiceModel.ServiceKnownTypeAttribute(GetType(AcusePeticionesPendientes)),  _
     System.ServiceModel.ServiceKnownTypeAttribute(GetType(AcuseAceptacionRechazo)),  _
     System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
    Function ConsultarCFDIRelacionado_1(ByVal request As ConsultarCFDIRelacionado_1Request) As <System.ServiceModel.MessageParameterAttribute(Name:="return")> ConsultarCFDIRelacionado_1Response
    
    ''' <summary>
    ''' Uses its own request and response classes with the same attribute set as
    ''' ConsultarCFDIRelacionado_1; the action strings are what the server routes on, so they must
    ''' stay exact.
    ''' </summary>
    <System.ServiceModel.OperationContractAttribute(Action:="http://wservicios/WSCancelacion/ConsultarCFDIRelacionado_2Request", ReplyAction:="http://wservicios/WSCancelacion/ConsultarCFDIRelacionado_2Response")>  _
    <System.ServiceModel.ServiceKnownTypeAttribute(GetType(ConsultaRelacionados)),  _
     System.ServiceModel.ServiceKnownTypeAttribute(GetType(AcusePeticionesPendientes)),  _
     System.ServiceModel.ServiceKnownTypeAttribute(GetType(AcuseAceptacionRechazo)),  _
     System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
    Function ConsultarCFDIRelacionado_2(ByVal request As ConsultarCFDIRelacionado_2Request) As <System.ServiceModel.MessageParameterAttribute(Name:="return")> ConsultarCFDIRelacionado_2Response
    
    ''' <summary>
    ''' Single-argument call whose request and response wrappers carry all inputs and outputs; the
    ''' known types let the returned acuse types be materialized from the reply.
    ''' </summary>
    <System.ServiceModel.OperationContractAttribute(Action:="http://wservicios/WSCancelacion/BuzonPeticionesCancelacionRequest", ReplyAction:="http://wservicios/WSCancelacion/BuzonPeticionesCancelacionResponse")>  _
    <System.ServiceModel.ServiceKnownTypeAttribute(GetType(ConsultaRelacionados)),  _
     System.ServiceModel.ServiceKnownTypeAttribute(GetType(AcusePeticionesPendientes)),  _
     System.ServiceModel.ServiceKnownTypeAttribute(GetType(AcuseAceptacionRechazo)),  _
     System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
    Function BuzonPeticionesCancelacion(ByVal request As BuzonPeticionesCancelacionRequest) As <System.ServiceModel.MessageParameterAttribute(Name:="return")> BuzonPeticionesCancelacionResponse
    
    ''' <summary>
    ''' As with the other operations, Action and ReplyAction must equal the server's strings, since
    ''' WCF matches the reply by ReplyAction.
    ''' </summary>
    <System.ServiceModel.OperationContractAttribute(Action:="http://wservicios/WSCancelacion/AceptarRechazarSolicitudCancelacion_1Request", ReplyAction:="http://wservicios/WSCancelacion/AceptarRechazarSolicitudCancelacion_1Response")>  _
    <System.ServiceModel.ServiceKnownTypeAttribute(GetType(ConsultaRelacionados)),  _
     System.ServiceModel.ServiceKnownTypeAttribute(GetType(AcusePeticionesPendientes)),  _
     System.ServiceModel.ServiceKnownTypeAttribute(GetType(AcuseAceptacionRechazo)),  _
     System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
    Function AceptarRechazarSolicitudCancelacion_1(ByVal request As AceptarRechazarSolicitudCancelacion_1Request) As <System.ServiceModel.MessageParameterAttribute(Name:="return")> AceptarRechazarSolicitudCancelacion_1Response
    
    ''' <summary>
    ''' Uses its own request and response classes with the same attribute set as
    ''' AceptarRechazarSolicitudCancelacion_1; the two are separate operations on the wire.
    ''' </summary>
    <System.ServiceModel.OperationContractAttribute(Action:="http://wservicios/WSCancelacion/AceptarRechazarSolicitudCancelacion_2Request", ReplyAction:="http://wservicios/WSCancelacion/AceptarRechazarSolicitudCancelacion_2Response")>  _
    <System.ServiceModel.ServiceKnownTypeAttribute(GetType(ConsultaRelacionados)),  _
     System.ServiceModel.ServiceKnownTypeAttribute(GetType(AcusePeticionesPendientes)),  _
     System.ServiceModel.ServiceKnownTypeAttribute(GetType(AcuseAceptacionRechazo)),  _
     System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
    Function AceptarRechazarSolicitudCancelacion_2(ByVal request As AceptarRechazarSolicitudCancelacion_2Request) As <System.ServiceModel.MessageParameterAttribute(Name:="return")> AceptarRechazarSolicitudCancelacion_2Response
    
End Interface
End Namespace

' Provides a WCF client for the WSCancelacion contract, plus message classes that shape some of
' its request and response bodies. Each operation appears twice on the client. One overload takes
' a whole request message and passes it to the channel inherited from ClientBase. The other takes
' separate arguments, copies them into a new request object, calls the same channel, and returns
' only the unwrapped return element. Every call goes through the single channel the base class
' opens on first use, so the endpoint chosen in the constructor applies to all operations.
Imports System.ComponentModel
Imports System.ServiceModel
Imports System.Xml.Serialization

Namespace XMLGenerador.WSCancelacionService
    
    ''' <summary>
    ''' IsWrapped True puts the response body inside an element named by WrapperName in the service
    ''' namespace, and the single member below becomes its child.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ServiceModel.MessageContractAttribute(WrapperName:="AceptarRechazarSolicitudCancelacion_1Response", WrapperNamespace:="http://wservicios/", IsWrapped:=true),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
    Public Class AceptarRechazarSolicitudCancelacion_1Response
        
        ''' <summary>
        ''' The name is bracketed because return is a VB keyword. The Unqualified form reads and
        ''' writes the child element without a namespace. If a response lacks this element, the
        ''' field stays Nothing.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://wservicios/", Order:=0),  _
         System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public [return] As wsSolicitudAceptacionRechazoResponse
        
        ''' <summary>
        ''' The serializer needs this empty constructor to create an instance before filling its
        ''' members from the incoming message.
        ''' </summary>
        Public Sub New()
            MyBase.New
        End Sub
        
        ''' <summary>
        ''' After "Me." the keyword needs no brackets, so Me.return is the field while [return] is
        ''' the argument.
        ''' </summary>
        Public Sub New(ByVal [return] As wsSolicitudAceptacionRechazoResponse)
            MyBase.New
            Me.return = [return]
        End Sub
    End Class
    
    ''' <summary>
    ''' Request for the form of this operation that sends a signatureType instead of publicKey,
    ''' privateKey and password, as the two client overloads of AceptarRechazarSolicitudCancelacion
    ''' show.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ServiceModel.MessageContractAttribute(WrapperName:="AceptarRechazarSolicitudCancelacion_2", WrapperNamespace:="http://wservicios/", IsWrapped:=true),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
    Public Class AceptarRechazarSolicitudCancelacion_2Request
        
        ''' <summary>
        ''' An array marked XmlElement is written as one folios element per item, with no container
        ''' element around them. Two items give two sibling elements, and a Nothing array gives
        ''' none.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://wservicios/", Order:=0),  _
         System.Xml.Serialization.XmlElementAttribute("folios", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public folios() As wsFolioSolicitud
        
        ''' <summary>
        ''' Order values 0 to 4 fix the sequence of the body's child elements on the wire.
        ''' Renumbering them or inserting a member changes what the service receives.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://wservicios/", Order:=1),  _
         System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public fecha As String
        
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://wservicios/", Order:=2),  _
         System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public rfcReceptor As String
        
        ''' <summary>
        ''' SignatureType and accesos are types of this service reference. Like the strings, they
        ''' are written as unqualified child elements.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://wservicios/", Order:=3),  _
         System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public signatureType As SignatureType
        
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://wservicios/", Order:=4),  _
         System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public accesos As accesos
        
        ''' <summary>
        ''' Leaves every member Nothing. The argument overload on the client fills them in
        ''' afterwards.
        ''' </summary>
        Public Sub New()
            MyBase.New
        End Sub
        
        ''' <summary>
        ''' Copies each argument into its matching member. The folios array reference is stored as
        ''' it is, so changes to the caller's array before sending show up in the request.
        ''' </summary>
        Public Sub New(ByVal folios() As wsFolioSolicitud, ByVal fecha As String, ByVal rfcReceptor As String, ByVal signatureType As SignatureType, ByVal accesos As accesos)
            MyBase.New
            Me.folios = folios
            Me.fecha = fecha
            Me.rfcReceptor = rfcReceptor
            Me.signatureType = signatureType
            Me.accesos = accesos
        End Sub
    End Class
    
    ''' <summary>
    ''' Same shape as the _1 response: one unqualified return element of type
    ''' wsSolicitudAceptacionRechazoResponse.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ServiceModel.MessageContractAttribute(WrapperName:="AceptarRechazarSolicitudCancelacion_2Response", WrapperNamespace:="http://wservicios/", IsWrapped:=true),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
    Public Class AceptarRechazarSolicitudCancelacion_2Response
        
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://wservicios/", Order:=0),  _
         System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public [return] As wsSolicitudAceptacionRechazoResponse
        
        Public Sub New()
            MyBase.New
        End Sub
        
        Public Sub New(ByVal [return] As wsSolicitudAceptacionRechazoResponse)
            MyBase.New
            Me.return = [return]
        End Sub
    End Class
    
    ''' <summary>
    ''' Gets its channel handling from ClientBase and implements the contract by forwarding every
    ''' call to Channel. As a ClientBase, it should be closed once the caller is done, or aborted
    ''' after a fault.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")>  _
    Public Class WSCancelacionClient
        Inherits System.ServiceModel.ClientBase(Of XMLGenerador.WSCancelacionService.WSCancelacion)
        Implements XMLGenerador.WSCancelacionService.WSCancelacion
        
        ''' <summary>
        ''' Loads the endpoint for this contract from application configuration. This fails unless
        ''' the configuration defines exactly one matching endpoint.
        ''' </summary>
        Public Sub New()
            MyBase.New
        End Sub
        
        ''' <summary>
        ''' Uses the named endpoint from configuration, keeping both its binding and its address.
        ''' </summary>
        Public Sub New(ByVal endpointConfigurationName As String)
            MyBase.New(endpointConfigurationName)
        End Sub
        
        ''' <summary>
        ''' Keeps the named endpoint's binding but replaces its address with the given string.
        ''' </summary>
        Public Sub New(ByVal endpointConfigurationName As String, ByVal remoteAddress As String)
            MyBase.New(endpointConfigurationName, remoteAddress)
        End Sub
        
        ''' <summary>
        ''' Same as the string-address form, with the address already built as an EndpointAddress.
        ''' </summary>
        Public Sub New(ByVal endpointConfigurationName As String, ByVal remoteAddress As System.ServiceModel.EndpointAddress)
            MyBase.New(endpointConfigurationName, remoteAddress)
        End Sub
        
        ''' <summary>
        ''' Reads nothing from configuration: the caller supplies both the binding and the address.
        ''' </summary>
        Public Sub New(ByVal binding As System.ServiceModel.Channels.Binding, ByVal remoteAddress As System.ServiceModel.EndpointAddress)
            MyBase.New(binding, remoteAddress)
        End Sub
        
        ''' <summary>
        ''' Message-level form: the request passes through unchanged and the full response message
        ''' comes back. EditorBrowsable Advanced hides it from the default IntelliSense list, so the
        ''' argument overload below shows first.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function Cancelacion_2(ByVal request As XMLGenerador.WSCancelacionService.Cancelacion_2Request) As XMLGenerador.WSCancelacionService.Cancelacion_2Response Implements XMLGenerador.WSCancelacionService.WSCancelacion.Cancelacion_2
            Return MyBase.Channel.Cancelacion_2(request)
        End Function
        
        ''' <summary>
        ''' Argument form: builds a Cancelacion_2Request from the five arguments, sends it over the
        ''' shared channel, and returns only the body's return element. For example, folios {"A",
        ''' "B"} go out in one request and come back as one wsCancelacionResponse covering both.
        ''' </summary>
        Public Function Cancelacion_2(ByVal rfcEmisor As String, ByVal fecha As String, ByVal folios() As String, ByVal signatureType As XMLGenerador.WSCancelacionService.SignatureType, ByVal accesos As XMLGenerador.WSCancelacionService.accesos) As XMLGenerador.WSCancelacionService.wsCancelacionResponse
            Dim inValue As XMLGenerador.WSCancelacionService.Cancelacion_2Request = New XMLGenerador.WSCancelacionService.Cancelacion_2Request()
            inValue.rfcEmisor = rfcEmisor
            inValue.fecha = fecha
            inValue.folios = folios
            inValue.signatureType = signatureType
            inValue.accesos = accesos
            ' Me.Channel is already typed as the contract, so this CType only restates the type. A
            ' service fault surfaces here as an exception, and nothing is returned.
            Dim retVal As XMLGenerador.WSCancelacionService.Cancelacion_2Response = CType(Me.Channel,XMLGenerador.WSCancelacionService.WSCancelacion).Cancelacion_2(inValue)
            Return retVal.return
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function Cancelacion_1(ByVal request As XMLGenerador.WSCancelacionService.Cancelacion_1Request) As XMLGenerador.WSCancelacionService.Cancelacion_1Response Implements XMLGenerador.WSCancelacionService.WSCancelacion.Cancelacion_1
            Return MyBase.Channel.Cancelacion_1(request)
        End Function
        
        ''' <summary>
        ''' Differs from Cancelacion_2 by sending publicKey, privateKey and password in place of
        ''' signatureType. The byte arrays and password go into the request exactly as given,
        ''' without any processing here.
        ''' </summary>
        Public Function Cancelacion_1(ByVal rfcEmisor As String, ByVal fecha As String, ByVal folios() As String, ByVal publicKey() As Byte, ByVal privateKey() As Byte, ByVal password As String, ByVal accesos As XMLGenerador.WSCancelacionService.accesos) As XMLGenerador.WSCancelacionService.wsCancelacionResponse
            Dim inValue As XMLGenerador.WSCancelacionService.Cancelacion_1Request = New XMLGenerador.WSCancelacionService.Cancelacion_1Request()
            inValue.rfcEmisor = rfcEmisor
            inValue.fecha = fecha
            inValue.folios = folios
            inValue.publicKey = publicKey
            inValue.privateKey = privateKey
            inValue.password = password
            inValue.accesos = accesos
            Dim retVal As XMLGenerador.WSCancelacionService.Cancelacion_1Response = CType(Me.Channel,XMLGenerador.WSCancelacionService.WSCancelacion).Cancelacion_1(inValue)
            Return retVal.return
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function ConsultarEstatusCFDI_1(ByVal request As XMLGenerador.WSCancelacionService.ConsultarEstatusCFDI_1Request) As XMLGenerador.WSCancelacionService.ConsultarEstatusCFDI_1Response Implements XMLGenerador.WSCancelacionService.WSCancelacion.ConsultarEstatusCFDI_1
            Return MyBase.Channel.ConsultarEstatusCFDI_1(request)
        End Function
        
        ''' <summary>
        ''' Sends the whole CFDI as one XML string. The ConsultarEstatusCFDI_2 overload sends
        ''' rfcEmisor, rfcReceptor, totalCFDI, uuid and selloCFDI as separate strings instead.
        ''' </summary>
        Public Function ConsultarEstatusCFDI_1(ByVal xmlCFDI As String, ByVal accesos As XMLGenerador.WSCancelacionService.accesos) As XMLGenerador.WSCancelacionService.wsConsultarEstatusCFDIResponse
            Dim inValue As XMLGenerador.WSCancelacionService.ConsultarEstatusCFDI_1Request = New XMLGenerador.WSCancelacionService.ConsultarEstatusCFDI_1Request()
            inValue.xmlCFDI = xmlCFDI
            inValue.accesos = accesos
            Dim retVal As XMLGenerador.WSCancelacionService.ConsultarEstatusCFDI_1Response = CType(Me.Channel,XMLGenerador.WSCancelacionService.WSCancelacion).ConsultarEstatusCFDI_1(inValue)
            Return retVal.return
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function ConsultarEstatusCFDI_2(ByVal request As XMLGenerador.WSCancelacionService.ConsultarEstatusCFDI_2Request) As XMLGenerador.WSCancelacionService.ConsultarEstatusCFDI_2Response Implements XMLGenerador.WSCancelacionService.WSCancelacion.ConsultarEstatusCFDI_2
            Return MyBase.Channel.ConsultarEstatusCFDI_2(request)
        End Function
        
        ''' <summary>
        ''' totalCFDI is a string, so the total travels in whatever format the caller writes it;
        ''' this method does no number formatting.
        ''' </summary>
        Public Function ConsultarEstatusCFDI_2(ByVal rfcEmisor As String, ByVal rfcReceptor As String, ByVal totalCFDI As String, ByVal uuid As String, ByVal selloCFDI As String, ByVal accesos As XMLGenerador.WSCancelacionService.accesos) As XMLGenerador.WSCancelacionService.wsConsultarEstatusCFDIResponse
            Dim inValue As XMLGenerador.WSCancelacionService.ConsultarEstatusCFDI_2Request = New XMLGenerador.WSCancelacionService.ConsultarEstatusCFDI_2Request()
            inValue.rfcEmisor = rfcEmisor
            inValue.rfcReceptor = rfcReceptor
            inValue.totalCFDI = totalCFDI
            inValue.uuid = uuid
            inValue.selloCFDI = selloCFDI
            inValue.accesos = accesos
            Dim retVal As XMLGenerador.WSCancelacionService.ConsultarEstatusCFDI_2Response = CType(Me.Channel,XMLGenerador.WSCancelacionService.WSCancelacion).ConsultarEstatusCFDI_2(inValue)
            Return retVal.return
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function ConsultarCFDIRelacionado_1(ByVal request As XMLGenerador.WSCancelacionService.ConsultarCFDIRelacionado_1Request) As XMLGenerador.WSCancelacionService.ConsultarCFDIRelacionado_1Response Implements XMLGenerador.WSCancelacionService.WSCancelacion.ConsultarCFDIRelacionado_1
            Return MyBase.Channel.ConsultarCFDIRelacionado_1(request)
        End Function
        
        ''' <summary>
        ''' Sends publicKey, privateKey and password with rfcEmisor, rfcReceptor and uuid. The
        ''' ConsultarCFDIRelacionado_2 overload sends a signatureType in place of the three key
        ''' arguments.
        ''' </summary>
        Public Function ConsultarCFDIRelacionado_1(ByVal rfcEmisor As String, ByVal rfcReceptor As String, ByVal uuid As String, ByVal publicKey() As Byte, ByVal privateKey() As Byte, ByVal password As String, ByVal accesos As XMLGenerador.WSCancelacionService.accesos) As XMLGenerador.WSCancelacionService.wsConsultarCFDIRelacionadoResponse
            Dim inValue As XMLGenerador.WSCancelacionService.ConsultarCFDIRelacionado_1Request = New XMLGenerador.WSCancelacionService.ConsultarCFDIRelacionado_1Request()
            inValue.rfcEmisor = rfcEmisor
            inValue.rfcReceptor = rfcReceptor
            inValue.uuid = uuid
            inValue.publicKey = publicKey
            inValue.privateKey = privateKey
            inValue.password = password
            inValue.accesos = accesos
            Dim retVal As XMLGenerador.WSCancelacionService.ConsultarCFDIRelacionado_1Response = CType(Me.Channel,XMLGenerador.WSCancelacionService.WSCancelacion).ConsultarCFDIRelacionado_1(inValue)
            Return retVal.return
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function ConsultarCFDIRelacionado_2(ByVal request As XMLGenerador.WSCancelacionService.ConsultarCFDIRelacionado_2Request) As XMLGenerador.WSCancelacionService.ConsultarCFDIRelacionado_2Response Implements XMLGenerador.WSCancelacionService.WSCancelacion.ConsultarCFDIRelacionado_2
            Return MyBase.Channel.ConsultarCFDIRelacionado_2(request)
        End Function
        
        Public Function ConsultarCFDIRelacionado_2(ByVal rfcEmisor As String, ByVal rfcReceptor As String, ByVal uuid As String, ByVal signatureType As XMLGenerador.WSCancelacionService.SignatureType, ByVal accesos As XMLGenerador.WSCancelacionService.accesos) As XMLGenerador.WSCancelacionService.wsConsultarCFDIRelacionadoResponse
            Dim inValue As XMLGenerador.WSCancelacionService.ConsultarCFDIRelacionado_2Request = New XMLGenerador.WSCancelacionService.ConsultarCFDIRelacionado_2Request()
            inValue.rfcEmisor = rfcEmisor
            inValue.rfcReceptor = rfcReceptor
            inValue.uuid = uuid
            inValue.signatureType = signatureType
            inValue.accesos = accesos
            Dim retVal As XMLGenerador.WSCancelacionService.ConsultarCFDIRelacionado_2Response = CType(Me.Channel,XMLGenerador.WSCancelacionService.WSCancelacion).ConsultarCFDIRelacionado_2(inValue)
            Return retVal.return
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function BuzonPeticionesCancelacion(ByVal request As XMLGenerador.WSCancelacionService.BuzonPeticionesCancelacionRequest) As XMLGenerador.WSCancelacionService.BuzonPeticionesCancelacionResponse Implements XMLGenerador.WSCancelacionService.WSCancelacion.BuzonPeticionesCancelacion
            Return MyBase.Channel.BuzonPeticionesCancelacion(request)
        End Function
        
        ''' <summary>
        ''' Takes only rfcReceptor and accesos, so this request carries no folios and no fecha.
        ''' </summary>
        Public Function BuzonPeticionesCancelacion(ByVal rfcReceptor As String, ByVal accesos As XMLGenerador.WSCancelacionService.accesos) As XMLGenerador.WSCancelacionService.wsBuzonPeticionesCancelacionResponse
            Dim inValue As XMLGenerador.WSCancelacionService.BuzonPeticionesCancelacionRequest = New XMLGenerador.WSCancelacionService.BuzonPeticionesCancelacionRequest()
            inValue.rfcReceptor = rfcReceptor
            inValue.accesos = accesos
            Dim retVal As XMLGenerador.WSCancelacionService.BuzonPeticionesCancelacionResponse = CType(Me.Channel,XMLGenerador.WSCancelacionService.WSCancelacion).BuzonPeticionesCancelacion(inValue)
            Return retVal.return
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function AceptarRechazarSolicitudCancelacion_1(ByVal request As XMLGenerador.WSCancelacionService.AceptarRechazarSolicitudCancelacion_1Request) As XMLGenerador.WSCancelacionService.AceptarRechazarSolicitudCancelacion_1Response Implements XMLGenerador.WSCancelacionService.WSCancelacion.AceptarRechazarSolicitudCancelacion_1
            Return MyBase.Channel.AceptarRechazarSolicitudCancelacion_1(request)
        End Function
        
        ''' <summary>
        ''' Sends key bytes and a password like Cancelacion_1. Unlike Cancelacion_1, folios here are
        ''' wsFolioSolicitud objects rather than strings, and the request names rfcReceptor instead
        ''' of rfcEmisor.
        ''' </summary>
        Public Function AceptarRechazarSolicitudCancelacion_1(ByVal folios() As XMLGenerador.WSCancelacionService.wsFolioSolicitud, ByVal fecha As String, ByVal rfcReceptor As String, ByVal publicKey() As Byte, ByVal privateKey() As Byte, ByVal password As String, ByVal accesos As XMLGenerador.WSCancelacionService.accesos) As XMLGenerador.WSCancelacionService.wsSolicitudAceptacionRechazoResponse
            Dim inValue As XMLGenerador.WSCancelacionService.AceptarRechazarSolicitudCancelacion_1Request = New XMLGenerador.WSCancelacionService.AceptarRechazarSolicitudCancelacion_1Request()
            inValue.folios = folios
            inValue.fecha = fecha
            inValue.rfcReceptor = rfcReceptor
            inValue.publicKey = publicKey
            inValue.privateKey = privateKey
            inValue.password = password
            inValue.accesos = accesos
            Dim retVal As XMLGenerador.WSCancelacionService.AceptarRechazarSolicitudCancelacion_1Response = CType(Me.Channel,XMLGenerador.WSCancelacionService.WSCancelacion).AceptarRechazarSolicitudCancelacion_1(inValue)
            Return retVal.return
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function AceptarRechazarSolicitudCancelacion_2(ByVal request As XMLGenerador.WSCancelacionService.AceptarRechazarSolicitudCancelacion_2Request) As XMLGenerador.WSCancelacionService.AceptarRechazarSolicitudCancelacion_2Response Implements XMLGenerador.WSCancelacionService.WSCancelacion.AceptarRechazarSolicitudCancelacion_2
            Return MyBase.Channel.AceptarRechazarSolicitudCancelacion_2(request)
        End Function
        
        ''' <summary>
        ''' Fills the AceptarRechazarSolicitudCancelacion_2Request class defined above. The element
        ''' sequence on the wire follows that class's Order attributes, not the order of these
        ''' assignments.
        ''' </summary>
        Public Function AceptarRechazarSolicitudCancelacion_2(ByVal folios() As XMLGenerador.WSCancelacionService.wsFolioSolicitud, ByVal fecha As String, ByVal rfcReceptor As String, ByVal signatureType As XMLGenerador.WSCancelacionService.SignatureType, ByVal accesos As XMLGenerador.WSCancelacionService.accesos) As XMLGenerador.WSCancelacionService.wsSolicitudAceptacionRechazoResponse
            Dim inValue As XMLGenerador.WSCancelacionService.AceptarRechazarSolicitudCancelacion_2Request = New XMLGenerador.WSCancelacionService.AceptarRechazarSolicitudCancelacion_2Request()
            inValue.folios = folios
            inValue.fecha = fecha
            inValue.rfcReceptor = rfcReceptor
            inValue.signatureType = signatureType
            inValue.accesos = accesos
            Dim retVal As XMLGenerador.WSCancelacionService.AceptarRechazarSolicitudCancelacion_2Response = CType(Me.Channel,XMLGenerador.WSCancelacionService.WSCancelacion).AceptarRechazarSolicitudCancelacion_2(inValue)
            ' Returns Nothing if the response had no return element, because the response field
            ' then keeps its default.
            Return retVal.return
        End Function
    End Class
End Namespace

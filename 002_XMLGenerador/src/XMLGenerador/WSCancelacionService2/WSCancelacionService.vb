Option Strict Off
Option Explicit On

Imports System
Imports System.ComponentModel
Imports System.Diagnostics
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace XMLGenerador.WSCancelacionService2
    
    ''' <summary>
    ''' WSCancelacionService is the SOAP client proxy for the cancellation endpoint, and it takes
    ''' its wire behaviour from SoapHttpClientProtocol. The binding attribute ties the operations
    ''' below to the named port binding. The three XmlInclude entries register ConsultaRelacionados,
    ''' AcuseAceptacionRechazo and AcusePeticionesPendientes with the XmlSerializer, so they can be
    ''' read or written where a base type is declared. DebuggerStepThrough makes the debugger step
    ''' over these members, and the designer category keeps the class opening in code view.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.7.3056.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Web.Services.WebServiceBindingAttribute(Name:="WSCancelacionPortBinding", [Namespace]:="http://wservicios/"),  _
     System.Xml.Serialization.XmlIncludeAttribute(GetType(ConsultaRelacionados)),  _
     System.Xml.Serialization.XmlIncludeAttribute(GetType(AcuseAceptacionRechazo)),  _
     System.Xml.Serialization.XmlIncludeAttribute(GetType(AcusePeticionesPendientes))>  _
    Public Class WSCancelacionService
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
        
        ''' <summary>
        ''' Each of the nine callback fields pairs by name with one operation, its
        ''' ...OperationCompleted method and its ...Completed event; for example,
        ''' Cancelacion_2OperationCompletedCallback goes with Cancelacion_2Async and
        ''' Cancelacion_2Completed. A SendOrPostCallback is a delegate taking one Object, which
        ''' matches the signature of the private ...OperationCompleted methods.
        ''' </summary>
        Private Cancelacion_2OperationCompletedCallback As System.Threading.SendOrPostCallback
        
        Private Cancelacion_1OperationCompletedCallback As System.Threading.SendOrPostCallback
        
        Private ConsultarEstatusCFDI_1OperationCompletedCallback As System.Threading.SendOrPostCallback
        
        Private ConsultarEstatusCFDI_2OperationCompletedCallback As System.Threading.SendOrPostCallback
        
        Private ConsultarCFDIRelacionado_1OperationCompletedCallback As System.Threading.SendOrPostCallback
        
        Private ConsultarCFDIRelacionado_2OperationCompletedCallback As System.Threading.SendOrPostCallback
        
        Private BuzonPeticionesCancelacionOperationCompletedCallback As System.Threading.SendOrPostCallback
        
        Private AceptarRechazarSolicitudCancelacion_1OperationCompletedCallback As System.Threading.SendOrPostCallback
        
        Private AceptarRechazarSolicitudCancelacion_2OperationCompletedCallback As System.Threading.SendOrPostCallback
        
        Private useDefaultCredentialsSetExplicitly As Boolean
        
        ''' <summary>
        ''' Only the base constructor runs, so every protocol setting, such as timeout, proxy and
        ''' cookies, starts at SoapHttpClientProtocol's own default, and each field of this class
        ''' keeps its type default.
        ''' </summary>
        Public Sub New()
            MyBase.New
        End Sub
        
        ''' <summary>
        ''' Declared Shadows, so this property replaces the base Url only when the object is reached
        ''' through a WSCancelacionService-typed variable; code holding it as SoapHttpClientProtocol
        ''' or WebClientProtocol reads and writes the base property instead. Through this type the
        ''' getter always returns one fixed endpoint and the setter discards its value, so assigning
        ''' another address and reading it back still yields the fixed one.
        ''' </summary>
        Public Shadows Property Url() As String
            Get
                Return "https://timbrado-service.example/FacturacionWS/services/WSCancelacion"
            End Get
            Set
            End Set
        End Property
        
        ''' <summary>
        ''' Also Shadows: through this type the value is always True and assignments are discarded,
        ''' while a base-typed reference still reaches the base property and its stored value.
        ''' </summary>
        Public Shadows Property UseDefaultCredentials() As Boolean
            Get
                Return True
            End Get
            Set
            End Set
        End Property
        
        ''' <summary>
        ''' There is one public event per operation, each typed by its own handler delegate; the
        ''' name prefix pairs it with that operation's ...Async overloads and ...OperationCompleted
        ''' method, so Cancelacion_2Completed goes with Cancelacion_2Async.
        ''' </summary>
        Public Event Cancelacion_2Completed As Cancelacion_2CompletedEventHandler
        
        Public Event Cancelacion_1Completed As Cancelacion_1CompletedEventHandler
        
        Public Event ConsultarEstatusCFDI_1Completed As ConsultarEstatusCFDI_1CompletedEventHandler
        
        Public Event ConsultarEstatusCFDI_2Completed As ConsultarEstatusCFDI_2CompletedEventHandler
        
        Public Event ConsultarCFDIRelacionado_1Completed As ConsultarCFDIRelacionado_1CompletedEventHandler
        
        Public Event ConsultarCFDIRelacionado_2Completed As ConsultarCFDIRelacionado_2CompletedEventHandler
        
        Public Event BuzonPeticionesCancelacionCompleted As BuzonPeticionesCancelacionCompletedEventHandler
        
        Public Event AceptarRechazarSolicitudCancelacion_1Completed As AceptarRechazarSolicitudCancelacion_1CompletedEventHandler
        
        Public Event AceptarRechazarSolicitudCancelacion_2Completed As AceptarRechazarSolicitudCancelacion_2CompletedEventHandler
        
        ''' <summary>
        ''' The SOAP attribute sends an empty SOAPAction and uses the document/literal wrapped
        ''' style: the request is one element named after the method, holding the parameters as
        ''' children in declaration order, and the result is read from the "return" element of the
        ''' matching response wrapper. The unqualified form puts those children in no namespace.
        ''' Because folios carries XmlElement("folios"), each string becomes its own sibling folios
        ''' element rather than one array wrapper, so three folios give three elements and an empty
        ''' array gives none. This form names the signer by signatureType instead of key bytes.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("", RequestNamespace:="http://wservicios/", ResponseNamespace:="http://wservicios/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function Cancelacion_2(<System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> ByVal rfcEmisor As String, <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> ByVal fecha As String, <System.Xml.Serialization.XmlElementAttribute("folios", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> ByVal folios() As String, <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> ByVal signatureType As SignatureType, <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> ByVal accesos As accesos) As <System.Xml.Serialization.XmlElementAttribute("return", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> wsCancelacionResponse
            ' The shown body returns Nothing, so callers must allow for a Nothing
            ' wsCancelacionResponse before reading its members.
            Return Nothing
        End Function
        
        ''' <summary>
        ''' Mirrors Cancelacion_2's parameters in the same order; the next overload differs only by
        ''' a trailing userState Object.
        ''' </summary>
        Public Overloads Sub Cancelacion_2Async(ByVal rfcEmisor As String, ByVal fecha As String, ByVal folios() As String, ByVal signatureType As SignatureType, ByVal accesos As accesos)
        End Sub
        
        Public Overloads Sub Cancelacion_2Async(ByVal rfcEmisor As String, ByVal fecha As String, ByVal folios() As String, ByVal signatureType As SignatureType, ByVal accesos As accesos, ByVal userState As Object)
        End Sub
        
        ''' <summary>
        ''' Its single Object parameter matches the SendOrPostCallback signature, which is what lets
        ''' Cancelacion_2OperationCompletedCallback refer to this method.
        ''' </summary>
        Private Sub Cancelacion_2OperationCompleted(ByVal e As Object)
        End Sub
        
        ''' <summary>
        ''' This is the key-based form of the cancellation. publicKey and privateKey are written as
        ''' base64Binary text, so raw bytes go over the wire as Base64; for example, three bytes
        ''' become four characters. IsNullable True means a Nothing array is sent as an element
        ''' marked xsi:nil instead of being left out. The password travels as a plain unqualified
        ''' string element beside them, and folios repeat as sibling elements as in Cancelacion_2.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("", RequestNamespace:="http://wservicios/", ResponseNamespace:="http://wservicios/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function Cancelacion_1(<System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> ByVal rfcEmisor As String, <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> ByVal fecha As String, <System.Xml.Serialization.XmlElementAttribute("folios", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> ByVal folios() As String, <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, DataType:="base64Binary", IsNullable:=True)> ByVal publicKey() As Byte, <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, DataType:="base64Binary", IsNullable:=True)> ByVal privateKey() As Byte, <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> ByVal password As String, <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> ByVal accesos As accesos) As <System.Xml.Serialization.XmlElementAttribute("return", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> wsCancelacionResponse
            Return Nothing
        End Function
        
        ''' <summary>
        ''' The parameter order matches Cancelacion_1 exactly, with keys before password and
        ''' password before accesos, so positional calls can move between the blocking and
        ''' background forms without reordering arguments.
        ''' </summary>
        Public Overloads Sub Cancelacion_1Async(ByVal rfcEmisor As String, ByVal fecha As String, ByVal folios() As String, ByVal publicKey() As Byte, ByVal privateKey() As Byte, ByVal password As String, ByVal accesos As accesos)
        End Sub
        
        Public Overloads Sub Cancelacion_1Async(ByVal rfcEmisor As String, ByVal fecha As String, ByVal folios() As String, ByVal publicKey() As Byte, ByVal privateKey() As Byte, ByVal password As String, ByVal accesos As accesos, ByVal userState As Object)
        End Sub
        
        Private Sub Cancelacion_1OperationCompleted(ByVal e As Object)
        End Sub
        
        ''' <summary>
        ''' The whole invoice document is passed as one string, so the serializer writes it as
        ''' escaped element text, turning characters such as &lt; and &amp; into entities, rather
        ''' than embedding it as XML nodes.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("", RequestNamespace:="http://wservicios/", ResponseNamespace:="http://wservicios/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function ConsultarEstatusCFDI_1(<System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> ByVal xmlCFDI As String, <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> ByVal accesos As accesos) As <System.Xml.Serialization.XmlElementAttribute("return", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> wsConsultarEstatusCFDIResponse
            Return Nothing
        End Function
        
        Public Overloads Sub ConsultarEstatusCFDI_1Async(ByVal xmlCFDI As String, ByVal accesos As accesos)
        End Sub
        
        Public Overloads Sub ConsultarEstatusCFDI_1Async(ByVal xmlCFDI As String, ByVal accesos As accesos, ByVal userState As Object)
        End Sub
        
        Private Sub ConsultarEstatusCFDI_1OperationCompleted(ByVal e As Object)
        End Sub
        
        ''' <summary>
        ''' Identifies the invoice by its separate data instead of its XML. totalCFDI is a String,
        ''' so the total goes out exactly as the caller formats it; this side does no numeric
        ''' conversion or rounding, and 100.5 and 100.50 are sent as different text.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("", RequestNamespace:="http://wservicios/", ResponseNamespace:="http://wservicios/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function ConsultarEstatusCFDI_2(<System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> ByVal rfcEmisor As String, <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> ByVal rfcReceptor As String, <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> ByVal totalCFDI As String, <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> ByVal uuid As String, <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> ByVal selloCFDI As String, <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> ByVal accesos As accesos) As <System.Xml.Serialization.XmlElementAttribute("return", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> wsConsultarEstatusCFDIResponse
            Return Nothing
        End Function
        
        Public Overloads Sub ConsultarEstatusCFDI_2Async(ByVal rfcEmisor As String, ByVal rfcReceptor As String, ByVal totalCFDI As String, ByVal uuid As String, ByVal selloCFDI As String, ByVal accesos As accesos)
        End Sub
        
        Public Overloads Sub ConsultarEstatusCFDI_2Async(ByVal rfcEmisor As String, ByVal rfcReceptor As String, ByVal totalCFDI As String, ByVal uuid As String, ByVal selloCFDI As String, ByVal accesos As accesos, ByVal userState As Object)
        End Sub
        
        Private Sub ConsultarEstatusCFDI_2OperationCompleted(ByVal e As Object)
        End Sub
        
        ''' <summary>
        ''' This is the key-based lookup of related invoices, with the same base64Binary and
        ''' nullable handling of publicKey and privateKey as Cancelacion_1. uuid names the single
        ''' invoice whose relations are requested, and it sits between the two RFC strings and the
        ''' key material.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("", RequestNamespace:="http://wservicios/", ResponseNamespace:="http://wservicios/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function ConsultarCFDIRelacionado_1(<System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> ByVal rfcEmisor As String, <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> ByVal rfcReceptor As String, <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> ByVal uuid As String, <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, DataType:="base64Binary", IsNullable:=True)> ByVal publicKey() As Byte, <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, DataType:="base64Binary", IsNullable:=True)> ByVal privateKey() As Byte, <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> ByVal password As String, <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> ByVal accesos As accesos) As <System.Xml.Serialization.XmlElementAttribute("return", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> wsConsultarCFDIRelacionadoResponse
            Return Nothing
        End Function
        
        Public Overloads Sub ConsultarCFDIRelacionado_1Async(ByVal rfcEmisor As String, ByVal rfcReceptor As String, ByVal uuid As String, ByVal publicKey() As Byte, ByVal privateKey() As Byte, ByVal password As String, ByVal accesos As accesos)
        End Sub
        
        Public Overloads Sub ConsultarCFDIRelacionado_1Async(ByVal rfcEmisor As String, ByVal rfcReceptor As String, ByVal uuid As String, ByVal publicKey() As Byte, ByVal privateKey() As Byte, ByVal password As String, ByVal accesos As accesos, ByVal userState As Object)
        End Sub
        
        Private Sub ConsultarCFDIRelacionado_1OperationCompleted(ByVal e As Object)
        End Sub
        
        ''' <summary>
        ''' This is the signature-type form of the related-invoice lookup. It keeps the rfcEmisor,
        ''' rfcReceptor and uuid sequence of ConsultarCFDIRelacionado_1, with signatureType
        ''' replacing the public key, private key and password.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("", RequestNamespace:="http://wservicios/", ResponseNamespace:="http://wservicios/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function ConsultarCFDIRelacionado_2(<System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> ByVal rfcEmisor As String, <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> ByVal rfcReceptor As String, <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> ByVal uuid As String, <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> ByVal signatureType As SignatureType, <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> ByVal accesos As accesos) As <System.Xml.Serialization.XmlElementAttribute("return", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> wsConsultarCFDIRelacionadoResponse
            Return Nothing
        End Function
        
        Public Overloads Sub ConsultarCFDIRelacionado_2Async(ByVal rfcEmisor As String, ByVal rfcReceptor As String, ByVal uuid As String, ByVal signatureType As SignatureType, ByVal accesos As accesos)
        End Sub
        
        Public Overloads Sub ConsultarCFDIRelacionado_2Async(ByVal rfcEmisor As String, ByVal rfcReceptor As String, ByVal uuid As String, ByVal signatureType As SignatureType, ByVal accesos As accesos, ByVal userState As Object)
        End Sub
        
        Private Sub ConsultarCFDIRelacionado_2OperationCompleted(ByVal e As Object)
        End Sub
        
        ''' <summary>
        ''' Sends only the receiver's RFC and accesos; no key or signature parameter goes with this
        ''' request.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("", RequestNamespace:="http://wservicios/", ResponseNamespace:="http://wservicios/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function BuzonPeticionesCancelacion(<System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> ByVal rfcReceptor As String, <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> ByVal accesos As accesos) As <System.Xml.Serialization.XmlElementAttribute("return", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> wsBuzonPeticionesCancelacionResponse
            Return Nothing
        End Function
        
        Public Overloads Sub BuzonPeticionesCancelacionAsync(ByVal rfcReceptor As String, ByVal accesos As accesos)
        End Sub
        
        Public Overloads Sub BuzonPeticionesCancelacionAsync(ByVal rfcReceptor As String, ByVal accesos As accesos, ByVal userState As Object)
        End Sub
        
        Private Sub BuzonPeticionesCancelacionOperationCompleted(ByVal e As Object)
        End Sub
        
        ''' <summary>
        ''' Here folios is an array of wsFolioSolicitud objects rather than strings, and each item
        ''' is written as its own folios element whose children come from that type's serialized
        ''' members. Folios come first in the parameter list, before fecha and rfcReceptor, and the
        ''' wrapped style emits elements in that order, so reordering parameters changes the element
        ''' sequence of the request.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("", RequestNamespace:="http://wservicios/", ResponseNamespace:="http://wservicios/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function AceptarRechazarSolicitudCancelacion_1(<System.Xml.Serialization.XmlElementAttribute("folios", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> ByVal folios() As wsFolioSolicitud, <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> ByVal fecha As String, <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> ByVal rfcReceptor As String, <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, DataType:="base64Binary", IsNullable:=True)> ByVal publicKey() As Byte, <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, DataType:="base64Binary", IsNullable:=True)> ByVal privateKey() As Byte, <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> ByVal password As String, <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> ByVal accesos As accesos) As <System.Xml.Serialization.XmlElementAttribute("return", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> wsSolicitudAceptacionRechazoResponse
            Return Nothing
        End Function
        
        Public Overloads Sub AceptarRechazarSolicitudCancelacion_1Async(ByVal folios() As wsFolioSolicitud, ByVal fecha As String, ByVal rfcReceptor As String, ByVal publicKey() As Byte, ByVal privateKey() As Byte, ByVal password As String, ByVal accesos As accesos)
        End Sub
        
        Public Overloads Sub AceptarRechazarSolicitudCancelacion_1Async(ByVal folios() As wsFolioSolicitud, ByVal fecha As String, ByVal rfcReceptor As String, ByVal publicKey() As Byte, ByVal privateKey() As Byte, ByVal password As String, ByVal accesos As accesos, ByVal userState As Object)
        End Sub
        
        Private Sub AceptarRechazarSolicitudCancelacion_1OperationCompleted(ByVal e As Object)
        End Sub
        
        ''' <summary>
        ''' Keeps the folios, fecha and rfcReceptor sequence of
        ''' AceptarRechazarSolicitudCancelacion_1, with a single signatureType element taking the
        ''' place of the two key arrays and the password.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("", RequestNamespace:="http://wservicios/", ResponseNamespace:="http://wservicios/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function AceptarRechazarSolicitudCancelacion_2(<System.Xml.Serialization.XmlElementAttribute("folios", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> ByVal folios() As wsFolioSolicitud, <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> ByVal fecha As String, <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> ByVal rfcReceptor As String, <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> ByVal signatureType As SignatureType, <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> ByVal accesos As accesos) As <System.Xml.Serialization.XmlElementAttribute("return", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> wsSolicitudAceptacionRechazoResponse
            Return Nothing
        End Function
        
        Public Overloads Sub AceptarRechazarSolicitudCancelacion_2Async(ByVal folios() As wsFolioSolicitud, ByVal fecha As String, ByVal rfcReceptor As String, ByVal signatureType As SignatureType, ByVal accesos As accesos)
        End Sub
        
        Public Overloads Sub AceptarRechazarSolicitudCancelacion_2Async(ByVal folios() As wsFolioSolicitud, ByVal fecha As String, ByVal rfcReceptor As String, ByVal signatureType As SignatureType, ByVal accesos As accesos, ByVal userState As Object)
        End Sub
        
        Private Sub AceptarRechazarSolicitudCancelacion_2OperationCompleted(ByVal e As Object)
        End Sub
        
        ''' <summary>
        ''' Shadows hides the base CancelAsync for callers that use this type. Its body is empty, so
        ''' calling it through a WSCancelacionService reference with any userState, including
        ''' Nothing, has no effect, while a base-typed reference still reaches the base method.
        ''' </summary>
        Public Shadows Sub CancelAsync(ByVal userState As Object)
        End Sub
        
        ''' <summary>
        ''' Returns True for any argument, including Nothing, without reading it.
        ''' </summary>
        Private Function CanConnectToRemoteServer(ByVal url As String) As Boolean
            Return True
        End Function
    End Class
End Namespace

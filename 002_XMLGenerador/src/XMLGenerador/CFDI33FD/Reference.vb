Imports System.ComponentModel
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace XMLGenerador.CFDI33FD
    
    ''' <summary>
    ''' Wraps the stamping service's SOAP operations (login, stamping and two forms of cancellation)
    ''' as blocking methods and as event-based asynchronous methods, all dispatched through the
    ''' SoapHttpClientProtocol base class by operation name, with the arguments in declaration
    ''' order. A caller normally calls Autenticar first and passes the token from its response to
    ''' Timbrar or to either Cancelacion method, since the client keeps no token of its own. Each
    ''' asynchronous call lazily creates a completion delegate that unpacks InvokeCompletedEventArgs
    ''' and raises the matching Completed event. The Url and UseDefaultCredentials shadows share one
    ''' flag, which decides whether default credentials follow a change of endpoint.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.7.2556.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Web.Services.WebServiceBindingAttribute(Name:="WSForcogsaPortBinding", [Namespace]:="http://wservicios/")>  _
    Public Class WSForcogsaService
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
        
        ''' <summary>
        ''' Completion callbacks for the four asynchronous operations, one field per operation. Each
        ''' stays Nothing until the first Async call of its operation creates it, and every later
        ''' call of that operation reuses the same delegate.
        ''' </summary>
        Private Cancelacion_2OperationCompleted As System.Threading.SendOrPostCallback
        
        Private Cancelacion_1OperationCompleted As System.Threading.SendOrPostCallback
        
        Private AutenticarOperationCompleted As System.Threading.SendOrPostCallback
        
        Private TimbrarOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' Becomes True once UseDefaultCredentials is assigned through the shadowing property, or
        ''' when the constructor finds a non-local endpoint. While it is False, the Url setter may
        ''' switch default credentials off when the endpoint moves away from localhost.
        ''' </summary>
        Private useDefaultCredentialsSetExplicitly As Boolean
        
        '''<remarks/>
        Public Sub New()
            MyBase.New
            ' No endpoint is set here, so a caller assigns Url before calling any operation. With
            ' Url set to Nothing, IsLocalFileSystemWebService returns False, so the check below
            ' takes the Else branch and the flag starts as True.
            Me.Url = Nothing
            If (Me.IsLocalFileSystemWebService(Me.Url) = true) Then
                Me.UseDefaultCredentials = true
                Me.useDefaultCredentialsSetExplicitly = false
            Else
                Me.useDefaultCredentialsSetExplicitly = true
            End If
        End Sub
        
        ''' <summary>
        ''' Shadows the base Url so that a change of endpoint can adjust default credentials before
        ''' the new address is stored.
        ''' </summary>
        Public Shadows Property Url() As String
            Get
                Return MyBase.Url
            End Get
            Set
                ' MyBase.Url is read before the assignment below, so the test sees the old
                ' endpoint. Default credentials are dropped only when three things hold: the old
                ' endpoint is localhost on port 1024 or above, nobody set UseDefaultCredentials
                ' explicitly, and the new endpoint is not such a localhost one. For example,
                ' moving from localhost on port 8080 to a remote host clears them.
                If (((Me.IsLocalFileSystemWebService(MyBase.Url) = true) _
                            AndAlso (Me.useDefaultCredentialsSetExplicitly = false)) _
                            AndAlso (Me.IsLocalFileSystemWebService(value) = false)) Then
                    MyBase.UseDefaultCredentials = false
                End If
                MyBase.Url = value
            End Set
        End Property
        
        ''' <summary>
        ''' Shadows the base property only to record that the caller chose the value, which stops
        ''' the Url setter from changing it later.
        ''' </summary>
        Public Shadows Property UseDefaultCredentials() As Boolean
            Get
                Return MyBase.UseDefaultCredentials
            End Get
            Set
                MyBase.UseDefaultCredentials = value
                Me.useDefaultCredentialsSetExplicitly = true
            End Set
        End Property
        
        '''<remarks/>
        Public Event Cancelacion_2Completed As Cancelacion_2CompletedEventHandler
        
        '''<remarks/>
        Public Event Cancelacion_1Completed As Cancelacion_1CompletedEventHandler
        
        '''<remarks/>
        Public Event AutenticarCompleted As AutenticarCompletedEventHandler
        
        '''<remarks/>
        Public Event TimbrarCompleted As TimbrarCompletedEventHandler
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("", RequestNamespace:="http://wservicios/", ResponseNamespace:="http://wservicios/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function Cancelacion_2(<System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> ByVal rfcEmisor As String, <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> ByVal fecha As String, <System.Xml.Serialization.XmlElementAttribute("folios", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> ByVal folios() As String, <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> ByVal signatureType As SignatureType, <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> ByVal token As String) As <System.Xml.Serialization.XmlElementAttribute("return", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> Produccion.wsCancelacionResponse
            ' Invoke serializes the arguments in this order as unqualified child elements of the
            ' wrapped request, writing each folio as its own repeated folios element with no
            ' wrapper, and blocks until the reply arrives. results(0) holds the deserialized
            ' return element, and a SOAP fault is thrown as an exception instead of returning a
            ' result.
            Dim results() As Object = Me.Invoke("Cancelacion_2", New Object() {rfcEmisor, fecha, folios, signatureType, token})
            ' If the reply has no return element, CType turns Nothing into Nothing rather than
            ' throwing, so callers should check the response for Nothing.
            Return CType(results(0), Produccion.wsCancelacionResponse)
        End Function
        
        '''<remarks/>
        Public Overloads Sub Cancelacion_2Async(ByVal rfcEmisor As String, ByVal fecha As String, ByVal folios() As String, ByVal signatureType As SignatureType, ByVal token As String)
            Me.Cancelacion_2Async(rfcEmisor, fecha, folios, signatureType, token, Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub Cancelacion_2Async(ByVal rfcEmisor As String, ByVal fecha As String, ByVal folios() As String, ByVal signatureType As SignatureType, ByVal token As String, ByVal userState As Object)
            If (Me.Cancelacion_2OperationCompleted Is Nothing) Then
                Me.Cancelacion_2OperationCompleted = AddressOf Me.OnCancelacion_2OperationCompleted
            End If
            ' InvokeAsync returns at once. When the reply, a fault or a cancellation arrives, the
            ' base class calls the cached delegate on the synchronization context that was current
            ' when the call started, such as the Windows Forms UI thread. userState comes back
            ' unchanged, which lets a caller tell overlapping calls apart and target one with
            ' CancelAsync.
            Me.InvokeAsync("Cancelacion_2", New Object() {rfcEmisor, fecha, folios, signatureType, token}, Me.Cancelacion_2OperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Runs after an asynchronous Cancelacion_2 finishes. Its argument is the
        ''' InvokeCompletedEventArgs built by the base class, and the results, error, cancellation
        ''' flag and user state are copied into the typed event arguments. If no handler is
        ''' attached, RaiseEvent does nothing and the response is dropped.
        ''' </summary>
        Private Sub OnCancelacion_2OperationCompleted(ByVal arg As Object)
            Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg, System.Web.Services.Protocols.InvokeCompletedEventArgs)
            RaiseEvent Cancelacion_2Completed(Me, New Cancelacion_2CompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
        End Sub
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("", RequestNamespace:="http://wservicios/", ResponseNamespace:="http://wservicios/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function Cancelacion_1(<System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> ByVal rfcEmisor As String, <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> ByVal fecha As String, <System.Xml.Serialization.XmlElementAttribute("folios", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> ByVal folios() As String, <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, DataType:="base64Binary", IsNullable:=true)> ByVal publicKey() As Byte, <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, DataType:="base64Binary", IsNullable:=true)> ByVal privateKey() As Byte, <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> ByVal password As String, <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> ByVal token As String) As <System.Xml.Serialization.XmlElementAttribute("return", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> Produccion.wsCancelacionResponse
            ' Follows the same flow as Cancelacion_2, but the signing material travels as key
            ' bytes, base64-encoded in the request, together with their password. Because both key
            ' parameters are nullable, a Nothing key is sent as a nil element rather than left
            ' out.
            Dim results() As Object = Me.Invoke("Cancelacion_1", New Object() {rfcEmisor, fecha, folios, publicKey, privateKey, password, token})
            Return CType(results(0), Produccion.wsCancelacionResponse)
        End Function
        
        '''<remarks/>
        Public Overloads Sub Cancelacion_1Async(ByVal rfcEmisor As String, ByVal fecha As String, ByVal folios() As String, ByVal publicKey() As Byte, ByVal privateKey() As Byte, ByVal password As String, ByVal token As String)
            Me.Cancelacion_1Async(rfcEmisor, fecha, folios, publicKey, privateKey, password, token, Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub Cancelacion_1Async(ByVal rfcEmisor As String, ByVal fecha As String, ByVal folios() As String, ByVal publicKey() As Byte, ByVal privateKey() As Byte, ByVal password As String, ByVal token As String, ByVal userState As Object)
            If (Me.Cancelacion_1OperationCompleted Is Nothing) Then
                Me.Cancelacion_1OperationCompleted = AddressOf Me.OnCancelacion_1OperationCompleted
            End If
            ' Same pattern as Cancelacion_2Async, with the seven arguments packed in the order the
            ' blocking Cancelacion_1 sends them.
            Me.InvokeAsync("Cancelacion_1", New Object() {rfcEmisor, fecha, folios, publicKey, privateKey, password, token}, Me.Cancelacion_1OperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Unpacks the result in the same way as OnCancelacion_2OperationCompleted, but raises
        ''' Cancelacion_1Completed.
        ''' </summary>
        Private Sub OnCancelacion_1OperationCompleted(ByVal arg As Object)
            Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg, System.Web.Services.Protocols.InvokeCompletedEventArgs)
            RaiseEvent Cancelacion_1Completed(Me, New Cancelacion_1CompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
        End Sub
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("", RequestNamespace:="http://wservicios/", ResponseNamespace:="http://wservicios/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function Autenticar(<System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> ByVal usuario As String, <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> ByVal contrasena As String) As <System.Xml.Serialization.XmlElementAttribute("return", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> Produccion.wsAutenticarResponse
            ' Sends the user and password as two request elements. The returned
            ' wsAutenticarResponse carries what Timbrar and the Cancelacion methods expect as
            ' their token argument.
            Dim results() As Object = Me.Invoke("Autenticar", New Object() {usuario, contrasena})
            Return CType(results(0), Produccion.wsAutenticarResponse)
        End Function
        
        '''<remarks/>
        Public Overloads Sub AutenticarAsync(ByVal usuario As String, ByVal contrasena As String)
            Me.AutenticarAsync(usuario, contrasena, Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub AutenticarAsync(ByVal usuario As String, ByVal contrasena As String, ByVal userState As Object)
            If (Me.AutenticarOperationCompleted Is Nothing) Then
                Me.AutenticarOperationCompleted = AddressOf Me.OnAutenticarOperationCompleted
            End If
            ' The outcome is reported only through AutenticarCompleted, so the handler must pass
            ' the token on before any stamping or cancelling starts.
            Me.InvokeAsync("Autenticar", New Object() {usuario, contrasena}, Me.AutenticarOperationCompleted, userState)
        End Sub
        
        Private Sub OnAutenticarOperationCompleted(ByVal arg As Object)
            Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg, System.Web.Services.Protocols.InvokeCompletedEventArgs)
            RaiseEvent AutenticarCompleted(Me, New AutenticarCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
        End Sub
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("", RequestNamespace:="http://wservicios/", ResponseNamespace:="http://wservicios/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function Timbrar(<System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> ByVal cfd As String, <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> ByVal token As String) As <System.Xml.Serialization.XmlElementAttribute("return", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> wsTimbradoResponse
            ' The cfd argument is serialized as a single string element, so the invoice XML is
            ' escaped as text rather than embedded as child nodes. The stamped reply comes back in
            ' wsTimbradoResponse.
            Dim results() As Object = Me.Invoke("Timbrar", New Object() {cfd, token})
            Return CType(results(0), wsTimbradoResponse)
        End Function
        
        '''<remarks/>
        Public Overloads Sub TimbrarAsync(ByVal cfd As String, ByVal token As String)
            Me.TimbrarAsync(cfd, token, Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub TimbrarAsync(ByVal cfd As String, ByVal token As String, ByVal userState As Object)
            If (Me.TimbrarOperationCompleted Is Nothing) Then
                Me.TimbrarOperationCompleted = AddressOf Me.OnTimbrarOperationCompleted
            End If
            ' Uses its own cached delegate, so a finished Timbrar raises only TimbrarCompleted,
            ' even while a cancellation call is still pending.
            Me.InvokeAsync("Timbrar", New Object() {cfd, token}, Me.TimbrarOperationCompleted, userState)
        End Sub
        
        Private Sub OnTimbrarOperationCompleted(ByVal arg As Object)
            Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg, System.Web.Services.Protocols.InvokeCompletedEventArgs)
            RaiseEvent TimbrarCompleted(Me, New TimbrarCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
        End Sub
        
        '''<remarks/>
        Public Shadows Sub CancelAsync(ByVal userState As Object)
            ' Cancels the pending asynchronous call that was started with this userState. Its
            ' Completed event is then raised with Cancelled set instead of results.
            MyBase.CancelAsync(userState)
        End Sub
        
        Private Function IsLocalFileSystemWebService(ByVal url As String) As Boolean
            ' Nothing returns False before any parsing is attempted.
            If ((url Is Nothing) OrElse (url Is String.Empty)) Then
                Return false
            End If
            ' A relative or malformed address makes the Uri constructor throw UriFormatException,
            ' and the exception reaches whoever set Url or constructed the client.
            Dim wsUri As System.Uri = New System.Uri(url)
            If ((wsUri.Port >= 1024) AndAlso (String.Compare(wsUri.Host, "localHost", System.StringComparison.OrdinalIgnoreCase) = 0)) Then
                Return true
            End If
            Return false
        End Function
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.7.2612.0"),  _
     System.Serializable(),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.w3.org/2000/09/xmldsig#"),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Diagnostics.DebuggerStepThroughAttribute()>  _
    Public Class SignatureType
        
        ''' <summary>
        ''' Models an XML Signature element in the W3C digital-signature namespace. The serializer
        ''' writes SignedInfo, SignatureValue, KeyInfo and Object as child elements, plus an Id
        ''' attribute.
        ''' </summary>
        Private signedInfoField As SignedInfoType
        
        ''' <summary>
        ''' Raw signature bytes, which the serializer writes as base64 text and decodes back into
        ''' bytes when reading.
        ''' </summary>
        Private signatureValueField() As Byte
        
        Private keyInfoField As Produccion.KeyInfoType
        
        ''' <summary>
        ''' Each array item becomes its own Object element with no wrapping element, and a Nothing
        ''' array writes no Object elements at all.
        ''' </summary>
        Private objectField() As Produccion.ObjectType
        
        ''' <summary>
        ''' Declared as an xs:ID attribute, and it is left off the element while the value is
        ''' Nothing.
        ''' </summary>
        Private idField As String
        
        '''<remarks/>
        Public Property SignedInfo() As SignedInfoType
            Get
                Return Me.signedInfoField
            End Get
            Set
                Me.signedInfoField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")>  _
        Public Property SignatureValue() As Byte()
            Get
                Return Me.signatureValueField
            End Get
            Set
                Me.signatureValueField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property KeyInfo() As Produccion.KeyInfoType
            Get
                Return Me.keyInfoField
            End Get
            Set
                Me.keyInfoField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute("Object")>  _
        Public Property [Object]() As Produccion.ObjectType()
            Get
                Return Me.objectField
            End Get
            Set
                Me.objectField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlAttributeAttribute(DataType:="ID")>  _
        Public Property Id() As String
            Get
                Return Me.idField
            End Get
            Set
                Me.idField = value
            End Set
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.7.2612.0"),  _
     System.Serializable(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.w3.org/2000/09/xmldsig#")>  _
    Public Class SignedInfoType
        
        ''' <summary>
        ''' The signed portion of a signature: its canonicalization method, its signature method and
        ''' its reference.
        ''' </summary>
        Private canonicalizationMethodField As CanonicalizationMethodType
        
        Private signatureMethodField As SignatureMethodType
        
        ''' <summary>
        ''' Holds a single Reference, so one reference element is written for this SignedInfo and
        ''' one is read back.
        ''' </summary>
        Private referenceField As ReferenceType
        
        Private idField As String
        
        '''<remarks/>
        Public Property CanonicalizationMethod() As CanonicalizationMethodType
            Get
                Return Me.canonicalizationMethodField
            End Get
            Set
                Me.canonicalizationMethodField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property SignatureMethod() As SignatureMethodType
            Get
                Return Me.signatureMethodField
            End Get
            Set
                Me.signatureMethodField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property Reference() As ReferenceType
            Get
                Return Me.referenceField
            End Get
            Set
                Me.referenceField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlAttributeAttribute(DataType:="ID")>  _
        Public Property Id() As String
            Get
                Return Me.idField
            End Get
            Set
                Me.idField = value
            End Set
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.7.2612.0"),  _
     System.Serializable(),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.w3.org/2000/09/xmldsig#"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class CanonicalizationMethodType
        
        ''' <summary>
        ''' Collects child elements and text inside the element as raw nodes. Because XmlAnyElement
        ''' and XmlText are used together, mixed content is accepted without a fixed schema.
        ''' </summary>
        Private anyField() As System.Xml.XmlNode
        
        ''' <summary>
        ''' The algorithm identifier, written as an anyURI attribute and left off while it is
        ''' Nothing.
        ''' </summary>
        Private algorithmField As String
        
        '''<remarks/>
        <System.Xml.Serialization.XmlAnyElementAttribute(),  _
         System.Xml.Serialization.XmlTextAttribute()>  _
        Public Property Any() As System.Xml.XmlNode()
            Get
                Return Me.anyField
            End Get
            Set
                Me.anyField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlAttributeAttribute(DataType:="anyURI")>  _
        Public Property Algorithm() As String
            Get
                Return Me.algorithmField
            End Get
            Set
                Me.algorithmField = value
            End Set
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.7.2612.0"),  _
     System.Serializable(),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://wservicios/"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class wsTimbradoResponse
        
        ''' <summary>
        ''' The reply of Timbrar. cfdi, codigo and mensaje are read from unqualified child elements
        ''' of the return element, and any element that is absent leaves its property as Nothing.
        ''' </summary>
        Private cfdiField As String
        
        Private codigoField As String
        
        Private mensajeField As String
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public Property cfdi() As String
            Get
                Return Me.cfdiField
            End Get
            Set
                Me.cfdiField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public Property codigo() As String
            Get
                Return Me.codigoField
            End Get
            Set
                Me.codigoField = value
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public Property mensaje() As String
            Get
                Return Me.mensajeField
            End Get
            Set
                Me.mensajeField = value
            End Set
        End Property
    End Class
    
End Namespace

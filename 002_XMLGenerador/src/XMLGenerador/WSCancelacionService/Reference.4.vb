Namespace XMLGenerador.WSCancelacionService
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")>  _
    <System.Diagnostics.DebuggerStepThroughAttribute()>  _
    <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
    <System.ServiceModel.MessageContractAttribute(WrapperName:="ConsultarEstatusCFDI_1", WrapperNamespace:="http://wservicios/", IsWrapped:=true)>  _
    Public Class ConsultarEstatusCFDI_1Request
        
        ''' <summary>
        ''' Order 0 puts this element first inside the wrapper, ahead of accesos at Order 1.
        ''' Changing either Order value reorders the elements on the wire, so the values have to
        ''' follow the sequence the service expects. Unqualified form writes the child element name
        ''' without a namespace prefix, even though the wrapper is namespace-qualified.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://wservicios/", Order:=0)>  _
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public xmlCFDI As String
        
        ''' <summary>
        ''' accesos is the last body member of every request message in this file. IsNullable is
        ''' left false here, so a Nothing value makes the serializer omit the element rather than
        ''' write an empty one.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://wservicios/", Order:=1)>  _
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public accesos As accesos
        
        ''' <summary>
        ''' The parameterless constructor leaves every field Nothing. The serializer uses it to
        ''' create an instance before filling the fields from a message, so it has to stay even
        ''' though this code never calls it.
        ''' </summary>
        Public Sub New()
            MyBase.New
        End Sub
        
        ''' <summary>
        ''' Stores the arguments exactly as given, with no checks or trimming, so an empty or
        ''' Nothing xmlCFDI is sent unchanged.
        ''' </summary>
        Public Sub New(ByVal xmlCFDI As String, ByVal accesos As accesos)
            MyBase.New
            Me.xmlCFDI = xmlCFDI
            Me.accesos = accesos
        End Sub
    End Class
    
    ''' <summary>
    ''' Reply wrapper for ConsultarEstatusCFDI_1, holding one element that carries the service's
    ''' result.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")>  _
    <System.Diagnostics.DebuggerStepThroughAttribute()>  _
    <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
    <System.ServiceModel.MessageContractAttribute(WrapperName:="ConsultarEstatusCFDI_1Response", WrapperNamespace:="http://wservicios/", IsWrapped:=true)>  _
    Public Class ConsultarEstatusCFDI_1Response
        
        ''' <summary>
        ''' The brackets escape the Visual Basic keyword Return so it can name a field; the
        ''' serialized element is still named return. If the reply has no such element, the field
        ''' stays Nothing after deserialization.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://wservicios/", Order:=0)>  _
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public [return] As wsConsultarEstatusCFDIResponse
        
        ''' <summary>
        ''' Needed so the reply can be deserialized into a new instance, as with the request
        ''' classes.
        ''' </summary>
        Public Sub New()
            MyBase.New
        End Sub
        
        Public Sub New(ByVal [return] As wsConsultarEstatusCFDIResponse)
            MyBase.New
            Me.[return] = [return]
        End Sub
    End Class
    
    ''' <summary>
    ''' Second form of the status query. Instead of a whole XML document, it sends the identifying
    ''' values one by one as six elements, in the order fixed by Order 0 through 5.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")>  _
    <System.Diagnostics.DebuggerStepThroughAttribute()>  _
    <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
    <System.ServiceModel.MessageContractAttribute(WrapperName:="ConsultarEstatusCFDI_2", WrapperNamespace:="http://wservicios/", IsWrapped:=true)>  _
    Public Class ConsultarEstatusCFDI_2Request
        
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://wservicios/", Order:=0)>  _
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public rfcEmisor As String
        
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://wservicios/", Order:=1)>  _
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public rfcReceptor As String
        
        ''' <summary>
        ''' totalCFDI travels as a String, so this class applies no numeric formatting: if the
        ''' caller passes "1160.00", exactly that text is what the service receives.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://wservicios/", Order:=2)>  _
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public totalCFDI As String
        
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://wservicios/", Order:=3)>  _
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public uuid As String
        
        ''' <summary>
        ''' selloCFDI is likewise sent as the caller's text, unchanged.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://wservicios/", Order:=4)>  _
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public selloCFDI As String
        
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://wservicios/", Order:=5)>  _
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public accesos As accesos
        
        Public Sub New()
            MyBase.New
        End Sub
        
        ''' <summary>
        ''' Parameters follow the same sequence as the Order values, so argument position maps
        ''' directly onto element position: rfcEmisor goes out first and accesos sixth.
        ''' </summary>
        Public Sub New(ByVal rfcEmisor As String, ByVal rfcReceptor As String, ByVal totalCFDI As String, ByVal uuid As String, ByVal selloCFDI As String, ByVal accesos As accesos)
            MyBase.New
            Me.rfcEmisor = rfcEmisor
            Me.rfcReceptor = rfcReceptor
            Me.totalCFDI = totalCFDI
            Me.uuid = uuid
            Me.selloCFDI = selloCFDI
            Me.accesos = accesos
        End Sub
    End Class
    
    ''' <summary>
    ''' Reply for the second status query. It uses the same result type as
    ''' ConsultarEstatusCFDI_1Response, so both query forms can be handled by the same code.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")>  _
    <System.Diagnostics.DebuggerStepThroughAttribute()>  _
    <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
    <System.ServiceModel.MessageContractAttribute(WrapperName:="ConsultarEstatusCFDI_2Response", WrapperNamespace:="http://wservicios/", IsWrapped:=true)>  _
    Public Class ConsultarEstatusCFDI_2Response
        
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://wservicios/", Order:=0)>  _
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public [return] As wsConsultarEstatusCFDIResponse
        
        Public Sub New()
            MyBase.New
        End Sub
        
        Public Sub New(ByVal [return] As wsConsultarEstatusCFDIResponse)
            MyBase.New
            Me.[return] = [return]
        End Sub
    End Class
    
    ''' <summary>
    ''' Related-invoice query that carries key material inside the message itself. After the three
    ''' identifiers come publicKey, privateKey and password, then accesos last at Order 6.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")>  _
    <System.Diagnostics.DebuggerStepThroughAttribute()>  _
    <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
    <System.ServiceModel.MessageContractAttribute(WrapperName:="ConsultarCFDIRelacionado_1", WrapperNamespace:="http://wservicios/", IsWrapped:=true)>  _
    Public Class ConsultarCFDIRelacionado_1Request
        
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://wservicios/", Order:=0)>  _
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public rfcEmisor As String
        
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://wservicios/", Order:=1)>  _
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public rfcReceptor As String
        
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://wservicios/", Order:=2)>  _
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public uuid As String
        
        ''' <summary>
        ''' DataType base64Binary writes the byte array as base64 text; for example, three bytes
        ''' become four characters. Because IsNullable is true, a Nothing array is sent as an
        ''' element marked xsi:nil instead of being dropped, so this element is always present.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://wservicios/", Order:=3)>  _
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, DataType:="base64Binary", IsNullable:=true)>  _
        Public publicKey() As Byte
        
        ''' <summary>
        ''' Encoded and nil-marked the same way as publicKey, and placed immediately after it at
        ''' Order 4.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://wservicios/", Order:=4)>  _
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, DataType:="base64Binary", IsNullable:=true)>  _
        Public privateKey() As Byte
        
        ''' <summary>
        ''' password is a plain String element without nil marking, so a Nothing value leaves the
        ''' element out entirely.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://wservicios/", Order:=5)>  _
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public password As String
        
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://wservicios/", Order:=6)>  _
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public accesos As accesos
        
        Public Sub New()
            MyBase.New
        End Sub
        
        ''' <summary>
        ''' Both byte arrays are stored as the caller's references, not copies, so changing them
        ''' before the call is sent changes what is serialized. A zero-length array serializes as an
        ''' empty element, unlike Nothing, which becomes a nil element.
        ''' </summary>
        Public Sub New(ByVal rfcEmisor As String, ByVal rfcReceptor As String, ByVal uuid As String, ByVal publicKey() As Byte, ByVal privateKey() As Byte, ByVal password As String, ByVal accesos As accesos)
            MyBase.New
            Me.rfcEmisor = rfcEmisor
            Me.rfcReceptor = rfcReceptor
            Me.uuid = uuid
            Me.publicKey = publicKey
            Me.privateKey = privateKey
            Me.password = password
            Me.accesos = accesos
        End Sub
    End Class
    
    ''' <summary>
    ''' Reply for the key-based related-invoice query, holding a single return element.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")>  _
    <System.Diagnostics.DebuggerStepThroughAttribute()>  _
    <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
    <System.ServiceModel.MessageContractAttribute(WrapperName:="ConsultarCFDIRelacionado_1Response", WrapperNamespace:="http://wservicios/", IsWrapped:=true)>  _
    Public Class ConsultarCFDIRelacionado_1Response
        
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://wservicios/", Order:=0)>  _
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public [return] As wsConsultarCFDIRelacionadoResponse
        
        Public Sub New()
            MyBase.New
        End Sub
        
        Public Sub New(ByVal [return] As wsConsultarCFDIRelacionadoResponse)
            MyBase.New
            Me.[return] = [return]
        End Sub
    End Class
    
    ''' <summary>
    ''' Alternative related-invoice query that replaces the three key fields with a single
    ''' signatureType value, leaving five body elements.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")>  _
    <System.Diagnostics.DebuggerStepThroughAttribute()>  _
    <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
    <System.ServiceModel.MessageContractAttribute(WrapperName:="ConsultarCFDIRelacionado_2", WrapperNamespace:="http://wservicios/", IsWrapped:=true)>  _
    Public Class ConsultarCFDIRelacionado_2Request
        
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://wservicios/", Order:=0)>  _
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public rfcEmisor As String
        
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://wservicios/", Order:=1)>  _
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public rfcReceptor As String
        
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://wservicios/", Order:=2)>  _
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public uuid As String
        
        ''' <summary>
        ''' Sits at Order 3, the place publicKey holds in the _1 request. The two request forms
        ''' share their first three elements and differ only after them.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://wservicios/", Order:=3)>  _
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public signatureType As SignatureType
        
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://wservicios/", Order:=4)>  _
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public accesos As accesos
        
        Public Sub New()
            MyBase.New
        End Sub
        
        ''' <summary>
        ''' Arguments are assigned in the same sequence as their Order values.
        ''' </summary>
        Public Sub New(ByVal rfcEmisor As String, ByVal rfcReceptor As String, ByVal uuid As String, ByVal signatureType As SignatureType, ByVal accesos As accesos)
            MyBase.New
            Me.rfcEmisor = rfcEmisor
            Me.rfcReceptor = rfcReceptor
            Me.uuid = uuid
            Me.signatureType = signatureType
            Me.accesos = accesos
        End Sub
    End Class
    
    ''' <summary>
    ''' Its reply type matches ConsultarCFDIRelacionado_1Response, so both related-invoice query
    ''' forms return the same wsConsultarCFDIRelacionadoResponse.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")>  _
    <System.Diagnostics.DebuggerStepThroughAttribute()>  _
    <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
    <System.ServiceModel.MessageContractAttribute(WrapperName:="ConsultarCFDIRelacionado_2Response", WrapperNamespace:="http://wservicios/", IsWrapped:=true)>  _
    Public Class ConsultarCFDIRelacionado_2Response
        
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://wservicios/", Order:=0)>  _
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public [return] As wsConsultarCFDIRelacionadoResponse
        
        Public Sub New()
            MyBase.New
        End Sub
        
        Public Sub New(ByVal [return] As wsConsultarCFDIRelacionadoResponse)
            MyBase.New
            Me.[return] = [return]
        End Sub
    End Class
    
    ''' <summary>
    ''' Inbox request that sends only rfcReceptor and accesos; unlike the accept-or-reject message,
    ''' it carries no key pair or password.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")>  _
    <System.Diagnostics.DebuggerStepThroughAttribute()>  _
    <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
    <System.ServiceModel.MessageContractAttribute(WrapperName:="BuzonPeticionesCancelacion", WrapperNamespace:="http://wservicios/", IsWrapped:=true)>  _
    Public Class BuzonPeticionesCancelacionRequest
        
        ''' <summary>
        ''' rfcReceptor is the first and only identifying element, at Order 0.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://wservicios/", Order:=0)>  _
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public rfcReceptor As String
        
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://wservicios/", Order:=1)>  _
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public accesos As accesos
        
        Public Sub New()
            MyBase.New
        End Sub
        
        Public Sub New(ByVal rfcReceptor As String, ByVal accesos As accesos)
            MyBase.New
            Me.rfcReceptor = rfcReceptor
            Me.accesos = accesos
        End Sub
    End Class
    
    ''' <summary>
    ''' Reply for the inbox read, carrying whatever the service returns inside one return element.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")>  _
    <System.Diagnostics.DebuggerStepThroughAttribute()>  _
    <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
    <System.ServiceModel.MessageContractAttribute(WrapperName:="BuzonPeticionesCancelacionResponse", WrapperNamespace:="http://wservicios/", IsWrapped:=true)>  _
    Public Class BuzonPeticionesCancelacionResponse
        
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://wservicios/", Order:=0)>  _
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public [return] As wsBuzonPeticionesCancelacionResponse
        
        Public Sub New()
            MyBase.New
        End Sub
        
        Public Sub New(ByVal [return] As wsBuzonPeticionesCancelacionResponse)
            MyBase.New
            Me.[return] = [return]
        End Sub
    End Class
    
    ''' <summary>
    ''' Accept-or-reject request, the only message here with a repeated element. folios comes first,
    ''' followed by fecha, rfcReceptor, the key pair, password and accesos at Orders 1 through 6.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")>  _
    <System.Diagnostics.DebuggerStepThroughAttribute()>  _
    <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
    <System.ServiceModel.MessageContractAttribute(WrapperName:="AceptarRechazarSolicitudCancelacion_1", WrapperNamespace:="http://wservicios/", IsWrapped:=true)>  _
    Public Class AceptarRechazarSolicitudCancelacion_1Request
        
        ''' <summary>
        ''' The array gets an XmlElement attribute rather than an XmlArray attribute, so each item
        ''' is written as its own folios element with no enclosing list element. Two entries produce
        ''' two sibling folios elements; a Nothing or empty array produces none.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://wservicios/", Order:=0)>  _
        <System.Xml.Serialization.XmlElementAttribute("folios", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public folios() As wsFolioSolicitud
        
        ''' <summary>
        ''' fecha is a plain String, so this class does no date formatting; the text must already be
        ''' in whatever form the service parses.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://wservicios/", Order:=1)>  _
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public fecha As String
        
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://wservicios/", Order:=2)>  _
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public rfcReceptor As String
        
        ''' <summary>
        ''' Encoded as base64 and nil-marked the same way as in ConsultarCFDIRelacionado_1Request.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://wservicios/", Order:=3)>  _
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, DataType:="base64Binary", IsNullable:=true)>  _
        Public publicKey() As Byte
        
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://wservicios/", Order:=4)>  _
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, DataType:="base64Binary", IsNullable:=true)>  _
        Public privateKey() As Byte
        
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://wservicios/", Order:=5)>  _
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public password As String
        
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://wservicios/", Order:=6)>  _
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public accesos As accesos
        
        ''' <summary>
        ''' Kept for the serializer, which needs to create the instance without arguments.
        ''' </summary>
        Public Sub New()
            MyBase.New
        End Sub
        
        ''' <summary>
        ''' Parameter order mirrors the element Order values. folios, publicKey and privateKey are
        ''' stored as the caller's array references, so edits to those arrays before the call is
        ''' sent change the outgoing message.
        ''' </summary>
        Public Sub New(ByVal folios() As wsFolioSolicitud, ByVal fecha As String, ByVal rfcReceptor As String, ByVal publicKey() As Byte, ByVal privateKey() As Byte, ByVal password As String, ByVal accesos As accesos)
            MyBase.New
            Me.folios = folios
            Me.fecha = fecha
            Me.rfcReceptor = rfcReceptor
            Me.publicKey = publicKey
            Me.privateKey = privateKey
            Me.password = password
            Me.accesos = accesos
        End Sub
    End Class
End Namespace

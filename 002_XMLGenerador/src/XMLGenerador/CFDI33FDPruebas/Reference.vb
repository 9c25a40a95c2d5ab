Imports System
Imports System.ComponentModel
Imports System.Diagnostics
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace XMLGenerador.CFDI33FDPruebas

    ''' <summary>
    ''' XML Signature element in the W3C xmldsig namespace. XmlSerializer maps each property to a
    ''' child element of the same name unless an attribute renames it, and it writes nothing for a
    ''' property left as Nothing.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.7.2612.0"), _
     System.SerializableAttribute(), _
     System.ComponentModel.DesignerCategoryAttribute("code"), _
     System.Diagnostics.DebuggerStepThroughAttribute(), _
     System.Xml.Serialization.XmlTypeAttribute(Namespace:="http://www.w3.org/2000/09/xmldsig#")> _
    Public Class SignatureType

        ''' <summary>
        ''' Under the XML Signature standard, SignatureValue is computed over the canonicalized form
        ''' of this SignedInfo block.
        ''' </summary>
        Private signedInfoField As SignedInfoType

        Private signatureValueField() As Byte

        Private keyInfoField As Produccion.KeyInfoType

        Private objectField() As Produccion.ObjectType

        Private idField As String

        Public Property SignedInfo() As SignedInfoType
            Get
                Return Me.signedInfoField
            End Get
            Set
                Me.signedInfoField = value
            End Set
        End Property

        ''' <summary>
        ''' The base64Binary data type makes the serializer write these bytes as base64 text and
        ''' decode them back on read.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> _
        Public Property SignatureValue() As Byte()
            Get
                Return Me.signatureValueField
            End Get
            Set
                Me.signatureValueField = value
            End Set
        End Property

        Public Property KeyInfo() As Produccion.KeyInfoType
            Get
                Return Me.keyInfoField
            End Get
            Set
                Me.keyInfoField = value
            End Set
        End Property

        ''' <summary>
        ''' Each array item is written as a sibling Object element directly inside Signature, with
        ''' no wrapping container element. The brackets are needed because Object is a Visual Basic
        ''' keyword.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute("Object")> _
        Public Property [Object]() As Produccion.ObjectType()
            Get
                Return Me.objectField
            End Get
            Set
                Me.objectField = value
            End Set
        End Property

        ''' <summary>
        ''' Written as an XML attribute of the element rather than as a child element.
        ''' </summary>
        <System.Xml.Serialization.XmlAttributeAttribute(DataType:="ID")> _
        Public Property Id() As String
            Get
                Return Me.idField
            End Get
            Set
                Me.idField = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Holds the canonicalization method, the signature method and a single Reference. Because
    ''' Reference is typed as one ReferenceType rather than an array, this class carries at most one
    ''' reference element.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.7.2612.0"), _
     System.SerializableAttribute(), _
     System.ComponentModel.DesignerCategoryAttribute("code"), _
     System.Diagnostics.DebuggerStepThroughAttribute(), _
     System.Xml.Serialization.XmlTypeAttribute(Namespace:="http://www.w3.org/2000/09/xmldsig#")> _
    Public Class SignedInfoType

        Private canonicalizationMethodField As CFDI33FD.CanonicalizationMethodType

        Private signatureMethodField As CFDI33FD.SignatureMethodType

        Private referenceField As CFDI33FD.ReferenceType

        Private idField As String

        Public Property CanonicalizationMethod() As CFDI33FD.CanonicalizationMethodType
            Get
                Return Me.canonicalizationMethodField
            End Get
            Set
                Me.canonicalizationMethodField = value
            End Set
        End Property

        Public Property SignatureMethod() As CFDI33FD.SignatureMethodType
            Get
                Return Me.signatureMethodField
            End Get
            Set
                Me.signatureMethodField = value
            End Set
        End Property

        Public Property Reference() As CFDI33FD.ReferenceType
            Get
                Return Me.referenceField
            End Get
            Set
                Me.referenceField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlAttributeAttribute(DataType:="ID")> _
        Public Property Id() As String
            Get
                Return Me.idField
            End Get
            Set
                Me.idField = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Typed result of an asynchronous stamping call. The results array comes from the SOAP invoke,
    ''' and its first element holds the response.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.7.2556.0"), _
     System.ComponentModel.DesignerCategoryAttribute("code"), _
     System.Diagnostics.DebuggerStepThroughAttribute()> _
    Public Class TimbrarCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs

        Private results() As Object

        ''' <summary>
        ''' Friend, so only code in this assembly builds these arguments. The error, cancelled flag
        ''' and caller state go to the base class, which exposes them as Error, Cancelled and
        ''' UserState.
        ''' </summary>
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub

        Public ReadOnly Property Result() As CFDI33FD.wsTimbradoResponse
            Get
                ' This throws a TargetInvocationException wrapping Error if the call failed, or an
                ' InvalidOperationException if it was cancelled. Handlers should check Error and
                ' Cancelled before reading Result.
                Me.RaiseExceptionIfNecessary
                ' The cast fails with InvalidCastException if the first result is not a
                ' wsTimbradoResponse.
                Return CType(Me.results(0), CFDI33FD.wsTimbradoResponse)
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Same shape as the stamping arguments, but for the first cancellation operation. Result is
    ''' cast to wsCancelacionResponse.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.7.2556.0"), _
     System.ComponentModel.DesignerCategoryAttribute("code"), _
     System.Diagnostics.DebuggerStepThroughAttribute()> _
    Public Class Cancelacion_1CompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs

        Private results() As Object

        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub

        Public ReadOnly Property Result() As Produccion.wsCancelacionResponse
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0), Produccion.wsCancelacionResponse)
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Identical to Cancelacion_1CompletedEventArgs, for the second cancellation operation.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.7.2556.0"), _
     System.ComponentModel.DesignerCategoryAttribute("code"), _
     System.Diagnostics.DebuggerStepThroughAttribute()> _
    Public Class Cancelacion_2CompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs

        Private results() As Object

        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub

        Public ReadOnly Property Result() As Produccion.wsCancelacionResponse
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0), Produccion.wsCancelacionResponse)
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Same pattern for the authentication call. Result is cast to wsAutenticarResponse.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.7.2556.0"), _
     System.ComponentModel.DesignerCategoryAttribute("code"), _
     System.Diagnostics.DebuggerStepThroughAttribute()> _
    Public Class AutenticarCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs

        Private results() As Object

        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub

        Public ReadOnly Property Result() As Produccion.wsAutenticarResponse
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0), Produccion.wsAutenticarResponse)
            End Get
        End Property
    End Class
End Namespace

Namespace XMLGenerador.koneshCancelar

    ''' <summary>
    ''' SOAP client for the cancellation service. The constructor takes its endpoint from
    ''' application settings. cancelar posts the request and waits for the reply. cancelarAsync
    ''' posts it in the background and later raises cancelarCompleted with the reply or the error.
    ''' Url and UseDefaultCredentials are shadowed so that default Windows credentials turned on for
    ''' a localhost endpoint are turned off again when the endpoint moves elsewhere.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.7.2556.0"), _
     System.Diagnostics.DebuggerStepThroughAttribute(), _
     System.ComponentModel.DesignerCategoryAttribute("code"), _
     System.Web.Services.WebServiceBindingAttribute(Name:="CancelaComprobanteSoap11Binding", [Namespace]:="http://cancelacion.cfdi.mx.konesh.com")> _
    Public Class CancelaComprobante
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol

        ''' <summary>
        ''' Created on the first asynchronous call and then reused by every later one.
        ''' </summary>
        Private cancelarOperationCompleted As System.Threading.SendOrPostCallback

        ''' <summary>
        ''' Records whether UseDefaultCredentials was chosen by the caller (True) or switched on by
        ''' the constructor for a localhost endpoint (False). Only in the second case may a Url
        ''' change switch it off again.
        ''' </summary>
        Private useDefaultCredentialsSetExplicitly As Boolean

        Public Sub New()
            MyBase.New
            Me.Url = My.MySettings.Default.XMLGen_koneshCancelar_CancelaComprobante
            ' The property assignment above goes through this class's shadowing
            ' UseDefaultCredentials setter, which marks the choice as explicit; this line must
            ' come after it to mark the choice as the constructor's own, so a later Url change can
            ' still undo it.
            If (Me.IsLocalFileSystemWebService(Me.Url) = True) Then
                Me.UseDefaultCredentials = True
                Me.useDefaultCredentialsSetExplicitly = False
            Else
                ' For a non-local endpoint the credentials setting is left as it is and marked
                ' explicit, so the Url setter never changes it.
                Me.useDefaultCredentialsSetExplicitly = True
            End If
        End Sub

        Public Shadows Property Url() As String
            Get
                Return MyBase.Url
            End Get
            Set
                ' MyBase.Url is read before it is overwritten below, so this compares the old
                ' endpoint with the new one. For example, moving from localhost on port 8080 to a
                ' remote host, with the flag still False, turns default credentials off.
                If (((Me.IsLocalFileSystemWebService(MyBase.Url) = True) _
                            AndAlso (Me.useDefaultCredentialsSetExplicitly = False)) _
                            AndAlso (Me.IsLocalFileSystemWebService(value) = False)) Then
                    ' Assigns through MyBase so the flag stays False rather than becoming
                    ' explicit.
                    MyBase.UseDefaultCredentials = False
                End If
                MyBase.Url = value
            End Set
        End Property

        ''' <summary>
        ''' Assigning through this class marks the choice as the caller's. Because the property is
        ''' shadowed rather than overridden, an assignment made through a base-typed reference does
        ''' not set the flag.
        ''' </summary>
        Public Shadows Property UseDefaultCredentials() As Boolean
            Get
                Return MyBase.UseDefaultCredentials
            End Get
            Set
                MyBase.UseDefaultCredentials = value
                Me.useDefaultCredentialsSetExplicitly = True
            End Set
        End Property

        Public Event cancelarCompleted As cancelarCompletedEventHandler

        ''' <summary>
        ''' A document/literal wrapped SOAP operation. IsNullable on each parameter sends a Nothing
        ''' argument as an xsi:nil element instead of leaving it out.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("urn:cancelar", RequestNamespace:="http://cancelacion.cfdi.mx.konesh.com", ResponseNamespace:="http://cancelacion.cfdi.mx.konesh.com", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)> _
        Public Function cancelar(<System.Xml.Serialization.XmlElementAttribute(IsNullable:=True)> ByVal usr As String, <System.Xml.Serialization.XmlElementAttribute(IsNullable:=True)> ByVal psw As String, <System.Xml.Serialization.XmlElementAttribute(IsNullable:=True)> ByVal tkn As String, <System.Xml.Serialization.XmlElementAttribute(IsNullable:=True)> ByVal cta As String, <System.Xml.Serialization.XmlElementAttribute(IsNullable:=True)> ByVal xmldsig As String) As <System.Xml.Serialization.XmlElementAttribute("return", IsNullable:=True)> String
            ' Invoke serializes the five arguments in this order into the request, blocks until
            ' the reply arrives, and returns the deserialized return element. SOAP faults surface
            ' as exceptions.
            Dim results() As Object = Me.Invoke("cancelar", New Object() {usr, psw, tkn, cta, xmldsig})
            Return CType(results(0), String)
        End Function

        ''' <summary>
        ''' Passes Nothing as userState, so the completion event cannot tell these calls apart.
        ''' </summary>
        Public Overloads Sub cancelarAsync(ByVal usr As String, ByVal psw As String, ByVal tkn As String, ByVal cta As String, ByVal xmldsig As String)
            Me.cancelarAsync(usr, psw, tkn, cta, xmldsig, Nothing)
        End Sub

        Public Overloads Sub cancelarAsync(ByVal usr As String, ByVal psw As String, ByVal tkn As String, ByVal cta As String, ByVal xmldsig As String, ByVal userState As Object)
            If (Me.cancelarOperationCompleted Is Nothing) Then
                Me.cancelarOperationCompleted = AddressOf Me.OncancelarOperationCompleted
            End If
            ' Returns at once. The reply, error or cancellation arrives later through
            ' OncancelarOperationCompleted.
            Me.InvokeAsync("cancelar", New Object() {usr, psw, tkn, cta, xmldsig}, Me.cancelarOperationCompleted, userState)
        End Sub

        ''' <summary>
        ''' Converts the untyped completion data into cancelarCompletedEventArgs and raises the
        ''' event. If no handler is attached, RaiseEvent does nothing.
        ''' </summary>
        Private Sub OncancelarOperationCompleted(ByVal arg As Object)
            Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg, System.Web.Services.Protocols.InvokeCompletedEventArgs)
            RaiseEvent cancelarCompleted(Me, New cancelarCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
        End Sub

        ''' <summary>
        ''' Cancels the pending call started with this userState. Its completion then reports
        ''' Cancelled, and reading Result throws.
        ''' </summary>
        Public Shadows Sub CancelAsync(ByVal userState As Object)
            MyBase.CancelAsync(userState)
        End Sub

        ''' <summary>
        ''' Nothing or an empty string gives False. Any other value must be an absolute URI, or the
        ''' Uri constructor throws UriFormatException.
        ''' </summary>
        Private Function IsLocalFileSystemWebService(ByVal url As String) As Boolean
            If ((url Is Nothing) _
                        OrElse (url Is String.Empty)) Then
                Return False
            End If
            Dim wsUri As System.Uri = New System.Uri(url)
            If ((wsUri.Port >= 1024) _
                        AndAlso (String.Compare("localHost", wsUri.Host, System.StringComparison.OrdinalIgnoreCase) = 0)) Then
                Return True
            End If
            Return False
        End Function
    End Class

    Public Delegate Sub cancelarCompletedEventHandler(ByVal sender As Object, ByVal e As cancelarCompletedEventArgs)

    ''' <summary>
    ''' Typed result of the asynchronous cancelar call. Its Result is the string from the reply's
    ''' return element.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.7.2556.0"), _
     System.Diagnostics.DebuggerStepThroughAttribute(), _
     System.ComponentModel.DesignerCategoryAttribute("code")> _
    Public Class cancelarCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs

        Private results() As Object

        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub

        Public ReadOnly Property Result() As String
            Get
                ' Throws if the call failed or was cancelled, so it should be read only after
                ' checking Error and Cancelled.
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0), String)
            End Get
        End Property
    End Class
End Namespace

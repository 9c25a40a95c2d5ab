' Client-side proxy for a remote SOAP service, with message-contract wrappers that carry one body
' object each. ServicioPRIRETROClient offers each operation in two forms. The convenience form
' builds a request wrapper, fills its Body and calls through the IServicioPRIRETRO interface so
' that the channel-backed member handles the call. It then returns the single result field from
' the response Body. The wrappers are unwrapped contracts (IsWrapped:=False), so the Body member
' becomes the SOAP body element itself, under the name given in MessageBodyMember. ClientBase
' creates and owns the channel, and the constructors only choose how the endpoint is resolved.
Namespace XMLGenerador.PRIRETROService

    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Public Class ValidaUsuarioResponse

        ''' <summary>
        ''' With the contract unwrapped, the element's name must equal ValidaUsuarioResponse in the
        ''' service's namespace. Otherwise Body stays Nothing after the reply is read.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="ValidaUsuarioResponse", [Namespace]:="http://tempuri.org/", Order:=0)>  _
        Public Body As XMLGenerador.PRIRETROService.ValidaUsuarioResponseBody

        ''' <summary>
        ''' The deserializer uses this constructor and assigns Body afterwards. A caller that uses
        ''' it directly must set Body before sending.
        ''' </summary>
        Public Sub New()
            MyBase.New
        End Sub

        Public Sub New(ByVal Body As XMLGenerador.PRIRETROService.ValidaUsuarioResponseBody)
            MyBase.New
            Me.Body = Body
        End Sub
    End Class

    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://tempuri.org/")>  _
    Public Class ValidaUsuarioResponseBody

        ''' <summary>
        ''' When the reply has no such element, the Boolean keeps its default of False. A missing
        ''' result then looks the same as a negative one.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(Order:=0)>  _
        Public ValidaUsuarioResult As Boolean

        Public Sub New()
            MyBase.New
        End Sub

        Public Sub New(ByVal ValidaUsuarioResult As Boolean)
            MyBase.New
            Me.ValidaUsuarioResult = ValidaUsuarioResult
        End Sub
    End Class

    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Public Class GetPublicIPRequest

        ''' <summary>
        ''' The element is named after the operation, GetPublicIP, rather than after the wrapper
        ''' class. The body element is sent even though the operation takes no arguments.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetPublicIP", [Namespace]:="http://tempuri.org/", Order:=0)>  _
        Public Body As XMLGenerador.PRIRETROService.GetPublicIPRequestBody

        Public Sub New()
            MyBase.New
        End Sub

        Public Sub New(ByVal Body As XMLGenerador.PRIRETROService.GetPublicIPRequestBody)
            MyBase.New
            Me.Body = Body
        End Sub
    End Class

    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://tempuri.org/")>  _
    Public Class GetDataUsingDataContractRequestBody

        ''' <summary>
        ''' EmitDefaultValue:=False leaves out the composite element entirely when it is Nothing,
        ''' instead of writing a nil element.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=0)>  _
        Public composite As XMLGenerador.PRIRETROService.CompositeType

        Public Sub New()
            MyBase.New
        End Sub

        Public Sub New(ByVal composite As XMLGenerador.PRIRETROService.CompositeType)
            MyBase.New
            Me.composite = composite
        End Sub
    End Class

    ''' <summary>
    ''' The base class opens the channel lazily and holds it for the client's lifetime. Callers
    ''' should Close the client when done, or Abort it after a communication fault.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")>  _
    Public Class ServicioPRIRETROClient
        Inherits System.ServiceModel.ClientBase(Of XMLGenerador.PRIRETROService.IServicioPRIRETRO)
        Implements XMLGenerador.PRIRETROService.IServicioPRIRETRO

        ''' <summary>
        ''' Resolves the endpoint from configuration for this contract. ClientBase throws if that
        ''' resolution is ambiguous or finds nothing.
        ''' </summary>
        Public Sub New()
            MyBase.New
        End Sub

        Public Sub New(ByVal endpointConfigurationName As String)
            MyBase.New(endpointConfigurationName)
        End Sub

        ''' <summary>
        ''' remoteAddress replaces the configured address while keeping the binding and behaviours
        ''' from the named configuration entry.
        ''' </summary>
        Public Sub New(ByVal endpointConfigurationName As String, ByVal remoteAddress As String)
            MyBase.New(endpointConfigurationName, remoteAddress)
        End Sub

        Public Sub New(ByVal endpointConfigurationName As String, ByVal remoteAddress As System.ServiceModel.EndpointAddress)
            MyBase.New(endpointConfigurationName, remoteAddress)
        End Sub

        ''' <summary>
        ''' Needs no configuration file, because the caller supplies both the binding and the
        ''' address.
        ''' </summary>
        Public Sub New(ByVal binding As System.ServiceModel.Channels.Binding, ByVal remoteAddress As System.ServiceModel.EndpointAddress)
            MyBase.New(binding, remoteAddress)
        End Sub

        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function GetIP(ByVal request As XMLGenerador.PRIRETROService.GetIPRequest) As XMLGenerador.PRIRETROService.GetIPResponse Implements XMLGenerador.PRIRETROService.IServicioPRIRETRO.GetIP
            ' Passes the request unchanged to the channel. Any fault or timeout surfaces here as
            ' an exception.
            Return MyBase.Channel.GetIP(request)
        End Function

        ''' <summary>
        ''' Example: GetIP("u", "p") sends a body with usuario "u" and pass "p", and returns
        ''' whatever GetIPResult holds in the reply.
        ''' </summary>
        Public Function GetIP(ByVal usuario As String, ByVal pass As String) As XMLGenerador.PRIRETROService.ArrayOfString
            Dim inValue As XMLGenerador.PRIRETROService.GetIPRequest = New XMLGenerador.PRIRETROService.GetIPRequest()
            inValue.Body = New XMLGenerador.PRIRETROService.GetIPRequestBody()
            inValue.Body.usuario = usuario
            inValue.Body.pass = pass
            ' The cast sends the call to the interface member, which is the Channel-backed
            ' overload above, not this one.
            Dim retVal As XMLGenerador.PRIRETROService.GetIPResponse = CType(Me,XMLGenerador.PRIRETROService.IServicioPRIRETRO).GetIP(inValue)
            ' retVal.Body is read without a Nothing check, so a reply whose body element didn't
            ' map to GetIPResponse throws a NullReferenceException here.
            Return retVal.Body.GetIPResult
        End Function

        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function ValidaUsuario(ByVal request As XMLGenerador.PRIRETROService.ValidaUsuarioRequest) As XMLGenerador.PRIRETROService.ValidaUsuarioResponse Implements XMLGenerador.PRIRETROService.IServicioPRIRETRO.ValidaUsuario
            Return MyBase.Channel.ValidaUsuario(request)
        End Function

        ''' <summary>
        ''' Returns the service's Boolean as is, so the caller only sees True or False. A
        ''' communication failure raises an exception instead of returning False.
        ''' </summary>
        Public Function ValidaUsuario(ByVal usuario As String, ByVal pass As String) As Boolean
            Dim inValue As XMLGenerador.PRIRETROService.ValidaUsuarioRequest = New XMLGenerador.PRIRETROService.ValidaUsuarioRequest()
            inValue.Body = New XMLGenerador.PRIRETROService.ValidaUsuarioRequestBody()
            inValue.Body.usuario = usuario
            inValue.Body.pass = pass
            Dim retVal As XMLGenerador.PRIRETROService.ValidaUsuarioResponse = CType(Me,XMLGenerador.PRIRETROService.IServicioPRIRETRO).ValidaUsuario(inValue)
            Return retVal.Body.ValidaUsuarioResult
        End Function

        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function UpdateIP(ByVal request As XMLGenerador.PRIRETROService.UpdateIPRequest) As XMLGenerador.PRIRETROService.UpdateIPResponse Implements XMLGenerador.PRIRETROService.IServicioPRIRETRO.UpdateIP
            Return MyBase.Channel.UpdateIP(request)
        End Function

        ''' <summary>
        ''' Uses the same credential pair as GetIP and adds the IP to send.
        ''' </summary>
        Public Function UpdateIP(ByVal usuario As String, ByVal pass As String, ByVal IP As String) As XMLGenerador.PRIRETROService.ArrayOfString
            Dim inValue As XMLGenerador.PRIRETROService.UpdateIPRequest = New XMLGenerador.PRIRETROService.UpdateIPRequest()
            inValue.Body = New XMLGenerador.PRIRETROService.UpdateIPRequestBody()
            inValue.Body.usuario = usuario
            inValue.Body.pass = pass
            inValue.Body.IP = IP
            Dim retVal As XMLGenerador.PRIRETROService.UpdateIPResponse = CType(Me,XMLGenerador.PRIRETROService.IServicioPRIRETRO).UpdateIP(inValue)
            Return retVal.Body.UpdateIPResult
        End Function

        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function GetPublicIP(ByVal request As XMLGenerador.PRIRETROService.GetPublicIPRequest) As XMLGenerador.PRIRETROService.GetPublicIPResponse Implements XMLGenerador.PRIRETROService.IServicioPRIRETRO.GetPublicIP
            Return MyBase.Channel.GetPublicIP(request)
        End Function

        ''' <summary>
        ''' An empty body object is still created so the required GetPublicIP element appears in the
        ''' message.
        ''' </summary>
        Public Function GetPublicIP() As String
            Dim inValue As XMLGenerador.PRIRETROService.GetPublicIPRequest = New XMLGenerador.PRIRETROService.GetPublicIPRequest()
            inValue.Body = New XMLGenerador.PRIRETROService.GetPublicIPRequestBody()
            Dim retVal As XMLGenerador.PRIRETROService.GetPublicIPResponse = CType(Me,XMLGenerador.PRIRETROService.IServicioPRIRETRO).GetPublicIP(inValue)
            Return retVal.Body.GetPublicIPResult
        End Function

        ''' <summary>
        ''' This implements the interface method under a different name. Code can reach it only
        ''' through IServicioPRIRETRO or by this name; the public GetDataUsingDataContract below is
        ''' the convenience form.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function PRIRETROService_IServicioPRIRETRO_GetDataUsingDataContract(ByVal request As XMLGenerador.PRIRETROService.GetDataUsingDataContractRequest) As XMLGenerador.PRIRETROService.GetDataUsingDataContractResponse Implements XMLGenerador.PRIRETROService.IServicioPRIRETRO.GetDataUsingDataContract
            Return MyBase.Channel.GetDataUsingDataContract(request)
        End Function

        ''' <summary>
        ''' If composite is Nothing, the request carries no composite element because of
        ''' EmitDefaultValue on the body class.
        ''' </summary>
        Public Function GetDataUsingDataContract(ByVal composite As XMLGenerador.PRIRETROService.CompositeType) As XMLGenerador.PRIRETROService.CompositeType
            Dim inValue As XMLGenerador.PRIRETROService.GetDataUsingDataContractRequest = New XMLGenerador.PRIRETROService.GetDataUsingDataContractRequest()
            inValue.Body = New XMLGenerador.PRIRETROService.GetDataUsingDataContractRequestBody()
            inValue.Body.composite = composite
            ' The cast is required here. The class's own member named GetDataUsingDataContract
            ' takes a CompositeType, so passing the request object to it would not compile.
            Dim retVal As XMLGenerador.PRIRETROService.GetDataUsingDataContractResponse = CType(Me,XMLGenerador.PRIRETROService.IServicioPRIRETRO).GetDataUsingDataContract(inValue)
            Return retVal.Body.GetDataUsingDataContractResult
        End Function
    End Class
End Namespace

Option Strict On
Option Explicit On

Imports System
Imports System.Diagnostics
Imports System.Runtime.Serialization
Imports System.ServiceModel


Namespace XMLGenerador.PRIRETROService
    
    ''' <summary>
    ''' Body of the GetDataUsingDataContract reply, read by DataContractSerializer from the
    ''' tempuri.org namespace; the GetDataUsingDataContract overload in the client below returns its
    ''' single member to callers.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://tempuri.org/"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
    Public Class GetDataUsingDataContractResponseBody
        
        ''' <summary>
        ''' EmitDefaultValue False means a Nothing result is left out of the message instead of
        ''' being written as a nil element, and Order 0 makes it the first member of the body.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=0)>  _
        Public GetDataUsingDataContractResult As XMLGenerador.PRIRETROService.CompositeType
        
        ''' <summary>
        ''' Empty body; the result field stays Nothing until the serializer or a caller sets it.
        ''' </summary>
        Public Sub New()
            MyBase.New
        End Sub
        
        ''' <summary>
        ''' Builds a body that already holds the given result; only the reference to the
        ''' CompositeType object is stored.
        ''' </summary>
        Public Sub New(ByVal GetDataUsingDataContractResult As XMLGenerador.PRIRETROService.CompositeType)
            MyBase.New
            Me.GetDataUsingDataContractResult = GetDataUsingDataContractResult
        End Sub
    End Class
    
    '''<remarks/>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")>  _
    Public Class ServicioPRIRETROClient
        Inherits System.ServiceModel.ClientBase(Of XMLGenerador.PRIRETROService.IServicioPRIRETRO)
        Implements XMLGenerador.PRIRETROService.IServicioPRIRETRO
        
        ''' <summary>
        ''' Every constructor hands its arguments unchanged to ClientBase; this one takes binding
        ''' and address from the one client endpoint configured in the application config for
        ''' IServicioPRIRETRO.
        ''' </summary>
        Public Sub New()
            MyBase.New
        End Sub
        
        ''' <summary>
        ''' Chooses a named endpoint from the configuration file, keeping both its binding and its
        ''' address.
        ''' </summary>
        Public Sub New(ByVal endpointConfigurationName As String)
            MyBase.New(endpointConfigurationName)
        End Sub
        
        ''' <summary>
        ''' Takes the binding of the named endpoint but sends to the given address string instead,
        ''' for example a test server URL.
        ''' </summary>
        Public Sub New(ByVal endpointConfigurationName As String, ByVal remoteAddress As String)
            MyBase.New(endpointConfigurationName, remoteAddress)
        End Sub
        
        Public Sub New(ByVal endpointConfigurationName As String, ByVal remoteAddress As System.ServiceModel.EndpointAddress)
            MyBase.New(endpointConfigurationName, remoteAddress)
        End Sub
        
        ''' <summary>
        ''' Builds the client entirely in code, so no configuration section is read.
        ''' </summary>
        Public Sub New(ByVal binding As System.ServiceModel.Channels.Binding, ByVal remoteAddress As System.ServiceModel.EndpointAddress)
            MyBase.New(binding, remoteAddress)
        End Sub
        
        ''' <summary>
        ''' Message-level form of the call: the wrapped request goes straight to the channel that
        ''' ClientBase creates for this client, and the wrapped reply comes back unchanged.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Function GetIP(ByVal request As XMLGenerador.PRIRETROService.GetIPRequest) As XMLGenerador.PRIRETROService.GetIPResponse Implements XMLGenerador.PRIRETROService.IServicioPRIRETRO.GetIP
            Return MyBase.Channel.GetIP(request)
        End Function
        
        ''' <summary>
        ''' Wraps usuario and pass in a GetIPRequestBody, sends it through the message-level GetIP
        ''' reached by casting Me to the interface, and unwraps GetIPResult; a reply whose Body is
        ''' Nothing ends in a NullReferenceException at the return.
        ''' </summary>
        Public Function GetIP(ByVal usuario As String, ByVal pass As String) As XMLGenerador.PRIRETROService.ArrayOfString
            Dim inValue As XMLGenerador.PRIRETROService.GetIPRequest = New XMLGenerador.PRIRETROService.GetIPRequest()
            inValue.Body = New XMLGenerador.PRIRETROService.GetIPRequestBody()
            inValue.Body.usuario = usuario
            inValue.Body.pass = pass
            Dim retVal As XMLGenerador.PRIRETROService.GetIPResponse = CType(Me,XMLGenerador.PRIRETROService.IServicioPRIRETRO).GetIP(inValue)
            Return retVal.Body.GetIPResult
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Function ValidaUsuario(ByVal request As XMLGenerador.PRIRETROService.ValidaUsuarioRequest) As XMLGenerador.PRIRETROService.ValidaUsuarioResponse Implements XMLGenerador.PRIRETROService.IServicioPRIRETRO.ValidaUsuario
            Return MyBase.Channel.ValidaUsuario(request)
        End Function
        
        ''' <summary>
        ''' Same wrapping as GetIP, but the reply is reduced to the Boolean ValidaUsuarioResult, so
        ''' the caller gets True or False and nothing else from the reply.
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
        Function UpdateIP(ByVal request As XMLGenerador.PRIRETROService.UpdateIPRequest) As XMLGenerador.PRIRETROService.UpdateIPResponse Implements XMLGenerador.PRIRETROService.IServicioPRIRETRO.UpdateIP
            Return MyBase.Channel.UpdateIP(request)
        End Function
        
        ''' <summary>
        ''' Sends usuario, pass and the IP string together in one body and returns the ArrayOfString
        ''' the service puts in UpdateIPResult; the IP value is passed on as given, with no format
        ''' check in this method.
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
        Function GetPublicIP(ByVal request As XMLGenerador.PRIRETROService.GetPublicIPRequest) As XMLGenerador.PRIRETROService.GetPublicIPResponse Implements XMLGenerador.PRIRETROService.IServicioPRIRETRO.GetPublicIP
            Return MyBase.Channel.GetPublicIP(request)
        End Function
        
        ''' <summary>
        ''' Takes no arguments but still sets an empty GetPublicIPRequestBody, so the request has a
        ''' Body object like the other calls; the result is the plain string in GetPublicIPResult.
        ''' </summary>
        Public Function GetPublicIP() As String
            Dim inValue As XMLGenerador.PRIRETROService.GetPublicIPRequest = New XMLGenerador.PRIRETROService.GetPublicIPRequest()
            inValue.Body = New XMLGenerador.PRIRETROService.GetPublicIPRequestBody()
            Dim retVal As XMLGenerador.PRIRETROService.GetPublicIPResponse = CType(Me,XMLGenerador.PRIRETROService.IServicioPRIRETRO).GetPublicIP(inValue)
            Return retVal.Body.GetPublicIPResult
        End Function
        
        ''' <summary>
        ''' Its name differs from the interface member, so only the Implements clause ties it to
        ''' IServicioPRIRETRO.GetDataUsingDataContract; the interface cast in the overload below is
        ''' what reaches it.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function PRIRETROService_IServicioPRIRETRO_GetDataUsingDataContract(ByVal request As XMLGenerador.PRIRETROService.GetDataUsingDataContractRequest) As XMLGenerador.PRIRETROService.GetDataUsingDataContractResponse Implements XMLGenerador.PRIRETROService.IServicioPRIRETRO.GetDataUsingDataContract
            Return MyBase.Channel.GetDataUsingDataContract(request)
        End Function
        
        ''' <summary>
        ''' Sends the CompositeType as the composite member of the body and returns whatever
        ''' CompositeType the reply carries, which is Nothing when the service omits the result.
        ''' </summary>
        Public Function GetDataUsingDataContract(ByVal composite As XMLGenerador.PRIRETROService.CompositeType) As XMLGenerador.PRIRETROService.CompositeType
            Dim inValue As XMLGenerador.PRIRETROService.GetDataUsingDataContractRequest = New XMLGenerador.PRIRETROService.GetDataUsingDataContractRequest()
            inValue.Body = New XMLGenerador.PRIRETROService.GetDataUsingDataContractRequestBody()
            inValue.Body.composite = composite
            Dim retVal As XMLGenerador.PRIRETROService.GetDataUsingDataContractResponse = CType(Me,XMLGenerador.PRIRETROService.IServicioPRIRETRO).GetDataUsingDataContract(inValue)
            Return retVal.Body.GetDataUsingDataContractResult
        End Function
    End Class
End Namespace

Option Strict Off
Option Explicit On

Imports System
Imports System.ComponentModel
Imports System.Diagnostics
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization
Imports XMLGenerador

Namespace XMLGenerador.koneshTimbrar
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.7.2556.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Web.Services.WebServiceBindingAttribute(Name:="TimbradorIntegradoresSoap11Binding", [Namespace]:="http://integradores.cfdi.mx.konesh.com")>  _
    Partial Public Class TimbradorIntegradores
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
        
        ''' <summary>
        ''' Callback delegate passed to InvokeAsync for every asynchronous get; it is created on the
        ''' first getAsync call and reused by later ones, so all pending calls complete through the
        ''' same handler.
        ''' </summary>
        Private getOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' Records whether the caller chose UseDefaultCredentials; while it is false, the Url
        ''' setter may turn default credentials off again when the endpoint moves away from
        ''' localhost.
        ''' </summary>
        Private useDefaultCredentialsSetExplicitly As Boolean
        
        '''<remarks/>
        Public Sub New()
            MyBase.New
            ' Url still holds the base-class default here; when that points to localhost on port
            ' 1024 or higher, default Windows credentials are switched on automatically.
            If (Me.IsLocalFileSystemWebService(Me.Url) = true) Then
                Me.UseDefaultCredentials = true
                ' Must come after the previous assignment, because the shadowing
                ' UseDefaultCredentials setter sets this flag to true; resetting it marks the
                ' credentials as automatic rather than chosen by the caller.
                Me.useDefaultCredentialsSetExplicitly = false
            Else
                Me.useDefaultCredentialsSetExplicitly = true
            End If
        End Sub
        
        ''' <summary>
        ''' Shadows rather than overrides, so assignments made through a SoapHttpClientProtocol
        ''' reference skip this check and only store the URL.
        ''' </summary>
        Public Shadows Property Url() As String
            Get
                Return MyBase.Url
            End Get
            Set
                ' All three conditions must hold: the old URL is localhost on port 1024 or higher,
                ' credentials were set automatically, and the new URL is not such an address; for
                ' example, moving from localhost port 8080 to a remote host clears them, while
                ' moving to localhost port 9090 keeps them.
                If (((Me.IsLocalFileSystemWebService(MyBase.Url) = true)  _
                            AndAlso (Me.useDefaultCredentialsSetExplicitly = false))  _
                            AndAlso (Me.IsLocalFileSystemWebService(value) = false)) Then
                    MyBase.UseDefaultCredentials = false
                End If
                MyBase.Url = value
            End Set
        End Property
        
        ''' <summary>
        ''' Any explicit assignment, true or false, marks the choice as the caller's, after which
        ''' changing Url never alters the credentials.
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
        Public Event getCompleted As getCompletedEventHandler
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("urn:get", RequestNamespace:="http://integradores.cfdi.mx.konesh.com", ResponseNamespace:="http://integradores.cfdi.mx.konesh.com", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function [get]( _
                    <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)> ByVal cad As String,  _
                    <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)> ByVal tk As String,  _
                    <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)> ByVal user As String,  _
                    <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)> ByVal pass As String,  _
                    <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)> ByVal cuenta As String) As <System.Xml.Serialization.XmlElementAttribute("return", IsNullable:=true)> String
            ' Invoke serializes the five strings, in this order, as the wrapped child elements of
            ' the get request and blocks until the reply arrives; the single return element comes
            ' back as results(0), and a SOAP fault is thrown as an exception instead.
            Dim results() As Object = Me.Invoke("get", New Object() {cad, tk, user, pass, cuenta})
            Return CType(results(0),String)
        End Function
        
        '''<remarks/>
        Public Overloads Sub getAsync(ByVal cad As String, ByVal tk As String, ByVal user As String, ByVal pass As String, ByVal cuenta As String)
            ' Passes Nothing as userState, so only one such call can be pending at a time; the
            ' base class rejects a second call with the same state object while the first is
            ' unfinished.
            Me.getAsync(cad, tk, user, pass, cuenta, Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub getAsync(ByVal cad As String, ByVal tk As String, ByVal user As String, ByVal pass As String, ByVal cuenta As String, ByVal userState As Object)
            If (Me.getOperationCompleted Is Nothing) Then
                Me.getOperationCompleted = AddressOf Me.OngetOperationCompleted
            End If
            ' The request runs in the background; the callback is posted back to the
            ' synchronization context captured at call time, which in Windows Forms is the UI
            ' thread.
            Me.InvokeAsync("get", New Object() {cad, tk, user, pass, cuenta}, Me.getOperationCompleted, userState)
        End Sub
        
        Private Sub OngetOperationCompleted(ByVal arg As Object) 
            Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
            ' Raised for success, failure and cancellation alike, so handlers must check Error and
            ' Cancelled before reading Result.
            RaiseEvent getCompleted(Me, New getCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
        End Sub
        
        '''<remarks/>
        Public Shadows Sub CancelAsync(ByVal userState As Object)
            ' Cancels only the pending call started with this userState; its getCompleted event
            ' then reports Cancelled as True.
            MyBase.CancelAsync(userState)
        End Sub
        
        ''' <summary>
        ''' Despite its name, this returns True only for a host named localhost, in any letter case,
        ''' on port 1024 or higher; localhost on port 80 gives False, and a relative URL makes the
        ''' Uri constructor throw.
        ''' </summary>
        Private Function IsLocalFileSystemWebService(ByVal url As String) As Boolean
            If ((url Is Nothing)  _
                        OrElse (url Is String.Empty)) Then
                Return false
            End If
            Dim wsUri As System.Uri = New System.Uri(url)
            If ((wsUri.Port >= 1024)  _
                        AndAlso (String.Compare(wsUri.Host, "localHost", System.StringComparison.OrdinalIgnoreCase) = 0)) Then
                Return true
            End If
            Return false
        End Function
    End Class
    
	<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.7.2556.0"),  _
	 System.Diagnostics.DebuggerStepThroughAttribute(),  _
	 System.ComponentModel.DesignerCategoryAttribute("code")>  _
	Partial Public Class getCompletedEventArgs
		Inherits System.ComponentModel.AsyncCompletedEventArgs

		''' <summary>
		''' Raw reply values from the call; element 0 holds the returned string.
		''' </summary>
		Private results() As Object

		Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
			MyBase.New(exception, cancelled, userState)
			Me.results = results
		End Sub

		'''<remarks/>
		Public ReadOnly Property Result() As String
			Get
				' Throws if the call failed or was cancelled, wrapping the error, so the cast
				' below runs only on a successful reply.
				Me.RaiseExceptionIfNecessary
				Return CType(Me.results(0),String)
			End Get
		End Property
	End Class
	Public Delegate Sub getCompletedEventHandler(ByVal sender As Object, ByVal e As getCompletedEventArgs)
End Namespace

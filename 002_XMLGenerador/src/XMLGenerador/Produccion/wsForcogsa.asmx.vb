Option Strict Off
Option Explicit On

Imports System
Imports System.Diagnostics
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.ComponentModel
Imports System.Xml.Serialization

Namespace XMLGenerador.Produccion
	
	<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.7.2556.0"),  _
	 System.Diagnostics.DebuggerStepThroughAttribute(),  _
	 System.ComponentModel.DesignerCategoryAttribute("code"),  _
	 System.Web.Services.WebServiceBindingAttribute(Name:="WSForcogsaPortBinding", [Namespace]:="http://wservicios/")>  _
	Partial Public Class WSForcogsaService
		Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
		
		''' <summary>
		''' Lazily created callback for AutenticarAsync; it is stored so every asynchronous
		''' Autenticar call reuses one delegate instead of allocating a new one.
		''' </summary>
		Private AutenticarOperationCompleted As System.Threading.SendOrPostCallback
		
		''' <summary>
		''' Lazily created callback shared by all TimbrarAsync calls.
		''' </summary>
		Private TimbrarOperationCompleted As System.Threading.SendOrPostCallback
		
		''' <summary>
		''' Lazily created callback shared by all Cancelacion_1Async calls.
		''' </summary>
		Private Cancelacion_1OperationCompleted As System.Threading.SendOrPostCallback
		
		''' <summary>
		''' Lazily created callback shared by all Cancelacion_2Async calls.
		''' </summary>
		Private Cancelacion_2OperationCompleted As System.Threading.SendOrPostCallback
		
		''' <summary>
		''' False only when the constructor enabled default credentials for a localhost endpoint;
		''' any explicit UseDefaultCredentials assignment sets it to true and stops the Url setter
		''' from changing credentials afterwards.
		''' </summary>
		Private useDefaultCredentialsSetExplicitly As Boolean
		
		'''<remarks/>
		Public Sub New()
			MyBase.New
			' The default Url from the base class is checked once: a localhost address on port
			' 1024 or higher gets default Windows credentials without the caller asking.
			If (Me.IsLocalFileSystemWebService(Me.Url) = true) Then
				Me.UseDefaultCredentials = true
				' Needed after the line above, because the shadowing setter it calls has just set
				' this flag to true; clearing it lets a later move to a remote URL turn those
				' automatic credentials off.
				Me.useDefaultCredentialsSetExplicitly = false
			Else
				Me.useDefaultCredentialsSetExplicitly = true
			End If
		End Sub
		
		''' <summary>
		''' Because this is Shadows, the credential check below runs only when Url is set through a
		''' WSForcogsaService-typed reference.
		''' </summary>
		Public Shadows Property Url() As String
			Get
				Return MyBase.Url
			End Get
			Set
				' Credentials are cleared only when leaving a qualifying localhost address for one
				' that does not qualify and the caller never set them; for example, localhost port
				' 8080 to a remote host clears them, while a move between two localhost ports
				' above 1023 leaves them on.
				If (((Me.IsLocalFileSystemWebService(MyBase.Url) = true)  _
							AndAlso (Me.useDefaultCredentialsSetExplicitly = false))  _
							AndAlso (Me.IsLocalFileSystemWebService(value) = false)) Then
					MyBase.UseDefaultCredentials = false
				End If
				MyBase.Url = value
			End Set
		End Property
		
		''' <summary>
		''' Explicitly setting this, to either value, fixes the choice so later Url changes leave it
		''' untouched.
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
		Public Event AutenticarCompleted As AutenticarCompletedEventHandler
		
		'''<remarks/>
		Public Event TimbrarCompleted As TimbrarCompletedEventHandler
		
		'''<remarks/>
		Public Event Cancelacion_1Completed As Cancelacion_1CompletedEventHandler
		
		'''<remarks/>
		Public Event Cancelacion_2Completed As Cancelacion_2CompletedEventHandler
		
		'''<remarks/>
		<System.Web.Services.Protocols.SoapDocumentMethodAttribute("", RequestNamespace:="http://wservicios/", ResponseNamespace:="http://wservicios/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
		Public Function Autenticar(<System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> ByVal usuario As String, <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> ByVal contrasena As String) As <System.Xml.Serialization.XmlElementAttribute("return", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> wsAutenticarResponse
			' Sends usuario and contrasena as unqualified child elements of the wrapped request
			' and blocks for the reply; the return element is deserialized into
			' wsAutenticarResponse and read from results(0), while a SOAP fault is thrown instead.
			Dim results() As Object = Me.Invoke("Autenticar", New Object() {usuario, contrasena})
			Return CType(results(0),wsAutenticarResponse)
		End Function
		
		'''<remarks/>
		Public Overloads Sub AutenticarAsync(ByVal usuario As String, ByVal contrasena As String)
			' With no userState only one Autenticar call can be pending; starting another before
			' the first completes makes the base class throw.
			Me.AutenticarAsync(usuario, contrasena, Nothing)
		End Sub
		
		'''<remarks/>
		Public Overloads Sub AutenticarAsync(ByVal usuario As String, ByVal contrasena As String, ByVal userState As Object)
			' The delegate is assigned on first use and kept, so the check costs nothing on later
			' calls.
			If (Me.AutenticarOperationCompleted Is Nothing) Then
				Me.AutenticarOperationCompleted = AddressOf Me.OnAutenticarOperationCompleted
			End If
			' Returns at once; the completion callback is posted to the synchronization context
			' captured here, which in Windows Forms is the UI thread.
			Me.InvokeAsync("Autenticar", New Object() {usuario, contrasena}, Me.AutenticarOperationCompleted, userState)
		End Sub
		
		Private Sub OnAutenticarOperationCompleted(ByVal arg As Object) 
			Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
			' Raised on failure and cancellation too; reading Result on the event arguments
			' rethrows the stored error, so handlers should test Error and Cancelled first.
			RaiseEvent AutenticarCompleted(Me, New AutenticarCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
		End Sub
		
		'''<remarks/>
		<System.Web.Services.Protocols.SoapDocumentMethodAttribute("", RequestNamespace:="http://wservicios/", ResponseNamespace:="http://wservicios/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
		Public Function Timbrar(<System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> ByVal cfd As String, <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> ByVal token As String) As <System.Xml.Serialization.XmlElementAttribute("return", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> wsTimbradoResponse
			' The token is not obtained or kept by this class; the caller must supply it on every
			' Timbrar and cancellation call, and cfd is sent as a plain string element.
			Dim results() As Object = Me.Invoke("Timbrar", New Object() {cfd, token})
			Return CType(results(0),wsTimbradoResponse)
		End Function
		
		'''<remarks/>
		Public Overloads Sub TimbrarAsync(ByVal cfd As String, ByVal token As String)
			' Forwards with a Nothing userState, limiting callers to one pending Timbrar at a
			' time.
			Me.TimbrarAsync(cfd, token, Nothing)
		End Sub
		
		'''<remarks/>
		Public Overloads Sub TimbrarAsync(ByVal cfd As String, ByVal token As String, ByVal userState As Object)
			If (Me.TimbrarOperationCompleted Is Nothing) Then
				Me.TimbrarOperationCompleted = AddressOf Me.OnTimbrarOperationCompleted
			End If
			' The argument array must keep the parameter order of Timbrar, because Invoke maps the
			' values to request elements by position.
			Me.InvokeAsync("Timbrar", New Object() {cfd, token}, Me.TimbrarOperationCompleted, userState)
		End Sub
		
		Private Sub OnTimbrarOperationCompleted(ByVal arg As Object) 
			Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
			' Results(0) inside the event arguments holds the wsTimbradoResponse.
			RaiseEvent TimbrarCompleted(Me, New TimbrarCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
		End Sub
		
		'''<remarks/>
		<System.Web.Services.Protocols.SoapDocumentMethodAttribute("", RequestNamespace:="http://wservicios/", ResponseNamespace:="http://wservicios/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
		Public Function Cancelacion_1(<System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> ByVal rfcEmisor As String, <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> ByVal fecha As String, <System.Xml.Serialization.XmlElementAttribute("folios", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> ByVal folios() As String, <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary", IsNullable:=true, Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> ByVal publicKey() As Byte, <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary", IsNullable:=true, Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> ByVal privateKey() As Byte, <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> ByVal password As String, <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> ByVal token As String) As <System.Xml.Serialization.XmlElementAttribute("return", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> wsCancelacionResponse
			' Each folio becomes a repeated folios element; the key byte arrays are written as
			' base64 text and, being nullable, a Nothing array is sent as a nil element rather
			' than left out; the password travels as a plain string beside them.
			Dim results() As Object = Me.Invoke("Cancelacion_1", New Object() {rfcEmisor, fecha, folios, publicKey, privateKey, password, token})
			Return CType(results(0),wsCancelacionResponse)
		End Function
		
		'''<remarks/>
		Public Overloads Sub Cancelacion_1Async(ByVal rfcEmisor As String, ByVal fecha As String, ByVal folios() As String, ByVal publicKey() As Byte, ByVal privateKey() As Byte, ByVal password As String, ByVal token As String)
			' No userState means a second pending Cancelacion_1 call on this instance is rejected
			' until the first completes.
			Me.Cancelacion_1Async(rfcEmisor, fecha, folios, publicKey, privateKey, password, token, Nothing)
		End Sub
		
		'''<remarks/>
		Public Overloads Sub Cancelacion_1Async(ByVal rfcEmisor As String, ByVal fecha As String, ByVal folios() As String, ByVal publicKey() As Byte, ByVal privateKey() As Byte, ByVal password As String, ByVal token As String, ByVal userState As Object)
			If (Me.Cancelacion_1OperationCompleted Is Nothing) Then
				Me.Cancelacion_1OperationCompleted = AddressOf Me.OnCancelacion_1OperationCompleted
			End If
			' Same seven values in the same order as the synchronous Cancelacion_1, so both paths
			' produce the same request body.
			Me.InvokeAsync("Cancelacion_1", New Object() {rfcEmisor, fecha, folios, publicKey, privateKey, password, token}, Me.Cancelacion_1OperationCompleted, userState)
		End Sub
		
		Private Sub OnCancelacion_1OperationCompleted(ByVal arg As Object) 
			Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
			' Reports the outcome of Cancelacion_1 through its own event, so handlers of the other
			' operations are not called.
			RaiseEvent Cancelacion_1Completed(Me, New Cancelacion_1CompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
		End Sub
		
		'''<remarks/>
		<System.Web.Services.Protocols.SoapDocumentMethodAttribute("", RequestNamespace:="http://wservicios/", ResponseNamespace:="http://wservicios/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
		Public Function Cancelacion_2(<System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> ByVal rfcEmisor As String, <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> ByVal fecha As String, <System.Xml.Serialization.XmlElementAttribute("folios", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> ByVal folios() As String, <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> ByVal signatureType As SignatureType, <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> ByVal token As String) As <System.Xml.Serialization.XmlElementAttribute("return", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> wsCancelacionResponse
			' Takes signatureType in place of the key bytes and password that Cancelacion_1 sends,
			' and it returns the same wsCancelacionResponse type.
			Dim results() As Object = Me.Invoke("Cancelacion_2", New Object() {rfcEmisor, fecha, folios, signatureType, token})
			Return CType(results(0),wsCancelacionResponse)
		End Function
		
		'''<remarks/>
		Public Overloads Sub Cancelacion_2Async(ByVal rfcEmisor As String, ByVal fecha As String, ByVal folios() As String, ByVal signatureType As SignatureType, ByVal token As String)
			' With Nothing as userState only one Cancelacion_2 can be pending at a time.
			Me.Cancelacion_2Async(rfcEmisor, fecha, folios, signatureType, token, Nothing)
		End Sub
		
		'''<remarks/>
		Public Overloads Sub Cancelacion_2Async(ByVal rfcEmisor As String, ByVal fecha As String, ByVal folios() As String, ByVal signatureType As SignatureType, ByVal token As String, ByVal userState As Object)
			If (Me.Cancelacion_2OperationCompleted Is Nothing) Then
				Me.Cancelacion_2OperationCompleted = AddressOf Me.OnCancelacion_2OperationCompleted
			End If
			' Values are passed positionally and must match the order of Cancelacion_2's
			' parameters.
			Me.InvokeAsync("Cancelacion_2", New Object() {rfcEmisor, fecha, folios, signatureType, token}, Me.Cancelacion_2OperationCompleted, userState)
		End Sub
		
		Private Sub OnCancelacion_2OperationCompleted(ByVal arg As Object) 
			Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
			' Handlers receive Cancelacion_2 results through this event only.
			RaiseEvent Cancelacion_2Completed(Me, New Cancelacion_2CompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
		End Sub
		
		'''<remarks/>
		Public Shadows Sub CancelAsync(ByVal userState As Object)
			' Works for any operation of this class, cancelling whichever pending call was started
			' with the given userState; its completion event then reports Cancelled as True.
			MyBase.CancelAsync(userState)
		End Sub
		
		''' <summary>
		''' True only for a host named localhost, in any letter case, with port 1024 or higher; a
		''' Nothing URL returns False before any Uri is built.
		''' </summary>
		Private Function IsLocalFileSystemWebService(ByVal url As String) As Boolean
			If ((url Is Nothing)  _
						OrElse (url Is String.Empty)) Then
				Return false
			End If
			Dim wsUri As System.Uri = New System.Uri(url)
			' Port 80 on localhost fails this test, so default credentials are not switched on for
			' it automatically.
			If ((wsUri.Port >= 1024)  _
						AndAlso (String.Compare(wsUri.Host, "localHost", System.StringComparison.OrdinalIgnoreCase) = 0)) Then
				Return true
			End If
			Return false
		End Function
	End Class
End Namespace

' Exposes the operations of a remote SOAP endpoint as ordinary .NET methods by building on
' SoapHttpClientProtocol, which serializes the arguments into a document-literal request and
' deserializes the reply. Each operation comes in three linked pieces: a blocking function that
' calls Invoke and casts the first result, two Async overloads that pass the same argument array
' to InvokeAsync along with a lazily cached SendOrPostCallback, and a private handler that turns
' the InvokeCompletedEventArgs into an operation-specific Completed event. The endpoint address is
' read from application settings when the instance is built. The shadowing Url and
' UseDefaultCredentials properties share a flag, so default credentials that were switched on
' implicitly for a localhost endpoint are switched off again when the address moves to another
' host. Callers using the Async form must attach a handler to the matching event before starting
' the call, because a completion with no subscriber is discarded.
Option Strict Off
Option Explicit On

Imports System
Imports System.ComponentModel
Imports System.Diagnostics
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace XMLGenerador.PruebasSIFEI
    
    ''' <summary>
    ''' The binding attribute fixes the binding name and the XML namespace for the whole client.
    ''' Every SoapDocumentMethodAttribute below repeats that namespace for its request and response
    ''' wrapper elements, so a change of service namespace has to be made in each of them.
    ''' DebuggerStepThrough makes the debugger step over these members rather than into them.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.7.3056.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Web.Services.WebServiceBindingAttribute(Name:="SIFEIPortBinding", [Namespace]:="http://MApeados/")>  _
    Public Class SIFEIService
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
        
        ''' <summary>
        ''' Cached delegate to OngetCFDIProcesaOperationCompleted. It stays Nothing until the first
        ''' getCFDIProcesaAsync call creates it, and that same delegate is then reused for every
        ''' later asynchronous call of this operation; the other OperationCompleted fields follow
        ''' the same pattern for their own operations.
        ''' </summary>
        Private getCFDIProcesaOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' Read and written only by getCFDISignAsync; the blocking getCFDISign never touches it, so
        ''' a client that only makes synchronous calls leaves it Nothing.
        ''' </summary>
        Private getCFDISignOperationCompleted As System.Threading.SendOrPostCallback
        
        Private getCFDIAndURLOperationCompleted As System.Threading.SendOrPostCallback
        
        Private getTimbreCFDIOperationCompleted As System.Threading.SendOrPostCallback
        
        Private CambiaPasswordOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' Serves both cancelaCFDIAsync overloads, because the shorter overload always forwards to
        ''' the longer one that does the lazy assignment.
        ''' </summary>
        Private cancelaCFDIOperationCompleted As System.Threading.SendOrPostCallback
        
        Private cancelaCFDISectorPrimarioOperationCompleted As System.Threading.SendOrPostCallback
        
        Private cancelaCFDISignatureOperationCompleted As System.Threading.SendOrPostCallback
        
        Private getXMLOperationCompleted As System.Threading.SendOrPostCallback
        
        Private getCFDIOperationCompleted As System.Threading.SendOrPostCallback
        
        Private getCFDISendPDFOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' Last of the per-operation callbacks. There is exactly one such field for each remote
        ''' operation, and adding an operation means adding a field, an event, the three methods and
        ''' a handler in the same shape.
        ''' </summary>
        Private getXMLProcesoOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' False only when the constructor itself turned on default credentials because the
        ''' configured URL pointed at localhost on a high port. Any write through the shadowing
        ''' UseDefaultCredentials property sets it True, and the Url setter reads it to decide
        ''' whether to undo the implicit choice.
        ''' </summary>
        Private useDefaultCredentialsSetExplicitly As Boolean
        
        ''' <summary>
        ''' Takes the endpoint from the application's settings, then decides on default credentials.
        ''' The order matters because that decision inspects the URL that has just been stored.
        ''' </summary>
        Public Sub New()
            MyBase.New
            ' Assigns through the shadowing Url property, so the setter's credential check runs
            ' here as well. useDefaultCredentialsSetExplicitly still holds its Boolean default of
            ' False at this moment because nothing has written it yet.
            Me.Url = My.MySettings.Default.XMLGen_PruebasSIFEI_SIFEIService
            ' Example: a setting with host localhost and port 8080 passes the test (8080 is at
            ' least 1024), so default credentials are enabled; localhost on the default HTTP port
            ' 80 fails it and takes the Else branch.
            If (Me.IsLocalFileSystemWebService(Me.Url) = true) Then
                ' This write goes through the shadowing property, whose setter sets the flag to
                ' True. The next line must therefore follow it to record that the choice was
                ' implicit; if the two were swapped, the flag would end up True.
                Me.UseDefaultCredentials = true
                Me.useDefaultCredentialsSetExplicitly = false
            Else
                ' For any non-local endpoint the flag starts True, so later Url changes never
                ' clear UseDefaultCredentials on their own.
                Me.useDefaultCredentialsSetExplicitly = true
            End If
        End Sub
        
        ''' <summary>
        ''' Shadows the base Url so that changing the endpoint can also adjust credentials. The
        ''' getter simply reads the base value, so reading and writing still share the single URL
        ''' held by the base class.
        ''' </summary>
        Public Shadows Property Url() As String
            Get
                Return MyBase.Url
            End Get
            Set
                ' All three conditions must hold: the URL being replaced is local, credentials
                ' were only set implicitly, and the new URL is not local. Trace: built with
                ' localhost:8080 (flag False), then Url is set to a remote host, which gives True,
                ' True and True, so default credentials are turned off. Setting it back to
                ' localhost later does not turn them on again.
                If (((Me.IsLocalFileSystemWebService(MyBase.Url) = true)  _
                            AndAlso (Me.useDefaultCredentialsSetExplicitly = false))  _
                            AndAlso (Me.IsLocalFileSystemWebService(value) = false)) Then
                    ' Writes the base property directly rather than Me.UseDefaultCredentials.
                    ' Going through the shadowing setter would flip the flag to True and stop the
                    ' implicit state from being tracked.
                    MyBase.UseDefaultCredentials = false
                End If
                ' The new value is stored only after the check, because the check has to see the
                ' old URL in MyBase.Url.
                MyBase.Url = value
            End Set
        End Property
        
        ''' <summary>
        ''' Shadows the base property only to record that the caller made a choice; the stored value
        ''' itself lives in the base class.
        ''' </summary>
        Public Shadows Property UseDefaultCredentials() As Boolean
            Get
                Return MyBase.UseDefaultCredentials
            End Get
            Set
                MyBase.UseDefaultCredentials = value
                ' Any write, including one that repeats the current value or sets False, marks the
                ' choice as explicit. The flag is never set back to False after construction, so
                ' from then on the Url setter leaves credentials alone for this instance.
                Me.useDefaultCredentialsSetExplicitly = true
            End Set
        End Property
        
        ''' <summary>
        ''' Raised only by OngetCFDIProcesaOperationCompleted. Each event below belongs to exactly
        ''' one operation and receives that operation's own EventArgs type carrying Results, Error,
        ''' Cancelled and UserState.
        ''' </summary>
        Public Event getCFDIProcesaCompleted As getCFDIProcesaCompletedEventHandler
        
        Public Event getCFDISignCompleted As getCFDISignCompletedEventHandler
        
        Public Event getCFDIAndURLCompleted As getCFDIAndURLCompletedEventHandler
        
        Public Event getTimbreCFDICompleted As getTimbreCFDICompletedEventHandler
        
        Public Event CambiaPasswordCompleted As CambiaPasswordCompletedEventHandler
        
        Public Event cancelaCFDICompleted As cancelaCFDICompletedEventHandler
        
        Public Event cancelaCFDISectorPrimarioCompleted As cancelaCFDISectorPrimarioCompletedEventHandler
        
        Public Event cancelaCFDISignatureCompleted As cancelaCFDISignatureCompletedEventHandler
        
        Public Event getXMLCompleted As getXMLCompletedEventHandler
        
        Public Event getCFDICompleted As getCFDICompletedEventHandler
        
        Public Event getCFDISendPDFCompleted As getCFDISendPDFCompletedEventHandler
        
        Public Event getXMLProcesoCompleted As getXMLProcesoCompletedEventHandler
        
        ''' <summary>
        ''' Document/literal, wrapped style with an empty SOAPAction: the parameters become child
        ''' elements of a wrapper element named after the operation. Unqualified form means those
        ''' children carry no namespace prefix. archivoXMLZip is sent as base64 text, and because
        ''' IsNullable is True, a Nothing array is sent as a nil element rather than omitted.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("", RequestNamespace:="http://MApeados/", ResponseNamespace:="http://MApeados/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function getCFDIProcesa(<System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> ByVal Usuario As String, <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> ByVal Password As String, <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, DataType:="base64Binary", IsNullable:=true)> ByVal archivoXMLZip() As Byte, <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> ByVal Serie As String, <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> ByVal IdEquipo As String) As <System.Xml.Serialization.XmlElementAttribute("return", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable:=true)> String()
            ' Invoke blocks until the reply arrives and maps the object array onto this method's
            ' parameters by position, so the array order must match the signature order. The
            ' string must equal the name of the method carrying the SOAP attribute. A SOAP fault
            ' comes back as a SoapException thrown from here.
            Dim results() As Object = Me.Invoke("getCFDIProcesa", New Object() {Usuario, Password, archivoXMLZip, Serie, IdEquipo})
            ' results(0) holds the element named return. A nil return arrives as Nothing, so
            ' callers must check before indexing the array.
            Return CType(results(0),String())
        End Function
        
        ''' <summary>
        ''' Convenience overload that passes Nothing as userState, so the caller cannot tell
        ''' concurrent calls apart in the event or target one of them with CancelAsync.
        ''' </summary>
        Public Overloads Sub getCFDIProcesaAsync(ByVal Usuario As String, ByVal Password As String, ByVal archivoXMLZip() As Byte, ByVal Serie As String, ByVal IdEquipo As String)
            Me.getCFDIProcesaAsync(Usuario, Password, archivoXMLZip, Serie, IdEquipo, Nothing)
        End Sub
        
        Public Overloads Sub getCFDIProcesaAsync(ByVal Usuario As String, ByVal Password As String, ByVal archivoXMLZip() As Byte, ByVal Serie As String, ByVal IdEquipo As String, ByVal userState As Object)
            ' The delegate is built once and kept in the field, so repeated asynchronous calls do
            ' not allocate a new callback each time.
            If (Me.getCFDIProcesaOperationCompleted Is Nothing) Then
                Me.getCFDIProcesaOperationCompleted = AddressOf Me.OngetCFDIProcesaOperationCompleted
            End If
            ' Returns at once. When the call finishes, successfully or not, the base class passes
            ' an InvokeCompletedEventArgs to the cached callback, through the synchronization
            ' context that was current when InvokeAsync was called.
            Me.InvokeAsync("getCFDIProcesa", New Object() {Usuario, Password, archivoXMLZip, Serie, IdEquipo}, Me.getCFDIProcesaOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Completion handler for getCFDIProcesaAsync. It runs for every finished call, including
        ''' failed and cancelled ones, and converts the generic arguments into the
        ''' operation-specific event.
        ''' </summary>
        Private Sub OngetCFDIProcesaOperationCompleted(ByVal arg As Object)
            ' getCFDIProcesaCompletedEvent is the backing delegate field that Visual Basic creates
            ' for the event. It is Nothing when no handler is attached, in which case the result
            ' and any error are dropped silently.
            If (Not (Me.getCFDIProcesaCompletedEvent) Is Nothing) Then
                ' The SendOrPostCallback signature types the argument as Object; the base class
                ' always passes an InvokeCompletedEventArgs here.
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' The whole Results array is forwarded, along with Error, Cancelled and UserState
                ' unchanged. A handler can therefore tell a failure from a cancellation and match
                ' the event to the call that started it.
                RaiseEvent getCFDIProcesaCompleted(Me, New getCFDIProcesaCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Same request shape as getCFDIProcesa, but the return element is declared base64Binary,
        ''' so the reply text is decoded into a byte array instead of a string array.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("", RequestNamespace:="http://MApeados/", ResponseNamespace:="http://MApeados/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function getCFDISign(<System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> ByVal Usuario As String, <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> ByVal Password As String, <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, DataType:="base64Binary", IsNullable:=true)> ByVal archivoXMLZip() As Byte, <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> ByVal Serie As String, <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> ByVal IdEquipo As String) As <System.Xml.Serialization.XmlElementAttribute("return", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, DataType:="base64Binary", IsNullable:=true)> Byte()
            ' Sends the same five arguments in the same order as getCFDIProcesa; only the
            ' operation name and the return type differ.
            Dim results() As Object = Me.Invoke("getCFDISign", New Object() {Usuario, Password, archivoXMLZip, Serie, IdEquipo})
            ' Casting to Byte() matches the base64Binary declaration above; a nil return element
            ' yields Nothing.
            Return CType(results(0),Byte())
        End Function
        
        Public Overloads Sub getCFDISignAsync(ByVal Usuario As String, ByVal Password As String, ByVal archivoXMLZip() As Byte, ByVal Serie As String, ByVal IdEquipo As String)
            Me.getCFDISignAsync(Usuario, Password, archivoXMLZip, Serie, IdEquipo, Nothing)
        End Sub
        
        ''' <summary>
        ''' Identical flow to getCFDIProcesaAsync, using its own cached callback, so a pending sign
        ''' call and a pending process call raise different events.
        ''' </summary>
        Public Overloads Sub getCFDISignAsync(ByVal Usuario As String, ByVal Password As String, ByVal archivoXMLZip() As Byte, ByVal Serie As String, ByVal IdEquipo As String, ByVal userState As Object)
            If (Me.getCFDISignOperationCompleted Is Nothing) Then
                Me.getCFDISignOperationCompleted = AddressOf Me.OngetCFDISignOperationCompleted
            End If
            Me.InvokeAsync("getCFDISign", New Object() {Usuario, Password, archivoXMLZip, Serie, IdEquipo}, Me.getCFDISignOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Raises getCFDISignCompleted only when at least one handler is attached; otherwise the
        ''' decoded bytes or the error go nowhere.
        ''' </summary>
        Private Sub OngetCFDISignOperationCompleted(ByVal arg As Object)
            If (Not (Me.getCFDISignCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent getCFDISignCompleted(Me, New getCFDISignCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Declares a String array return, like getCFDIProcesa. Each array item is serialized as a
        ''' repeated return element under the response wrapper.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("", RequestNamespace:="http://MApeados/", ResponseNamespace:="http://MApeados/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function getCFDIAndURL(<System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> ByVal Usuario As String, <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> ByVal Password As String, <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, DataType:="base64Binary", IsNullable:=true)> ByVal archivoXMLZip() As Byte, <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> ByVal Serie As String, <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> ByVal IdEquipo As String) As <System.Xml.Serialization.XmlElementAttribute("return", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable:=true)> String()
            Dim results() As Object = Me.Invoke("getCFDIAndURL", New Object() {Usuario, Password, archivoXMLZip, Serie, IdEquipo})
            ' A reply without any return element deserializes to Nothing rather than to an empty
            ' array.
            Return CType(results(0),String())
        End Function
        
        Public Overloads Sub getCFDIAndURLAsync(ByVal Usuario As String, ByVal Password As String, ByVal archivoXMLZip() As Byte, ByVal Serie As String, ByVal IdEquipo As String)
            Me.getCFDIAndURLAsync(Usuario, Password, archivoXMLZip, Serie, IdEquipo, Nothing)
        End Sub
        
        ''' <summary>
        ''' The userState passed here comes back unchanged in getCFDIAndURLCompleted and is the key
        ''' CancelAsync uses to stop this specific call.
        ''' </summary>
        Public Overloads Sub getCFDIAndURLAsync(ByVal Usuario As String, ByVal Password As String, ByVal archivoXMLZip() As Byte, ByVal Serie As String, ByVal IdEquipo As String, ByVal userState As Object)
            If (Me.getCFDIAndURLOperationCompleted Is Nothing) Then
                Me.getCFDIAndURLOperationCompleted = AddressOf Me.OngetCFDIAndURLOperationCompleted
            End If
            Me.InvokeAsync("getCFDIAndURL", New Object() {Usuario, Password, archivoXMLZip, Serie, IdEquipo}, Me.getCFDIAndURLOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Completion handler for getCFDIAndURLAsync. It follows the same null check on the event
        ''' backing field before building the typed arguments.
        ''' </summary>
        Private Sub OngetCFDIAndURLOperationCompleted(ByVal arg As Object)
            If (Not (Me.getCFDIAndURLCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent getCFDIAndURLCompleted(Me, New getCFDIAndURLCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Takes the same zipped byte payload, series and equipment identifier as the other
        ''' five-argument operations and returns base64 bytes.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("", RequestNamespace:="http://MApeados/", ResponseNamespace:="http://MApeados/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function getTimbreCFDI(<System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> ByVal Usuario As String, <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> ByVal Password As String, <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, DataType:="base64Binary", IsNullable:=true)> ByVal archivoXMLZip() As Byte, <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> ByVal Serie As String, <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> ByVal IdEquipo As String) As <System.Xml.Serialization.XmlElementAttribute("return", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, DataType:="base64Binary", IsNullable:=true)> Byte()
            ' The operation name string is the only thing that separates this request from
            ' getCFDI, getCFDISign and getCFDISendPDF, which share the exact argument list.
            Dim results() As Object = Me.Invoke("getTimbreCFDI", New Object() {Usuario, Password, archivoXMLZip, Serie, IdEquipo})
            Return CType(results(0),Byte())
        End Function
        
        Public Overloads Sub getTimbreCFDIAsync(ByVal Usuario As String, ByVal Password As String, ByVal archivoXMLZip() As Byte, ByVal Serie As String, ByVal IdEquipo As String)
            Me.getTimbreCFDIAsync(Usuario, Password, archivoXMLZip, Serie, IdEquipo, Nothing)
        End Sub
        
        ''' <summary>
        ''' Lazily creates the getTimbreCFDI callback on first use, then starts the non-blocking
        ''' call.
        ''' </summary>
        Public Overloads Sub getTimbreCFDIAsync(ByVal Usuario As String, ByVal Password As String, ByVal archivoXMLZip() As Byte, ByVal Serie As String, ByVal IdEquipo As String, ByVal userState As Object)
            If (Me.getTimbreCFDIOperationCompleted Is Nothing) Then
                Me.getTimbreCFDIOperationCompleted = AddressOf Me.OngetTimbreCFDIOperationCompleted
            End If
            Me.InvokeAsync("getTimbreCFDI", New Object() {Usuario, Password, archivoXMLZip, Serie, IdEquipo}, Me.getTimbreCFDIOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Forwards the results of the asynchronous getTimbreCFDI call to subscribers of
        ''' getTimbreCFDICompleted.
        ''' </summary>
        Private Sub OngetTimbreCFDIOperationCompleted(ByVal arg As Object)
            If (Not (Me.getTimbreCFDICompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent getTimbreCFDICompleted(Me, New getTimbreCFDICompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Takes three plain strings and returns a Boolean. Because Boolean is a value type, the
        ''' return element has no IsNullable setting.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("", RequestNamespace:="http://MApeados/", ResponseNamespace:="http://MApeados/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function CambiaPassword(<System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> ByVal Usuario As String, <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> ByVal Password As String, <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> ByVal NewPassword As String) As <System.Xml.Serialization.XmlElementAttribute("return", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> Boolean
            Dim results() As Object = Me.Invoke("CambiaPassword", New Object() {Usuario, Password, NewPassword})
            ' results(0) is unboxed to Boolean. With Option Strict Off, CType on a Nothing value
            ' would give False rather than throw.
            Return CType(results(0),Boolean)
        End Function
        
        Public Overloads Sub CambiaPasswordAsync(ByVal Usuario As String, ByVal Password As String, ByVal NewPassword As String)
            Me.CambiaPasswordAsync(Usuario, Password, NewPassword, Nothing)
        End Sub
        
        ''' <summary>
        ''' Three arguments plus userState; the argument array must keep the order Usuario,
        ''' Password, NewPassword to match the synchronous signature.
        ''' </summary>
        Public Overloads Sub CambiaPasswordAsync(ByVal Usuario As String, ByVal Password As String, ByVal NewPassword As String, ByVal userState As Object)
            If (Me.CambiaPasswordOperationCompleted Is Nothing) Then
                Me.CambiaPasswordOperationCompleted = AddressOf Me.OnCambiaPasswordOperationCompleted
            End If
            Me.InvokeAsync("CambiaPassword", New Object() {Usuario, Password, NewPassword}, Me.CambiaPasswordOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Completion handler for CambiaPasswordAsync; subscribers read the Boolean outcome from
        ''' the event arguments.
        ''' </summary>
        Private Sub OnCambiaPasswordOperationCompleted(ByVal arg As Object)
            If (Not (Me.CambiaPasswordCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent CambiaPasswordCompleted(Me, New CambiaPasswordCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' The UUIDS array carries an XmlElementAttribute with its own name, so each string is
        ''' written as a separate repeated UUIDS element directly under the request wrapper, with no
        ''' container element. pfx is sent as base64 and may be Nothing, which produces a nil
        ''' element.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("", RequestNamespace:="http://MApeados/", ResponseNamespace:="http://MApeados/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function cancelaCFDI(<System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> ByVal usuarioSIFEI As String, <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> ByVal passUser As String, <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> ByVal rfc As String, <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, DataType:="base64Binary", IsNullable:=true)> ByVal pfx() As Byte, <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> ByVal passPFX As String, <System.Xml.Serialization.XmlElementAttribute("UUIDS", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable:=true)> ByVal UUIDS() As String) As <System.Xml.Serialization.XmlElementAttribute("return", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> String
            ' Six arguments in declaration order; moving pfx or UUIDS in the array would misplace
            ' them in the request even though the types still compile.
            Dim results() As Object = Me.Invoke("cancelaCFDI", New Object() {usuarioSIFEI, passUser, rfc, pfx, passPFX, UUIDS})
            ' The single String return is not nullable in the declaration, so a missing return
            ' element yields Nothing.
            Return CType(results(0),String)
        End Function
        
        Public Overloads Sub cancelaCFDIAsync(ByVal usuarioSIFEI As String, ByVal passUser As String, ByVal rfc As String, ByVal pfx() As Byte, ByVal passPFX As String, ByVal UUIDS() As String)
            Me.cancelaCFDIAsync(usuarioSIFEI, passUser, rfc, pfx, passPFX, UUIDS, Nothing)
        End Sub
        
        ''' <summary>
        ''' The seven-argument overload is the one that actually starts the call; the six-argument
        ''' form routes here with a Nothing state.
        ''' </summary>
        Public Overloads Sub cancelaCFDIAsync(ByVal usuarioSIFEI As String, ByVal passUser As String, ByVal rfc As String, ByVal pfx() As Byte, ByVal passPFX As String, ByVal UUIDS() As String, ByVal userState As Object)
            If (Me.cancelaCFDIOperationCompleted Is Nothing) Then
                Me.cancelaCFDIOperationCompleted = AddressOf Me.OncancelaCFDIOperationCompleted
            End If
            Me.InvokeAsync("cancelaCFDI", New Object() {usuarioSIFEI, passUser, rfc, pfx, passPFX, UUIDS}, Me.cancelaCFDIOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Completion handler for cancelaCFDIAsync; it wraps the invocation results in
        ''' cancelaCFDICompletedEventArgs.
        ''' </summary>
        Private Sub OncancelaCFDIOperationCompleted(ByVal arg As Object)
            If (Not (Me.cancelaCFDICompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent cancelaCFDICompleted(Me, New cancelaCFDICompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Same wire shape as cancelaCFDI but without the pfx bytes and their password, so only the
        ''' credentials, rfc and the repeated UUIDS elements are sent.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("", RequestNamespace:="http://MApeados/", ResponseNamespace:="http://MApeados/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function cancelaCFDISectorPrimario(<System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> ByVal usuarioSIFEI As String, <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> ByVal passUser As String, <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> ByVal rfc As String, <System.Xml.Serialization.XmlElementAttribute("UUIDS", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable:=true)> ByVal UUIDS() As String) As <System.Xml.Serialization.XmlElementAttribute("return", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> String
            ' Four arguments; UUIDS is last, matching the parameter order.
            Dim results() As Object = Me.Invoke("cancelaCFDISectorPrimario", New Object() {usuarioSIFEI, passUser, rfc, UUIDS})
            Return CType(results(0),String)
        End Function
        
        Public Overloads Sub cancelaCFDISectorPrimarioAsync(ByVal usuarioSIFEI As String, ByVal passUser As String, ByVal rfc As String, ByVal UUIDS() As String)
            Me.cancelaCFDISectorPrimarioAsync(usuarioSIFEI, passUser, rfc, UUIDS, Nothing)
        End Sub
        
        ''' <summary>
        ''' Starts the four-argument request without blocking and reuses the cached
        ''' cancelaCFDISectorPrimario callback.
        ''' </summary>
        Public Overloads Sub cancelaCFDISectorPrimarioAsync(ByVal usuarioSIFEI As String, ByVal passUser As String, ByVal rfc As String, ByVal UUIDS() As String, ByVal userState As Object)
            If (Me.cancelaCFDISectorPrimarioOperationCompleted Is Nothing) Then
                Me.cancelaCFDISectorPrimarioOperationCompleted = AddressOf Me.OncancelaCFDISectorPrimarioOperationCompleted
            End If
            Me.InvokeAsync("cancelaCFDISectorPrimario", New Object() {usuarioSIFEI, passUser, rfc, UUIDS}, Me.cancelaCFDISectorPrimarioOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Raises cancelaCFDISectorPrimarioCompleted for each finished asynchronous call, if anyone
        ''' is listening.
        ''' </summary>
        Private Sub OncancelaCFDISectorPrimarioOperationCompleted(ByVal arg As Object)
            If (Not (Me.cancelaCFDISectorPrimarioCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent cancelaCFDISectorPrimarioCompleted(Me, New cancelaCFDISectorPrimarioCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Sends one base64 byte array, archivoZIP, together with the user credentials and returns
        ''' a single string.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("", RequestNamespace:="http://MApeados/", ResponseNamespace:="http://MApeados/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function cancelaCFDISignature(<System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> ByVal usuarioSIFEI As String, <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> ByVal passUser As String, <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, DataType:="base64Binary", IsNullable:=true)> ByVal archivoZIP() As Byte) As <System.Xml.Serialization.XmlElementAttribute("return", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> String
            ' Three arguments in the order usuarioSIFEI, passUser, archivoZIP.
            Dim results() As Object = Me.Invoke("cancelaCFDISignature", New Object() {usuarioSIFEI, passUser, archivoZIP})
            Return CType(results(0),String)
        End Function
        
        Public Overloads Sub cancelaCFDISignatureAsync(ByVal usuarioSIFEI As String, ByVal passUser As String, ByVal archivoZIP() As Byte)
            Me.cancelaCFDISignatureAsync(usuarioSIFEI, passUser, archivoZIP, Nothing)
        End Sub
        
        ''' <summary>
        ''' Non-blocking form of cancelaCFDISignature; the outcome arrives only through
        ''' cancelaCFDISignatureCompleted.
        ''' </summary>
        Public Overloads Sub cancelaCFDISignatureAsync(ByVal usuarioSIFEI As String, ByVal passUser As String, ByVal archivoZIP() As Byte, ByVal userState As Object)
            If (Me.cancelaCFDISignatureOperationCompleted Is Nothing) Then
                Me.cancelaCFDISignatureOperationCompleted = AddressOf Me.OncancelaCFDISignatureOperationCompleted
            End If
            Me.InvokeAsync("cancelaCFDISignature", New Object() {usuarioSIFEI, passUser, archivoZIP}, Me.cancelaCFDISignatureOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Completion handler for cancelaCFDISignatureAsync, built the same way as the other
        ''' completion handlers.
        ''' </summary>
        Private Sub OncancelaCFDISignatureOperationCompleted(ByVal arg As Object)
            If (Not (Me.cancelaCFDISignatureCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent cancelaCFDISignatureCompleted(Me, New cancelaCFDISignatureCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Three strings in and one string out. None of the parameters is marked nullable, so a
        ''' Nothing argument is omitted from the request rather than sent as nil.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("", RequestNamespace:="http://MApeados/", ResponseNamespace:="http://MApeados/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function getXML(<System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> ByVal rfc As String, <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> ByVal pass As String, <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> ByVal hash As String) As <System.Xml.Serialization.XmlElementAttribute("return", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> String
            ' Invoke maps rfc, pass and hash positionally onto the wrapper's child elements.
            Dim results() As Object = Me.Invoke("getXML", New Object() {rfc, pass, hash})
            Return CType(results(0),String)
        End Function
        
        Public Overloads Sub getXMLAsync(ByVal rfc As String, ByVal pass As String, ByVal hash As String)
            Me.getXMLAsync(rfc, pass, hash, Nothing)
        End Sub
        
        ''' <summary>
        ''' Builds the getXML callback on first use and hands the three strings to InvokeAsync.
        ''' </summary>
        Public Overloads Sub getXMLAsync(ByVal rfc As String, ByVal pass As String, ByVal hash As String, ByVal userState As Object)
            If (Me.getXMLOperationCompleted Is Nothing) Then
                Me.getXMLOperationCompleted = AddressOf Me.OngetXMLOperationCompleted
            End If
            Me.InvokeAsync("getXML", New Object() {rfc, pass, hash}, Me.getXMLOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Converts the finished getXML call into getXMLCompleted, passing any exception through
        ''' the Error property instead of throwing it.
        ''' </summary>
        Private Sub OngetXMLOperationCompleted(ByVal arg As Object)
            If (Not (Me.getXMLCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent getXMLCompleted(Me, New getXMLCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Another five-argument operation with the zipped payload, returning base64 bytes like
        ''' getCFDISign.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("", RequestNamespace:="http://MApeados/", ResponseNamespace:="http://MApeados/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function getCFDI(<System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> ByVal Usuario As String, <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> ByVal Password As String, <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, DataType:="base64Binary", IsNullable:=true)> ByVal archivoXMLZip() As Byte, <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> ByVal Serie As String, <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> ByVal IdEquipo As String) As <System.Xml.Serialization.XmlElementAttribute("return", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, DataType:="base64Binary", IsNullable:=true)> Byte()
            ' Blocks the calling thread for the whole round trip, so user-interface code may
            ' prefer getCFDIAsync.
            Dim results() As Object = Me.Invoke("getCFDI", New Object() {Usuario, Password, archivoXMLZip, Serie, IdEquipo})
            Return CType(results(0),Byte())
        End Function
        
        Public Overloads Sub getCFDIAsync(ByVal Usuario As String, ByVal Password As String, ByVal archivoXMLZip() As Byte, ByVal Serie As String, ByVal IdEquipo As String)
            Me.getCFDIAsync(Usuario, Password, archivoXMLZip, Serie, IdEquipo, Nothing)
        End Sub
        
        ''' <summary>
        ''' Starts getCFDI asynchronously with the lazily cached callback.
        ''' </summary>
        Public Overloads Sub getCFDIAsync(ByVal Usuario As String, ByVal Password As String, ByVal archivoXMLZip() As Byte, ByVal Serie As String, ByVal IdEquipo As String, ByVal userState As Object)
            If (Me.getCFDIOperationCompleted Is Nothing) Then
                Me.getCFDIOperationCompleted = AddressOf Me.OngetCFDIOperationCompleted
            End If
            Me.InvokeAsync("getCFDI", New Object() {Usuario, Password, archivoXMLZip, Serie, IdEquipo}, Me.getCFDIOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Completion handler for getCFDIAsync; it does nothing when getCFDICompleted has no
        ''' subscribers.
        ''' </summary>
        Private Sub OngetCFDIOperationCompleted(ByVal arg As Object)
            If (Not (Me.getCFDICompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent getCFDICompleted(Me, New getCFDICompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Same request and response types as getCFDI; only the operation name sent on the wire
        ''' differs.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("", RequestNamespace:="http://MApeados/", ResponseNamespace:="http://MApeados/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function getCFDISendPDF(<System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> ByVal Usuario As String, <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> ByVal Password As String, <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, DataType:="base64Binary", IsNullable:=true)> ByVal archivoXMLZip() As Byte, <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> ByVal Serie As String, <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> ByVal IdEquipo As String) As <System.Xml.Serialization.XmlElementAttribute("return", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, DataType:="base64Binary", IsNullable:=true)> Byte()
            ' Positional arguments must stay in the order Usuario, Password, archivoXMLZip, Serie,
            ' IdEquipo.
            Dim results() As Object = Me.Invoke("getCFDISendPDF", New Object() {Usuario, Password, archivoXMLZip, Serie, IdEquipo})
            Return CType(results(0),Byte())
        End Function
        
        Public Overloads Sub getCFDISendPDFAsync(ByVal Usuario As String, ByVal Password As String, ByVal archivoXMLZip() As Byte, ByVal Serie As String, ByVal IdEquipo As String)
            Me.getCFDISendPDFAsync(Usuario, Password, archivoXMLZip, Serie, IdEquipo, Nothing)
        End Sub
        
        ''' <summary>
        ''' Non-blocking variant that reports through getCFDISendPDFCompleted.
        ''' </summary>
        Public Overloads Sub getCFDISendPDFAsync(ByVal Usuario As String, ByVal Password As String, ByVal archivoXMLZip() As Byte, ByVal Serie As String, ByVal IdEquipo As String, ByVal userState As Object)
            If (Me.getCFDISendPDFOperationCompleted Is Nothing) Then
                Me.getCFDISendPDFOperationCompleted = AddressOf Me.OngetCFDISendPDFOperationCompleted
            End If
            Me.InvokeAsync("getCFDISendPDF", New Object() {Usuario, Password, archivoXMLZip, Serie, IdEquipo}, Me.getCFDISendPDFOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Wraps the invocation results for getCFDISendPDFCompleted subscribers.
        ''' </summary>
        Private Sub OngetCFDISendPDFOperationCompleted(ByVal arg As Object)
            If (Not (Me.getCFDISendPDFCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent getCFDISendPDFCompleted(Me, New getCFDISendPDFCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' idseguimiento is a Long, so it is serialized as an xs:long number. The return is a
        ''' nullable String array, like getCFDIProcesa.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("", RequestNamespace:="http://MApeados/", ResponseNamespace:="http://MApeados/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function getXMLProceso(<System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> ByVal rfc As String, <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> ByVal pass As String, <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> ByVal idseguimiento As Long) As <System.Xml.Serialization.XmlElementAttribute("return", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable:=true)> String()
            ' The Long is boxed into the argument array; Invoke serializes it using the
            ' parameter's declared type.
            Dim results() As Object = Me.Invoke("getXMLProceso", New Object() {rfc, pass, idseguimiento})
            Return CType(results(0),String())
        End Function
        
        Public Overloads Sub getXMLProcesoAsync(ByVal rfc As String, ByVal pass As String, ByVal idseguimiento As Long)
            Me.getXMLProcesoAsync(rfc, pass, idseguimiento, Nothing)
        End Sub
        
        ''' <summary>
        ''' Starts getXMLProceso without blocking; the tracking number travels in the argument array
        ''' like the strings.
        ''' </summary>
        Public Overloads Sub getXMLProcesoAsync(ByVal rfc As String, ByVal pass As String, ByVal idseguimiento As Long, ByVal userState As Object)
            If (Me.getXMLProcesoOperationCompleted Is Nothing) Then
                Me.getXMLProcesoOperationCompleted = AddressOf Me.OngetXMLProcesoOperationCompleted
            End If
            Me.InvokeAsync("getXMLProceso", New Object() {rfc, pass, idseguimiento}, Me.getXMLProcesoOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Completion handler for getXMLProcesoAsync, and the last of the per-operation handlers.
        ''' </summary>
        Private Sub OngetXMLProcesoOperationCompleted(ByVal arg As Object)
            If (Not (Me.getXMLProcesoCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent getXMLProcesoCompleted(Me, New getXMLProcesoCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Forwards to the base class, which aborts the pending asynchronous call whose userState
        ''' matches. That call's Completed event then arrives with Cancelled set to True.
        ''' </summary>
        Public Shadows Sub CancelAsync(ByVal userState As Object)
            MyBase.CancelAsync(userState)
        End Sub
        
        ''' <summary>
        ''' Returns True only when the URL's host equals localhost, ignoring case, and its port is
        ''' 1024 or higher. Both the constructor and the Url setter depend on this test to decide
        ''' whether default credentials were applied implicitly.
        ''' </summary>
        Private Function IsLocalFileSystemWebService(ByVal url As String) As Boolean
            ' Guards against Nothing or the empty string before parsing, so an unset URL counts as
            ' not local instead of throwing.
            If ((url Is Nothing)  _
                        OrElse (url Is String.Empty)) Then
                Return false
            End If
            ' The Uri constructor throws for relative or malformed text. That exception reaches
            ' whoever assigned Url, including the constructor when the setting is malformed.
            Dim wsUri As System.Uri = New System.Uri(url)
            If ((wsUri.Port >= 1024)  _
                        AndAlso (String.Compare(wsUri.Host, "localHost", System.StringComparison.OrdinalIgnoreCase) = 0)) Then
                Return true
            End If
            Return false
        End Function
    End Class
    
End Namespace

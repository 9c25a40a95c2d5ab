' Wraps a remote SOAP web service in a client class built on the framework's
' SoapHttpClientProtocol, exposing fourteen operations that each take a parameter string; the two
' batch operations also take a byte array. Each operation comes in three cooperating forms: a
' blocking function that calls Invoke and unpacks the response array into a Boolean return plus a
' ByRef output, a pair of Async overloads that call InvokeAsync with a cached callback delegate,
' and a private callback that turns the framework's completion arguments into an
' operation-specific event. The constructor takes the endpoint from application settings. A
' private flag is shared by the constructor, Url and UseDefaultCredentials. It decides whether
' default credentials that were switched on automatically for a localhost endpoint are switched
' off again when the URL later moves elsewhere.
Option Strict Off
Option Explicit On

Imports System
Imports System.ComponentModel
Imports System.Diagnostics
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace XMLGenerador.wsFac
    
    ''' <summary>
    ''' The binding attribute names the SOAP binding this class speaks for and its XML namespace.
    ''' Every operation attribute below uses that same namespace for its action and its request and
    ''' response elements. Inheriting SoapHttpClientProtocol supplies the HTTP transport, the XML
    ''' serialization, Invoke, InvokeAsync and CancelAsync used throughout.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.7.2556.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Web.Services.WebServiceBindingAttribute(Name:="TimbreFiscalDigitalSoap", [Namespace]:="http://www.facturaxion.com/")>  _
    Public Class TimbreFiscalDigital
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
        
        ''' <summary>
        ''' Completion callback for asynchronous GenerarCFDI calls. It stays Nothing until the first
        ''' GenerarCFDIAsync call creates it, and that one delegate is then reused by every later
        ''' call on this instance. Each of the following OperationCompleted fields follows the same
        ''' rule for its own operation.
        ''' </summary>
        Private GenerarCFDIOperationCompleted As System.Threading.SendOrPostCallback
        
        Private GenerarCFDIPruebaOperationCompleted As System.Threading.SendOrPostCallback
        
        Private GenerarTimbreOperationCompleted As System.Threading.SendOrPostCallback
        
        Private GenerarTimbreLoteOperationCompleted As System.Threading.SendOrPostCallback
        
        Private GenerarTimbreLotePruebaOperationCompleted As System.Threading.SendOrPostCallback
        
        Private GenerarTimbrePruebaOperationCompleted As System.Threading.SendOrPostCallback
        
        Private GetAcuseCancelacionOperationCompleted As System.Threading.SendOrPostCallback
        
        Private GetAcuseCancelacionPruebaOperationCompleted As System.Threading.SendOrPostCallback
        
        Private GetAcuseRecepcionOperationCompleted As System.Threading.SendOrPostCallback
        
        Private GetAcuseRecepcionPruebaOperationCompleted As System.Threading.SendOrPostCallback
        
        Private GetIdSucursalOperationCompleted As System.Threading.SendOrPostCallback
        
        Private GetIdSucursalPruebaOperationCompleted As System.Threading.SendOrPostCallback
        
        Private ReportarCancelacionOperationCompleted As System.Threading.SendOrPostCallback
        
        Private ReportarCancelacionPruebaOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' False only when the constructor itself turned default credentials on for a localhost
        ''' endpoint. It becomes True when the constructor sees a non-local endpoint or when any
        ''' caller assigns UseDefaultCredentials. The Url setter reads it so that it only undoes
        ''' credentials this class enabled on its own, never a caller's explicit choice.
        ''' </summary>
        Private useDefaultCredentialsSetExplicitly As Boolean
        
        ''' <summary>
        ''' The endpoint and the credential policy are both settled here, so an instance can call
        ''' any operation straight after construction with no further setup order.
        ''' </summary>
        Public Sub New()
            MyBase.New
            ' The assignment goes through the shadowed Url setter below, not straight to the base
            ' property, so the credential rule already applies. The flag still holds its default
            ' of False at this point.
            Me.Url = My.MySettings.Default.XMLGenerador_wsFac_TimbreFiscalDigital
            ' Example: a settings value naming localhost on port 8080 takes this branch. It
            ' enables the current user's default credentials and leaves the flag False, so a later
            ' move to a remote URL turns them off again. A remote host, or localhost on the
            ' default port, goes to the Else branch.
            If (Me.IsLocalFileSystemWebService(Me.Url) = true) Then
                Me.UseDefaultCredentials = true
                Me.useDefaultCredentialsSetExplicitly = false
            Else
                ' For a non-local endpoint the base default for UseDefaultCredentials is kept. The
                ' flag is set True so that later Url changes never alter the credential setting.
                Me.useDefaultCredentialsSetExplicitly = true
            End If
        End Sub
        
        ''' <summary>
        ''' Shadows the base Url so that every endpoint change, including the one made in the
        ''' constructor, passes through the credential check before it is stored.
        ''' </summary>
        Public Shadows Property Url() As String
            Get
                Return MyBase.Url
            End Get
            Set
                ' All three conditions must hold: the current endpoint is local, credentials were
                ' enabled implicitly by the constructor, and the new endpoint is not local.
                ' Example: an instance constructed for localhost on port 8080 and then set to a
                ' remote host has its default credentials turned off. They stay as they are if the
                ' caller assigned UseDefaultCredentials in between, or if the new URL is also
                ' localhost on a port of 1024 or more.
                If (((Me.IsLocalFileSystemWebService(MyBase.Url) = true)  _
                            AndAlso (Me.useDefaultCredentialsSetExplicitly = false))  _
                            AndAlso (Me.IsLocalFileSystemWebService(value) = false)) Then
                    ' Writes the base property directly so the flag stays False. Going through the
                    ' shadowed property would wrongly record the reset as a caller's explicit
                    ' choice.
                    MyBase.UseDefaultCredentials = false
                End If
                ' Stored only after the check, because the check reads MyBase.Url as the previous
                ' endpoint. Storing first would compare the new URL with itself and the reset
                ' could never fire.
                MyBase.Url = value
            End Set
        End Property
        
        ''' <summary>
        ''' Shadows the base property so that any assignment, even one that repeats the value
        ''' already in force, records that the caller now owns the credential setting.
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
        
        ''' <summary>
        ''' Raised when a GenerarCFDIAsync call finishes and a handler is attached. It carries that
        ''' call's results, error, cancellation state and userState. Each event below does the same
        ''' for its own operation only.
        ''' </summary>
        Public Event GenerarCFDICompleted As GenerarCFDICompletedEventHandler
        
        Public Event GenerarCFDIPruebaCompleted As GenerarCFDIPruebaCompletedEventHandler
        
        Public Event GenerarTimbreCompleted As GenerarTimbreCompletedEventHandler
        
        Public Event GenerarTimbreLoteCompleted As GenerarTimbreLoteCompletedEventHandler
        
        Public Event GenerarTimbreLotePruebaCompleted As GenerarTimbreLotePruebaCompletedEventHandler
        
        Public Event GenerarTimbrePruebaCompleted As GenerarTimbrePruebaCompletedEventHandler
        
        Public Event GetAcuseCancelacionCompleted As GetAcuseCancelacionCompletedEventHandler
        
        Public Event GetAcuseCancelacionPruebaCompleted As GetAcuseCancelacionPruebaCompletedEventHandler
        
        Public Event GetAcuseRecepcionCompleted As GetAcuseRecepcionCompletedEventHandler
        
        Public Event GetAcuseRecepcionPruebaCompleted As GetAcuseRecepcionPruebaCompletedEventHandler
        
        Public Event GetIdSucursalCompleted As GetIdSucursalCompletedEventHandler
        
        Public Event GetIdSucursalPruebaCompleted As GetIdSucursalPruebaCompletedEventHandler
        
        Public Event ReportarCancelacionCompleted As ReportarCancelacionCompletedEventHandler
        
        Public Event ReportarCancelacionPruebaCompleted As ReportarCancelacionPruebaCompletedEventHandler
        
        ''' <summary>
        ''' Document/literal with wrapped parameters: the request is one element named after the
        ''' operation that holds a parametros child, and the response wrapper carries the Boolean
        ''' result and resultado. Invoke finds this attribute through the method name it is given.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://www.facturaxion.com/GenerarCFDI", RequestNamespace:="http://www.facturaxion.com/", ResponseNamespace:="http://www.facturaxion.com/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GenerarCFDI(ByVal parametros As String, ByRef resultado As String) As Boolean
            ' The string passed to Invoke must equal this method's name, because the base class
            ' finds the method and its SOAP attribute by that name; renaming one without the other
            ' breaks the call. The call blocks until the response arrives. A SOAP fault or
            ' transport error is thrown from here, which leaves resultado with whatever the caller
            ' held before.
            Dim results() As Object = Me.Invoke("GenerarCFDI", New Object() {parametros})
            ' The response array holds the return value at index 0 and the ByRef output at index
            ' 1, in declaration order. With Option Strict Off these casts run late-bound, so a
            ' Nothing element becomes Nothing for resultado and False for the return value.
            resultado = CType(results(1),String)
            Return CType(results(0),Boolean)
        End Function
        
        ''' <summary>
        ''' Convenience overload without a userState; the completion event then reports Nothing as
        ''' its UserState.
        ''' </summary>
        Public Overloads Sub GenerarCFDIAsync(ByVal parametros As String)
            Me.GenerarCFDIAsync(parametros, Nothing)
        End Sub
        
        ''' <summary>
        ''' Returns as soon as the request has started, and the result arrives only through
        ''' GenerarCFDICompleted, so a handler must be attached to observe it. userState is handed
        ''' back in the event arguments and is the key CancelAsync uses to abort this call.
        ''' </summary>
        Public Overloads Sub GenerarCFDIAsync(ByVal parametros As String, ByVal userState As Object)
            ' The delegate is built once and cached in the field, so repeated async calls reuse it
            ' instead of creating a new callback each time.
            If (Me.GenerarCFDIOperationCompleted Is Nothing) Then
                Me.GenerarCFDIOperationCompleted = AddressOf Me.OnGenerarCFDIOperationCompleted
            End If
            ' InvokeAsync packs parametros the same way as the blocking call. When the call ends,
            ' it calls the cached callback with an InvokeCompletedEventArgs.
            Me.InvokeAsync("GenerarCFDI", New Object() {parametros}, Me.GenerarCFDIOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Runs when InvokeAsync finishes, whether the call succeeded, failed or was cancelled. A
        ''' failure arrives as invokeArgs.Error instead of as a thrown exception.
        ''' </summary>
        Private Sub OnGenerarCFDIOperationCompleted(ByVal arg As Object)
            ' GenerarCFDICompletedEvent is the hidden backing field that Visual Basic creates for
            ' the event. Checking it skips building the arguments when no handler is attached.
            If (Not (Me.GenerarCFDICompletedEvent) Is Nothing) Then
                ' The cast relies on InvokeAsync passing InvokeCompletedEventArgs to its callback;
                ' any other argument type would make it throw.
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' Results is passed on unconverted as the raw response array, with the Boolean at
                ' index 0 and resultado at index 1, the same layout the blocking call unpacks.
                RaiseEvent GenerarCFDICompleted(Me, New GenerarCFDICompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Same shape as GenerarCFDI; only the action and the element name differ, so the choice
        ''' between the two is made purely by which method the caller invokes.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://www.facturaxion.com/GenerarCFDIPrueba", RequestNamespace:="http://www.facturaxion.com/", ResponseNamespace:="http://www.facturaxion.com/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GenerarCFDIPrueba(ByVal parametros As String, ByRef resultado As String) As Boolean
            ' Must name GenerarCFDIPrueba exactly. Passing the other operation's name would pick
            ' up that operation's attribute and send the request to the wrong action.
            Dim results() As Object = Me.Invoke("GenerarCFDIPrueba", New Object() {parametros})
            resultado = CType(results(1),String)
            Return CType(results(0),Boolean)
        End Function
        
        Public Overloads Sub GenerarCFDIPruebaAsync(ByVal parametros As String)
            Me.GenerarCFDIPruebaAsync(parametros, Nothing)
        End Sub
        
        ''' <summary>
        ''' Keeps its own cached callback and its own event, so completions of this operation never
        ''' reach GenerarCFDICompleted handlers, even when calls to both are pending on the same
        ''' instance.
        ''' </summary>
        Public Overloads Sub GenerarCFDIPruebaAsync(ByVal parametros As String, ByVal userState As Object)
            If (Me.GenerarCFDIPruebaOperationCompleted Is Nothing) Then
                Me.GenerarCFDIPruebaOperationCompleted = AddressOf Me.OnGenerarCFDIPruebaOperationCompleted
            End If
            Me.InvokeAsync("GenerarCFDIPrueba", New Object() {parametros}, Me.GenerarCFDIPruebaOperationCompleted, userState)
        End Sub
        
        Private Sub OnGenerarCFDIPruebaOperationCompleted(ByVal arg As Object)
            If (Not (Me.GenerarCFDIPruebaCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent GenerarCFDIPruebaCompleted(Me, New GenerarCFDIPruebaCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Single-document operation with the same string in, Boolean and string out contract as
        ''' GenerarCFDI.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://www.facturaxion.com/GenerarTimbre", RequestNamespace:="http://www.facturaxion.com/", ResponseNamespace:="http://www.facturaxion.com/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GenerarTimbre(ByVal parametros As String, ByRef resultado As String) As Boolean
            Dim results() As Object = Me.Invoke("GenerarTimbre", New Object() {parametros})
            resultado = CType(results(1),String)
            Return CType(results(0),Boolean)
        End Function
        
        Public Overloads Sub GenerarTimbreAsync(ByVal parametros As String)
            Me.GenerarTimbreAsync(parametros, Nothing)
        End Sub
        
        ''' <summary>
        ''' CancelAsync receives only a userState and no operation name, so give each pending call a
        ''' distinct userState if it may need to be cancelled individually.
        ''' </summary>
        Public Overloads Sub GenerarTimbreAsync(ByVal parametros As String, ByVal userState As Object)
            If (Me.GenerarTimbreOperationCompleted Is Nothing) Then
                Me.GenerarTimbreOperationCompleted = AddressOf Me.OnGenerarTimbreOperationCompleted
            End If
            Me.InvokeAsync("GenerarTimbre", New Object() {parametros}, Me.GenerarTimbreOperationCompleted, userState)
        End Sub
        
        Private Sub OnGenerarTimbreOperationCompleted(ByVal arg As Object)
            If (Not (Me.GenerarTimbreCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent GenerarTimbreCompleted(Me, New GenerarTimbreCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Batch operation that takes a byte array alongside parametros. Both values are sent as
        ''' children of the wrapper element in the order of the signature.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://www.facturaxion.com/GenerarTimbreLote", RequestNamespace:="http://www.facturaxion.com/", ResponseNamespace:="http://www.facturaxion.com/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GenerarTimbreLote(ByVal parametros As String, <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> ByVal xmlZip() As Byte, <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> ByRef resultadoZip() As Byte) As Boolean
            ' The order of the parameter array must follow the parameter order of the signature,
            ' because Invoke matches values to parameters by position.
            Dim results() As Object = Me.Invoke("GenerarTimbreLote", New Object() {parametros, xmlZip})
            ' Index 1 now holds bytes instead of a string. A Nothing element leaves resultadoZip
            ' as Nothing, so check it before reading its length.
            resultadoZip = CType(results(1),Byte())
            Return CType(results(0),Boolean)
        End Function
        
        Public Overloads Sub GenerarTimbreLoteAsync(ByVal parametros As String, ByVal xmlZip() As Byte)
            Me.GenerarTimbreLoteAsync(parametros, xmlZip, Nothing)
        End Sub
        
        ''' <summary>
        ''' Apart from the extra array argument, this follows the same caching and dispatch pattern
        ''' as the single-document Async methods.
        ''' </summary>
        Public Overloads Sub GenerarTimbreLoteAsync(ByVal parametros As String, ByVal xmlZip() As Byte, ByVal userState As Object)
            If (Me.GenerarTimbreLoteOperationCompleted Is Nothing) Then
                Me.GenerarTimbreLoteOperationCompleted = AddressOf Me.OnGenerarTimbreLoteOperationCompleted
            End If
            Me.InvokeAsync("GenerarTimbreLote", New Object() {parametros, xmlZip}, Me.GenerarTimbreLoteOperationCompleted, userState)
        End Sub
        
        Private Sub OnGenerarTimbreLoteOperationCompleted(ByVal arg As Object)
            If (Not (Me.GenerarTimbreLoteCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' Handlers for this event find the returned bytes at index 1 of the raw results
                ' and the Boolean at index 0.
                RaiseEvent GenerarTimbreLoteCompleted(Me, New GenerarTimbreLoteCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Counterpart of GenerarTimbreLote under its own action; the parameter layout and the
        ''' base64 handling are the same.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://www.facturaxion.com/GenerarTimbreLotePrueba", RequestNamespace:="http://www.facturaxion.com/", ResponseNamespace:="http://www.facturaxion.com/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GenerarTimbreLotePrueba(ByVal parametros As String, <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> ByVal xmlZip() As Byte, <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> ByRef resultadoZip() As Byte) As Boolean
            Dim results() As Object = Me.Invoke("GenerarTimbreLotePrueba", New Object() {parametros, xmlZip})
            ' Same index layout as the batch call above, with the Boolean at 0 and the bytes at 1.
            resultadoZip = CType(results(1),Byte())
            Return CType(results(0),Boolean)
        End Function
        
        Public Overloads Sub GenerarTimbreLotePruebaAsync(ByVal parametros As String, ByVal xmlZip() As Byte)
            Me.GenerarTimbreLotePruebaAsync(parametros, xmlZip, Nothing)
        End Sub
        
        Public Overloads Sub GenerarTimbreLotePruebaAsync(ByVal parametros As String, ByVal xmlZip() As Byte, ByVal userState As Object)
            If (Me.GenerarTimbreLotePruebaOperationCompleted Is Nothing) Then
                Me.GenerarTimbreLotePruebaOperationCompleted = AddressOf Me.OnGenerarTimbreLotePruebaOperationCompleted
            End If
            Me.InvokeAsync("GenerarTimbreLotePrueba", New Object() {parametros, xmlZip}, Me.GenerarTimbreLotePruebaOperationCompleted, userState)
        End Sub
        
        Private Sub OnGenerarTimbreLotePruebaOperationCompleted(ByVal arg As Object)
            If (Not (Me.GenerarTimbreLotePruebaCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent GenerarTimbreLotePruebaCompleted(Me, New GenerarTimbreLotePruebaCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' String in, Boolean and string out, matching GenerarTimbre except for its action and
        ''' element name.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://www.facturaxion.com/GenerarTimbrePrueba", RequestNamespace:="http://www.facturaxion.com/", ResponseNamespace:="http://www.facturaxion.com/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GenerarTimbrePrueba(ByVal parametros As String, ByRef resultado As String) As Boolean
            Dim results() As Object = Me.Invoke("GenerarTimbrePrueba", New Object() {parametros})
            resultado = CType(results(1),String)
            Return CType(results(0),Boolean)
        End Function
        
        Public Overloads Sub GenerarTimbrePruebaAsync(ByVal parametros As String)
            Me.GenerarTimbrePruebaAsync(parametros, Nothing)
        End Sub
        
        Public Overloads Sub GenerarTimbrePruebaAsync(ByVal parametros As String, ByVal userState As Object)
            If (Me.GenerarTimbrePruebaOperationCompleted Is Nothing) Then
                Me.GenerarTimbrePruebaOperationCompleted = AddressOf Me.OnGenerarTimbrePruebaOperationCompleted
            End If
            Me.InvokeAsync("GenerarTimbrePrueba", New Object() {parametros}, Me.GenerarTimbrePruebaOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' InvokeAsync posts this callback through the synchronization context it captured when the
        ''' Async method was called. When that call was made on a UI thread, the event handlers
        ''' therefore run on that same thread.
        ''' </summary>
        Private Sub OnGenerarTimbrePruebaOperationCompleted(ByVal arg As Object)
            If (Not (Me.GenerarTimbrePruebaCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent GenerarTimbrePruebaCompleted(Me, New GenerarTimbrePruebaCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Same single-string contract; the method only unpacks the response and does not inspect
        ''' resultado, so interpreting its content is left to the caller.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://www.facturaxion.com/GetAcuseCancelacion", RequestNamespace:="http://www.facturaxion.com/", ResponseNamespace:="http://www.facturaxion.com/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetAcuseCancelacion(ByVal parametros As String, ByRef resultado As String) As Boolean
            Dim results() As Object = Me.Invoke("GetAcuseCancelacion", New Object() {parametros})
            resultado = CType(results(1),String)
            ' The Boolean is returned exactly as the service sent it. Only exceptions from Invoke
            ' interrupt the method, never a False value.
            Return CType(results(0),Boolean)
        End Function
        
        Public Overloads Sub GetAcuseCancelacionAsync(ByVal parametros As String)
            Me.GetAcuseCancelacionAsync(parametros, Nothing)
        End Sub
        
        Public Overloads Sub GetAcuseCancelacionAsync(ByVal parametros As String, ByVal userState As Object)
            If (Me.GetAcuseCancelacionOperationCompleted Is Nothing) Then
                Me.GetAcuseCancelacionOperationCompleted = AddressOf Me.OnGetAcuseCancelacionOperationCompleted
            End If
            Me.InvokeAsync("GetAcuseCancelacion", New Object() {parametros}, Me.GetAcuseCancelacionOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Each operation's callback is private and tied to one event, so subscribers choose
        ''' operations by the event they attach to and never by inspecting the arguments.
        ''' </summary>
        Private Sub OnGetAcuseCancelacionOperationCompleted(ByVal arg As Object)
            If (Not (Me.GetAcuseCancelacionCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent GetAcuseCancelacionCompleted(Me, New GetAcuseCancelacionCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Sent under its own action; otherwise identical in parameters and result handling to
        ''' GetAcuseCancelacion.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://www.facturaxion.com/GetAcuseCancelacionPrueba", RequestNamespace:="http://www.facturaxion.com/", ResponseNamespace:="http://www.facturaxion.com/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetAcuseCancelacionPrueba(ByVal parametros As String, ByRef resultado As String) As Boolean
            Dim results() As Object = Me.Invoke("GetAcuseCancelacionPrueba", New Object() {parametros})
            resultado = CType(results(1),String)
            Return CType(results(0),Boolean)
        End Function
        
        Public Overloads Sub GetAcuseCancelacionPruebaAsync(ByVal parametros As String)
            Me.GetAcuseCancelacionPruebaAsync(parametros, Nothing)
        End Sub
        
        Public Overloads Sub GetAcuseCancelacionPruebaAsync(ByVal parametros As String, ByVal userState As Object)
            If (Me.GetAcuseCancelacionPruebaOperationCompleted Is Nothing) Then
                Me.GetAcuseCancelacionPruebaOperationCompleted = AddressOf Me.OnGetAcuseCancelacionPruebaOperationCompleted
            End If
            Me.InvokeAsync("GetAcuseCancelacionPrueba", New Object() {parametros}, Me.GetAcuseCancelacionPruebaOperationCompleted, userState)
        End Sub
        
        Private Sub OnGetAcuseCancelacionPruebaOperationCompleted(ByVal arg As Object)
            If (Not (Me.GetAcuseCancelacionPruebaCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent GetAcuseCancelacionPruebaCompleted(Me, New GetAcuseCancelacionPruebaCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Single-string request whose output string comes back in the second slot of the response
        ''' array.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://www.facturaxion.com/GetAcuseRecepcion", RequestNamespace:="http://www.facturaxion.com/", ResponseNamespace:="http://www.facturaxion.com/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetAcuseRecepcion(ByVal parametros As String, ByRef resultado As String) As Boolean
            Dim results() As Object = Me.Invoke("GetAcuseRecepcion", New Object() {parametros})
            resultado = CType(results(1),String)
            Return CType(results(0),Boolean)
        End Function
        
        Public Overloads Sub GetAcuseRecepcionAsync(ByVal parametros As String)
            Me.GetAcuseRecepcionAsync(parametros, Nothing)
        End Sub
        
        ''' <summary>
        ''' Starting a second GetAcuseRecepcionAsync call while one is pending raises two separate
        ''' GetAcuseRecepcionCompleted events, which handlers tell apart by UserState.
        ''' </summary>
        Public Overloads Sub GetAcuseRecepcionAsync(ByVal parametros As String, ByVal userState As Object)
            If (Me.GetAcuseRecepcionOperationCompleted Is Nothing) Then
                Me.GetAcuseRecepcionOperationCompleted = AddressOf Me.OnGetAcuseRecepcionOperationCompleted
            End If
            Me.InvokeAsync("GetAcuseRecepcion", New Object() {parametros}, Me.GetAcuseRecepcionOperationCompleted, userState)
        End Sub
        
        Private Sub OnGetAcuseRecepcionOperationCompleted(ByVal arg As Object)
            If (Not (Me.GetAcuseRecepcionCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent GetAcuseRecepcionCompleted(Me, New GetAcuseRecepcionCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Paired operation with its own action; swapping between the two only changes which method
        ''' name reaches Invoke.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://www.facturaxion.com/GetAcuseRecepcionPrueba", RequestNamespace:="http://www.facturaxion.com/", ResponseNamespace:="http://www.facturaxion.com/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetAcuseRecepcionPrueba(ByVal parametros As String, ByRef resultado As String) As Boolean
            Dim results() As Object = Me.Invoke("GetAcuseRecepcionPrueba", New Object() {parametros})
            resultado = CType(results(1),String)
            Return CType(results(0),Boolean)
        End Function
        
        Public Overloads Sub GetAcuseRecepcionPruebaAsync(ByVal parametros As String)
            Me.GetAcuseRecepcionPruebaAsync(parametros, Nothing)
        End Sub
        
        Public Overloads Sub GetAcuseRecepcionPruebaAsync(ByVal parametros As String, ByVal userState As Object)
            If (Me.GetAcuseRecepcionPruebaOperationCompleted Is Nothing) Then
                Me.GetAcuseRecepcionPruebaOperationCompleted = AddressOf Me.OnGetAcuseRecepcionPruebaOperationCompleted
            End If
            Me.InvokeAsync("GetAcuseRecepcionPrueba", New Object() {parametros}, Me.GetAcuseRecepcionPruebaOperationCompleted, userState)
        End Sub
        
        Private Sub OnGetAcuseRecepcionPruebaOperationCompleted(ByVal arg As Object)
            If (Not (Me.GetAcuseRecepcionPruebaCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent GetAcuseRecepcionPruebaCompleted(Me, New GetAcuseRecepcionPruebaCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Same request and response shape as the other single-string operations: parametros goes
        ''' out, and a Boolean plus resultado come back.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://www.facturaxion.com/GetIdSucursal", RequestNamespace:="http://www.facturaxion.com/", ResponseNamespace:="http://www.facturaxion.com/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetIdSucursal(ByVal parametros As String, ByRef resultado As String) As Boolean
            Dim results() As Object = Me.Invoke("GetIdSucursal", New Object() {parametros})
            resultado = CType(results(1),String)
            Return CType(results(0),Boolean)
        End Function
        
        Public Overloads Sub GetIdSucursalAsync(ByVal parametros As String)
            Me.GetIdSucursalAsync(parametros, Nothing)
        End Sub
        
        Public Overloads Sub GetIdSucursalAsync(ByVal parametros As String, ByVal userState As Object)
            If (Me.GetIdSucursalOperationCompleted Is Nothing) Then
                Me.GetIdSucursalOperationCompleted = AddressOf Me.OnGetIdSucursalOperationCompleted
            End If
            Me.InvokeAsync("GetIdSucursal", New Object() {parametros}, Me.GetIdSucursalOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' As in every callback here, nothing is raised if no handler is attached when the call
        ''' completes, and that call's outcome is then discarded.
        ''' </summary>
        Private Sub OnGetIdSucursalOperationCompleted(ByVal arg As Object)
            If (Not (Me.GetIdSucursalCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent GetIdSucursalCompleted(Me, New GetIdSucursalCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Counterpart of GetIdSucursal under its own action and element name.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://www.facturaxion.com/GetIdSucursalPrueba", RequestNamespace:="http://www.facturaxion.com/", ResponseNamespace:="http://www.facturaxion.com/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetIdSucursalPrueba(ByVal parametros As String, ByRef resultado As String) As Boolean
            Dim results() As Object = Me.Invoke("GetIdSucursalPrueba", New Object() {parametros})
            resultado = CType(results(1),String)
            Return CType(results(0),Boolean)
        End Function
        
        Public Overloads Sub GetIdSucursalPruebaAsync(ByVal parametros As String)
            Me.GetIdSucursalPruebaAsync(parametros, Nothing)
        End Sub
        
        Public Overloads Sub GetIdSucursalPruebaAsync(ByVal parametros As String, ByVal userState As Object)
            If (Me.GetIdSucursalPruebaOperationCompleted Is Nothing) Then
                Me.GetIdSucursalPruebaOperationCompleted = AddressOf Me.OnGetIdSucursalPruebaOperationCompleted
            End If
            Me.InvokeAsync("GetIdSucursalPrueba", New Object() {parametros}, Me.GetIdSucursalPruebaOperationCompleted, userState)
        End Sub
        
        Private Sub OnGetIdSucursalPruebaOperationCompleted(ByVal arg As Object)
            If (Not (Me.GetIdSucursalPruebaCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent GetIdSucursalPruebaCompleted(Me, New GetIdSucursalPruebaCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Same contract as the other single-string operations; a fault from the service surfaces
        ''' as an exception from Invoke, not as a False return.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://www.facturaxion.com/ReportarCancelacion", RequestNamespace:="http://www.facturaxion.com/", ResponseNamespace:="http://www.facturaxion.com/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function ReportarCancelacion(ByVal parametros As String, ByRef resultado As String) As Boolean
            Dim results() As Object = Me.Invoke("ReportarCancelacion", New Object() {parametros})
            resultado = CType(results(1),String)
            Return CType(results(0),Boolean)
        End Function
        
        Public Overloads Sub ReportarCancelacionAsync(ByVal parametros As String)
            Me.ReportarCancelacionAsync(parametros, Nothing)
        End Sub
        
        ''' <summary>
        ''' The callback field is assigned without locking. Concurrent first calls from several
        ''' threads may each build a delegate, and whichever assignment lands last is kept.
        ''' </summary>
        Public Overloads Sub ReportarCancelacionAsync(ByVal parametros As String, ByVal userState As Object)
            If (Me.ReportarCancelacionOperationCompleted Is Nothing) Then
                Me.ReportarCancelacionOperationCompleted = AddressOf Me.OnReportarCancelacionOperationCompleted
            End If
            Me.InvokeAsync("ReportarCancelacion", New Object() {parametros}, Me.ReportarCancelacionOperationCompleted, userState)
        End Sub
        
        Private Sub OnReportarCancelacionOperationCompleted(ByVal arg As Object)
            If (Not (Me.ReportarCancelacionCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent ReportarCancelacionCompleted(Me, New ReportarCancelacionCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Counterpart of ReportarCancelacion under its own action, and the last of the fourteen
        ''' operations.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://www.facturaxion.com/ReportarCancelacionPrueba", RequestNamespace:="http://www.facturaxion.com/", ResponseNamespace:="http://www.facturaxion.com/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function ReportarCancelacionPrueba(ByVal parametros As String, ByRef resultado As String) As Boolean
            Dim results() As Object = Me.Invoke("ReportarCancelacionPrueba", New Object() {parametros})
            resultado = CType(results(1),String)
            Return CType(results(0),Boolean)
        End Function
        
        Public Overloads Sub ReportarCancelacionPruebaAsync(ByVal parametros As String)
            Me.ReportarCancelacionPruebaAsync(parametros, Nothing)
        End Sub
        
        Public Overloads Sub ReportarCancelacionPruebaAsync(ByVal parametros As String, ByVal userState As Object)
            If (Me.ReportarCancelacionPruebaOperationCompleted Is Nothing) Then
                Me.ReportarCancelacionPruebaOperationCompleted = AddressOf Me.OnReportarCancelacionPruebaOperationCompleted
            End If
            Me.InvokeAsync("ReportarCancelacionPrueba", New Object() {parametros}, Me.ReportarCancelacionPruebaOperationCompleted, userState)
        End Sub
        
        Private Sub OnReportarCancelacionPruebaOperationCompleted(ByVal arg As Object)
            ' Events raised here pass Me as the sender, so one handler shared by several client
            ' instances can tell which instance finished.
            If (Not (Me.ReportarCancelacionPruebaCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent ReportarCancelacionPruebaCompleted(Me, New ReportarCancelacionPruebaCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Forwards to the base class, which aborts the pending call registered under userState;
        ''' that call's event then reports it as cancelled. One method covers every operation,
        ''' because calls are found by userState alone.
        ''' </summary>
        Public Shadows Sub CancelAsync(ByVal userState As Object)
            MyBase.CancelAsync(userState)
        End Sub
        
        ''' <summary>
        ''' Decides whether an endpoint counts as local for the credential rule used by the
        ''' constructor and the Url setter.
        ''' </summary>
        Private Function IsLocalFileSystemWebService(ByVal url As String) As Boolean
            ' A missing URL counts as not local. With no endpoint in settings, the constructor
            ' therefore takes its Else branch and marks the credential setting as explicit.
            If ((url Is Nothing)  _
                        OrElse (url Is String.Empty)) Then
                Return false
            End If
            ' New Uri throws UriFormatException for a relative or malformed string, and that
            ' exception propagates out of the constructor or the Url setter.
            Dim wsUri As System.Uri = New System.Uri(url)
            If ((wsUri.Port >= 1024)  _
                        AndAlso (String.Compare(wsUri.Host, "localHost", System.StringComparison.OrdinalIgnoreCase) = 0)) Then
                Return true
            End If
            Return false
        End Function
    End Class
    
End Namespace

Option Strict Off
Option Explicit On

Imports System
Imports System.ComponentModel
Imports System.Diagnostics
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace XMLGenerador.wsFac

    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.7.2556.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Web.Services.WebServiceBindingAttribute(Name:="TimbreFiscalDigitalSoap", [Namespace]:="http://www.facturaxion.com/")>  _
    Public Class TimbreFiscalDigital
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol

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

        Private useDefaultCredentialsSetExplicitly As Boolean

        ''' <summary>
        ''' The constructor takes the endpoint from application settings. It turns on default
        ''' Windows credentials only when that endpoint is on localhost at a port of 1024 or higher,
        ''' and marks that choice as a default rather than a caller's decision.
        ''' </summary>
        Public Sub New()
            MyBase.New
            ' This assignment goes through the shadowed Url setter. The local check there runs
            ' against MyBase.Url, which is not yet set from settings, so no credential change
            ' happens at this point.
            Me.Url = Global.My.MySettings.Default.SW000224_WELVADOR_TimbreFiscalDigital
            ' An endpoint URL that System.Uri cannot parse throws here. The exception comes from
            ' IsLocalFileSystemWebService and escapes the constructor.
            If (Me.IsLocalFileSystemWebService(Me.Url) = true) Then
                Me.UseDefaultCredentials = true
                ' The order matters here. The UseDefaultCredentials setter on the line above sets
                ' the explicit flag to True, and this line clears it again so a later Url change
                ' may still undo the default.
                Me.useDefaultCredentialsSetExplicitly = false
            Else
                ' Non-local endpoints count as explicitly configured. Later Url changes will
                ' therefore never touch UseDefaultCredentials for this instance.
                Me.useDefaultCredentialsSetExplicitly = true
            End If
        End Sub

        ''' <summary>
        ''' Shadows the base Url so that moving between endpoints can also adjust the credential
        ''' default. Reads pass straight through to the base property.
        ''' </summary>
        Public Shadows Property Url() As String
            Get
                Return MyBase.Url
            End Get
            Set
                ' All three conditions must hold: the current URL is local, the credentials were
                ' only defaulted, and the new URL is not local. For example, a proxy built for a
                ' localhost endpoint at port 8080 and then pointed at a remote host stops sending
                ' default credentials.
                If (((Me.IsLocalFileSystemWebService(MyBase.Url) = true)  _
                            AndAlso (Me.useDefaultCredentialsSetExplicitly = false))  _
                            AndAlso (Me.IsLocalFileSystemWebService(value) = false)) Then
                    ' Writes the base property directly instead of the shadowed one. The explicit
                    ' flag stays False, so switching back and forth keeps being treated as
                    ' defaulting.
                    MyBase.UseDefaultCredentials = false
                End If
                ' The URL is stored after the credential adjustment. This is why the check above
                ' compares the old URL, read from MyBase.Url, with the incoming value.
                MyBase.Url = value
            End Set
        End Property

        ''' <summary>
        ''' Shadows the base property so that any assignment by a caller is recorded as explicit.
        ''' After that, the Url setter leaves credentials alone.
        ''' </summary>
        Public Shadows Property UseDefaultCredentials() As Boolean
            Get
                Return MyBase.UseDefaultCredentials
            End Get
            Set
                MyBase.UseDefaultCredentials = value
                ' Setting the flag makes a caller's choice, True or False, survive later Url
                ' changes.
                Me.useDefaultCredentialsSetExplicitly = true
            End Set
        End Property

        ''' <summary>
        ''' The async completion events are raised from the private On...OperationCompleted
        ''' callbacks. InvokeAsync posts those callbacks through the synchronization context
        ''' captured when the call started, so with a Windows Forms caller the handlers run on the
        ''' UI thread.
        ''' </summary>
        Public Event GenerarCFDICompleted As GenerarCFDICompletedEventHandler

        Public Event GenerarCFDIPruebaCompleted As GenerarCFDIPruebaCompletedEventHandler

        Public Event GenerarTimbreCompleted As GenerarTimbreCompletedEventHandler

        ''' <summary>
        ''' The batch events carry zip bytes rather than a result string. Their event-args types are
        ''' built from the same four values the other callbacks pass: results, error, cancelled flag
        ''' and user state.
        ''' </summary>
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
        ''' Wrapped document/literal binding: the request is one element named after the operation,
        ''' holding parametros. The response carries the Boolean return value followed by the
        ''' resultado out value.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://www.facturaxion.com/GenerarCFDI", RequestNamespace:="http://www.facturaxion.com/", ResponseNamespace:="http://www.facturaxion.com/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GenerarCFDI(ByVal parametros As String, ByRef resultado As String) As Boolean
            ' Invoke serializes the request, posts it to Url and blocks until the reply arrives. A
            ' SOAP fault or transport error surfaces as an exception, and in that case resultado
            ' keeps whatever the caller passed in.
            Dim results() As Object = Me.Invoke("GenerarCFDI", New Object() {parametros})
            ' The results array is ordered return value first, then out parameters. Index 1 is
            ' therefore resultado and index 0 is the Boolean.
            resultado = CType(results(1),String)
            Return CType(results(0),Boolean)
        End Function

        ''' <summary>
        ''' Without a user state, only one pending GenerarCFDI call on this instance can be told
        ''' apart from others, and CancelAsync cannot single it out.
        ''' </summary>
        Public Overloads Sub GenerarCFDIAsync(ByVal parametros As String)
            Me.GenerarCFDIAsync(parametros, Nothing)
        End Sub

        ''' <summary>
        ''' Starts the call and returns at once. The outcome arrives later through the
        ''' GenerarCFDICompleted event, tagged with userState.
        ''' </summary>
        Public Overloads Sub GenerarCFDIAsync(ByVal parametros As String, ByVal userState As Object)
            ' The callback delegate is created on first use and then reused for every later async
            ' call of this operation.
            If (Me.GenerarCFDIOperationCompleted Is Nothing) Then
                Me.GenerarCFDIOperationCompleted = AddressOf Me.OnGenerarCFDIOperationCompleted
            End If
            ' The argument array must match the parameter order of the synchronous signature,
            ' because the same serializer metadata is used to build the request.
            Me.InvokeAsync("GenerarCFDI", New Object() {parametros}, Me.GenerarCFDIOperationCompleted, userState)
        End Sub

        ''' <summary>
        ''' Runs once InvokeAsync finishes, whether it succeeded, failed or was cancelled, and
        ''' forwards the outcome to subscribers.
        ''' </summary>
        Private Sub OnGenerarCFDIOperationCompleted(ByVal arg As Object)
            ' The base class always passes InvokeCompletedEventArgs here, so the cast does not
            ' fail for calls started by this class.
            Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
            ' Results stays unread when Error is set or Cancelled is True. Handlers should check
            ' those before reading the result.
            RaiseEvent GenerarCFDICompleted(Me, New GenerarCFDICompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
        End Sub

        ''' <summary>
        ''' Same request and reply shape as GenerarCFDI, sent under the test operation name and SOAP
        ''' action. Only the operation name differs; the endpoint is still the one in Url.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://www.facturaxion.com/GenerarCFDIPrueba", RequestNamespace:="http://www.facturaxion.com/", ResponseNamespace:="http://www.facturaxion.com/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GenerarCFDIPrueba(ByVal parametros As String, ByRef resultado As String) As Boolean
            Dim results() As Object = Me.Invoke("GenerarCFDIPrueba", New Object() {parametros})
            resultado = CType(results(1),String)
            Return CType(results(0),Boolean)
        End Function

        Public Overloads Sub GenerarCFDIPruebaAsync(ByVal parametros As String)
            Me.GenerarCFDIPruebaAsync(parametros, Nothing)
        End Sub

        Public Overloads Sub GenerarCFDIPruebaAsync(ByVal parametros As String, ByVal userState As Object)
            If (Me.GenerarCFDIPruebaOperationCompleted Is Nothing) Then
                Me.GenerarCFDIPruebaOperationCompleted = AddressOf Me.OnGenerarCFDIPruebaOperationCompleted
            End If
            Me.InvokeAsync("GenerarCFDIPrueba", New Object() {parametros}, Me.GenerarCFDIPruebaOperationCompleted, userState)
        End Sub

        Private Sub OnGenerarCFDIPruebaOperationCompleted(ByVal arg As Object)
            Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
            RaiseEvent GenerarCFDIPruebaCompleted(Me, New GenerarCFDIPruebaCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
        End Sub

        ''' <summary>
        ''' Stamps one document. parametros goes out as a string, and the service answers with a
        ''' success flag plus a result string in resultado.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://www.facturaxion.com/GenerarTimbre", RequestNamespace:="http://www.facturaxion.com/", ResponseNamespace:="http://www.facturaxion.com/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GenerarTimbre(ByVal parametros As String, ByRef resultado As String) As Boolean
            ' Blocking call. Any exception from Invoke leaves resultado unassigned by this method.
            Dim results() As Object = Me.Invoke("GenerarTimbre", New Object() {parametros})
            resultado = CType(results(1),String)
            Return CType(results(0),Boolean)
        End Function

        ''' <summary>
        ''' Shorthand that starts the stamp call with no user state. Completion is reported through
        ''' GenerarTimbreCompleted.
        ''' </summary>
        Public Overloads Sub GenerarTimbreAsync(ByVal parametros As String)
            Me.GenerarTimbreAsync(parametros, Nothing)
        End Sub

        ''' <summary>
        ''' Each call queues a separate request. Passing a distinct userState lets a handler match
        ''' each completion to its call and lets CancelAsync target one of them.
        ''' </summary>
        Public Overloads Sub GenerarTimbreAsync(ByVal parametros As String, ByVal userState As Object)
            If (Me.GenerarTimbreOperationCompleted Is Nothing) Then
                Me.GenerarTimbreOperationCompleted = AddressOf Me.OnGenerarTimbreOperationCompleted
            End If
            Me.InvokeAsync("GenerarTimbre", New Object() {parametros}, Me.GenerarTimbreOperationCompleted, userState)
        End Sub

        Private Sub OnGenerarTimbreOperationCompleted(ByVal arg As Object)
            Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
            RaiseEvent GenerarTimbreCompleted(Me, New GenerarTimbreCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
        End Sub

        ''' <summary>
        ''' The batch operation sends the zip as a base64Binary element alongside parametros, and
        ''' receives another base64-encoded zip back in resultadoZip.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://www.facturaxion.com/GenerarTimbreLote", RequestNamespace:="http://www.facturaxion.com/", ResponseNamespace:="http://www.facturaxion.com/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GenerarTimbreLote(ByVal parametros As String, <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> ByVal xmlZip() As Byte, <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> ByRef resultadoZip() As Byte) As Boolean
            ' The byte array is serialized as base64 text, so the request body grows to about four
            ' thirds of the zip size. For example, a 30,000-byte zip becomes 40,000 characters.
            Dim results() As Object = Me.Invoke("GenerarTimbreLote", New Object() {parametros, xmlZip})
            ' The reply's second element is decoded from base64 into a new byte array, which
            ' becomes resultadoZip.
            resultadoZip = CType(results(1),Byte())
            Return CType(results(0),Boolean)
        End Function

        Public Overloads Sub GenerarTimbreLoteAsync(ByVal parametros As String, ByVal xmlZip() As Byte)
            Me.GenerarTimbreLoteAsync(parametros, xmlZip, Nothing)
        End Sub

        ''' <summary>
        ''' Asynchronous batch submission. The zip array is only read when the request is
        ''' serialized, so changing it before completion can alter what is sent.
        ''' </summary>
        Public Overloads Sub GenerarTimbreLoteAsync(ByVal parametros As String, ByVal xmlZip() As Byte, ByVal userState As Object)
            If (Me.GenerarTimbreLoteOperationCompleted Is Nothing) Then
                Me.GenerarTimbreLoteOperationCompleted = AddressOf Me.OnGenerarTimbreLoteOperationCompleted
            End If
            ' Both inputs go into the argument array in signature order: parametros, then xmlZip.
            Me.InvokeAsync("GenerarTimbreLote", New Object() {parametros, xmlZip}, Me.GenerarTimbreLoteOperationCompleted, userState)
        End Sub

        ''' <summary>
        ''' Wraps the batch outcome for GenerarTimbreLoteCompleted. A handler reads the returned zip
        ''' from the event args only when the call did not fail.
        ''' </summary>
        Private Sub OnGenerarTimbreLoteOperationCompleted(ByVal arg As Object)
            Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
            RaiseEvent GenerarTimbreLoteCompleted(Me, New GenerarTimbreLoteCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
        End Sub

        ''' <summary>
        ''' Test counterpart of the batch operation, with identical base64 zip handling in both
        ''' directions.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://www.facturaxion.com/GenerarTimbreLotePrueba", RequestNamespace:="http://www.facturaxion.com/", ResponseNamespace:="http://www.facturaxion.com/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GenerarTimbreLotePrueba(ByVal parametros As String, <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> ByVal xmlZip() As Byte, <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> ByRef resultadoZip() As Byte) As Boolean
            Dim results() As Object = Me.Invoke("GenerarTimbreLotePrueba", New Object() {parametros, xmlZip})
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
            Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
            RaiseEvent GenerarTimbreLotePruebaCompleted(Me, New GenerarTimbreLotePruebaCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
        End Sub

        ''' <summary>
        ''' Test counterpart of GenerarTimbre. It sends parametros and returns a flag and a result
        ''' string, just as the live call does.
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

        Private Sub OnGenerarTimbrePruebaOperationCompleted(ByVal arg As Object)
            Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
            RaiseEvent GenerarTimbrePruebaCompleted(Me, New GenerarTimbrePruebaCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
        End Sub

        ''' <summary>
        ''' Fetches the cancellation acknowledgement. The Boolean reports the service's success
        ''' flag, and the acknowledgement text comes back in resultado.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://www.facturaxion.com/GetAcuseCancelacion", RequestNamespace:="http://www.facturaxion.com/", ResponseNamespace:="http://www.facturaxion.com/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetAcuseCancelacion(ByVal parametros As String, ByRef resultado As String) As Boolean
            ' As with every synchronous call here, a network failure or SOAP fault throws instead
            ' of returning False.
            Dim results() As Object = Me.Invoke("GetAcuseCancelacion", New Object() {parametros})
            resultado = CType(results(1),String)
            Return CType(results(0),Boolean)
        End Function

        Public Overloads Sub GetAcuseCancelacionAsync(ByVal parametros As String)
            Me.GetAcuseCancelacionAsync(parametros, Nothing)
        End Sub

        ''' <summary>
        ''' Async form of the cancellation-acknowledgement request. Its result is raised through
        ''' GetAcuseCancelacionCompleted.
        ''' </summary>
        Public Overloads Sub GetAcuseCancelacionAsync(ByVal parametros As String, ByVal userState As Object)
            If (Me.GetAcuseCancelacionOperationCompleted Is Nothing) Then
                Me.GetAcuseCancelacionOperationCompleted = AddressOf Me.OnGetAcuseCancelacionOperationCompleted
            End If
            Me.InvokeAsync("GetAcuseCancelacion", New Object() {parametros}, Me.GetAcuseCancelacionOperationCompleted, userState)
        End Sub

        Private Sub OnGetAcuseCancelacionOperationCompleted(ByVal arg As Object)
            Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
            RaiseEvent GetAcuseCancelacionCompleted(Me, New GetAcuseCancelacionCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
        End Sub

        ''' <summary>
        ''' Test counterpart of GetAcuseCancelacion, with the same parameter and reply layout.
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
            Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
            RaiseEvent GetAcuseCancelacionPruebaCompleted(Me, New GetAcuseCancelacionPruebaCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
        End Sub

        ''' <summary>
        ''' Fetches the receipt acknowledgement. resultado is filled from the second element of the
        ''' reply.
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

        Public Overloads Sub GetAcuseRecepcionAsync(ByVal parametros As String, ByVal userState As Object)
            If (Me.GetAcuseRecepcionOperationCompleted Is Nothing) Then
                Me.GetAcuseRecepcionOperationCompleted = AddressOf Me.OnGetAcuseRecepcionOperationCompleted
            End If
            Me.InvokeAsync("GetAcuseRecepcion", New Object() {parametros}, Me.GetAcuseRecepcionOperationCompleted, userState)
        End Sub

        Private Sub OnGetAcuseRecepcionOperationCompleted(ByVal arg As Object)
            Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
            RaiseEvent GetAcuseRecepcionCompleted(Me, New GetAcuseRecepcionCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
        End Sub

        ''' <summary>
        ''' Test counterpart of GetAcuseRecepcion.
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
            Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
            RaiseEvent GetAcuseRecepcionPruebaCompleted(Me, New GetAcuseRecepcionPruebaCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
        End Sub

        ''' <summary>
        ''' Looks up the branch id. The id is returned as a string in resultado, and the Boolean
        ''' reports whether the lookup succeeded.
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

        ''' <summary>
        ''' Async branch-id lookup. The callback delegate is created once per instance, like the
        ''' other operations' delegates.
        ''' </summary>
        Public Overloads Sub GetIdSucursalAsync(ByVal parametros As String, ByVal userState As Object)
            If (Me.GetIdSucursalOperationCompleted Is Nothing) Then
                Me.GetIdSucursalOperationCompleted = AddressOf Me.OnGetIdSucursalOperationCompleted
            End If
            Me.InvokeAsync("GetIdSucursal", New Object() {parametros}, Me.GetIdSucursalOperationCompleted, userState)
        End Sub

        Private Sub OnGetIdSucursalOperationCompleted(ByVal arg As Object)
            Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
            RaiseEvent GetIdSucursalCompleted(Me, New GetIdSucursalCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
        End Sub

        ''' <summary>
        ''' Test counterpart of GetIdSucursal.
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
            Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
            RaiseEvent GetIdSucursalPruebaCompleted(Me, New GetIdSucursalPruebaCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
        End Sub

        ''' <summary>
        ''' Reports a cancellation to the service. The service's reply text is placed in resultado.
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
        ''' Async cancellation report. Completion is raised through ReportarCancelacionCompleted
        ''' with the caller's userState.
        ''' </summary>
        Public Overloads Sub ReportarCancelacionAsync(ByVal parametros As String, ByVal userState As Object)
            If (Me.ReportarCancelacionOperationCompleted Is Nothing) Then
                Me.ReportarCancelacionOperationCompleted = AddressOf Me.OnReportarCancelacionOperationCompleted
            End If
            Me.InvokeAsync("ReportarCancelacion", New Object() {parametros}, Me.ReportarCancelacionOperationCompleted, userState)
        End Sub

        Private Sub OnReportarCancelacionOperationCompleted(ByVal arg As Object)
            Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
            RaiseEvent ReportarCancelacionCompleted(Me, New ReportarCancelacionCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
        End Sub

        ''' <summary>
        ''' Test counterpart of ReportarCancelacion.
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

        ''' <summary>
        ''' Async form of the test cancellation report. It follows the same lazy-delegate pattern as
        ''' the other async operations.
        ''' </summary>
        Public Overloads Sub ReportarCancelacionPruebaAsync(ByVal parametros As String, ByVal userState As Object)
            If (Me.ReportarCancelacionPruebaOperationCompleted Is Nothing) Then
                Me.ReportarCancelacionPruebaOperationCompleted = AddressOf Me.OnReportarCancelacionPruebaOperationCompleted
            End If
            Me.InvokeAsync("ReportarCancelacionPrueba", New Object() {parametros}, Me.ReportarCancelacionPruebaOperationCompleted, userState)
        End Sub

        ''' <summary>
        ''' The last of the completion relays. Like the others, it only repackages the base class's
        ''' result for its own event.
        ''' </summary>
        Private Sub OnReportarCancelacionPruebaOperationCompleted(ByVal arg As Object)
            Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
            RaiseEvent ReportarCancelacionPruebaCompleted(Me, New ReportarCancelacionPruebaCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
        End Sub

        ''' <summary>
        ''' Cancels the pending async call started with the same userState object. Its completion
        ''' event still fires, with Cancelled set to True.
        ''' </summary>
        Public Shadows Sub CancelAsync(ByVal userState As Object)
            ' Forwards directly to the base implementation. Calls started with a Nothing user
            ' state are matched by that same Nothing key.
            MyBase.CancelAsync(userState)
        End Sub

        ''' <summary>
        ''' Decides whether a URL counts as a local service for the credential default. Only the
        ''' host name and port are examined, never the path.
        ''' </summary>
        Private Function IsLocalFileSystemWebService(ByVal url As String) As Boolean
            ' A missing URL counts as not local. This is what makes the check in the constructor
            ' harmless before any URL has been assigned.
            If ((url Is Nothing)  _
                        OrElse (url Is String.Empty)) Then
                Return false
            End If
            ' The System.Uri constructor throws on relative or malformed strings. Callers of this
            ' method, including the Url setter, see that exception.
            Dim wsUri As System.Uri = New System.Uri(url)
            If ((wsUri.Port >= 1024)  _
                        AndAlso (String.Compare(wsUri.Host, "localHost", System.StringComparison.OrdinalIgnoreCase) = 0)) Then
                Return true
            End If
            ' Every URL not matched above, including remote hosts and low ports, is treated as a
            ' non-local service.
            Return false
        End Function
    End Class

End Namespace

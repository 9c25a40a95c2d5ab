' Stand-in for the SW (SmarterWeb) stamping service client library: an HTTP client of the SW
' stand-in server at the base URL the caller passes.
'
' Protocol (plain JSON over HTTP, UTF-8; every answer, whatever its HTTP status, has the form
' {"status": "success" | "error", "message": "...", "messageDetail": "...", "data": {...}}):
'   POST {base}/security/authenticate  {"user": "...", "password": "..."}
'        -> data {"token": "..."}; later calls send the header "Authorization: Bearer <token>".
'   GET  {base}/account/balance        -> data {"saldoTimbres": n}
'   POST {base}/cfdi/stamp             {"xml": "<cfdi:Comprobante ...>"}
'        -> data {"cfdi": "<stamped CFDI>"}
'   POST {base}/cfdi/cancel            {"rfc": "...", "uuid": "...", "motivo": "02"}
'        -> data {"acuse": "<Acuse .../>"}
' A failure (HTTP error, no connection, status "error") comes back as a response with status
' "error", the message, and data Nothing; the client never throws.
Imports System.IO
Imports System.Net
Imports System.Text
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq

Namespace SW.Services

    Public Class Response(Of TData)
        Public status As String
        Public message As String
        Public messageDetail As String
        Public data As TData
    End Class

    Public MustInherit Class Services
        Private ReadOnly url, user, password As String
        Private token As String

        Protected Sub New(ByVal url As String, ByVal user As String, ByVal password As String)
            Me.url = url.TrimEnd("/"c)
            Me.user = user
            Me.password = password
        End Sub

        ''' <summary>Sends the request (body Nothing = GET) and reads the JSON answer into T.</summary>
        Protected Function Send(Of T As {Response(Of TData), New}, TData)(ByVal path As String, ByVal body As Object) As T
            Try
                If token Is Nothing AndAlso path <> "/security/authenticate" Then
                    Dim auth = Send(Of Response(Of JObject), JObject)("/security/authenticate", New With {.user = user, .password = password})
                    If auth.data Is Nothing Then Return New T With {.status = "error", .message = auth.message, .messageDetail = auth.messageDetail}
                    token = CStr(auth.data("token"))
                End If
                Dim request = CType(WebRequest.Create(url & path), HttpWebRequest)
                If token IsNot Nothing Then request.Headers(HttpRequestHeader.Authorization) = "Bearer " & token
                request.Accept = "application/json"
                If body Is Nothing Then
                    request.Method = "GET"
                Else
                    request.Method = "POST"
                    request.ContentType = "application/json; charset=utf-8"
                    Dim bytes = Encoding.UTF8.GetBytes(JsonConvert.SerializeObject(body))
                    Using s = request.GetRequestStream()
                        s.Write(bytes, 0, bytes.Length)
                    End Using
                End If
                Dim response As HttpWebResponse
                Try
                    response = CType(request.GetResponse(), HttpWebResponse)
                Catch ex As WebException When ex.Response IsNot Nothing
                    response = CType(ex.Response, HttpWebResponse)
                End Try
                Using reader As New StreamReader(response.GetResponseStream(), Encoding.UTF8)
                    Dim text = reader.ReadToEnd()
                    Dim result As T = Nothing
                    Try
                        result = JsonConvert.DeserializeObject(Of T)(text)
                    Catch ex As JsonException
                    End Try
                    If result Is Nothing Then result = New T With {.status = "error", .message = CInt(response.StatusCode) & " " & response.StatusDescription, .messageDetail = text}
                    If result.status <> "success" Then
                        result.status = "error"
                        result.data = Nothing
                    End If
                    response.Close()
                    Return result
                End Using
            Catch ex As Exception
                Return New T With {.status = "error", .message = ex.Message}
            End Try
        End Function
    End Class

End Namespace

Namespace SW.Services.Account

    Public Class AccountData
        Public saldoTimbres As Integer
    End Class

    Public Class AccountResponse
        Inherits Response(Of AccountData)
    End Class

    Public Class BalanceAccount
        Inherits Services

        ' The caller passes no proxy (0, Nothing).
        Public Sub New(ByVal url As String, ByVal user As String, ByVal password As String, ByVal proxyPort As Integer, ByVal proxy As String)
            MyBase.New(url, user, password)
        End Sub

        Public Function ConsultarSaldo() As AccountResponse
            Return Send(Of AccountResponse, AccountData)("/account/balance", Nothing)
        End Function
    End Class

End Namespace

Namespace SW.Services.Stamp

    Public Class StampData
        Public cfdi As String
    End Class

    Public Class StampResponse
        Inherits Response(Of StampData)
    End Class

    Public Class StampService
        Inherits Services

        Public Sub New(ByVal url As String, ByVal user As String, ByVal password As String)
            MyBase.New(url, user, password)
        End Sub

        ''' <summary>Sends the sealed CFDI; the answer holds the stamped CFDI.</summary>
        Public Function Timbrar(ByVal xml As String) As StampResponse
            Return Send(Of StampResponse, StampData)("/cfdi/stamp", New With {.xml = xml})
        End Function
    End Class

End Namespace

Namespace SW.Services.Cancelation

    Public Class CancelationData
        Public acuse As String
    End Class

    Public Class CancelationResponse
        Inherits Response(Of CancelationData)
    End Class

    Public Class CancelationService
        Inherits Services

        Public Sub New(ByVal url As String, ByVal user As String, ByVal password As String)
            MyBase.New(url, user, password)
        End Sub

        Public Function Cancelar(ByVal rfc As String, ByVal uuid As String, ByVal motivo As String) As CancelationResponse
            Return Send(Of CancelationResponse, CancelationData)("/cfdi/cancel", New With {.rfc = rfc, .uuid = uuid, .motivo = motivo})
        End Function
    End Class

End Namespace

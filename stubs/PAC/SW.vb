' Stand-in for SW's (SmarterWeb) REST stamping service, the server side of the protocol that the
' SW.Services client stand-in documents (stubs/SW.Services/Services.vb), under /sw:
'   POST /sw/security/authenticate {"user","password"} -> data {"token"}
'   GET  /sw/account/balance  -> data {"saldoTimbres"}  (starts at --saldo, default 100; each stamp takes one)
'   POST /sw/cfdi/stamp  {"xml"}  -> data {"cfdi"}
'   POST /sw/cfdi/cancel {"rfc","uuid","motivo"} -> data {"acuse"}
' Every answer is {"status":"success"|"error","message","messageDetail","data"}; errors carry HTTP 400
' (401 for a missing or unknown token) and "codigo - mensaje" in message.
Imports System.Net
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq

Namespace PAC
    Public Module SW
        Public Saldo As Integer = 100

        Public Function Atender(peticion As HttpListenerRequest, ruta As String, cuerpo As String, ByRef estado As Integer) As String
            Try
                Dim entrada As JObject = If(peticion.HttpMethod = "POST", JObject.Parse(If(cuerpo = "", "{}", cuerpo)), New JObject())
                If ruta = "/security/authenticate" Then
                    Dim token = Timbrado.Autenticar(CStr(entrada("user")), CStr(entrada("password")))
                    If token Is Nothing Then estado = 401 : Return Respuesta("error", "300 - Usuario o contraseña inválidos", Nothing)
                    Return Respuesta("success", "", New JObject From {{"token", token}})
                End If
                Dim autorizacion As String = If(peticion.Headers("Authorization"), "")
                If Not TokenValido(autorizacion.Replace("Bearer ", "").Trim()) Then estado = 401 : Return Respuesta("error", "300 - Token inválido", Nothing)
                Select Case ruta
                    Case "/account/balance"
                        Return Respuesta("success", "", New JObject From {{"saldoTimbres", Saldo}})
                    Case "/cfdi/stamp"
                        If Saldo <= 0 Then Throw New ErrorPAC("402", "Sin saldo de timbres")
                        Dim cfdi = Timbrado.Timbrar(If(CStr(entrada("xml")), ""))
                        Threading.Interlocked.Decrement(Saldo)
                        Return Respuesta("success", "", New JObject From {{"cfdi", cfdi}})
                    Case "/cfdi/cancel"
                        Dim acuse = Timbrado.Cancelar(CStr(entrada("rfc")), {CStr(entrada("uuid"))})
                        Return Respuesta("success", "", New JObject From {{"acuse", acuse}})
                End Select
                estado = 404
                Return Respuesta("error", "404 - Ruta desconocida: " & ruta, Nothing)
            Catch ex As ErrorPAC
                estado = 400
                Return Respuesta("error", ex.Codigo & " - " & ex.Message, Nothing)
            Catch ex As JsonException
                estado = 400
                Return Respuesta("error", "400 - JSON mal formado", Nothing)
            End Try
        End Function

        Private Function Respuesta(status As String, mensaje As String, data As JObject) As String
            Return New JObject From {{"status", status}, {"message", mensaje}, {"messageDetail", ""}, {"data", If(data, JValue.CreateNull())}}.ToString(Newtonsoft.Json.Formatting.None)
        End Function
    End Module
End Namespace

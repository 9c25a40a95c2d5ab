' Stand-in for Formas Digitales' SOAP services (WSForcogsaService, namespace http://wservicios/, as the
' Produccion and CFDI33FD proxies call it, and its cancellation services): Autenticar, Timbrar,
' Cancelacion_1/_2 and Cancelacion40_1/_2/_3. The operation is read from the SOAP body's element and
' answered in that element's namespace, document/literal wrapped, with a <return> element:
'   Autenticar  -> <return><mensaje/>?<token/>?</return>  (no token when the user or password is wrong)
'   Timbrar     -> <return><cfdi>stamped XML</cfdi></return> or <return><codigo/><mensaje/></return>
'   Cancelacion -> <return><acuse/><codEstatus/><folios><folio><estatusUUID/><mensaje/><uuid/></folio>...</folios><mensaje/></return>
'                  on success (estatusUUID 201); on failure no acuse and no folios, codEstatus 205
'                  (unknown UUID), 202 (already cancelled) or 300 (bad token/user).
' Cancellation takes the token (Cancelacion_1/_2) or accesos/usuario + accesos/password (40 forms)
' and the UUIDs as <folios>UUID</folios> or <folios><folio><uuid>UUID</uuid>...</folio></folios>.
Imports System.Xml

Namespace PAC
    Public Module FormasDigitales

        Public Function Atender(op As XmlElement) As String
            Select Case op.LocalName
                Case "Autenticar"
                    Dim token = Timbrado.Autenticar(Parametro(op, "usuario"), Parametro(op, "contrasena"))
                    Return RespuestaSoap(op, "<return>" & If(token Is Nothing, Elemento("mensaje", "Usuario o contraseña inválidos"), Elemento("token", token)) & "</return>")
                Case "Timbrar"
                    If Not TokenValido(Parametro(op, "token")) Then Return RespuestaSoap(op, "<return>" & Elemento("codigo", "300") & Elemento("mensaje", "Token inválido") & "</return>")
                    Try
                        Return RespuestaSoap(op, "<return>" & Elemento("cfdi", Timbrado.Timbrar(If(Parametro(op, "cfd"), ""))) & "</return>")
                    Catch ex As ErrorPAC
                        Return RespuestaSoap(op, "<return>" & Elemento("codigo", ex.Codigo) & Elemento("mensaje", ex.Message) & "</return>")
                    End Try
                Case "Cancelacion_1", "Cancelacion_2", "Cancelacion40_1", "Cancelacion40_2", "Cancelacion40_3"
                    Return RespuestaSoap(op, "<return>" & Cancelacion(op) & "</return>")
            End Select
            Throw New ErrorPAC("400", "Operación no disponible: " & op.LocalName)
        End Function

        Private Function Cancelacion(op As XmlElement) As String
            Dim accesos = Parametros(op, "accesos").FirstOrDefault()
            Dim autorizado As Boolean
            If accesos IsNot Nothing Then
                autorizado = Timbrado.Autenticar(Parametro(accesos, "usuario"), Parametro(accesos, "password")) IsNot Nothing
            Else
                autorizado = TokenValido(Parametro(op, "token"))
            End If
            If Not autorizado Then Return Elemento("codEstatus", "300") & Elemento("mensaje", "Usuario o token inválido")
            Dim uuids As New List(Of String)
            For Each f In Parametros(op, "folios")
                Dim uuid = Parametros(f, "uuid").FirstOrDefault()
                uuids.Add(If(uuid Is Nothing, f.InnerText, uuid.InnerText))
            Next
            Try
                Dim acuse = Timbrado.Cancelar(Parametro(op, "rfcEmisor"), uuids)
                Dim folios = "<folios>" & String.Concat(uuids.Select(Function(u) "<folio>" & Elemento("estatusUUID", "201") & Elemento("mensaje", "Cancelado") & Elemento("uuid", u.Trim()) & "</folio>")) & "</folios>"
                Return Elemento("acuse", acuse) & Elemento("codEstatus", "201") & folios & Elemento("mensaje", "Solicitud de cancelación recibida")
            Catch ex As ErrorPAC
                Return Elemento("codEstatus", ex.Codigo) & Elemento("mensaje", ex.Message)
            End Try
        End Function
    End Module
End Namespace

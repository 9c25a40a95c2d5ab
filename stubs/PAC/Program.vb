' Stand-in for the PAC and SAT web services that XMLGen calls: one HTTP server on 127.0.0.1 that
' answers, by path, the Formas Digitales SOAP service (/fd/...), SIFEI's SOAP service (/sifei/...),
' SAT's CFDI status service (/sat/ConsultaCFDIService.svc) and SW's REST service (/sw/...).
'   PAC.exe [--port 8090] [--user pruebas] [--password pruebas] [--store <folder>] [--saldo 100]
Imports System.IO
Imports System.Net
Imports System.Text
Imports System.Xml

Namespace PAC
    Public Module Program
        Public Const NsSoap As String = "http://schemas.xmlsoap.org/soap/envelope/"

        Sub Main(args As String())
            Dim puerto As Integer = 8090
            For i = 0 To args.Length - 2
                Select Case args(i)
                    Case "--port" : puerto = CInt(args(i + 1))
                    Case "--user" : Timbrado.Usuario = args(i + 1)
                    Case "--password" : Timbrado.Contrasena = args(i + 1)
                    Case "--store" : Timbrado.Carpeta = Path.GetFullPath(args(i + 1))
                    Case "--saldo" : SW.Saldo = CInt(args(i + 1))
                End Select
            Next
            Timbrado.Iniciar()
            Dim servidor As New HttpListener()
            ' It listens on the loopback address only, so, unlike the real services, it can be
            ' reached just from the same machine.
            servidor.Prefixes.Add("http://127.0.0.1:" & puerto & "/")
            servidor.Start()
            Console.WriteLine("PAC stand-in on http://127.0.0.1:" & puerto & "/ (fd, sifei, sat, sw)")
            While True
                Dim ctx = servidor.GetContext()
                Threading.ThreadPool.QueueUserWorkItem(Sub() Atender(ctx))
            End While
        End Sub

        Private Sub Atender(ctx As HttpListenerContext)
            Dim ruta As String = ctx.Request.Url.AbsolutePath.ToLowerInvariant()
            Dim cuerpo As String
            Using r As New StreamReader(ctx.Request.InputStream, Encoding.UTF8)
                cuerpo = r.ReadToEnd()
            End Using
            Dim estado As Integer = 200, tipo As String = "text/xml; charset=utf-8", respuesta As String
            Try
                If ruta.StartsWith("/sw/") Then
                    tipo = "application/json; charset=utf-8"
                    respuesta = SW.Atender(ctx.Request, ruta.Substring(3), cuerpo, estado)
                Else
                    Dim op = OperacionSoap(cuerpo)
                    ' One host serves all four services by path prefix, where the real ones are
                    ' separate hosts run by different providers.
                    If ruta.StartsWith("/fd/") Then
                        respuesta = FormasDigitales.Atender(op)
                    ElseIf ruta.StartsWith("/sifei/") Then
                        respuesta = Sifei.Atender(op)
                    ElseIf ruta.StartsWith("/sat/") Then
                        respuesta = ConsultaSat.Atender(op)
                    Else
                        Throw New ErrorPAC("404", "Servicio desconocido: " & ruta)
                    End If
                End If
            Catch ex As Exception
                estado = 500
                respuesta = FaultSoap(If(TypeOf ex Is ErrorPAC, CType(ex, ErrorPAC).Codigo & " - ", "") & ex.Message)
            End Try
            Console.WriteLine(DateTime.Now.ToString("HH:mm:ss") & " " & ruta & " -> " & estado)
            Dim bytes = Encoding.UTF8.GetBytes(respuesta)
            ctx.Response.StatusCode = estado
            ctx.Response.ContentType = tipo
            ctx.Response.ContentLength64 = bytes.Length
            ctx.Response.OutputStream.Write(bytes, 0, bytes.Length)
            ctx.Response.Close()
        End Sub

        ''' <summary>The first element in the SOAP body: the operation with its parameters.</summary>
        Private Function OperacionSoap(cuerpo As String) As XmlElement
            Dim doc As New XmlDocument()
            Try
                doc.LoadXml(cuerpo)
            Catch ex As XmlException
                Throw New ErrorPAC("400", "Solicitud SOAP mal formada")
            End Try
            Dim body = doc.GetElementsByTagName("Body", NsSoap)
            If body.Count = 0 Then Throw New ErrorPAC("400", "Solicitud sin soap:Body")
            For Each n As XmlNode In body(0).ChildNodes
                If n.NodeType = XmlNodeType.Element Then Return CType(n, XmlElement)
            Next
            Throw New ErrorPAC("400", "soap:Body vacío")
        End Function

        ''' <summary>Text of the first parameter element named nombre (any depth), or Nothing.</summary>
        Public Function Parametro(op As XmlElement, nombre As String) As String
            Dim n = Parametros(op, nombre).FirstOrDefault()
            Return If(n Is Nothing, Nothing, n.InnerText)
        End Function

        Public Function Parametros(op As XmlElement, nombre As String) As List(Of XmlElement)
            Return op.GetElementsByTagName("*").Cast(Of XmlElement)().Where(Function(e) e.LocalName = nombre).ToList()
        End Function

        ''' <summary>A document/literal wrapped answer: the wrapper is qualified, its children are not.</summary>
        Public Function RespuestaSoap(op As XmlElement, contenido As String) As String
            Return "<?xml version=""1.0"" encoding=""utf-8""?><S:Envelope xmlns:S=""" & NsSoap & """><S:Body><ns2:" & op.LocalName & "Response xmlns:ns2=""" & op.NamespaceURI & """>" &
                contenido & "</ns2:" & op.LocalName & "Response></S:Body></S:Envelope>"
        End Function

        ''' <summary>A SOAP 1.1 fault; the detail element makes clients raise it as a body fault.</summary>
        Public Function FaultSoap(mensaje As String) As String
            Return "<?xml version=""1.0"" encoding=""utf-8""?><S:Envelope xmlns:S=""" & NsSoap & """><S:Body><S:Fault><faultcode>S:Server</faultcode><faultstring>" &
                Timbrado.Esc(mensaje) & "</faultstring><detail/></S:Fault></S:Body></S:Envelope>"
        End Function

        Public Function Elemento(nombre As String, valor As String) As String
            Return If(valor Is Nothing, "", "<" & nombre & ">" & Timbrado.Esc(valor) & "</" & nombre & ">")
        End Function
    End Module
End Namespace

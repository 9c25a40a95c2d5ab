' Stand-in for the Taecel airtime and service-payment REST API (https://taecel.com/app/api/) as XMLGen
' calls it (Module1's Taecel.* cases and RecargaSaldo): POST with form fields, answers in JSON.
' Plain and unpaid: its accounts start without funds and nothing here adds any, so every sale (RequestTXN)
' is refused for want of funds.
' Catalogue, transactions, purchase report reference and registration come from its own state here.
' key and nip travel as XMLGen's Utilerias.Encrypt leaves them; the stand-in encodes its own to compare.
'
' Start: Taecel.exe [--port 8091] [--key K --nip N]   (K, N: the account's key and NIP as in TbaSistema)
Imports System.Globalization
Imports System.IO
Imports System.Net
Imports System.Security.Cryptography
Imports System.Text
Imports System.Web
Imports Newtonsoft.Json.Linq

''' <summary>
''' Handles one request at a time in a single synchronous HttpListener loop. Atiende routes by path:
''' RegistroCuenta needs no account, and the five other API paths first look up an account by
''' encrypting each stored key and nip with Cifrar and comparing them to the posted fields. Each API
''' answer is built by Exito or Falla into the same success, message and data shape, and an
''' exception becomes a 500 with Falla's shape. The purchase-report page writes its own HTML and
''' returns Nothing, so the loop writes nothing more for it.
''' </summary>
Module Program

    Private Class Cuenta
        Public Key, Nip, NumeroCuenta, Usuario, Correo As String
        Public ReadOnly Saldos As New Dictionary(Of String, Decimal)
    End Class

    Private Class Transaccion
        Public TransID, Folio, Status, Carrier, Fecha, Referencia As String
        Public Monto As Decimal
        Public Cuenta As Cuenta
    End Class

    Private Class Carrier
        Public ID, Nombre, Tipo, CategoriaID, BolsaID, TipoCargo, TipoAbono As String
        Public CargoTrans, AbonoTrans, ComisionCliente As Decimal
        Sub New(id, nombre, tipo, categoria, bolsa, tipoCargo, cargo, comisionCliente, tipoAbono, abono)
            Me.ID = id : Me.Nombre = nombre : Me.Tipo = tipo : CategoriaID = categoria : BolsaID = bolsa
            Me.TipoCargo = tipoCargo : CargoTrans = cargo : ComisionCliente = comisionCliente
            Me.TipoAbono = tipoAbono : AbonoTrans = abono
        End Sub
    End Class

    Private Class Producto
        Public Codigo, Descripcion, Vigencia As String
        Public Monto As Decimal
        Public Carrier As Carrier
        Sub New(codigo, descripcion, vigencia, monto, carrier)
            Me.Codigo = codigo : Me.Descripcion = descripcion : Me.Vigencia = vigencia : Me.Monto = monto : Me.Carrier = carrier
        End Sub
    End Class

    Private Const Clave As String = "CLAVE_PLACEHOLDER"   ' the clave of XMLGen's Utilerias.Encrypt
    Private ReadOnly Bolsas As New Dictionary(Of String, String) From {{"1", "Tiempo Aire"}, {"2", "Pago de Servicios"}}
    Private ReadOnly Categorias As New Dictionary(Of String, String) From {{"1", "Tiempo Aire"}, {"2", "Paquetes de Datos"}, {"3", "Pago de Servicios"}, {"4", "Pines"}}
    Private ReadOnly ComisionTipo As New Dictionary(Of String, String) From {{"1", "Porcentaje"}, {"2", "Monto fijo"}}
    Private ReadOnly CarriersTipo As New Dictionary(Of String, String) From {{"1", "Recargas"}, {"2", "Servicios"}, {"3", "Pines"}}
    Private ReadOnly Carriers As New List(Of Carrier)
    Private ReadOnly Productos As New List(Of Producto)
    Private ReadOnly Cuentas As New List(Of Cuenta)
    Private ReadOnly Transacciones As New List(Of Transaccion)
    Private ReadOnly Azar As New Random

    Sub Main(ByVal args As String())
        Dim port As Integer = 8091
        Dim key As String = Nothing, nip As String = Nothing
        For i = 0 To args.Length - 2
            Select Case args(i)
                Case "--port" : port = Integer.Parse(args(i + 1))
                Case "--key" : key = args(i + 1)
                Case "--nip" : nip = args(i + 1)
            End Select
        Next

        Dim telcel = New Carrier("1", "Telcel", "1", "1", "1", "0", 0, 0, "1", 6)
        Dim movistar = New Carrier("2", "Movistar", "1", "1", "1", "0", 0, 0, "1", 6)
        Dim internet = New Carrier("3", "Telcel Internet", "1", "2", "1", "0", 0, 0, "1", 6)
        Dim cfe = New Carrier("4", "CFE", "2", "3", "2", "2", 10, 0, "2", 3)
        Dim telmex = New Carrier("5", "Telmex", "2", "3", "2", "1", 2, 1, "2", 3)
        Dim spotify = New Carrier("6", "Spotify", "3", "4", "1", "0", 0, 0, "1", 3)
        Carriers.AddRange({telcel, movistar, internet, cfe, telmex, spotify})
        Productos.AddRange({New Producto("TEL020", "Recarga $20", "", 20, telcel), New Producto("TEL050", "Recarga $50", "", 50, telcel),
                            New Producto("TEL100", "Recarga $100", "", 100, telcel), New Producto("MOV030", "Recarga $30", "", 30, movistar),
                            New Producto("MOV050", "Recarga $50", "", 50, movistar), New Producto("TIN050", "Internet $50", "7 días", 50, internet),
                            New Producto("CFE000", "Pago de recibo de luz", "", 0, cfe), New Producto("TMX000", "Pago de recibo telefónico", "", 0, telmex),
                            New Producto("SPO115", "Spotify Premium $115", "1 mes", 115, spotify)})
        If key IsNot Nothing And nip IsNot Nothing Then NuevaCuenta(key, nip, "")

        Dim listener As New HttpListener
        listener.Prefixes.Add("http://127.0.0.1:" & port & "/")
        listener.Start()
        Console.WriteLine("Taecel stand-in listening on http://127.0.0.1:" & port & "/app/api/")
        Do
            Dim ctx = listener.GetContext()
            Dim res As JObject
            Try
                res = Atiende(ctx)
            Catch ex As Exception
                ctx.Response.StatusCode = 500
                res = Falla(ex.Message)
            End Try
            If res IsNot Nothing Then
                Console.WriteLine(ctx.Request.HttpMethod & " " & ctx.Request.Url.AbsolutePath & " -> " & CStr(res("message")))
                Escribe(ctx.Response, "application/json", res.ToString(Newtonsoft.Json.Formatting.None))
            End If
        Loop
    End Sub

    Private Function Atiende(ctx As HttpListenerContext) As JObject
        Dim path = ctx.Request.Url.AbsolutePath
        If ctx.Request.HttpMethod = "GET" And path = "/app/reporteCompra" Then
            Escribe(ctx.Response, "text/html; charset=utf-8", "<html><body><h1>Reporte de compra</h1><p>Referencia: " &
                    HttpUtility.HtmlEncode(ctx.Request.QueryString("ref")) & "</p></body></html>")
            Return Nothing
        End If
        If ctx.Request.HttpMethod <> "POST" Then
            ctx.Response.StatusCode = 405
            Return Falla("Método no permitido")
        End If
        Dim f = HttpUtility.ParseQueryString(New StreamReader(ctx.Request.InputStream, Encoding.UTF8).ReadToEnd())

        Select Case path
            Case "/app/api/RegistroCuenta"
                Return Registro(f)
        End Select

        Dim cuenta = Cuentas.FirstOrDefault(Function(c) Cifrar(c.Key) = f("key") And Cifrar(c.Nip) = f("nip"))
        Select Case path
            Case "/app/api/RequestTXN", "/app/api/StatusTXN", "/app/api/getBalance", "/app/api/getProducts", "/app/api/urlReporteCompra"
                If cuenta Is Nothing Then Return Falla("Key o NIP incorrectos")
            Case Else
                ctx.Response.StatusCode = 404
                Return Falla("Método no encontrado")
        End Select

        Select Case path
            Case "/app/api/RequestTXN"
                Return Venta(cuenta, f("producto"), f("referencia"), f("monto"))
            Case "/app/api/StatusTXN"
                Dim tx = Transacciones.FirstOrDefault(Function(t) t.TransID = f("transID") And t.Cuenta Is cuenta)
                If tx Is Nothing Then
                    Dim r = Falla("Transacción no encontrada")
                    r("data") = New JObject From {{"TransID", f("transID") & ""}, {"Folio", ""}, {"Monto", ""}, {"Carrier", ""}, {"Fecha", ""}, {"Status", ""}}
                    Return r
                End If
                Return Exito(New JObject From {{"TransID", tx.TransID}, {"Folio", tx.Folio}, {"Status", tx.Status}, {"Monto", Importe(tx.Monto)},
                                               {"Carrier", tx.Carrier}, {"Referencia", tx.Referencia}, {"Fecha", tx.Fecha}})
            Case "/app/api/getBalance"
                Return Exito(New JArray(cuenta.Saldos.Select(Function(s) New JObject From {{"ID", s.Key}, {"Bolsa", Bolsas(s.Key)}, {"Saldo", Importe(s.Value)}})))
            Case "/app/api/getProducts"
                Return Exito(Catalogo())
            Case Else  ' urlReporteCompra
                Dim r = Exito(New JObject)
                r("refCompra") = "TC" & cuenta.NumeroCuenta
                r("urlReporte") = "http://" & ctx.Request.Url.Authority & "/app/reporteCompra?ref=TC" & cuenta.NumeroCuenta
                Return r
        End Select
    End Function

    Private Function Venta(cuenta As Cuenta, codigo As String, referencia As String, montoServicio As String) As JObject
        Dim prod = Productos.FirstOrDefault(Function(p) p.Codigo = codigo)
        If prod Is Nothing Then Return Falla("Producto no válido: " & codigo)
        If String.IsNullOrWhiteSpace(referencia) Then Return Falla("Referencia requerida")
        If prod.Carrier.Tipo = "1" And Not (referencia.Length = 10 And referencia.All(AddressOf Char.IsDigit)) Then Return Falla("Número telefónico no válido: " & referencia)
        Dim monto As Decimal = prod.Monto
        If prod.Carrier.CategoriaID = "3" Then
            If Not Decimal.TryParse(montoServicio, NumberStyles.Number, CultureInfo.InvariantCulture, monto) OrElse monto <= 0 Then Return Falla("Monto requerido para el pago de servicio")
        End If
        Dim bolsa = prod.Carrier.BolsaID
        If cuenta.Saldos(bolsa) < monto Then
            Return Falla("Saldo insuficiente en la bolsa " & Bolsas(bolsa) & ": saldo $" & Importe(cuenta.Saldos(bolsa)) & ", monto $" & Importe(monto))
        End If
        cuenta.Saldos(bolsa) -= monto
        Dim tx As New Transaccion With {.TransID = (7000001 + Transacciones.Count).ToString, .Folio = Azar.Next(100000, 999999).ToString, .Status = "Exitosa",
                                        .Carrier = prod.Carrier.Nombre, .Fecha = Date.Now.ToString("yyyy-MM-dd HH:mm:ss"), .Referencia = referencia, .Monto = monto, .Cuenta = cuenta}
        Transacciones.Add(tx)
        Return Exito(New JObject From {{"transID", tx.TransID}})
    End Function

    Private Function Registro(f As Specialized.NameValueCollection) As JObject
        For Each campo In {"nombre", "apellidos", "correo", "telefono"}
            If String.IsNullOrWhiteSpace(f(campo)) Then Return Falla("El campo " & campo & " es requerido")
        Next
        If Not f("correo").Contains("@") Then Return Falla("Correo no válido: " & f("correo"))
        If Not (f("telefono").Length = 10 And f("telefono").All(AddressOf Char.IsDigit)) Then Return Falla("Teléfono no válido: " & f("telefono"))
        If Cuentas.Any(Function(c) c.Correo = f("correo")) Then Return Falla("El correo " & f("correo") & " ya está registrado")
        Dim letras = "ABCDEFGHJKLMNPQRSTUVWXYZ23456789"
        Dim key = New String(Enumerable.Range(0, 20).Select(Function(i) letras(Azar.Next(letras.Length))).ToArray())
        Dim cta = NuevaCuenta(key, Azar.Next(1000, 9999).ToString, f("correo"))
        Return Exito(New JObject From {{"NumeroCuenta", cta.NumeroCuenta}, {"Usuario", cta.Usuario},
                                       {"ws", New JObject From {{"key", Cifrar(cta.Key)}, {"nip", Cifrar(cta.Nip)}}}})
    End Function

    Private Function NuevaCuenta(key As String, nip As String, correo As String) As Cuenta
        Dim cta As New Cuenta With {.Key = key, .Nip = nip, .Correo = correo, .NumeroCuenta = (100001 + Cuentas.Count).ToString}
        cta.Usuario = If(correo = "", "cuenta" & cta.NumeroCuenta, correo)
        For Each b In Bolsas.Keys
            cta.Saldos(b) = 0
        Next
        Cuentas.Add(cta)
        Return cta
    End Function

    Private Function Catalogo() As JObject
        Dim lista = Function(d As Dictionary(Of String, String)) New JArray(d.Select(Function(x) New JObject From {{"ID", x.Key}, {"Nombre", x.Value}}))
        Return New JObject From {
            {"bolsas", lista(Bolsas)}, {"categorias", lista(Categorias)}, {"comisionTipo", lista(ComisionTipo)}, {"carriersTipo", lista(CarriersTipo)},
            {"carriers", New JArray(Carriers.Select(Function(c) New JObject From {
                {"ID", c.ID}, {"Nombre", c.Nombre}, {"Promos", ""}, {"Tipo", c.Tipo}, {"CategoriaID", c.CategoriaID}, {"BolsaID", c.BolsaID},
                {"Comision", New JObject From {{"CargoTrans", Importe(c.CargoTrans)}, {"TipoCargo", c.TipoCargo}, {"AbonoTrans", Importe(c.AbonoTrans)},
                                               {"TipoAbono", c.TipoAbono}, {"ComisionCliente", Importe(c.ComisionCliente)}, {"Status", "1"}}}}))},
            {"productos", New JArray(Productos.Select(Function(p) New JObject From {
                {"Codigo", p.Codigo}, {"Carrier", p.Carrier.Nombre}, {"Descripcion", p.Descripcion}, {"Vigencia", p.Vigencia}, {"Monto", Importe(p.Monto)},
                {"CarrierID", p.Carrier.ID}, {"BolsaID", p.Carrier.BolsaID}, {"CategoriaID", p.Carrier.CategoriaID}}))}}
    End Function

    ' The text XMLGen's Utilerias.Encrypt sends for key and nip: TripleDES-ECB under the MD5 of its clave, Base64.
    Private Function Cifrar(texto As String) As String
        If Trim(texto) = "" Then Return ""
        Using des As New TripleDESCryptoServiceProvider, md5 As New MD5CryptoServiceProvider
            des.Key = md5.ComputeHash(Encoding.Unicode.GetBytes(Clave))
            des.Mode = CipherMode.ECB
            Dim bytes = Encoding.ASCII.GetBytes(texto)
            Return Convert.ToBase64String(des.CreateEncryptor().TransformFinalBlock(bytes, 0, bytes.Length))
        End Using
    End Function

    Private Function Importe(valor As Decimal) As String
        Return valor.ToString("0.00", CultureInfo.InvariantCulture)
    End Function

    Private Function Exito(data As JToken) As JObject
        Return New JObject From {{"success", True}, {"message", "OK"}, {"data", data}}
    End Function

    Private Function Falla(mensaje As String) As JObject
        Return New JObject From {{"success", False}, {"message", mensaje}, {"data", New JArray}}
    End Function

    Private Sub Escribe(resp As HttpListenerResponse, tipo As String, texto As String)
        Dim bytes = Encoding.UTF8.GetBytes(texto)
        resp.ContentType = tipo
        resp.ContentLength64 = bytes.Length
        resp.OutputStream.Write(bytes, 0, bytes.Length)
        resp.Close()
    End Sub
End Module

Imports System.Text.RegularExpressions
Imports XMLGenerador

''' <summary>
''' Mail: Correo=, CorreoPagoCliente= and BarcodeConsignacion= as Module1 calls EnvioCorreo (q.EnvioCorreo),
''' against the SQL Server stand-in with data/cfdi40.sql and the SMTP stand-in (stubs/Smtp, on dotnet) on a
''' free port, which the tbaSis row names; the missing IDSis= through XMLGen.exe.
''' </summary>
<Collection("Cnx.cfg")>
Public Class CorreoTests
    Implements IDisposable

    Private ReadOnly sql, smtp As Process
    Private ReadOnly cnxCfg, rutaFE, buzon As String

    Public Sub New()
        Dim puerto As Integer
        sql = IniciarSqlServer("cfdi40.sql", puerto)
        cnxCfg = EscribirCnx(puerto)
        Dim puertoSmtp = PuertoLibre()
        rutaFE = Path.Combine(Path.GetTempPath(), "correofe_" & puertoSmtp)
        buzon = Path.Combine(Path.GetTempPath(), "correo_" & puertoSmtp)
        smtp = Iniciar(Stub("Smtp", "Smtp.dll"), "--port " & puertoSmtp & " --dir """ & buzon & """")
        Ejecutar("UPDATE tbaSistema SET RutaFE=@p0", rutaFE & "\")
        Ejecutar("INSERT INTO tbaSis (IDSis, ServidorSMTP, ServidorSMTPPuerto, ServidorSMTPCuenta, ServidorSMTPPassword, ServidorSMTPSSL) VALUES (@p0, @p1, @p2, @p3, @p4, @p5)",
                 2, "127.0.0.1", puertoSmtp, "facturas@kemper.example", "secreta", 0)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        File.Delete(cnxCfg)
        Detener(sql)
        Detener(smtp)
        For Each d In {rutaFE, buzon}
            If Directory.Exists(d) Then Directory.Delete(d, True)
        Next
    End Sub

    ' The stand-in's own output folder (stubs/<nombre>/bin/Debug): the SMTP stand-in runs on dotnet.
    Private Shared Function Stub(nombre As String, archivo As String) As String
        Dim d = New DirectoryInfo(AppDomain.CurrentDomain.BaseDirectory)
        While d IsNot Nothing AndAlso Not File.Exists(Path.Combine(d.FullName, "stubs", nombre, "bin", "Debug", archivo))
            d = d.Parent
        End While
        If d Is Nothing Then Throw New FileNotFoundException("Falta stubs/" & nombre & "/bin/Debug/" & archivo & " (dotnet build stubs/" & nombre & ")")
        Return Path.Combine(d.FullName, "stubs", nombre, "bin", "Debug", archivo)
    End Function

    ' EnvioCorreo(id, IDSis, TipoEnvio.X) as Module1 calls it (q and TipoEnvio are Friend in XMLGen).
    Private Shared Function Enviar(id As Long, idSis As Long, tipo As Integer) As List(Of String)
        Dim xmlGen = GetType(Encriptacion).Assembly
        Return Mensajes(Sub() xmlGen.GetType("XMLGenerador.q").GetMethod("EnvioCorreo").Invoke(Nothing, {id, idSis, [Enum].ToObject(xmlGen.GetType("XMLGenerador.Correo+TipoEnvio"), tipo)}))
    End Function

    ' The documents the program attaches, where it looks for them: RutaFE\yyyy-MM\<name>.
    Private Sub Colocar(mes As String, nombre As String)
        Directory.CreateDirectory(Path.Combine(rutaFE, mes))
        File.WriteAllText(Path.Combine(rutaFE, mes, nombre & ".pdf"), "%PDF-1.4 " & nombre)
        File.WriteAllText(Path.Combine(rutaFE, mes, nombre & ".xml"), "<cfdi>" & nombre & "</cfdi>")
    End Sub

    ' The one message the stand-in wrote.
    Private Function Correo() As String
        Dim limite = DateTime.Now.AddSeconds(10)
        While Directory.GetFiles(buzon, "*.eml").Length = 0 AndAlso DateTime.Now < limite
            Threading.Thread.Sleep(100)
        End While
        Return File.ReadAllText(Assert.Single(Directory.GetFiles(buzon, "*.eml")))
    End Function

    ' Names of the attachments, each with its content (base64 in the message).
    Private Shared Sub Adjuntos(eml As String, carpeta As String, ParamArray nombres() As String)
        Assert.Equal(nombres, Regex.Matches(eml, "filename=""?([^"";\r\n]+)").Cast(Of Match).Select(Function(m) m.Groups(1).Value))
        For Each n In nombres
            Assert.Contains(Convert.ToBase64String(File.ReadAllBytes(Path.Combine(carpeta, n))), eml)
        Next
    End Sub

    <Fact>
    Public Sub CorreoLlevaElPdfYElXmlAlCliente()
        ' Correo=1 IDSis=2
        Colocar("2024-03", "EKU9003173C9-A-15")
        Assert.Equal({"Mensaje enviado satisfactoriamente!!"}, Enviar(1, 2, 1))
        Dim eml = Correo()
        Assert.Matches("(?m)^From: .*facturas@kemper\.example", eml)
        Assert.Matches("(?m)^To: .*cliente@example\.com", eml)
        Assert.Contains("Subject: Factura  A-15,  emitida por EKU9003173C9", eml)
        Adjuntos(eml, Path.Combine(rutaFE, "2024-03"), "EKU9003173C9-A-15.pdf", "EKU9003173C9-A-15.xml")
    End Sub

    <Fact>
    Public Sub VentaCanceladaSoloAvisaSinAdjuntos()
        ' Cancelado = -1: a cancellation notice; the files are attached only when Cancelado = 0.
        Ejecutar("UPDATE TbaVenta SET Cancelado=-1 WHERE IDVenta=1")
        Colocar("2024-03", "EKU9003173C9-A-15")
        Assert.Equal({"Mensaje enviado satisfactoriamente!!"}, Enviar(1, 2, 1))
        Dim eml = Correo()
        Assert.Contains("Subject: Aviso de cancelacion de Factura  A-15,  emitida por EKU9003173C9", eml)
        Assert.DoesNotContain("filename=", eml)
    End Sub

    <Fact>
    Public Sub CorreoPagoClienteVaAlSegundoCorreoConElComplemento()
        ' CorreoPagoCliente=1 IDSis=2: payment 1 of invoice B-20, its files named -P-<IDCobranza>, to eMail2.
        Ejecutar("UPDATE TbaCliente SET eMail2=@p0", "pagos@example.com")
        Colocar("2024-05", "EKU9003173C9-B-20-P-1")
        Assert.Equal({"Mensaje enviado satisfactoriamente!!"}, Enviar(1, 2, 2))
        Dim eml = Correo()
        Assert.Matches("(?m)^To: .*pagos@example\.com", eml)
        Assert.DoesNotContain("cliente@example.com", eml)
        Assert.Contains("Subject: Complemento de Pago  B-20,  emitida por EKU9003173C9", eml)
        Adjuntos(eml, Path.Combine(rutaFE, "2024-05"), "EKU9003173C9-B-20-P-1.pdf", "EKU9003173C9-B-20-P-1.xml")
    End Sub

    <Fact>
    Public Sub PagoDeVariasVentasNombraCadaDocumento()
        ' One payment folio over B-20, sale 1 (A-15) and a sale with no serie (7): each by its own serie.
        Ejecutar("INSERT INTO TbaVenta (IDCliente, Serie, NoDoc, TipoDoc, Fecha, CondPago, SubTotal, DescImporte, Total, TIVA, Observaciones, Cancelado, Afecto) VALUES (1, '', 7, 'F', '2024-04-03 09:00:00', 'P', 10, 0, 11.6, 1.6, '', 0, -1)")
        Ejecutar("INSERT INTO TbaCobranza (Folio, IDVenta, FechaCobro, Importe, IDFormaPago) VALUES (1, 1, '2024-05-10 12:00:00', 100, 3), (1, 3, '2024-05-10 12:00:00', 5, 3)")
        Colocar("2024-05", "EKU9003173C9-B-20-P-1")
        Assert.Equal({"Mensaje enviado satisfactoriamente!!"}, Enviar(1, 2, 2))
        Assert.Contains("Subject: Complemento de Pago  B-20, A-15, 7,  emitida por EKU9003173C9", Correo())
    End Sub

    <Fact>
    Public Sub BarcodeConsignacionEnviaElCodigoSinAdjuntos()
        ' BarcodeConsignacion=1 IDSis=2: the warehouse's code (Observaciones) to the customer with its Codigo.
        Ejecutar("INSERT INTO TbaAlmacen (Codigo, Descripcion, Observaciones) VALUES (@p0, @p1, @p2)", "C1", "Consignación", "CONS-0042")
        Assert.Equal({"Mensaje enviado satisfactoriamente!!"}, Enviar(1, 2, 3))
        Dim eml = Correo()
        Assert.Matches("(?m)^To: .*cliente@example\.com", eml)
        Assert.DoesNotContain("filename=", eml)
        Dim cuerpo = eml.Substring(eml.IndexOf(vbCrLf & vbCrLf))
        If eml.Contains("Content-Transfer-Encoding: base64") Then cuerpo = Text.Encoding.UTF8.GetString(Convert.FromBase64String(cuerpo.Trim()))
        Assert.Contains("barcode.ashx?data=CONS-0042&code=QRCode", cuerpo)
    End Sub

    <Fact>
    Public Sub SinIDSisTerminaConElMensajeDelPrograma()
        Assert.Equal({"No se especificó el parámetro IDSis="}, CorrerXMLGen("Correo=1", segundos:=60))
        Assert.Empty(Directory.GetFiles(buzon))
    End Sub
End Class

Imports System.Security.Cryptography
Imports System.Security.Cryptography.X509Certificates
Imports System.Xml
Imports System.Xml.Xsl
Imports XMLGenerador

''' <summary>
''' Shared by the CFDI test classes: the SQL Server stand-in with data/&lt;datos&gt;, Cnx.cfg, RutaFE and
''' the test CSD in tbaSistema, and the PAC stand-in with its store folder; on a free port unless
''' puertoPac names the port, and XMLGen's settings in this process pointed at it.
''' </summary>
Public MustInherit Class PruebasCFDi
    Implements IDisposable

    Protected Const NsTfd As String = "http://www.sat.gob.mx/TimbreFiscalDigitalv11"
    Private ReadOnly sql, pac As Process
    Private ReadOnly cnxCfg As String
    Protected ReadOnly rutaFE, almacen, urlPac As String

    Protected Sub New(datos As String, version As String, Optional puertoPac As Integer = 0)
        Dim puerto As Integer
        sql = IniciarSqlServer(datos, puerto)
        cnxCfg = EscribirCnx(puerto)
        rutaFE = Path.Combine(Path.GetTempPath(), "fe" & version & "_" & puerto)
        Ejecutar("UPDATE tbaSistema SET RutaFE=@p0, Certificado=@p1, CertificadoLlavePrivada=@p2", rutaFE & "\", Dato("csd.cer"), Dato("csd.key"))
        Dim libre = puertoPac = 0
        If libre Then puertoPac = PuertoLibre()
        almacen = Path.Combine(Path.GetTempPath(), "pac" & version & "_" & If(libre, puertoPac, puerto))
        pac = Iniciar("PAC.exe", "--port " & puertoPac & " --store """ & almacen & """")
        urlPac = "http://127.0.0.1:" & puertoPac
        ' What app.config gives the program, with the stand-in's port.
        Configurar(urlPac, urlPac)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        File.Delete(cnxCfg)
        Detener(sql)
        Detener(pac)
        For Each d In {rutaFE, almacen}
            If Directory.Exists(d) Then Directory.Delete(d, True)
        Next
    End Sub

    Protected Shared Sub Configurar(produccion As String, pruebas As String)
        Dim ajustes = CType(GetType(CFDi40).Assembly.GetType("My.MySettings").GetProperty("Default").GetValue(Nothing), Configuration.ApplicationSettingsBase)
        ajustes("XMLGen_Produccion_WSForcogsaService") = produccion & "/fd/WSForcogsaService"
        ajustes("XMLGen_CFDI33FDPruebas_WSForcogsaService") = pruebas & "/fd/WSForcogsaService"
        ajustes("SWURL") = produccion & "/sw"
        ajustes("SWURLPruebas") = pruebas & "/sw"
        ajustes("XMLGen_PruebasSIFEI_SIFEIService") = pruebas & "/sifei/SIFEI33/SIFEI"
    End Sub

    Protected Function Archivo(mes As String, nombre As String) As String
        Return Path.Combine(rutaFE, mes, nombre)
    End Function

    ''' <summary>Sale 1's lines replaced by one line a Descripcion2, each of its own product
    ''' PRODUCTO-01, PRODUCTO-02, ...</summary>
    Protected Sub LineasDeVenta(ParamArray descripciones2() As String)
        Ejecutar("DELETE FROM TbaVentaDet WHERE IDVenta=1")
        For i = 1 To descripciones2.Length
            Dim codigo = "X" & i.ToString("00")
            Ejecutar("INSERT INTO TbaProducto (Codigo, Descripcion, IDUMed, Precio1, IVA, CodigoSAT) VALUES (@p0, @p1, 1, 10, 0.16, '31161500')", codigo, "PRODUCTO-" & i.ToString("00"))
            Ejecutar("INSERT INTO TbaVentaDet (IDVenta, IDProducto, Descripcion2, Cantidad, PrecioU, DescImp, Importe, IVAImporte) VALUES (1, @p0, @p1, 1, 10, 0, 10, 1.6)",
                     Consultar("SELECT IDProducto FROM TbaProducto WHERE Codigo=@p0", codigo).Rows(0)(0), descripciones2(i - 1))
        Next
    End Sub

    ''' <summary>Lines that break the PDF's pages: a page filled to its limit by lines with a short
    ''' note, then one Descripcion2 of 30 segments cut across pages.</summary>
    Protected Shared ReadOnly PaginaLlena As String() = {"", ""}.Concat(Enumerable.Repeat("NOTA-CORTA", 8)).Concat({"", "", "", ""}).ToArray
    Protected Shared ReadOnly Segmentos As String() = Enumerable.Range(1, 30).Select(Function(k) "SEGMENTO-" & k.ToString("00")).ToArray

    ''' <summary>Each line's product and each segment stands once in the PDF's text.</summary>
    Protected Shared Sub CadaConceptoUnaVez(rutaPdf As String, lineas As Integer, ParamArray textos() As String)
        Dim pdf = Text.Encoding.GetEncoding(28591).GetString(File.ReadAllBytes(rutaPdf))
        For Each texto In Enumerable.Range(1, lineas).Select(Function(i) "PRODUCTO-" & i.ToString("00")).Concat(textos)
            Assert.True(Text.RegularExpressions.Regex.Matches(pdf, Text.RegularExpressions.Regex.Escape(texto) & "(?![0-9])").Count = 1, texto)
        Next
    End Sub

    ''' <summary>The stamped XML at rutaXml: its seal verifies with the cadena original of XMLGen's
    ''' XSLT/&lt;xsltCadena&gt; (returned in cadena), and its stamp (tfd) is one the PAC stand-in issued.</summary>
    Protected Function VerificarSello(rutaXml As String, xsltCadena As String, ByRef cadena As String, ByRef tfd As XmlElement) As XmlDocument
        Assert.True(File.Exists(rutaXml), "No existe " & rutaXml)
        Dim doc As New XmlDocument
        doc.Load(rutaXml)
        Dim raiz = doc.DocumentElement
        Dim dir = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "XSLT") & Path.DirectorySeparatorChar
        Dim xslt As New XslCompiledTransform
        Using r = XmlReader.Create(New StringReader(File.ReadAllText(dir & xsltCadena).Replace("ruta\", dir)))
            xslt.Load(r, XsltSettings.Default, New XmlUrlResolver)
        End Using
        Dim escrito As New StringWriter
        xslt.Transform(doc, Nothing, escrito)
        cadena = escrito.ToString
        Dim rsa As RSA = New X509Certificate2(Convert.FromBase64String(raiz.GetAttribute("Certificado"))).PublicKey.Key
        Assert.True(rsa.VerifyData(Text.Encoding.UTF8.GetBytes(cadena), Convert.FromBase64String(raiz.GetAttribute("Sello")), HashAlgorithmName.SHA256, RSASignaturePadding.Pkcs1))

        tfd = CType(doc.GetElementsByTagName("TimbreFiscalDigital", NsTfd)(0), XmlElement)
        Dim uuid = tfd.GetAttribute("UUID")
        Assert.True(File.Exists(Path.Combine(almacen, uuid & ".xml")), "El PAC no emitió " & uuid)
        Return doc
    End Function

    ''' <summary>Two PDFs of sale 1 in one process (facturar stamps and prints it): a page filled to
    ''' its limit, then a Descripcion2 cut across pages; each concept stands once in each.</summary>
    Protected Sub CadaConceptoUnaVezEnDosPdf(facturar As Action)
        LineasDeVenta(PaginaLlena)
        facturar()
        CadaConceptoUnaVez(Archivo("2024-03", "EKU9003173C9-A-15.pdf"), PaginaLlena.Length)
        LineasDeVenta(String.Join(vbCrLf, Segmentos), "", "OTRA")
        facturar()
        CadaConceptoUnaVez(Archivo("2024-03", "EKU9003173C9-A-15.pdf"), 3, Segmentos.Concat({"OTRA"}).ToArray)
    End Sub

    ''' <summary>The stamped XML beside rutaPdf printed again by its version's printer (ImprimirPDF),
    ''' without the QR image that Imprimir makes and deletes: one error shown, and no PDF.</summary>
    Protected Shared Sub ReimpresionSinQRNoDejaPdf(cfdi As CFDiBase, rutaPdf As String)
        Dim f = Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance, t = cfdi.GetType
        Dim rutaXml = Path.ChangeExtension(rutaPdf, ".xml")
        File.Delete(rutaPdf)
        Assert.Single(Mensajes(Sub()
                                   t.GetMethod("LeerTimbre", f).Invoke(cfdi, {File.ReadAllText(rutaXml)})
                                   t.GetMethod("ImprimirPDF", f).Invoke(cfdi, {rutaXml, "", t.GetField("ds", f).GetValue(cfdi), False})
                               End Sub))
        Assert.False(File.Exists(rutaPdf))
    End Sub
End Class

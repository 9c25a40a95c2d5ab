Imports System.Data
Imports System.Xml
Imports XMLGenerador

''' <summary>
''' CFDI 4.0 as Module1 calls CFDi40 (IDVenta4.0FD=, ...SW=, ...SF=, their P and CP forms,
''' IDCobranza40=, IDVenta4C=), against the SQL Server and PAC stand-ins started here with
''' data/cfdi40.sql and the test CSD data/csd.cer + data/csd.key; the PAC on port 8090, where
''' XMLGen's app.config points it for the job run from XMLGen's start.
''' </summary>
<Collection("Cnx.cfg")>
Public Class CFDi40Tests
    Inherits PruebasCFDi

    Public Sub New()
        MyBase.New("cfdi40.sql", "40", 8090)
    End Sub

    ''' <summary>The stamped XML: its seal verifies against the CSD with the cadena original of
    ''' XMLGen's XSLT, its stamp is one the PAC stand-in issued, TbaVentaFE holds it and the PDF
    ''' was written (unless conPdf is False). Returns the document.</summary>
    Private Function Verificar(rutaXml As String, filtro As String, id As Long, Optional conPdf As Boolean = True) As XmlDocument
        Dim cadena As String = Nothing, tfd As XmlElement = Nothing
        Dim doc = VerificarSello(rutaXml, "cadenaoriginal_4_0.xslt", cadena, tfd)
        Dim raiz = doc.DocumentElement
        Assert.Equal(File.ReadAllBytes(Dato("csd.cer")), Convert.FromBase64String(raiz.GetAttribute("Certificado")))
        Assert.Equal("30001000000500003416", raiz.GetAttribute("NoCertificado"))
        Dim fe = Consultar("SELECT UUID, Version, selloSAT, Cancelado FROM TbaVentaFE WHERE " & filtro & "=@p0", id)
        Assert.Equal(1, fe.Rows.Count)
        Assert.Equal(tfd.GetAttribute("UUID"), fe.Rows(0)("UUID"))
        Assert.Equal("4.0", fe.Rows(0)("Version"))
        Assert.Equal(tfd.GetAttribute("SelloSAT"), fe.Rows(0)("selloSAT"))

        Dim pdf = Path.ChangeExtension(rutaXml, ".pdf")
        If conPdf Then
            Assert.True(File.Exists(pdf), "No existe " & pdf)
            Assert.Equal("%PDF", Text.Encoding.ASCII.GetString(File.ReadAllBytes(pdf), 0, 4))
            Assert.True(New FileInfo(pdf).Length > 2000)
        Else
            Assert.False(File.Exists(pdf))
        End If
        Return doc
    End Function

    Private Shared Sub Facturar(idVenta As Long, regen As String, cartaPorte As Boolean)
        Assert.Empty(Mensajes(Sub()
                                  Dim generaXML = New CFDi40(idVenta, 0, cartaPorte)
                                  generaXML.generarxml(regen, False, cartaPorte)
                              End Sub))
    End Sub

    <Theory>
    <InlineData(1)>
    <InlineData(4)>
    <InlineData(5)>
    Public Sub VentaSeTimbraConElPACDeLaEmpresa(pac As Integer)
        ' IDVenta4.0FD= / SW= / SF=: the PAC is tbaSistema.PACTimbrar (4 SW, 5 SIFEI, else Formas Digitales).
        Ejecutar("UPDATE tbaSistema SET PACTimbrar=@p0", pac)
        Facturar(1, "0", False)
        Dim doc = Verificar(Archivo("2024-03", "EKU9003173C9-A-15.xml"), "IDVenta", 1)
        Dim raiz = doc.DocumentElement
        Assert.Equal({"4.0", "A", "15", "I", "PUE", "01", "201.00", "233.16"},
                     {"Version", "Serie", "Folio", "TipoDeComprobante", "MetodoPago", "FormaPago", "SubTotal", "Total"}.Select(Function(a) raiz.GetAttribute(a)))
        Assert.Equal("32.16", CType(raiz("Impuestos", raiz.NamespaceURI), XmlElement).GetAttribute("TotalImpuestosTrasladados"))
        Assert.False(File.Exists(Archivo("2024-03", "EKU9003173C9-A-15.jpg")))
        ' The cash sale (PUE) is printed as paid at once.
        Assert.Contains("Pago en una sola exhibici", Text.Encoding.GetEncoding(28591).GetString(File.ReadAllBytes(Archivo("2024-03", "EKU9003173C9-A-15.pdf"))))
    End Sub

    <Fact>
    Public Sub PdfQueFallaEnSuUltimaPaginaNoSeGuarda()
        ' Printed again without its QR image, the footer of the last page fails: the error is shown
        ' and no PDF is left.
        LineasDeVenta(PaginaLlena)
        Facturar(1, "0", False)
        Dim rutaPdf = Archivo("2024-03", "EKU9003173C9-A-15.pdf")
        ReimpresionSinQRNoDejaPdf(New CFDi40(1, 0, False), rutaPdf)
    End Sub

    <Fact>
    Public Sub PdfLlevaCadaConceptoUnaVezAlCambiarDePagina()
        CadaConceptoUnaVezEnDosPdf(Sub() Facturar(1, "0", False))
    End Sub

    <Fact>
    Public Sub CartaPorteLlevaElComplemento()
        ' IDVenta4.0FDCP=: New CFDi40(id, 0, True).generarxml(regen, False, True).
        Facturar(1, "0", True)
        Dim doc = Verificar(Archivo("2024-03", "EKU9003173C9-A-15.xml"), "IDVenta", 1)
        Dim ns As New XmlNamespaceManager(doc.NameTable)
        ns.AddNamespace("cp", "http://www.sat.gob.mx/CartaPorte20")
        Assert.Equal("1.000", CType(doc.SelectSingleNode("//cp:CartaPorte/cp:Mercancias", ns), XmlElement).GetAttribute("PesoBrutoTotal"))
        Assert.Equal(2, doc.SelectNodes("//cp:Mercancia", ns).Count)
        Assert.Equal("URE180429TM6", CType(doc.SelectSingleNode("//cp:Ubicacion[@TipoUbicacion='Destino']", ns), XmlElement).GetAttribute("RFCRemitenteDestinatario"))
    End Sub

    <Fact>
    Public Sub FormaPUsaElServicioDePruebasYNoPDFNoImprime()
        ' IDVenta4.0FDP= with NoPDF: generarxmlpenles goes to the PAC's test service only.
        Configurar("http://127.0.0.1:1", urlPac)
        Assert.Empty(Mensajes(Sub()
                                  Dim generaXML = New CFDi40(1, 0, False)
                                  generaXML.generarxmlpenles("1", False, False)
                              End Sub))
        Verificar(Archivo("2024-03", "EKU9003173C9-A-15.xml"), "IDVenta", 1, conPdf:=False)
    End Sub

    <Fact>
    Public Sub PagoLlevaPagos20ConElDocumentoPagado()
        ' IDCobranza40= from XMLGen's start, after the invoice paid.
        Facturar(2, "1", False)
        Dim uuidFactura = Consultar("SELECT UUID FROM TbaVentaFE WHERE IDVenta=2").Rows(0)(0)
        Assert.Empty(CorrerXMLGen("IDCobranza40=1"))
        ' The name CorreoPagoCliente looks for: month of the payment, the document paid, -P-IDCobranza.
        Dim doc = Verificar(Archivo("2024-05", "EKU9003173C9-B-20-P-1.xml"), "IDCobranza", 1)
        Assert.Equal("P", doc.DocumentElement.GetAttribute("TipoDeComprobante"))
        ' The PDF shows the amount paid by the payment's form.
        Dim pdf = Text.Encoding.GetEncoding(28591).GetString(File.ReadAllBytes(Archivo("2024-05", "EKU9003173C9-B-20-P-1.pdf")))
        Assert.Matches("\(Tipo de cambio\)[^(]*\(1\.00\)[^(]*\(Importe\)[^(]*\(580\.00\)", pdf)
        Dim ns As New XmlNamespaceManager(doc.NameTable)
        ns.AddNamespace("pago20", "http://www.sat.gob.mx/Pagos20")
        Dim pago = CType(doc.SelectSingleNode("//pago20:Pago", ns), XmlElement)
        Assert.Equal({"580.00", "03"}, {pago.GetAttribute("Monto"), pago.GetAttribute("FormaDePagoP")})
        Dim docto = CType(pago("DoctoRelacionado", "http://www.sat.gob.mx/Pagos20"), XmlElement)
        Assert.Equal({uuidFactura.ToString, "1", "1160.00", "580.00", "580.00"},
                     {"IdDocumento", "NumParcialidad", "ImpSaldoAnt", "ImpPagado", "ImpSaldoInsoluto"}.Select(Function(a) docto.GetAttribute(a)))
        Assert.Equal("80.00", CType(doc.SelectSingleNode("//pago20:TrasladoDR", ns), XmlElement).GetAttribute("ImporteDR"))
    End Sub

    <Fact>
    Public Sub DesdeLaVentaTimbraSuUltimoPago()
        ' IDVenta4.0CP=: New CFDi40(id, 0, False).generarxml(regen, True, False); a sale with no
        ' payment ends in the program's message.
        Facturar(2, "1", False)
        Assert.Empty(Mensajes(Sub() Call New CFDi40(2, 0, False).generarxml("1", True, False)))
        Verificar(Archivo("2024-05", "EKU9003173C9-B-20-P-1.xml"), "IDCobranza", 1, conPdf:=False)
        Assert.Equal({"La venta 1 no tiene pagos registrados"}, Mensajes(Sub() Call New CFDi40(1, 0, False).generarxml("1", True, False)))
    End Sub

    <Fact>
    Public Sub CancelarMarcaLaVentaYGuardaElAcuse()
        ' IDVenta4C=: New CFDi40(id, 0, False).CancFact40(False); a second time the PAC refuses.
        Facturar(1, "1", False)
        Dim uuid = Consultar("SELECT UUID FROM TbaVentaFE WHERE IDVenta=1").Rows(0)(0).ToString
        Dim textos = Mensajes(Sub() Call New CFDi40(1, 0, False).CancFact40(False))
        Assert.Equal({"uuid=" & uuid & ",estatus=201,msg=Cancelado"}, textos)
        Dim fe = Consultar("SELECT Cancelado, FechaCancelacion FROM TbaVentaFE WHERE IDVenta=1")
        Assert.Equal(-1, CInt(fe.Rows(0)("Cancelado")))
        Assert.False(IsDBNull(fe.Rows(0)("FechaCancelacion")))
        Assert.True(File.Exists(Path.Combine(almacen, uuid & ".cancelado")))
        Assert.Contains(uuid, File.ReadAllText(Archivo("2024-03", "EKU9003173C9-A-15-AcuseCancelacion.txt")))

        textos = Mensajes(Sub() Call New CFDi40(1, 0, False).CancFact40(False))
        Assert.Single(textos)
        Assert.StartsWith("Error al Cancelar", textos(0))
        Assert.Contains("previamente cancelado", textos(0))
    End Sub

    <Fact>
    Public Sub CancelarUnPagoMarcaSuTimbre()
        ' IDVenta4FDPagoCanc=: New CFDi40(0, IDCobranza, False).CancFact40(False).
        Facturar(2, "1", False)
        Assert.Empty(Mensajes(Sub() Call New CFDi40(0, 1, False).generarxml("1", True, False)))
        Dim uuid = Consultar("SELECT UUID FROM TbaVentaFE WHERE IDCobranza=1").Rows(0)(0).ToString
        Assert.Equal({"uuid=" & uuid & ",estatus=201,msg=Cancelado"}, Mensajes(Sub() Call New CFDi40(0, 1, False).CancFact40(False)))
        Assert.Equal({-1, 0}, Consultar("SELECT Cancelado FROM TbaVentaFE ORDER BY Cancelado").Rows.Cast(Of DataRow).Select(Function(r) CInt(r(0))))
        Assert.True(File.Exists(Archivo("2024-05", "EKU9003173C9-B-20-P-1-AcuseCancelacion.txt")))
    End Sub

    <Fact>
    Public Sub CancelarUnaVentaSinTimbreNoLlamaAlPAC()
        Dim textos = Mensajes(Sub() Call New CFDi40(2, 0, False).CancFact40(False))
        Assert.Equal({"El documento no ha sido timbrado, no hay UUID que cancelar"}, textos)
        Assert.Empty(Directory.GetFiles(almacen))
    End Sub

    <Fact>
    Public Sub VentaInexistenteTerminaEnSuMensaje()
        Dim textos = Mensajes(Sub()
                                  Dim generaXML = New CFDi40(99, 0, False)
                                  generaXML.generarxml("0", False, False)
                              End Sub)
        Assert.Equal({"No existe la venta 99"}, textos)
        Assert.Equal(0, Consultar("SELECT COUNT(*) FROM TbaVentaFE").Rows(0)(0))
    End Sub

    <Fact>
    Public Sub PACQueRechazaNoTimbraYDejaElError()
        Ejecutar("UPDATE tbaSistema SET PACTimbrar=4, PACPass='otra'")
        Dim textos = Mensajes(Sub()
                                  Dim generaXML = New CFDi40(1, 0, False)
                                  generaXML.generarxml("0", False, False)
                              End Sub)
        Assert.Single(textos)
        Assert.StartsWith("Error en timbrado", textos(0))
        Assert.False(File.Exists(Archivo("2024-03", "EKU9003173C9-A-15.xml")))
        Assert.True(File.Exists(Archivo("2024-03", "EKU9003173C9-A-15-Error.xml")))
        Assert.Contains("cadena original", File.ReadAllText(Archivo("2024-03", "EKU9003173C9-A-15-Error.txt")))
        Assert.Equal(0, Consultar("SELECT COUNT(*) FROM TbaVentaFE").Rows(0)(0))
    End Sub
End Class

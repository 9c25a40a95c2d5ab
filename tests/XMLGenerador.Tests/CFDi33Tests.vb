Imports System.Xml
Imports XMLGenerador

''' <summary>
''' CFDI 3.3 as Module1 calls CFDi33 (IDVenta3.3FD=/SW=/SF= and IDVenta3=, their P and CP forms,
''' IDCobranza=, IDVenta3E=, XML, IDVenta3C=/IDVenta3CFD=, IDVentaSWC=, IDVentaSFC=), against the
''' SQL Server and PAC stand-ins started here with data/cfdi40.sql and the test CSD.
''' </summary>
<Collection("Cnx.cfg")>
Public Class CFDi33Tests
    Inherits PruebasCFDi

    Public Sub New()
        MyBase.New("cfdi40.sql", "33")
    End Sub

    ''' <summary>The 3.3 XML: its seal verifies with the cadena original of XMLGen's 3.3 XSLT, its
    ''' stamp is one the PAC stand-in issued and TbaVentaFE holds it as 3.3; the PDF beside it.</summary>
    Private Function Verificar(rutaXml As String, filtro As String, id As Long, Optional conPdf As Boolean = True) As XmlDocument
        Dim cadena As String = Nothing, tfd As XmlElement = Nothing
        ' VerificarSello hands back the cadena original and the TimbreFiscalDigital element
        ' through its arguments, and the checks below compare against both.
        Dim doc = VerificarSello(rutaXml, "cadenaoriginal_3_3.xslt", cadena, tfd)
        Dim raiz = doc.DocumentElement
        Assert.Equal({"http://www.sat.gob.mx/cfd/3", "3.3", "30001000000500003416"}, {raiz.NamespaceURI, raiz.GetAttribute("Version"), raiz.GetAttribute("NoCertificado")})
        ' filtro names the key column, IDVenta or IDCobranza, and the id is passed as @p0; exactly
        ' one TbaVentaFE row must match.
        Dim fe = Consultar("SELECT UUID, Version, selloSAT, CadenaOriginal FROM TbaVentaFE WHERE " & filtro & "=@p0", id)
        Assert.Equal(1, fe.Rows.Count)
        ' The four columns are compared in SELECT order after ToString, so Version must read "3.3"
        ' and CadenaOriginal must equal the cadena computed from the XSLT.
        Assert.Equal({tfd.GetAttribute("UUID"), "3.3", tfd.GetAttribute("SelloSAT"), cadena}, fe.Rows(0).ItemArray.Select(Function(v) v.ToString))
        Dim pdf = Path.ChangeExtension(rutaXml, ".pdf")
        Assert.Equal(conPdf, File.Exists(pdf))
        ' A real PDF begins with the four ASCII bytes "%PDF", so this rules out an empty file or a
        ' text file.
        If conPdf Then Assert.Equal("%PDF", Text.Encoding.ASCII.GetString(File.ReadAllBytes(pdf), 0, 4))
        Return doc
    End Function

    Private Shared Sub Facturar(idVenta As Long, regen As String, cartaPorte As Boolean)
        Assert.Empty(Mensajes(Sub()
                                  Dim generaXML = New CFDi33(idVenta, 0, cartaPorte)
                                  generaXML.generarxml(regen, False, cartaPorte)
                              End Sub))
    End Sub

    <Fact>
    Public Sub VentaSeTimbraConElUsoDelCliente()
        ' IDVenta3.3FD= / SW= / SF= (and IDVenta3=): stamped by the PAC of tbaSistema.PACTimbrar (the
        ' three PACs of the shared Timbrar are in CFDi40Tests); the receiver's UsoCFDI is the customer's.
        Ejecutar("UPDATE TbaCliente SET UsoCFDI='G01'")
        Facturar(1, "0", False)
        Dim raiz = Verificar(Archivo("2024-03", "EKU9003173C9-A-15.xml"), "IDVenta", 1).DocumentElement
        Assert.Equal({"A", "15", "I", "PUE", "01", "201.00", "233.16", "G01"},
                     {"Serie", "Folio", "TipoDeComprobante", "MetodoPago", "FormaPago", "SubTotal", "Total"}.Select(Function(a) raiz.GetAttribute(a)).
                     Concat({CType(raiz("Receptor", raiz.NamespaceURI), XmlElement).GetAttribute("UsoCFDI")}))
        Assert.Equal("32.16", CType(raiz("Impuestos", raiz.NamespaceURI), XmlElement).GetAttribute("TotalImpuestosTrasladados"))
        Assert.False(File.Exists(Archivo("2024-03", "EKU9003173C9-A-15.jpg")))
        ' The PDF shows the IVA between SubTotal and Total, and the cash sale as paid at once.
        Dim pdf = Text.Encoding.GetEncoding(28591).GetString(File.ReadAllBytes(Archivo("2024-03", "EKU9003173C9-A-15.pdf")))
        ' [^(]* requires 201.00 to be the very next string after "SubTotal:". After that, 32.16
        ' and "Total:" only need to follow in that order.
        Assert.Matches("\(SubTotal:\)[^(]*\(201\.00\)[\s\S]*?\(32\.16\)[\s\S]*?\(Total:\)", pdf)
        Assert.Contains("Pago en una sola exhibici", pdf)
    End Sub

    <Fact>
    Public Sub VentaSinClienteTieneSuPdfYUnPdfQueFallaNoSeGuarda()
        ' A counter sale with no customer: the XML has no receiver name, the PDF is still whole.
        Ejecutar("UPDATE TbaVenta SET IDCliente=NULL WHERE IDVenta=1")
        Facturar(1, "0", False)
        Dim rutaPdf = Archivo("2024-03", "EKU9003173C9-A-15.pdf")
        Dim pdf = Text.Encoding.GetEncoding(28591).GetString(File.ReadAllBytes(rutaPdf))
        ' Once IDCliente is cleared, the PDF still prints XAXX010101000 and the folio label.
        Assert.Contains("(XAXX010101000)", pdf)
        Assert.Contains("(Folio Fiscal:)", pdf)
        ' Printed again without its QR image: the error, and no PDF.
        ReimpresionSinQRNoDejaPdf(New CFDi33(1, 0, False), rutaPdf)
    End Sub

    <Fact>
    Public Sub PdfLlevaCadaConceptoUnaVezAlCambiarDePagina()
        CadaConceptoUnaVezEnDosPdf(Sub() Facturar(1, "0", False))
    End Sub

    <Fact>
    Public Sub CartaPorteLlevaElComplemento()
        ' IDVenta3.3FDCP=: New CFDi33(id, 0, True).generarxml(regen, False, True).
        Facturar(1, "1", True)
        ' conPdf:=False because this carta porte run must leave no PDF beside the XML.
        Dim doc = Verificar(Archivo("2024-03", "EKU9003173C9-A-15.xml"), "IDVenta", 1, conPdf:=False)
        Dim ns As New XmlNamespaceManager(doc.NameTable)
        ns.AddNamespace("cp", "http://www.sat.gob.mx/CartaPorte20")
        Assert.Equal(2, doc.SelectNodes("//cp:Mercancia", ns).Count)
    End Sub

    <Fact>
    Public Sub PagoLlevaPagos10ConElDocumentoPagado()
        ' IDCobranza=: New CFDi33(0, id, False).generarxml("-1", True, False), after the invoice paid.
        Facturar(2, "1", False)
        ' The invoice's UUID is read before the payment is stamped, so the related document can be
        ' matched against it.
        Dim uuidFactura = Consultar("SELECT UUID FROM TbaVentaFE WHERE IDVenta=2").Rows(0)(0).ToString
        Assert.Empty(Mensajes(Sub() Call New CFDi33(0, 1, False).generarxml("-1", True, False)))
        ' The payment's files go under the payment's month, named after invoice B-20 with -P- and
        ' the IDCobranza.
        Dim doc = Verificar(Archivo("2024-05", "EKU9003173C9-B-20-P-1.xml"), "IDCobranza", 1)
        Assert.Equal({"P", "XXX", "0"}, {"TipoDeComprobante", "Moneda", "Total"}.Select(Function(a) doc.DocumentElement.GetAttribute(a)))
        Dim ns As New XmlNamespaceManager(doc.NameTable)
        ns.AddNamespace("pago10", "http://www.sat.gob.mx/Pagos")
        Assert.Equal("580.00", CType(doc.SelectSingleNode("//pago10:Pago", ns), XmlElement).GetAttribute("Monto"))
        Dim docto = CType(doc.SelectSingleNode("//pago10:DoctoRelacionado", ns), XmlElement)
        ' Worked balance: previous balance 1160.00 minus 580.00 paid leaves 580.00 still owed, on
        ' the first installment of a PPD invoice.
        Assert.Equal({uuidFactura, "PPD", "1", "1160.00", "580.00", "580.00"},
                     {"IdDocumento", "MetodoDePagoDR", "NumParcialidad", "ImpSaldoAnt", "ImpPagado", "ImpSaldoInsoluto"}.Select(Function(a) docto.GetAttribute(a)))
    End Sub

    <Fact>
    Public Sub TercerosSoloEnLasLineasDeUnTercero()
        ' IDVenta3E=: Terceros33(regen); a sale with no third-party product is refused.
        Assert.Equal({"La venta 1 no tiene conceptos por cuenta de terceros"}, Mensajes(Sub() Call New CFDi33(1, 0, False).Terceros33("1")))
        ' Only product P2 is marked as a third party's, so exactly one concept should carry the
        ' complement.
        Ejecutar("UPDATE TbaProducto SET RFCTercero='MAG041126GT8', NombreTercero='Proveedor' WHERE Codigo='P2'")
        Assert.Empty(Mensajes(Sub() Call New CFDi33(1, 0, False).Terceros33("1")))
        Dim doc = Verificar(Archivo("2024-03", "EKU9003173C9-A-15.xml"), "IDVenta", 1, conPdf:=False)
        Dim ns As New XmlNamespaceManager(doc.NameTable)
        ns.AddNamespace("terceros", "http://www.sat.gob.mx/terceros")
        Dim terceros = doc.SelectNodes("//terceros:PorCuentadeTerceros", ns)
        Assert.Equal(1, terceros.Count)
        ' Two ParentNode steps climb from PorCuentadeTerceros to the concept element that holds
        ' Descripcion.
        Assert.Equal("Tuerca", CType(terceros(0).ParentNode.ParentNode, XmlElement).GetAttribute("Descripcion"))
        Assert.Equal({"MAG041126GT8", "16.16"}, {CType(terceros(0), XmlElement).GetAttribute("rfc"), CType(doc.SelectSingleNode("//terceros:Traslado", ns), XmlElement).GetAttribute("importe")})
    End Sub

    <Fact>
    Public Sub XMLRegeneraLaVentaConSuTimbreYRechazaUnaVentaCambiada()
        ' XML <IDVenta>: New CFDi33(id, 0, False).generarXML() writes the XML again, no new stamp.
        Facturar(1, "1", False)
        Dim rutaXml = Archivo("2024-03", "EKU9003173C9-A-15.xml")
        ' The XML is deleted so that generarXML has to write it again from the stored stamp.
        File.Delete(rutaXml)
        Assert.Empty(Mensajes(Sub() Call New CFDi33(1, 0, False).generarXML()))
        Dim tfd = CType(Verificar(rutaXml, "IDVenta", 1, conPdf:=False).GetElementsByTagName("TimbreFiscalDigital", NsTfd)(0), XmlElement)
        Dim original As New XmlDocument
        original.Load(Directory.GetFiles(almacen, "*.xml").Single)
        Dim tfdPac = CType(original.GetElementsByTagName("TimbreFiscalDigital", NsTfd)(0), XmlElement)
        ' Every stamp attribute must match the PAC's copy, which proves no new stamp was
        ' requested.
        For Each a In {"UUID", "FechaTimbrado", "RfcProvCertif", "SelloCFD", "NoCertificadoSAT", "SelloSAT"}
            Assert.Equal(tfdPac.GetAttribute(a), tfd.GetAttribute(a))
        Next

        ' Changing the total after stamping makes regeneration refuse. Sale 2 was never stamped,
        ' so it gets its own message.
        Ejecutar("UPDATE TbaVenta SET Total=300 WHERE IDVenta=1")
        Assert.Equal({"La venta 1 cambió después de timbrarse, su XML no se puede regenerar"}, Mensajes(Sub() Call New CFDi33(1, 0, False).generarXML()))
        Assert.Equal({"La venta 2 no tiene timbre 3.3, no hay XML que regenerar"}, Mensajes(Sub() Call New CFDi33(2, 0, False).generarXML()))
    End Sub

    <Fact>
    Public Sub XMLDeUnPeriodoRegeneraCadaVentaSeleccionada()
        ' XML <from> <to> <tipo>: Module1 selects the period's sales and regenerates each one's XML.
        Facturar(1, "1", True)
        Facturar(2, "1", False)
        Dim rutas = {Archivo("2024-03", "EKU9003173C9-A-15.xml"), Archivo("2024-04", "EKU9003173C9-B-20.xml")}
        ' Both XMLs are removed so the period run has to rewrite each of the selected sales.
        Array.ForEach(rutas, AddressOf File.Delete)
        ' The date range covers both sales, one in March and one in April, with type F.
        Assert.Empty(CorrerXMLGen("XML 2024-01-01 2024-12-31 F"))
        Verificar(rutas(0), "IDVenta", 1, conPdf:=False)
        Verificar(rutas(1), "IDVenta", 2, conPdf:=False)
    End Sub

    <Theory>
    <InlineData("CancFact33", "estatus=201,msg=Cancelado")>
    <InlineData("CancFact33SW", "estatus=success")>
    <InlineData("CancFact33SF", "estatus=201")>
    Public Sub CancelarEnElPACQueNombraElComando(metodo As String, estatus As String)
        ' IDVenta3C= / IDVenta3CFD= (Formas Digitales), IDVentaSWC= (SW), IDVentaSFC= (SIFEI).
        Facturar(1, "1", False)
        Dim uuid = Consultar("SELECT UUID FROM TbaVentaFE WHERE IDVenta=1").Rows(0)(0).ToString
        ' CallByName calls the cancel method named by InlineData, so all three PAC routes share
        ' this one body.
        Dim textos = Mensajes(Sub() CallByName(New CFDi33(1, 0, False), metodo, CallType.Method))
        Assert.Single(textos)
        Assert.StartsWith("uuid=" & uuid & "," & estatus, textos(0))
        ' Cancelado is stored as -1, which is the VB value of True.
        Assert.Equal(-1, CInt(Consultar("SELECT Cancelado FROM TbaVentaFE WHERE IDVenta=1").Rows(0)(0)))
        Assert.True(File.Exists(Path.Combine(almacen, uuid & ".cancelado")))
        Assert.Contains(uuid, File.ReadAllText(Archivo("2024-03", "EKU9003173C9-A-15-AcuseCancelacion.txt")))
    End Sub

    <Fact>
    Public Sub CancelarDosVecesLoRechazaElPAC()
        Facturar(1, "1", False)
        ' The messages from the first cancellation are ignored; only the second attempt's refusal
        ' is checked.
        Mensajes(Sub() Call New CFDi33(1, 0, False).CancFact33SW())
        Dim textos = Mensajes(Sub() Call New CFDi33(1, 0, False).CancFact33SW())
        Assert.Single(textos)
        Assert.StartsWith("Error al Cancelar", textos(0))
        Assert.Contains("previamente cancelado", textos(0))
    End Sub

    <Fact>
    Public Sub PACQueRechazaNoTimbraYDejaElError()
        Ejecutar("UPDATE tbaSistema SET PACTimbrar=5, PACPass='otra'")
        Dim textos = Mensajes(Sub() Call New CFDi33(1, 0, False).generarxml("0", False, False))
        Assert.Single(textos)
        Assert.StartsWith("Error en timbrado", textos(0))
        Assert.False(File.Exists(Archivo("2024-03", "EKU9003173C9-A-15.xml")))
        Assert.True(File.Exists(Archivo("2024-03", "EKU9003173C9-A-15-Error.xml")))
        ' After a refusal no TbaVentaFE row is written, and only the -Error.xml file is left
        ' behind.
        Assert.Equal(0, Consultar("SELECT COUNT(*) FROM TbaVentaFE").Rows(0)(0))
    End Sub
End Class

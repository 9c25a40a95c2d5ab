Imports System.Xml
Imports XMLGenerador

''' <summary>
''' CFDI 3.2 and the stamp check as Module1 starts them (IDVenta3FD=, IDVenta3CP= (IDVenta3CP2= takes
''' the same Facturar33), Verificar=, the start with no argument), and IDVenta4.0FD=. Module1 ends every
''' job with End, which ends the process, so the jobs run in a process of their own (CorrerXMLGen).
''' Stand-ins: SQL Server with data/cfdi32.sql, and the PAC on port 8090, where XMLGen's app.config
''' points the PAC and SAT services.
''' </summary>
<Collection("Cnx.cfg")>
Public Class CFDi32Tests
    Inherits PruebasCFDi

    Public Sub New()
        MyBase.New("cfdi32.sql", "32", 8090)
    End Sub

    Private Overloads Function Archivo(nombre As String) As String
        Return Path.Combine(rutaFE, "2024-03", nombre)
    End Function

    <Fact>
    Public Sub CartaPorteEscribeEl32YSuPdfSinTimbre()
        ' Facturar33: the 3.2 XML with the placeholder seal and stamp, no PAC; the stamp row is updated.
        Ejecutar("INSERT INTO TbaVentaFE (IDVenta, Version, Cancelado) VALUES (1, '3.2', -1)")
        Assert.Empty(CorrerXMLGen("IDVenta3CP=1"))
        Dim doc As New XmlDocument
        doc.Load(Archivo("EKU9003173C9-A-15.xml"))
        Dim raiz = doc.DocumentElement
        Assert.Equal("http://www.sat.gob.mx/cfd/3", raiz.NamespaceURI)
        Assert.Equal({"3.2", "A", "15", "sello", "Contado", "201.00", "233.16", "ingreso"},
                     {"version", "serie", "folio", "sello", "condicionesDePago", "subTotal", "total", "tipoDeComprobante"}.Select(Function(a) raiz.GetAttribute(a)))
        Assert.Equal(2, doc.GetElementsByTagName("Concepto", raiz.NamespaceURI).Count)
        ' The IVA is transferred though the sale's other tax columns are null.
        Dim traslado = CType(doc.GetElementsByTagName("Traslado", raiz.NamespaceURI)(0), XmlElement)
        Assert.Equal({"IVA", "16.00", "32.16"}, {"impuesto", "tasa", "importe"}.Select(Function(a) traslado.GetAttribute(a)))
        ' The printer (PdfFactura) writes the total in words with Letras.ack.
        Dim pdf = Text.Encoding.GetEncoding(28591).GetString(File.ReadAllBytes(Archivo("EKU9003173C9-A-15.pdf")))
        Assert.StartsWith("%PDF", pdf)
        Assert.Contains("(DOSCIENTOS TREINTA Y TRES PESOS 16/100 M.N.)", pdf)
        Assert.False(File.Exists(Archivo("EKU9003173C9-A-15.jpg")))
        Dim fe = Consultar("SELECT UUID, Cancelado, CadenaOriginal FROM TbaVentaFE WHERE IDVenta=1")
        Assert.Equal("UUID", fe.Rows(0)("UUID"))
        Assert.Equal(0, CInt(fe.Rows(0)("Cancelado")))
        Assert.Equal("||1.0|UUID|2014-03-05T17:54:11|sellocfd|nocertificado||", fe.Rows(0)("CadenaOriginal"))
    End Sub

    <Fact>
    Public Sub CartaPorteQueNoGuardaSuTimbreNoSeImprime()
        Ejecutar("INSERT INTO TbaVentaFE (IDVenta, Version, Cancelado) VALUES (1, '3.2', -1)")
        Ejecutar("ALTER TABLE TbaVentaFE DROP COLUMN selloSAT")
        Dim textos = CorrerXMLGen("IDVenta3CP=1")
        Assert.Equal(2, textos.Count)
        Assert.Equal("Error al Actualizar la Cadena y Sello Original", textos(1))
        Assert.False(File.Exists(Archivo("EKU9003173C9-A-15.pdf")))
    End Sub

    <Fact>
    Public Sub CartaPorteSinSerieNiNombreYConVariasPaginas()
        ' A sale with no serie is written as RFC-folio; the PDF (PdfFactura) of a customer with no
        ' name prints every concept once across its pages, and the rest of a long Observaciones.
        Ejecutar("UPDATE TbaCliente SET Nombre=NULL")
        Ejecutar("UPDATE TbaVenta SET Serie=NULL, Observaciones=@p0 WHERE IDVenta=1", New String("O"c, 120) & "FINDELANOTA")
        LineasDeVenta(Enumerable.Range(1, 30).Select(Function(k) "P" & k & "-a" & vbCrLf & "P" & k & "-b" & vbCrLf & "P" & k & "-c").ToArray)
        Assert.Empty(CorrerXMLGen("IDVenta3CP=1"))
        Assert.True(File.Exists(Archivo("EKU9003173C9-15.xml")))
        CadaConceptoUnaVez(Archivo("EKU9003173C9-15.pdf"), 30, Enumerable.Range(1, 30).Select(Function(k) "P" & k & "-c").Concat({"FINDELANOTA"}).ToArray)
    End Sub

    <Fact>
    Public Sub CartaPorteLlevaElImpuesto9ConSuTasa()
        ' The rate of taxes 6 to 10 is read from tbaSistema (Imp9Porc).
        Ejecutar("UPDATE TbaVenta SET TImpuesto9=1 WHERE IDVenta=1")
        Ejecutar("UPDATE tbaSistema SET Imp9Porc=0.08")
        Assert.Empty(CorrerXMLGen("IDVenta3CP=1 NoPDF"))
        Dim doc As New XmlDocument
        doc.Load(Archivo("EKU9003173C9-A-15.xml"))
        Assert.Contains(doc.GetElementsByTagName("Traslado", "http://www.sat.gob.mx/cfd/3").Cast(Of XmlElement), Function(e) e.GetAttribute("tasa") = "8.00" AndAlso e.GetAttribute("importe") = "1.00")
    End Sub

    <Fact>
    Public Sub FacturarSeDetieneEnLaLicenciaDeChilkat()
        ' Facturar fills the 3.2 CFDI (ej) and seals it (ek): the Chilkat stand-in refuses the unlock.
        File.WriteAllText(Path.Combine(Directory.CreateDirectory(Path.Combine(rutaFE, "2024-03")).FullName, "EKU9003173C9-A-15.xml"), "<anterior/>")
        Assert.Equal({"UnlockComponent: the component is not unlocked. The unlock code was refused: this stand-in holds no licence key."},
                     CorrerXMLGen("IDVenta3FD=1"))
        ' Before that it moved the earlier XML aside; nothing was stamped.
        Assert.Equal("<anterior/>", File.ReadAllText(Archivo("EKU9003173C9-A-15(1).xml")))
        Assert.False(File.Exists(Archivo("EKU9003173C9-A-15.xml")))
        Assert.Equal(0, Consultar("SELECT UUID FROM TbaVentaFE").Rows.Count)
    End Sub

    <Fact>
    Public Sub CadenaOriginalQueFirmaElSello()
        ' Behind the licence check: the string ek signs, from the sale as the 3.2 fill leaves it.
        Dim cfdi As CFDi32 = Nothing
        Assert.Empty(Mensajes(Sub()
                                  cfdi = New CFDi32(1, 0)
                                  GetType(CFDi32).GetMethod("en", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(cfdi, Nothing)
                              End Sub))
        Dim cadena = cfdi.cadenaOriginal()
        Assert.StartsWith("||3.2|2024-03-05T10:20:30|ingreso|Pago en una sola exhibición|Contado|201.00|0.00|", cadena)
        Assert.Contains("|EKU9003173C9|ESCUELA KEMPER URGATE|Av. Juarez|10|", cadena)
        Assert.Contains("|1.00|PZA|Tornillo|100.00|100.00|", cadena)
        Assert.EndsWith("||", cadena)
    End Sub

    <Fact>
    Public Sub XMLGenTimbraLaVentaDesdeSuArranque()
        ' IDVenta4.0FD=1 NoPDF: Module1 → CFDi40 → Formas Digitales (stand-in) → TbaVentaFE.
        Assert.Empty(CorrerXMLGen("IDVenta4.0FD=1 NoPDF"))
        Dim doc As New XmlDocument
        doc.Load(Archivo("EKU9003173C9-A-15.xml"))
        Dim uuid = CType(doc.GetElementsByTagName("TimbreFiscalDigital", "http://www.sat.gob.mx/TimbreFiscalDigitalv11")(0), XmlElement).GetAttribute("UUID")
        Assert.True(File.Exists(Path.Combine(almacen, uuid & ".xml")))
        Dim fe = Consultar("SELECT UUID, Version FROM TbaVentaFE WHERE IDVenta=1")
        Assert.Equal({uuid, "4.0"}, {CStr(fe.Rows(0)("UUID")), CStr(fe.Rows(0)("Version"))})
        Assert.False(File.Exists(Archivo("EKU9003173C9-A-15.pdf")))
    End Sub

    <Fact>
    Public Sub VerificarMuestraLoQueRespondeElSAT()
        ' Verificar= and the start with no argument (serie, folio, tipo) show the SAT's Estado for the
        ' sale's last stamp.
        Ejecutar("INSERT INTO TbaVentaFE (IDVenta, Version, UUID, Cancelado) VALUES (1, '3.2', @p0, 0)", Guid.NewGuid().ToString().ToUpper())
        Assert.Equal({"No Encontrado"}, CorrerXMLGen("Verificar=1"))
        Assert.Empty(CorrerXMLGen("IDVenta4.0FD=1 NoPDF"))
        Assert.Equal({"Vigente"}, CorrerXMLGen("Verificar=1"))
        Assert.Equal({"Introduce la serie del documento, deja vacio sino lleva serie", "Introduce el folio del documento",
                      "Introduce el tipo documento, I para Imprimir factura, F para factura", "Vigente"},
                     CorrerXMLGen("", {"A", "15", "F"}))
    End Sub

    <Fact>
    Public Sub SinArgumentosYSinFolioTerminaEnSuMensaje()
        Assert.Equal({"Introduce la serie del documento, deja vacio sino lleva serie", "Introduce el folio del documento",
                      "El folio no puede estar en blanco"}, CorrerXMLGen("", {"A", ""}))
    End Sub

    <Theory>
    <InlineData("0", "CERO ")>
    <InlineData("21", "VEINTIUN ")>
    <InlineData("100", "CIEN ")>
    <InlineData("1001", "MIL UN ")>
    <InlineData("1000000", "UN MILLON DE ")>
    <InlineData("2534091", "DOS MILLONES QUINIENTOS TREINTA Y CUATRO MIL NOVENTA Y UN ")>
    Public Sub ImporteEnLetras(numero As String, letras As String)
        ' As the printers call it: whole pesos, then "PESOS cc/100 M.N.".
        Assert.Equal(letras, New Letras().ack(numero))
    End Sub
End Class

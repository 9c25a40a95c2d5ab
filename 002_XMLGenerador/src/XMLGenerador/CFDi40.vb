' Builds the CFDI 4.0 comprobante objects that CFDiBase seals and stamps. A sale becomes an
' invoice or credit note whose IVA is grouped by rate with both base and amount, plus header
' retentions and an optional carta porte. A payment becomes a type P document with a Pagos 2.0
' complement, whose IVA is prorated by the share of each document paid. The constructor passes
' both ids through unchanged. Cancellation uses the PAC configured for the company. The header
' adds the 4.0 receptor fields, with fallbacks that depend on the receptor's RFC and the issuer's
' postal code.
Imports System.IO
Imports System.Xml
Imports System.Xml.Serialization
Imports System.Xml.Xsl
Imports System.Text
Imports System.Globalization
Imports System.Security.Cryptography
Imports System.Security.Cryptography.X509Certificates
Imports System.Data.SqlClient
Imports SW.Services

Namespace XMLGenerador
''' <summary>
''' CFDI 4.0: the sale invoice (with the carta porte complement for the CP forms), the payment
''' (type P, Pagos 2.0) and the cancellation. The sale or payment is read from the POS database
''' in the constructor; generarxml builds, seals, stamps, saves, records and prints it.
''' The PAC is the company's (tbaSistema.PACTimbrar: 4 SW, 5 SIFEI, any other Formas Digitales);
''' generarxmlpenles and CancFact40(True) go to the PAC's test (pruebas) service.
''' </summary>
Partial Public Class CFDi40
    Inherits CFDiBase

    Protected Overrides ReadOnly Property VersionCfdi As String
        Get
            Return "4.0"
        End Get
    End Property

    Protected Overrides ReadOnly Property NsCfdi As String
        Get
            Return "http://www.sat.gob.mx/cfd/4"
        End Get
    End Property

    ''' <summary>
    ''' Both ids reach Cargar unchanged, so a nonzero IDCobranza loads its payment alongside the
    ''' sale.
    ''' </summary>
    Sub New(ByVal IDVenta As Long, ByVal IDCobranza As Long, ByVal cartaPorte As Boolean)
        Cargar(IDVenta, IDCobranza)
    End Sub

    ''' <summary>Cancels the last stamp of the sale (or of the payment) at the PAC, keeps the
    ''' acuse beside the XML and marks the TbaVentaFE row Cancelado = -1.</summary>
    Public Sub CancFact40(ByVal pruebas As Boolean)
        ' PAC() reads tbaSistema.PACTimbrar. pruebas picks the test URL in the PACSW and default
        ' branches; the PACSIFEI branch calls the same service either way.
        Cancelar(PAC(), pruebas)
    End Sub

#Region "Comprobante"
    Protected Overrides Function Comprobante(ByVal pago As Boolean, ByVal cartaPorte As Boolean) As Object
        Return If(pago, ComprobantePago(), ComprobanteVenta(cartaPorte))
    End Function

    Private Function Encabezado(ByVal tipo As String) As cfdv40.Comprobante
        Dim emisor As DataRow = ds.Tables("Emisor").Rows(0)
        Dim venta As DataRow = ds.Tables("Venta").Rows(0)
        ' The RFC is resolved once because the regimen and UsoCFDI fallbacks depend on whether it
        ' is the generic RFC. DomicilioFiscalReceptor falls back to the issuer's CP when the
        ' customer has none.
        Dim rfc As String = Texto(venta("RFC"), "XAXX010101000")
        Return New cfdv40.Comprobante With {
            .Fecha = Now.ToString("yyyy-MM-ddTHH:mm:ss"), .TipoDeComprobante = tipo, .Exportacion = "01", .LugarExpedicion = Texto(emisor("CP")),
            .Emisor = New cfdv40.ComprobanteEmisor With {.Rfc = Texto(emisor("RFC")), .Nombre = Texto(emisor("Empresa")), .RegimenFiscal = Texto(emisor("RegimenFiscal"))},
            .Receptor = New cfdv40.ComprobanteReceptor With {.Rfc = rfc, .Nombre = Texto(venta("Nombre")), .DomicilioFiscalReceptor = Texto(venta("CP"), Texto(emisor("CP"))),
                .RegimenFiscalReceptor = Texto(venta("RegimenFiscalReceptor"), If(rfc = "XAXX010101000", "616", "601")),
                .UsoCFDI = If(tipo = "P", "CP01", Texto(venta("UsoCFDI"), If(rfc = "XAXX010101000", "S01", "G03")))}}
    End Function

    Private Function ComprobanteVenta(ByVal cartaPorte As Boolean) As cfdv40.Comprobante
        Dim venta As DataRow = ds.Tables("Venta").Rows(0)
        ' CondPago D marks a credit note (type E).
        Dim notaCredito As Boolean = venta("CondPago").ToString = "D"
        Dim cfdi = Encabezado(If(notaCredito, "E", "I"))
        ' Credit notes and CondPago C sales are PUE. The first recorded payment form's Codigo
        ' becomes FormaPago only for those, and 99 is used otherwise.
        Dim contado As Boolean = notaCredito OrElse venta("CondPago").ToString = "C"
        cfdi.Serie = Texto(venta("Serie"))
        cfdi.Folio = venta("NoDoc").ToString
        cfdi.MetodoPago = If(contado, "PUE", "PPD")
        cfdi.FormaPago = If(contado AndAlso ds.Tables("ventafpago").Rows.Count > 0, Texto(ds.Tables("ventafpago").Rows(0)("Codigo"), "99"), "99")
        cfdi.Moneda = "MXN"
        cfdi.SubTotal = Importe(venta("SubTotal"))
        If CDec(If(IsDBNull(venta("DescImporte")), 0, venta("DescImporte"))) <> 0 Then cfdi.Descuento = Importe(venta("DescImporte"))
        cfdi.Total = Importe(venta("Total"))
        ' The original invoice is related only when it has a UUID. In 4.0, CfdiRelacionados is an
        ' array of groups.
        If notaCredito AndAlso ds.Tables("FacturaOriginal").Rows.Count > 0 AndAlso Texto(ds.Tables("FacturaOriginal").Rows(0)("UUID")) IsNot Nothing Then
            cfdi.CfdiRelacionados = {New cfdv40.ComprobanteCfdiRelacionados With {.TipoRelacion = "01",
                .CfdiRelacionado = {New cfdv40.ComprobanteCfdiRelacionadosCfdiRelacionado With {.UUID = ds.Tables("FacturaOriginal").Rows(0)("UUID")}}}}
        End If

        ' IVA per line at the product's rate; the document's taxes group the lines by rate.
        Dim conceptos As New List(Of cfdv40.ComprobanteConcepto)
        ' For each rate, element 0 accumulates the base and element 1 the IVA. Example: two lines
        ' at 0.16 with bases 100 and 200 and IVA 16 and 32 give 0.160000 = {300, 48}.
        Dim tasas As New Dictionary(Of String, Decimal())
        For Each linea As DataRow In ds.Tables("Conceptos").Rows
            Dim descuento As Decimal = CDec(If(IsDBNull(linea("DescImp")), 0, linea("DescImp")))
            ' The base is the line's Importe less its discount, with DBNull counting as zero.
            Dim base As Decimal = CDec(linea("Importe")) - descuento
            ' Formatted to six decimals in invariant culture. This text is both the TasaOCuota and
            ' the grouping key.
            Dim tasa As String = CDec(If(IsDBNull(linea("IVA")), 0, linea("IVA"))).ToString("0.000000", Inv)
            Dim iva As Decimal = CDec(If(IsDBNull(linea("IVAImporte")), 0, linea("IVAImporte")))
            ' Creates the pair the first time a rate appears. The arrays are then updated in
            ' place.
            If Not tasas.ContainsKey(tasa) Then tasas(tasa) = {0D, 0D}
            tasas(tasa)(0) += base
            tasas(tasa)(1) += iva
            ' ObjetoImp is fixed at 02 and every line carries one IVA Traslado, even at rate 0.
            conceptos.Add(New cfdv40.ComprobanteConcepto With {
                .ClaveProdServ = Texto(linea("CodigoSAT"), "01010101"), .NoIdentificacion = Texto(linea("Codigo")), .Cantidad = CDec(linea("Cantidad")).ToString("0.######", Inv),
                .ClaveUnidad = Texto(linea("ClaveSAT"), "H87"), .Unidad = Texto(linea("Unidad")), .Descripcion = Texto(linea("Descripcion"), "-"),
                .ValorUnitario = CDec(linea("PrecioU")).ToString("0.00####", Inv), .Importe = Importe(linea("Importe")),
                .Descuento = If(descuento <> 0, Importe(descuento), Nothing), .ObjetoImp = "02",
                .Impuestos = New cfdv40.ComprobanteConceptoImpuestos With {.Traslados = {New cfdv40.ComprobanteConceptoImpuestosTraslado With {
                    .Base = Importe(base), .Impuesto = cfdv40.ComprobanteImpuestosTrasladoImpuesto.IVA, .TipoFactor = "Tasa", .TasaOCuota = tasa, .Importe = Importe(iva)}}}})
        Next
        cfdi.Conceptos = conceptos.ToArray
        ' Each rate's Traslado carries its summed base and amount. TotalImpuestosTrasladados sums
        ' only the amounts.
        cfdi.Impuestos = New cfdv40.ComprobanteImpuestos With {
            .Traslados = tasas.Select(Function(t) New cfdv40.ComprobanteImpuestosTraslado With {.Base = Importe(t.Value(0)),
                .Impuesto = cfdv40.ComprobanteImpuestosTrasladoImpuesto.IVA, .TipoFactor = "Tasa", .TasaOCuota = t.Key, .Importe = Importe(t.Value(1))}).ToArray,
            .TotalImpuestosTrasladados = Importe(tasas.Sum(Function(t) t.Value(1)))}
        Dim retenciones As New List(Of cfdv40.ComprobanteImpuestosRetencion)
        For Each r In {New With {.Campo = "RetencionISRImp", .Impuesto = cfdv40.ComprobanteImpuestosRetencionImpuesto.ISR},
                       New With {.Campo = "RetencionIVAImp", .Impuesto = cfdv40.ComprobanteImpuestosRetencionImpuesto.IVA}}
            ' A retention is kept only when its header field is not DBNull and is positive.
            If Not IsDBNull(venta(r.Campo)) AndAlso CDec(venta(r.Campo)) > 0 Then
                retenciones.Add(New cfdv40.ComprobanteImpuestosRetencion With {.Impuesto = r.Impuesto, .Importe = Importe(venta(r.Campo))})
            End If
        Next
        If retenciones.Count > 0 Then
            cfdi.Impuestos.Retenciones = retenciones.ToArray
            ' Re-parses the two-decimal strings in invariant culture, so the total matches the
            ' amounts shown.
            cfdi.Impuestos.TotalImpuestosRetenidos = Importe(retenciones.Sum(Function(r) Decimal.Parse(r.Importe, Inv)))
        End If
        ' In 4.0, Complemento is a single object rather than an array.
        If cartaPorte Then cfdi.Complemento = New cfdv40.ComprobanteComplemento With {.Any = {CartaPorte20(cfdi.Emisor.Rfc, cfdi.Receptor.Rfc)}}
        Return cfdi
    End Function

    ''' <summary>The payment: type P with one Pagos 2.0 Pago and a DoctoRelacionado per document,
    ''' its IVA prorated by the part of the document paid.</summary>
    Private Function ComprobantePago() As cfdv40.Comprobante
        Const ns As String = "http://www.sat.gob.mx/Pagos20"
        Dim cfdi = Encabezado("P")
        Dim pagos As DataTable = ds.Tables("Cobranza")
        Dim primero As DataRow = pagos.Rows(0)
        cfdi.Folio = idCobranza.ToString
        ' Moneda XXX with zero totals and one fixed concept whose ObjetoImp is 01. The amounts
        ' exist only in the complement.
        cfdi.Moneda = "XXX"
        cfdi.SubTotal = "0"
        cfdi.Total = "0"
        cfdi.Conceptos = {New cfdv40.ComprobanteConcepto With {.ClaveProdServ = "84111506", .Cantidad = "1", .ClaveUnidad = "ACT",
            .Descripcion = "Pago", .ValorUnitario = "0", .Importe = "0", .ObjetoImp = "01"}}

        ' This document owns every node of the complement, because Nodo creates children through
        ' the parent's OwnerDocument.
        Dim doc As New XmlDocument
        Dim monto As Decimal = pagos.Rows.Cast(Of DataRow).Sum(Function(f) CDec(f("Importe")))
        Dim raiz = Nodo(doc, "pago20:Pagos", ns, "Version", "2.0")
        ' Totales is appended before Pago, so it is the first child of Pagos. Its attributes are
        ' set after the loop, once the sums are known.
        Dim totales = Nodo(raiz, "pago20:Totales", ns)
        ' The date and form come from the first row, with TipoCambioP 1 for MXN. Monto is the
        ' total of every payment in the folio.
        Dim pago = Nodo(raiz, "pago20:Pago", ns, "FechaPago", CDate(primero("FechaCobro")).ToString("yyyy-MM-ddTHH:mm:ss"), "FormaDePagoP", Texto(primero("FormaDePagoP"), "01"),
                        "MonedaP", "MXN", "TipoCambioP", "1", "Monto", Importe(monto))
        Dim baseTotal, ivaTotal As Decimal
        For Each f As DataRow In pagos.Rows
            Dim total As Decimal = CDec(f("Total")), pagado As Decimal = CDec(f("Importe")), antes As Decimal = CDec(f("PagadoAntes"))
            ' The share of the document covered by this payment. A zero total gives 0 instead of
            ' dividing by zero.
            Dim parte As Decimal = If(total = 0, 0, pagado / total)
            ' The document's SubTotal and TIVA are scaled by parte and rounded to cents with
            ' Math.Round's default midpoint-to-even rule. Example: Total 1160, SubTotal 1000, TIVA
            ' 160 and Importe 580 give parte 0.5, base 500.00 and IVA 80.00.
            Dim base As Decimal = Math.Round(CDec(f("SubTotal")) * parte, 2), iva As Decimal = Math.Round(CDec(If(IsDBNull(f("TIVA")), 0, f("TIVA"))) * parte, 2)
            ' The totals add the already rounded per-document values, so BaseP and ImporteP equal
            ' the sum of the DR lines.
            baseTotal += base
            ivaTotal += iva
            ' IdDocumento is the paid sale's newest UUID, which CargarPago added to each row.
            Dim docto = Nodo(pago, "pago20:DoctoRelacionado", ns, "IdDocumento", f("UUID"))
            ' Serie is written only when it is not blank, between IdDocumento and the remaining
            ' attributes.
            If Texto(f("Serie")) IsNot Nothing Then docto.SetAttribute("Serie", Texto(f("Serie")))
            Dim atributos() As String = {"Folio", f("NoDoc").ToString, "MonedaDR", "MXN", "EquivalenciaDR", "1", "NumParcialidad", f("Parcialidad").ToString,
                "ImpSaldoAnt", Importe(total - antes), "ImpPagado", Importe(pagado), "ImpSaldoInsoluto", Importe(total - antes - pagado), "ObjetoImpDR", "02"}
            ' Writes the name/value pairs in array order. Every value comes from ToString, Importe
            ' or a literal.
            For i As Integer = 0 To atributos.Length - 2 Step 2
                docto.SetAttribute(atributos(i), atributos(i + 1))
            Next
            ' Each document is taxed at the fixed rate 0.160000, whatever the rates of its
            ' products.
            Nodo(Nodo(Nodo(docto, "pago20:ImpuestosDR", ns), "pago20:TrasladosDR", ns), "pago20:TrasladoDR", ns, "BaseDR", Importe(base), "ImpuestoDR", "002", "TipoFactorDR", "Tasa",
                 "TasaOCuotaDR", "0.160000", "ImporteDR", Importe(iva))
        Next
        ' One TrasladoP for the whole payment, with the summed base and IVA.
        Nodo(Nodo(Nodo(pago, "pago20:ImpuestosP", ns), "pago20:TrasladosP", ns), "pago20:TrasladoP", ns, "BaseP", Importe(baseTotal), "ImpuestoP", "002", "TipoFactorP", "Tasa",
             "TasaOCuotaP", "0.160000", "ImporteP", Importe(ivaTotal))
        ' The Totales attributes repeat the summed base and IVA and the payment amount.
        totales.SetAttribute("TotalTrasladosBaseIVA16", Importe(baseTotal))
        totales.SetAttribute("TotalTrasladosImpuestoIVA16", Importe(ivaTotal))
        totales.SetAttribute("MontoTotalPagos", Importe(monto))
        cfdi.Complemento = New cfdv40.ComprobanteComplemento With {.Any = {raiz}}
        Return cfdi
    End Function
#End Region

    ''' <summary>The 4.0 PDF (PDFv4).</summary>
    Protected Overrides Sub ImprimirPDF(ByVal rutaXml As String, ByVal cadenaTimbre As String, ByVal datos As DataSet, ByVal resguardo As Boolean)
        ' timbre was filled by LeerTimbre before Imprimir calls this.
        PDFv4.GenerarPDF(rutaXml, cadenaTimbre, datos, timbre, resguardo)
    End Sub

End Class
End Namespace

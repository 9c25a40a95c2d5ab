' Builds the CFDI 3.3 comprobante objects that CFDiBase seals, stamps and records. A sale becomes
' an invoice or credit note with IVA per line, header retentions, an optional carta porte
' complement and, in terceros mode, a third-party complement on each qualifying line. A payment
' becomes a type P document carrying a Pagos 1.0 complement. The cancellation entry points pass a
' fixed PAC constant to Cancelar. generarXML rebuilds an already stamped sale by trying each build
' form until the cadena original equals the stored one. Terceros33 and generarXML set the terceros
' field before ComprobanteVenta reads it.
Imports System.IO
Imports System.Xml
Imports System.Text.RegularExpressions
Imports System.Security.Cryptography.X509Certificates
Imports System.Data.SqlClient

Namespace XMLGenerador
''' <summary>
''' CFDI 3.3, the sibling of CFDi40: the sale invoice (with carta porte for the CP forms, with the
''' terceros 1.1 concept complement for IDVenta3E), the payment (type P, Pagos 1.0), the XML
''' regenerated from its TbaVentaFE row (XML command) and the cancellation at the PAC the command
''' names. Stamping goes to the company's PAC (tbaSistema.PACTimbrar); the PDF is ImpresionCfdi.
''' </summary>
Partial Public Class CFDi33
    Inherits CFDiBase

    ''' <summary>
    ''' Read by ComprobanteVenta for every line. Terceros33 and each pass of generarXML's loop set
    ''' it, and it keeps the last value set.
    ''' </summary>
    Private terceros As Boolean

    Protected Overrides ReadOnly Property VersionCfdi As String
        Get
            Return "3.3"
        End Get
    End Property

    ''' <summary>
    ''' The namespace that Serializar binds to the cfdi prefix.
    ''' </summary>
    Protected Overrides ReadOnly Property NsCfdi As String
        Get
            Return "http://www.sat.gob.mx/cfd/3"
        End Get
    End Property

    ''' <summary>Reads the sale, or with IDVenta 0 the payment IDCobranza. (The XML command's
    ''' selection passes IDCobranza 1 with each sale: a sale given, it reads no payment.)</summary>
    Sub New(ByVal IDVenta As Long, ByVal IDCobranza As Long, ByVal cartaPorte As Boolean)
        ' A nonzero IDVenta forces IDCobranza to 0, so Cargar reads only the sale. A payment is
        ' loaded only when IDVenta is 0.
        Cargar(IDVenta, If(IDVenta <> 0, 0, IDCobranza))
    End Sub

    ''' <summary>IDVenta3E: the sale with each line of a product sold on behalf of a third party
    ''' (TbaProducto.RFCTercero) carrying terceros:PorCuentadeTerceros.</summary>
    Public Sub Terceros33(ByVal regen As String)
        ' ds is Nothing after a failed Cargar, which has already shown its message.
        If ds Is Nothing Then Exit Sub
        ' Texto turns a blank or DBNull RFCTercero into Nothing, so at least one line must name a
        ' third party.
        If Not ds.Tables("Conceptos").Rows.Cast(Of DataRow).Any(Function(l) Texto(l("RFCTercero")) IsNot Nothing) Then
            MsgBox("La venta " & idVenta & " no tiene conceptos por cuenta de terceros", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "XMLGen")
            Exit Sub
        End If
        ' Set before Generar so that ComprobanteVenta attaches the terceros complement to the
        ' qualifying lines.
        terceros = True
        ' Stamped as a plain sale: no payment, no carta porte, at the production service.
        Generar(regen, False, False, False)
    End Sub

    ''' <summary>IDVenta3C, IDVenta3CFD: cancels at Formas Digitales.</summary>
    Public Sub CancFact33()
        ' Passes the fixed PACFD code rather than tbaSistema.PACTimbrar. The two methods below do
        ' the same with their own constants, always against production.
        Cancelar(PACFD, False)
    End Sub

    ''' <summary>IDVentaSWC: cancels at SW.</summary>
    Public Sub CancFact33SW()
        Cancelar(PACSW, False)
    End Sub

    ''' <summary>IDVentaSFC: cancels at SIFEI.</summary>
    Public Sub CancFact33SF()
        Cancelar(PACSIFEI, False)
    End Sub

    ''' <summary>XML command: writes the sale's stamped 3.3 XML again from its last TbaVentaFE row,
    ''' without a new stamp. The comprobante is rebuilt with the date of the stored cadena original
    ''' (plain, third parties or carta porte, whichever gives that cadena) and takes the stored seal
    ''' and stamp; a sale changed since it was stamped is refused. No PDF.</summary>
    Public Overloads Sub generarXML()
        If ds Is Nothing Then Exit Sub
        ' Takes the newest row of this sale with this class's Version and a UUID. Rows of another
        ' version and rows without a stamp are ignored.
        Dim fe = Llenar("FE", "SELECT TOP 1 CadenaOriginal, SelloDigital, UUID, FechaTimbrado, RfcProvCertif, noCertificadoSAT, selloSAT FROM TbaVentaFE " &
                        "WHERE IDVenta=@IDVenta AND Version=@Version AND UUID IS NOT NULL ORDER BY IDVentaFE DESC",
                        New SqlParameter("@IDVenta", idVenta), New SqlParameter("@Version", VersionCfdi))
        If fe.Rows.Count = 0 Then
            MsgBox("La venta " & idVenta & " no tiene timbre 3.3, no hay XML que regenerar", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "XMLGen")
            Exit Sub
        End If
        Dim registro As DataRow = fe.Rows(0)
        Dim guardada As String = registro("CadenaOriginal").ToString
        ' Tries the plain form, then terceros, then carta porte. Each pass rebuilds the
        ' comprobante and recomputes the cadena, and only a pass whose cadena equals the stored
        ' text exactly is written. A change to the sale's data or to the certificate makes every
        ' pass miss.
        For Each forma In {"", "terceros", "cartaporte"}
            terceros = forma = "terceros"
            Dim cfdi = ComprobanteVenta(forma = "cartaporte")
            ' Copies the first yyyy-MM-ddTHH:mm:ss timestamp of the stored cadena, the
            ' comprobante's Fecha, into the rebuild. Without it the rebuild carries the current
            ' time and can never match.
            cfdi.Fecha = Regex.Match(guardada, "\d{4}-\d\d-\d\dT\d\d:\d\d:\d\d").Value
            ' Certificar also fills NoCertificado and Certificado and overwrites the shared cadena
            ' field.
            cadena = Certificar(cfdi)
            If cadena <> guardada Then Continue For
            ' The stored seal is reused instead of signing again, so the XML agrees with the
            ' SelloCFD in the stamp.
            cfdi.Sello = registro("SelloDigital").ToString
            ' Rebuilds the stamp node in the TFD 1.1 namespace from the stored columns.
            ' FechaTimbrado is formatted to the second, without a zone.
            Dim tfd = Nodo(New XmlDocument, "tfd:TimbreFiscalDigital", NsTfd, "Version", "1.1", "UUID", registro("UUID").ToString,
                           "FechaTimbrado", CDate(registro("FechaTimbrado")).ToString("yyyy-MM-ddTHH:mm:ss"), "RfcProvCertif", Texto(registro("RfcProvCertif")),
                           "SelloCFD", cfdi.Sello, "NoCertificadoSAT", registro("noCertificadoSAT").ToString, "SelloSAT", registro("selloSAT").ToString)
            ' Appends the stamp after any complement already present (the carta porte pass has
            ' one), and creates the array when there is none.
            cfdi.Complemento = If(cfdi.Complemento, New cfdv33.ComprobanteComplemento() {}).Concat({New cfdv33.ComprobanteComplemento With {.Any = {tfd}}}).ToArray
            Try
                ' Saves under the sale's file name. Guardar moves an existing file aside instead
                ' of overwriting it.
                Guardar(Serializar(cfdi), NombreArchivo(False) & ".xml")
            Catch ex As Exception
                MsgBox("Error al guardar el XML" & vbCrLf & ex.Message, MsgBoxStyle.Critical, "XMLGen")
            End Try
            ' Stops after the first matching form, whether or not the save succeeded.
            Exit Sub
        Next
        ' Reached only when none of the three forms reproduced the stored cadena.
        MsgBox("La venta " & idVenta & " cambió después de timbrarse, su XML no se puede regenerar", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "XMLGen")
    End Sub

#Region "Comprobante"
    Protected Overrides Function Comprobante(ByVal pago As Boolean, ByVal cartaPorte As Boolean) As Object
        Return If(pago, ComprobantePago(), ComprobanteVenta(cartaPorte))
    End Function

    Private Function Encabezado(ByVal tipo As String) As cfdv33.Comprobante
        Dim emisor As DataRow = ds.Tables("Emisor").Rows(0)
        Dim venta As DataRow = ds.Tables("Venta").Rows(0)
        ' Header shared by sales and payments, with Fecha set to the current local time to the
        ' second. A blank customer RFC falls back to the fixed generic RFC and a blank UsoCFDI to
        ' G03. A type P document always uses P01.
        Return New cfdv33.Comprobante With {
            .Fecha = Now.ToString("yyyy-MM-ddTHH:mm:ss"), .TipoDeComprobante = tipo, .LugarExpedicion = Texto(emisor("CP")),
            .Emisor = New cfdv33.ComprobanteEmisor With {.Rfc = Texto(emisor("RFC")), .Nombre = Texto(emisor("Empresa")), .RegimenFiscal = Texto(emisor("RegimenFiscal"))},
            .Receptor = New cfdv33.ComprobanteReceptor With {.Rfc = Texto(venta("RFC"), "XAXX010101000"), .Nombre = Texto(venta("Nombre")),
                .UsoCFDI = If(tipo = "P", "P01", Texto(venta("UsoCFDI"), "G03"))}}
    End Function

    Private Function ComprobanteVenta(ByVal cartaPorte As Boolean) As cfdv33.Comprobante
        Dim venta As DataRow = ds.Tables("Venta").Rows(0)
        ' CondPago D marks a credit note (type E). Everything else is type I.
        Dim notaCredito As Boolean = venta("CondPago").ToString = "D"
        Dim cfdi = Encabezado(If(notaCredito, "E", "I"))
        ' Credit notes and CondPago C sales are PUE and the rest PPD. FormaPago takes the first
        ' payment form's Codigo only for PUE with at least one form recorded; otherwise it is 99.
        Dim contado As Boolean = notaCredito OrElse venta("CondPago").ToString = "C"
        cfdi.Serie = Texto(venta("Serie"))
        cfdi.Folio = venta("NoDoc").ToString
        cfdi.MetodoPago = If(contado, "PUE", "PPD")
        cfdi.FormaPago = If(contado AndAlso ds.Tables("ventafpago").Rows.Count > 0, Texto(ds.Tables("ventafpago").Rows(0)("Codigo"), "99"), "99")
        cfdi.Moneda = "MXN"
        cfdi.SubTotal = Importe(venta("SubTotal"))
        ' Descuento is emitted only for a nonzero discount, with DBNull counting as zero.
        If CDec(If(IsDBNull(venta("DescImporte")), 0, venta("DescImporte"))) <> 0 Then cfdi.Descuento = Importe(venta("DescImporte"))
        cfdi.Total = Importe(venta("Total"))
        ' A credit note relates its original invoice only when that invoice has a UUID.
        ' FacturaOriginal is ordered newest stamp first, so row 0 holds the latest UUID.
        If notaCredito AndAlso ds.Tables("FacturaOriginal").Rows.Count > 0 AndAlso Texto(ds.Tables("FacturaOriginal").Rows(0)("UUID")) IsNot Nothing Then
            cfdi.CfdiRelacionados = New cfdv33.ComprobanteCfdiRelacionados With {.TipoRelacion = "01",
                .CfdiRelacionado = {New cfdv33.ComprobanteCfdiRelacionadosCfdiRelacionado With {.UUID = ds.Tables("FacturaOriginal").Rows(0)("UUID")}}}
        End If

        ' IVA per line at the product's rate; the document's taxes group the lines by rate.
        Dim conceptos As New List(Of cfdv33.ComprobanteConcepto)
        ' Keyed by the rate text so that lines at one rate merge. Example: lines at 0.16 with IVA
        ' 16.00 and 32.00 plus one line at 0 give 0.160000 = 48 and 0.000000 = 0.
        Dim tasas As New Dictionary(Of String, Decimal)
        For Each linea As DataRow In ds.Tables("Conceptos").Rows
            Dim descuento As Decimal = CDec(If(IsDBNull(linea("DescImp")), 0, linea("DescImp")))
            Dim tasa As Decimal = CDec(If(IsDBNull(linea("IVA")), 0, linea("IVA")))
            Dim iva As Decimal = CDec(If(IsDBNull(linea("IVAImporte")), 0, linea("IVAImporte")))
            ' Six decimals in invariant culture, so 0.16 becomes 0.160000. The same text is both
            ' the line's TasaOCuota and the grouping key.
            Dim clave As String = tasa.ToString("0.000000", Inv)
            tasas(clave) = If(tasas.ContainsKey(clave), tasas(clave), 0D) + iva
            Dim concepto As New cfdv33.ComprobanteConcepto With {
                .ClaveProdServ = Texto(linea("CodigoSAT"), "01010101"), .NoIdentificacion = Texto(linea("Codigo")), .Cantidad = CDec(linea("Cantidad")).ToString("0.######", Inv),
                .ClaveUnidad = Texto(linea("ClaveSAT"), "H87"), .Unidad = Texto(linea("Unidad")), .Descripcion = Texto(linea("Descripcion"), "-"),
                .ValorUnitario = CDec(linea("PrecioU")).ToString("0.00####", Inv), .Importe = Importe(linea("Importe")),
                .Descuento = If(descuento <> 0, Importe(descuento), Nothing),
                .Impuestos = New cfdv33.ComprobanteConceptoImpuestos With {.Traslados = {New cfdv33.ComprobanteConceptoImpuestosTraslado With {
                    .Base = Importe(CDec(linea("Importe")) - descuento), .Impuesto = cfdv33.c_Impuesto.IVA, .TipoFactor = "Tasa", .TasaOCuota = clave, .Importe = Importe(iva)}}}}
            ' The complement goes only on lines whose product has a third-party RFC, and only
            ' while terceros is set.
            If terceros AndAlso Texto(linea("RFCTercero")) IsNot Nothing Then
                Const ns As String = "http://www.sat.gob.mx/terceros"
                Dim tercero = Nodo(New XmlDocument, "terceros:PorCuentadeTerceros", ns, "version", "1.1", "rfc", Texto(linea("RFCTercero")), "nombre", Texto(linea("NombreTercero")))
                ' tasa is a fraction written here as a percentage: 0.16 gives 16.00.
                Nodo(Nodo(Nodo(tercero, "terceros:Impuestos", ns), "terceros:Traslados", ns), "terceros:Traslado", ns,
                     "impuesto", "IVA", "tasa", (tasa * 100).ToString("0.00", Inv), "importe", Importe(iva))
                concepto.ComplementoConcepto = New cfdv33.ComprobanteConceptoComplementoConcepto With {.Any = {tercero}}
            End If
            conceptos.Add(concepto)
        Next
        cfdi.Conceptos = conceptos.ToArray
        ' Document-level IVA is the sum of the lines' stored IVA amounts per rate, not recomputed
        ' from the bases.
        cfdi.Impuestos = New cfdv33.ComprobanteImpuestos With {
            .Traslados = tasas.Select(Function(t) New cfdv33.ComprobanteImpuestosTraslado With {
                .Impuesto = cfdv33.c_Impuesto.IVA, .TipoFactor = "Tasa", .TasaOCuota = t.Key, .Importe = Importe(t.Value)}).ToArray,
            .TotalImpuestosTrasladados = Importe(tasas.Values.Sum)}
        Dim retenciones As New List(Of cfdv33.ComprobanteImpuestosRetencion)
        ' ISR and IVA retentions come from the sale header. A field that is DBNull or not positive
        ' is skipped.
        For Each r In {New With {.Campo = "RetencionISRImp", .Impuesto = cfdv33.c_Impuesto.ISR},
                       New With {.Campo = "RetencionIVAImp", .Impuesto = cfdv33.c_Impuesto.IVA}}
            If Not IsDBNull(venta(r.Campo)) AndAlso CDec(venta(r.Campo)) > 0 Then
                retenciones.Add(New cfdv33.ComprobanteImpuestosRetencion With {.Impuesto = r.Impuesto, .Importe = Importe(venta(r.Campo))})
            End If
        Next
        If retenciones.Count > 0 Then
            cfdi.Impuestos.Retenciones = retenciones.ToArray
            ' Re-parses the amounts already formatted to two decimals, so the total equals the sum
            ' of the values written.
            cfdi.Impuestos.TotalImpuestosRetenidos = Importe(retenciones.Sum(Function(r) Decimal.Parse(r.Importe, Inv)))
        End If
        ' Carta porte sets the only complement. generarXML later appends the stamp after it.
        If cartaPorte Then cfdi.Complemento = {New cfdv33.ComprobanteComplemento With {.Any = {CartaPorte20(cfdi.Emisor.Rfc, cfdi.Receptor.Rfc)}}}
        Return cfdi
    End Function

    ''' <summary>The payment: type P with one Pagos 1.0 Pago and a DoctoRelacionado per document paid.</summary>
    Private Function ComprobantePago() As cfdv33.Comprobante
        Const ns As String = "http://www.sat.gob.mx/Pagos"
        Dim cfdi = Encabezado("P")
        Dim pagos As DataTable = ds.Tables("Cobranza")
        Dim primero As DataRow = pagos.Rows(0)
        cfdi.Folio = idCobranza.ToString
        ' Moneda XXX with a zero SubTotal and Total and one fixed concept. The amounts exist only
        ' in the Pagos complement.
        cfdi.Moneda = "XXX"
        cfdi.SubTotal = "0"
        cfdi.Total = "0"
        cfdi.Conceptos = {New cfdv33.ComprobanteConcepto With {.ClaveProdServ = "84111506", .Cantidad = "1", .ClaveUnidad = "ACT",
            .Descripcion = "Pago", .ValorUnitario = "0", .Importe = "0"}}

        ' Monto sums every Cobranza row, meaning every payment that shares the folio.
        Dim monto As Decimal = pagos.Rows.Cast(Of DataRow).Sum(Function(f) CDec(f("Importe")))
        Dim raiz = Nodo(New XmlDocument, "pago10:Pagos", ns, "Version", "1.0")
        ' The payment date and the payment form come from the first row only.
        Dim pago = Nodo(raiz, "pago10:Pago", ns, "FechaPago", CDate(primero("FechaCobro")).ToString("yyyy-MM-ddTHH:mm:ss"), "FormaDePagoP", Texto(primero("FormaDePagoP"), "01"),
                        "MonedaP", "MXN", "Monto", Importe(monto))
        For Each f As DataRow In pagos.Rows
            ' ImpSaldoAnt is the document total less what was paid before this payment, and
            ' ImpSaldoInsoluto also subtracts this payment. Example: Total 1000, PagadoAntes 300
            ' and Importe 200 give 700.00 and 500.00.
            Dim total As Decimal = CDec(f("Total")), pagado As Decimal = CDec(f("Importe")), antes As Decimal = CDec(f("PagadoAntes"))
            Nodo(pago, "pago10:DoctoRelacionado", ns, "IdDocumento", f("UUID").ToString, "Serie", Texto(f("Serie")), "Folio", f("NoDoc").ToString, "MonedaDR", "MXN",
                 "MetodoDePagoDR", "PPD", "NumParcialidad", f("Parcialidad").ToString, "ImpSaldoAnt", Importe(total - antes), "ImpPagado", Importe(pagado),
                 "ImpSaldoInsoluto", Importe(total - antes - pagado))
        Next
        cfdi.Complemento = {New cfdv33.ComprobanteComplemento With {.Any = {raiz}}}
        Return cfdi
    End Function
#End Region

    ''' <summary>The 3.3 PDF (ImpresionCfdi).</summary>
    Protected Overrides Sub ImprimirPDF(ByVal rutaXml As String, ByVal cadenaTimbre As String, ByVal datos As DataSet, ByVal resguardo As Boolean)
        ' Called from Imprimir, after LeerTimbre has filled timbre.
        ImpresionCfdi.imprime(rutaXml, cadenaTimbre, datos, timbre, resguardo)
    End Sub

End Class
End Namespace

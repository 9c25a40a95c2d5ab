' Maps a CFDI 3.3 invoice onto XmlSerializer classes with the same root-and-children shape as 3.2,
' plus related CFDIs, per-concept taxes and per-concept complements. Values travel as strings,
' except the tax kind, which all four tax node classes type as c_Impuesto. The serializer converts
' that enum to and from the codes given in its XmlEnum attributes. Elements are qualified with
' cfd/3 and attributes are unqualified. Impuesto has no Specified companion, so every tax node
' writes it even when it was never set.
Imports System.Xml
Imports System.Xml.Serialization

' XmlSerializer classes for CFDI 3.3 (SAT's cfdv33.xsd, namespace http://www.sat.gob.mx/cfd/3).
' Only the nodes and attributes the program writes and reads are declared. Amounts and catalogue
' keys are strings written as given (Nothing leaves the attribute out), as in the 2.2 and 3.2
' classes; ImpresionCfdi compares Impuesto with c_Impuesto.IVA, so that catalogue is an enum.
Namespace XMLGenerador.cfdv33

    ''' <summary>
    ''' The root element, named Comprobante, is in cfd/3. Its children come out in the order
    ''' CfdiRelacionados, Emisor, Receptor, Conceptos, Impuestos, then the Complemento entries, each
    ''' skipped when Nothing.
    ''' </summary>
    <XmlType(AnonymousType:=True, [Namespace]:="http://www.sat.gob.mx/cfd/3"), _
     XmlRoot([Namespace]:="http://www.sat.gob.mx/cfd/3", IsNullable:=False)> _
    Public Class Comprobante

        ''' <summary>
        ''' Written as xsi:schemaLocation, pairing the cfd/3 namespace with the cfdv33.xsd location.
        ''' A parsed document carrying the attribute overwrites this initial value.
        ''' </summary>
        <XmlAttribute("schemaLocation", [Namespace]:="http://www.w3.org/2001/XMLSchema-instance")> _
        Public schemaLocation As String = "http://www.sat.gob.mx/cfd/3 http://www.sat.gob.mx/sitio_internet/cfd/3/cfdv33.xsd"

        ' Child elements are written in declaration order, which is the schema's sequence.
        Public Property CfdiRelacionados As ComprobanteCfdiRelacionados
        ''' <summary>
        ''' Emisor and Receptor in 3.3 hold attributes only, with no address elements as in 3.2.
        ''' </summary>
        Public Property Emisor As ComprobanteEmisor
        Public Property Receptor As ComprobanteReceptor
        ''' <summary>
        ''' Written as a Conceptos wrapper with one Concepto per entry. An empty array writes the
        ''' bare wrapper, and Nothing writes none.
        ''' </summary>
        <XmlArrayItem("Concepto", IsNullable:=False)> Public Property Conceptos As ComprobanteConcepto()
        Public Property Impuestos As ComprobanteImpuestos
        ''' <summary>
        ''' Unlike 3.2, this is an array marked XmlElement. Each entry is written as its own
        ''' Complemento element directly under the root, with no wrapper, and an empty array or
        ''' Nothing writes none.
        ''' </summary>
        <XmlElement("Complemento")> Public Property Complemento As ComprobanteComplemento()

        ''' <summary>
        ''' Preset to 3.3 for new documents. When parsing, the document's Version attribute replaces
        ''' it if present.
        ''' </summary>
        <XmlAttribute()> Public Property Version As String = "3.3"
        <XmlAttribute()> Public Property Serie As String
        <XmlAttribute()> Public Property Folio As String
        <XmlAttribute()> Public Property Fecha As String
        <XmlAttribute()> Public Property Sello As String
        <XmlAttribute()> Public Property FormaPago As String
        <XmlAttribute()> Public Property NoCertificado As String
        <XmlAttribute()> Public Property Certificado As String
        <XmlAttribute()> Public Property CondicionesDePago As String
        <XmlAttribute()> Public Property SubTotal As String
        <XmlAttribute()> Public Property Descuento As String
        <XmlAttribute()> Public Property Moneda As String
        <XmlAttribute()> Public Property TipoCambio As String
        <XmlAttribute()> Public Property Total As String
        ''' <summary>
        ''' Unlike the 3.2 enum, this is a plain string. Any text is written as given and read back
        ''' without checks, and Nothing leaves the attribute out.
        ''' </summary>
        <XmlAttribute()> Public Property TipoDeComprobante As String
        <XmlAttribute()> Public Property MetodoPago As String
        <XmlAttribute()> Public Property LugarExpedicion As String
        <XmlAttribute()> Public Property Confirmacion As String
    End Class

    <XmlType(AnonymousType:=True, [Namespace]:="http://www.sat.gob.mx/cfd/3")> _
    Public Class ComprobanteCfdiRelacionados
        ''' <summary>
        ''' The CfdiRelacionado entries appear as repeated children directly inside
        ''' CfdiRelacionados, with no wrapper, and TipoRelacion sits on the parent tag.
        ''' </summary>
        <XmlElement("CfdiRelacionado")> Public Property CfdiRelacionado As ComprobanteCfdiRelacionadosCfdiRelacionado()
        <XmlAttribute()> Public Property TipoRelacion As String
    End Class

    <XmlType(AnonymousType:=True, [Namespace]:="http://www.sat.gob.mx/cfd/3")> _
    Public Class ComprobanteCfdiRelacionadosCfdiRelacionado
        <XmlAttribute()> Public Property UUID As String
    End Class

    <XmlType(AnonymousType:=True, [Namespace]:="http://www.sat.gob.mx/cfd/3")> _
    Public Class ComprobanteEmisor
        <XmlAttribute()> Public Property Rfc As String
        <XmlAttribute()> Public Property Nombre As String
        ''' <summary>
        ''' In 3.3, RegimenFiscal is a single string attribute on Emisor, not the list of child
        ''' elements used in 3.2.
        ''' </summary>
        <XmlAttribute()> Public Property RegimenFiscal As String
    End Class

    <XmlType(AnonymousType:=True, [Namespace]:="http://www.sat.gob.mx/cfd/3")> _
    Public Class ComprobanteReceptor
        <XmlAttribute()> Public Property Rfc As String
        <XmlAttribute()> Public Property Nombre As String
        <XmlAttribute()> Public Property ResidenciaFiscal As String
        <XmlAttribute()> Public Property NumRegIdTrib As String
        <XmlAttribute()> Public Property UsoCFDI As String
    End Class

    <XmlType(AnonymousType:=True, [Namespace]:="http://www.sat.gob.mx/cfd/3")> _
    Public Class ComprobanteConcepto
        ''' <summary>
        ''' Declaration order makes Impuestos come before ComplementoConcepto inside each Concepto.
        ''' Either one is omitted when Nothing.
        ''' </summary>
        Public Property Impuestos As ComprobanteConceptoImpuestos
        Public Property ComplementoConcepto As ComprobanteConceptoComplementoConcepto
        <XmlAttribute()> Public Property ClaveProdServ As String
        <XmlAttribute()> Public Property NoIdentificacion As String
        <XmlAttribute()> Public Property Cantidad As String
        <XmlAttribute()> Public Property ClaveUnidad As String
        <XmlAttribute()> Public Property Unidad As String
        <XmlAttribute()> Public Property Descripcion As String
        <XmlAttribute()> Public Property ValorUnitario As String
        <XmlAttribute()> Public Property Importe As String
        <XmlAttribute()> Public Property Descuento As String
    End Class

    <XmlType(AnonymousType:=True, [Namespace]:="http://www.sat.gob.mx/cfd/3")> _
    Public Class ComprobanteConceptoImpuestos
        ''' <summary>
        ''' Traslados come first here, the reverse of the comprobante-level Impuestos node. Swapping
        ''' these two lines changes the element order in every concept.
        ''' </summary>
        <XmlArrayItem("Traslado", IsNullable:=False)> Public Property Traslados As ComprobanteConceptoImpuestosTraslado()
        <XmlArrayItem("Retencion", IsNullable:=False)> Public Property Retenciones As ComprobanteConceptoImpuestosRetencion()
    End Class

    <XmlType(AnonymousType:=True, [Namespace]:="http://www.sat.gob.mx/cfd/3")> _
    Public Class ComprobanteConceptoImpuestosTraslado
        <XmlAttribute()> Public Property Base As String
        ''' <summary>
        ''' A c_Impuesto value type, so it is always written. An unset value is ISR, which writes
        ''' 001.
        ''' </summary>
        <XmlAttribute()> Public Property Impuesto As c_Impuesto
        ''' <summary>
        ''' TipoFactor and TasaOCuota are strings written exactly as the caller formats them.
        ''' </summary>
        <XmlAttribute()> Public Property TipoFactor As String
        <XmlAttribute()> Public Property TasaOCuota As String
        <XmlAttribute()> Public Property Importe As String
    End Class

    <XmlType(AnonymousType:=True, [Namespace]:="http://www.sat.gob.mx/cfd/3")> _
    Public Class ComprobanteConceptoImpuestosRetencion
        <XmlAttribute()> Public Property Base As String
        ''' <summary>
        ''' Shares c_Impuesto with the transfers, so any of the three codes is accepted here.
        ''' </summary>
        <XmlAttribute()> Public Property Impuesto As c_Impuesto
        <XmlAttribute()> Public Property TipoFactor As String
        <XmlAttribute()> Public Property TasaOCuota As String
        <XmlAttribute()> Public Property Importe As String
    End Class

    ' Retenciones come before Traslados in this node.
    <XmlType(AnonymousType:=True, [Namespace]:="http://www.sat.gob.mx/cfd/3")> _
    Public Class ComprobanteImpuestos
        ''' <summary>
        ''' Each array becomes a wrapper holding one Retencion or Traslado per entry. Nothing omits
        ''' that wrapper.
        ''' </summary>
        <XmlArrayItem("Retencion", IsNullable:=False)> Public Property Retenciones As ComprobanteImpuestosRetencion()
        <XmlArrayItem("Traslado", IsNullable:=False)> Public Property Traslados As ComprobanteImpuestosTraslado()
        <XmlAttribute()> Public Property TotalImpuestosRetenidos As String
        <XmlAttribute()> Public Property TotalImpuestosTrasladados As String
    End Class

    <XmlType(AnonymousType:=True, [Namespace]:="http://www.sat.gob.mx/cfd/3")> _
    Public Class ComprobanteImpuestosRetencion
        ''' <summary>
        ''' Always written, and 001 when never set.
        ''' </summary>
        <XmlAttribute()> Public Property Impuesto As c_Impuesto
        <XmlAttribute()> Public Property Importe As String
    End Class

    <XmlType(AnonymousType:=True, [Namespace]:="http://www.sat.gob.mx/cfd/3")> _
    Public Class ComprobanteImpuestosTraslado
        ''' <summary>
        ''' Always written, and 001 when never set.
        ''' </summary>
        <XmlAttribute()> Public Property Impuesto As c_Impuesto
        <XmlAttribute()> Public Property TipoFactor As String
        <XmlAttribute()> Public Property TasaOCuota As String
        <XmlAttribute()> Public Property Importe As String
    End Class

    ' A concept's complement (terceros:PorCuentadeTerceros) as raw elements.
    <XmlType(AnonymousType:=True, [Namespace]:="http://www.sat.gob.mx/cfd/3")> _
    Public Class ComprobanteConceptoComplementoConcepto
        ''' <summary>
        ''' Every child element of ComplementoConcepto is captured and written back unchanged with
        ''' its own namespace.
        ''' </summary>
        <XmlAnyElement()> Public Property Any As XmlElement()
    End Class

    ' Holds the stamp (TimbreFiscalDigital) and any other complement as raw elements.
    <XmlType(AnonymousType:=True, [Namespace]:="http://www.sat.gob.mx/cfd/3")> _
    Public Class ComprobanteComplemento
        ''' <summary>
        ''' One instance per Complemento element. The stamp and any other complements are kept as
        ''' raw elements.
        ''' </summary>
        <XmlAnyElement()> Public Property Any As XmlElement()
    End Class

    ''' <summary>
    ''' The XmlEnum text, not the member name, is what the serializer writes and accepts. IVA is
    ''' written as 002, and reading the word IVA in a document throws. The members' numeric values 0
    ''' to 2 never reach the XML.
    ''' </summary>
    <XmlType([Namespace]:="http://www.sat.gob.mx/sitio_internet/cfd/catalogos")> _
    Public Enum c_Impuesto
        ''' <summary>
        ''' Reading any code other than these three makes deserialization throw.
        ''' </summary>
        <XmlEnum("001")> ISR
        <XmlEnum("002")> IVA
        <XmlEnum("003")> IEPS
    End Enum

End Namespace

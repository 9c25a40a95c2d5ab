' Describes a CFDI 3.2 invoice as a tree of XmlSerializer classes, rooted at Comprobante with
' Emisor, Receptor, Conceptos, Impuestos and Complemento below it. Callers fill the tree and
' serialize it, or deserialize text into it. Element names, wrapper elements and namespaces all
' follow from the attributes: child elements sit in cfd/3 and attributes carry no namespace. Enum
' attributes lack a Specified partner, so they appear in every output.
Imports System.Xml
Imports System.Xml.Serialization

' XmlSerializer classes for CFDI 3.2 (SAT's cfdv32.xsd, namespace http://www.sat.gob.mx/cfd/3).
' Only the nodes and attributes the program writes and reads are declared. As in the 2.2 classes
' (cfdv22/pdf.vb), amounts and dates are strings written as given (Nothing leaves the attribute
' out) and the schema's enumerations are enums.
' The namespaces cfdv32, cfdv32E and cfdv32n hold the same classes: each group of callers builds
' and reads the types of its own namespace, and XmlSerializer needs the child types declared in
' the same shape, so the three files differ only in the namespace line.
Namespace XMLGenerador.cfdv32E

    ''' <summary>
    ''' The root tag takes the class name, Comprobante, in cfd/3. Every attribute property lands on
    ''' that tag, and the element properties become its children.
    ''' </summary>
    <XmlType(AnonymousType:=True, [Namespace]:="http://www.sat.gob.mx/cfd/3"), _
     XmlRoot([Namespace]:="http://www.sat.gob.mx/cfd/3", IsNullable:=False)> _
    Public Class Comprobante

        ''' <summary>
        ''' Emitted as xsi:schemaLocation. The initializer gives each new object the cfd/3 namespace
        ''' paired with the cfdv32.xsd address. A parsed document that has the attribute overwrites
        ''' it.
        ''' </summary>
        <XmlAttribute("schemaLocation", [Namespace]:="http://www.w3.org/2001/XMLSchema-instance")> _
        Public schemaLocation As String = "http://www.sat.gob.mx/cfd/3 http://www.sat.gob.mx/sitio_internet/cfd/3/cfdv32.xsd"

        ' Child elements are written in declaration order, which is the schema's sequence.
        Public Property Emisor As ComprobanteEmisor
        ''' <summary>
        ''' Nothing here means the Receptor node is skipped on output. A Receptor absent from the
        ''' input leaves this property as Nothing.
        ''' </summary>
        Public Property Receptor As ComprobanteReceptor
        ''' <summary>
        ''' Wraps the entries in a Conceptos element, one Concepto each, in order. A zero-length
        ''' array writes an empty wrapper, and Nothing writes no wrapper.
        ''' </summary>
        <XmlArrayItem("Concepto", IsNullable:=False)> Public Property Conceptos As ComprobanteConcepto()
        Public Property Impuestos As ComprobanteImpuestos
        Public Property Complemento As ComprobanteComplemento

        ''' <summary>
        ''' The initializer supplies 3.2 for documents built in code. A parsed document overwrites
        ''' it with its own version attribute when it has one.
        ''' </summary>
        <XmlAttribute()> Public Property version As String = "3.2"
        <XmlAttribute()> Public Property serie As String
        <XmlAttribute()> Public Property folio As String
        <XmlAttribute()> Public Property fecha As String
        <XmlAttribute()> Public Property sello As String
        <XmlAttribute()> Public Property formaDePago As String
        <XmlAttribute()> Public Property noCertificado As String
        <XmlAttribute()> Public Property certificado As String
        <XmlAttribute()> Public Property condicionesDePago As String
        <XmlAttribute()> Public Property subTotal As String
        <XmlAttribute()> Public Property descuento As String
        <XmlAttribute()> Public Property motivoDescuento As String
        ''' <summary>
        ''' The XML name of each attribute is its property name spelled exactly, including case.
        ''' Renaming a property breaks the match with existing documents.
        ''' </summary>
        <XmlAttribute()> Public Property TipoCambio As String
        <XmlAttribute()> Public Property Moneda As String
        <XmlAttribute()> Public Property total As String
        ''' <summary>
        ''' Because it is a value type without a Specified flag, this attribute is always output.
        ''' The default 0 writes ingreso, and any unknown value in the input makes deserialization
        ''' fail.
        ''' </summary>
        <XmlAttribute()> Public Property tipoDeComprobante As ComprobanteTipoDeComprobante
        <XmlAttribute()> Public Property metodoDePago As String
        <XmlAttribute()> Public Property LugarExpedicion As String
        <XmlAttribute()> Public Property NumCtaPago As String
        <XmlAttribute()> Public Property FolioFiscalOrig As String
        <XmlAttribute()> Public Property SerieFolioFiscalOrig As String
        <XmlAttribute()> Public Property FechaFolioFiscalOrig As String
        <XmlAttribute()> Public Property MontoFolioFiscalOrig As String
    End Class

    <XmlType(AnonymousType:=True, [Namespace]:="http://www.sat.gob.mx/cfd/3")> _
    Public Class ComprobanteEmisor
        Public Property DomicilioFiscal As t_UbicacionFiscal
        Public Property ExpedidoEn As t_Ubicacion
        ''' <summary>
        ''' Each array entry is written as a separate RegimenFiscal element directly inside Emisor,
        ''' with no wrapping element. An empty array or Nothing writes none.
        ''' </summary>
        <XmlElement("RegimenFiscal")> Public Property RegimenFiscal As ComprobanteEmisorRegimenFiscal()
        <XmlAttribute()> Public Property rfc As String
        <XmlAttribute()> Public Property nombre As String
    End Class

    <XmlType(AnonymousType:=True, [Namespace]:="http://www.sat.gob.mx/cfd/3")> _
    Public Class ComprobanteEmisorRegimenFiscal
        <XmlAttribute()> Public Property Regimen As String
    End Class

    ''' <summary>
    ''' A named XML type whose element name comes from the using property, DomicilioFiscal.
    ''' </summary>
    <XmlType([Namespace]:="http://www.sat.gob.mx/cfd/3")> _
    Public Class t_UbicacionFiscal
        <XmlAttribute()> Public Property calle As String
        <XmlAttribute()> Public Property noExterior As String
        <XmlAttribute()> Public Property noInterior As String
        <XmlAttribute()> Public Property colonia As String
        <XmlAttribute()> Public Property localidad As String
        <XmlAttribute()> Public Property referencia As String
        <XmlAttribute()> Public Property municipio As String
        <XmlAttribute()> Public Property estado As String
        <XmlAttribute()> Public Property pais As String
        <XmlAttribute()> Public Property codigoPostal As String
    End Class

    ''' <summary>
    ''' Repeats t_UbicacionFiscal's attributes in a distinct class, used by ExpedidoEn and
    ''' Receptor.Domicilio. The two classes are not interchangeable in code.
    ''' </summary>
    <XmlType([Namespace]:="http://www.sat.gob.mx/cfd/3")> _
    Public Class t_Ubicacion
        <XmlAttribute()> Public Property calle As String
        <XmlAttribute()> Public Property noExterior As String
        <XmlAttribute()> Public Property noInterior As String
        <XmlAttribute()> Public Property colonia As String
        <XmlAttribute()> Public Property localidad As String
        <XmlAttribute()> Public Property referencia As String
        <XmlAttribute()> Public Property municipio As String
        <XmlAttribute()> Public Property estado As String
        <XmlAttribute()> Public Property pais As String
        <XmlAttribute()> Public Property codigoPostal As String
    End Class

    <XmlType(AnonymousType:=True, [Namespace]:="http://www.sat.gob.mx/cfd/3")> _
    Public Class ComprobanteReceptor
        Public Property Domicilio As t_Ubicacion
        <XmlAttribute()> Public Property rfc As String
        <XmlAttribute()> Public Property nombre As String
    End Class

    ''' <summary>
    ''' Has no child elements, so this 3.2 concept cannot hold its own taxes or complement.
    ''' </summary>
    <XmlType(AnonymousType:=True, [Namespace]:="http://www.sat.gob.mx/cfd/3")> _
    Public Class ComprobanteConcepto
        <XmlAttribute()> Public Property cantidad As String
        <XmlAttribute()> Public Property unidad As String
        <XmlAttribute()> Public Property noIdentificacion As String
        <XmlAttribute()> Public Property descripcion As String
        <XmlAttribute()> Public Property valorUnitario As String
        <XmlAttribute()> Public Property importe As String
    End Class

    ' Retenciones come before Traslados in this node.
    <XmlType(AnonymousType:=True, [Namespace]:="http://www.sat.gob.mx/cfd/3")> _
    Public Class ComprobanteImpuestos
        ''' <summary>
        ''' Written as wrapper elements holding Retencion and Traslado children, one per entry. When
        ''' an array is Nothing, its wrapper is omitted.
        ''' </summary>
        <XmlArrayItem("Retencion", IsNullable:=False)> Public Property Retenciones As ComprobanteImpuestosRetencion()
        <XmlArrayItem("Traslado", IsNullable:=False)> Public Property Traslados As ComprobanteImpuestosTraslado()
        <XmlAttribute()> Public Property totalImpuestosRetenidos As String
        <XmlAttribute()> Public Property totalImpuestosTrasladados As String
    End Class

    <XmlType(AnonymousType:=True, [Namespace]:="http://www.sat.gob.mx/cfd/3")> _
    Public Class ComprobanteImpuestosRetencion
        ''' <summary>
        ''' Only ISR or IVA is representable. An unset value writes ISR, the zero member.
        ''' </summary>
        <XmlAttribute()> Public Property impuesto As ComprobanteImpuestosRetencionImpuesto
        <XmlAttribute()> Public Property importe As String
    End Class

    <XmlType(AnonymousType:=True, [Namespace]:="http://www.sat.gob.mx/cfd/3")> _
    Public Class ComprobanteImpuestosTraslado
        ''' <summary>
        ''' Only IVA or IEPS is representable. An unset value writes IVA.
        ''' </summary>
        <XmlAttribute()> Public Property impuesto As ComprobanteImpuestosTrasladoImpuesto
        <XmlAttribute()> Public Property tasa As String
        <XmlAttribute()> Public Property importe As String
    End Class

    ' Holds the stamp (TimbreFiscalDigital) and any other complement as raw elements.
    <XmlType(AnonymousType:=True, [Namespace]:="http://www.sat.gob.mx/cfd/3")> _
    Public Class ComprobanteComplemento
        ''' <summary>
        ''' Collects all child elements when reading and writes them out unchanged, each keeping its
        ''' namespace.
        ''' </summary>
        <XmlAnyElement()> Public Property Any As XmlElement()
    End Class

    ''' <summary>
    ''' The member names become the attribute text, so renaming a member changes the XML. The
    ''' underlying numbers never appear in the XML.
    ''' </summary>
    Public Enum ComprobanteTipoDeComprobante
        ingreso
        egreso
        traslado
    End Enum

    Public Enum ComprobanteImpuestosRetencionImpuesto
        ISR
        IVA
    End Enum

    Public Enum ComprobanteImpuestosTrasladoImpuesto
        IVA
        IEPS
    End Enum

End Namespace

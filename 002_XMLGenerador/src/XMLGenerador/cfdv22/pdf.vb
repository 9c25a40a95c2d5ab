' Maps the version 2.2 CFD invoice document onto classes that XmlSerializer can write and read,
' with Comprobante as the root element and the other classes as its nested elements and
' attributes. A caller builds a Comprobante, fills its Emisor, Receptor, Conceptos and other
' children, then serializes the whole object graph; reading a document runs the same path in
' reverse and rebuilds these objects. Almost every value, including amounts, dates and counts, is
' held as a String and written exactly as given, so formatting, rounding and arithmetic belong to
' the caller. A member left as Nothing is not written, which is how optional attributes and
' elements are dropped from the output.
#Region "Imports"

Imports System.Xml.Serialization

#End Region

Namespace XMLGenerador.cfdv22

''' <summary>
''' Root element of the document, named after the class and placed in the cfd/2 namespace, with no
''' separate schema type name because AnonymousType is set. Properties without an XML attribute
''' become child elements, written in the order they are declared below, so moving a property
''' changes the element order that the schema sequence checks. DebuggerStepThrough makes the
''' debugger step over these accessor bodies instead of stopping in them.
''' </summary>
<System.Serializable(), _
 XmlType(AnonymousType:=True, [Namespace]:="http://www.sat.gob.mx/cfd/2"), _
 System.Diagnostics.DebuggerStepThrough(), _
 XmlRoot([Namespace]:="http://www.sat.gob.mx/cfd/2", IsNullable:=False), _
 System.CodeDom.Compiler.GeneratedCode("xsd", "2.0.50727.3038"), _
 System.ComponentModel.DesignerCategory("code")> _
Public Class Comprobante

    ''' <summary>
    ''' A public field rather than a property, yet the serializer still writes it, here as the
    ''' schemaLocation attribute in the XML Schema instance namespace; its text pairs the namespace
    ''' with its schema file, separated by a space.
    ''' </summary>
    <XmlAttribute(AttributeName:="schemaLocation", [Namespace]:="http://www.w3.org/2001/XMLSchema-instance")> _
    Public schemaLocation As String

    Private emisorField As ComprobanteEmisor
    Private receptorField As ComprobanteReceptor
    Private conceptosField As ComprobanteConcepto()
    Private impuestosField As ComprobanteImpuestos
    Private complementoField As ComprobanteComplemento
    Private addendaField As ComprobanteAddenda
    ''' <summary>
    ''' Starts out as "2.2" from the constructor, so callers never need to set the version attribute
    ''' themselves.
    ''' </summary>
    Private versionField As String
    Private serieField As String
    Private folioField As String
    Private fechaField As String
    Private selloField As String
    Private noAprobacionField As String
    Private anoAprobacionField As String
    Private formaDePagoField As String
    Private noCertificadoField As String
    Private certificadoField As String
    Private condicionesDePagoField As String
    Private subTotalField As String
    Private descuentoField As String
    Private descuentoFieldSpecified As Boolean
    Private motivoDescuentoField As String
    Private tipoCambioField As String
    Private monedaField As String
    Private totalField As String
    Private tipoDeComprobanteField As ComprobanteTipoDeComprobante
    Private metodoDePagoField As String
    Private lugarExpedicionField As String
    Private numCtaPagoField As String
    Private folioFiscalOrigField As String
    Private serieFolioFiscalOrigField As String
    Private fechaFolioFiscalOrigField As String
    Private fechaFolioFiscalOrigFieldSpecified As Boolean
    Private montoFolioFiscalOrigField As String
    Private montoFolioFiscalOrigFieldSpecified As Boolean

    ''' <summary>
    ''' XmlSerializer needs this public parameterless constructor and calls it before reading a
    ''' document. It then overwrites the fields with the document's values, so an input that lacks
    ''' version or schemaLocation keeps these defaults after it is read.
    ''' </summary>
    Public Sub New()
        schemaLocation = "http://www.sat.gob.mx/cfd/2 http://www.sat.gob.mx/sitio_internet/cfd/2/cfdv22.xsd"
        versionField = "2.2"
    End Sub

    ''' <summary>
    ''' Written as an Emisor child element because it has no XmlAttribute; if left as Nothing the
    ''' element is omitted entirely.
    ''' </summary>
    Public Property Emisor() As ComprobanteEmisor
        Get
            Return emisorField
        End Get
        Set(ByVal value As ComprobanteEmisor)
            emisorField = value
        End Set
    End Property

    Public Property Receptor() As ComprobanteReceptor
        Get
            Return receptorField
        End Get
        Set(ByVal value As ComprobanteReceptor)
            receptorField = value
        End Set
    End Property

    ''' <summary>
    ''' Produces a wrapper Conceptos element with one Concepto child per array entry, in array
    ''' order. An empty array still writes an empty Conceptos element, while Nothing omits the
    ''' wrapper. IsNullable False means no xsi:nil placeholder is written for an entry.
    ''' </summary>
    <XmlArrayItem("Concepto", IsNullable:=False)> _
    Public Property Conceptos() As ComprobanteConcepto()
        Get
            Return conceptosField
        End Get
        Set(ByVal value As ComprobanteConcepto())
            conceptosField = value
        End Set
    End Property

    ''' <summary>
    ''' Child element holding the tax breakdown; its content comes from ComprobanteImpuestos, and
    ''' nothing in this class checks it against the amounts on the concepts.
    ''' </summary>
    Public Property Impuestos() As ComprobanteImpuestos
        Get
            Return impuestosField
        End Get
        Set(ByVal value As ComprobanteImpuestos)
            impuestosField = value
        End Set
    End Property

    Public Property Complemento() As ComprobanteComplemento
        Get
            Return complementoField
        End Get
        Set(ByVal value As ComprobanteComplemento)
            complementoField = value
        End Set
    End Property

    Public Property Addenda() As ComprobanteAddenda
        Get
            Return addendaField
        End Get
        Set(ByVal value As ComprobanteAddenda)
            addendaField = value
        End Set
    End Property

    ''' <summary>
    ''' Attribute name comes from the property name as written, lowercase here; renaming the
    ''' property renames the attribute in the output.
    ''' </summary>
    <XmlAttribute()> _
    Public Property version() As String
        Get
            Return versionField
        End Get
        Set(ByVal value As String)
            versionField = value
        End Set
    End Property

    <XmlAttribute()> _
    Public Property serie() As String
        Get
            Return serieField
        End Get
        Set(ByVal value As String)
            serieField = value
        End Set
    End Property

    <XmlAttribute()> _
    Public Property folio() As String
        Get
            Return folioField
        End Get
        Set(ByVal value As String)
            folioField = value
        End Set
    End Property

    ''' <summary>
    ''' Plain text with no date conversion, so the caller supplies the timestamp already in the form
    ''' the schema expects.
    ''' </summary>
    <XmlAttribute()> _
    Public Property fecha() As String
        Get
            Return fechaField
        End Get
        Set(ByVal value As String)
            fechaField = value
        End Set
    End Property

    <XmlAttribute()> _
    Public Property sello() As String
        Get
            Return selloField
        End Get
        Set(ByVal value As String)
            selloField = value
        End Set
    End Property

    ''' <summary>
    ''' DataType "integer" on a String member lets the value hold any whole number the schema
    ''' allows, without the range limit of Integer or Long. The text is written as given, so it must
    ''' contain only a valid integer literal such as "12345".
    ''' </summary>
    <XmlAttribute(DataType:="integer")> _
    Public Property noAprobacion() As String
        Get
            Return noAprobacionField
        End Get
        Set(ByVal value As String)
            noAprobacionField = value
        End Set
    End Property

    ''' <summary>
    ''' Same integer-as-text rule as noAprobacion: the caller provides digits, for example "2011",
    ''' and no numeric conversion happens here.
    ''' </summary>
    <XmlAttribute(DataType:="integer")> _
    Public Property anoAprobacion() As String
        Get
            Return anoAprobacionField
        End Get
        Set(ByVal value As String)
            anoAprobacionField = value
        End Set
    End Property

    <XmlAttribute()> _
    Public Property formaDePago() As String
        Get
            Return formaDePagoField
        End Get
        Set(ByVal value As String)
            formaDePagoField = value
        End Set
    End Property

    <XmlAttribute()> _
    Public Property noCertificado() As String
        Get
            Return noCertificadoField
        End Get
        Set(ByVal value As String)
            noCertificadoField = value
        End Set
    End Property

    ''' <summary>
    ''' Stored and written verbatim as one attribute value; this class neither encodes nor checks
    ''' the certificate text.
    ''' </summary>
    <XmlAttribute()> _
    Public Property certificado() As String
        Get
            Return certificadoField
        End Get
        Set(ByVal value As String)
            certificadoField = value
        End Set
    End Property

    <XmlAttribute()> _
    Public Property condicionesDePago() As String
        Get
            Return condicionesDePagoField
        End Get
        Set(ByVal value As String)
            condicionesDePagoField = value
        End Set
    End Property

    ''' <summary>
    ''' Amounts are strings, so "1000.00" is written exactly and "1000" stays "1000"; the number of
    ''' decimals is whatever the caller formats.
    ''' </summary>
    <XmlAttribute()> _
    Public Property subTotal() As String
        Get
            Return subTotalField
        End Get
        Set(ByVal value As String)
            subTotalField = value
        End Set
    End Property

    ''' <summary>
    ''' Optional attribute: leaving it as Nothing removes descuento from the output, and nothing
    ''' here subtracts it from subTotal or compares it with total.
    ''' </summary>
    <XmlAttribute()> _
    Public Property descuento() As String
        Get
            Return descuentoField
        End Get
        Set(ByVal value As String)
            descuentoField = value
        End Set
    End Property

    <XmlAttribute()> _
    Public Property motivoDescuento() As String
        Get
            Return motivoDescuentoField
        End Get
        Set(ByVal value As String)
            motivoDescuentoField = value
        End Set
    End Property

    ''' <summary>
    ''' Capitalized on purpose to match the attribute name TipoCambio, since the serializer copies
    ''' the property name into the XML. Changing the case of this property changes the document.
    ''' </summary>
    <XmlAttribute()> _
    Public Property TipoCambio() As String
        Get
            Return tipoCambioField
        End Get
        Set(ByVal value As String)
            tipoCambioField = value
        End Set
    End Property

    ''' <summary>
    ''' Same capitalization rule as TipoCambio: the attribute is written as Moneda.
    ''' </summary>
    <XmlAttribute()> _
    Public Property Moneda() As String
        Get
            Return monedaField
        End Get
        Set(ByVal value As String)
            monedaField = value
        End Set
    End Property

    ''' <summary>
    ''' Set independently of subTotal, descuento and the taxes; this class does no arithmetic, so
    ''' the caller keeps total consistent with them.
    ''' </summary>
    <XmlAttribute()> _
    Public Property total() As String
        Get
            Return totalField
        End Get
        Set(ByVal value As String)
            totalField = value
        End Set
    End Property

    ''' <summary>
    ''' Unlike most attributes this one is not a String, so the values it can take are fixed by
    ''' ComprobanteTipoDeComprobante rather than by free text.
    ''' </summary>
    <XmlAttribute()> _
    Public Property tipoDeComprobante() As ComprobanteTipoDeComprobante
        Get
            Return tipoDeComprobanteField
        End Get
        Set(ByVal value As ComprobanteTipoDeComprobante)
            tipoDeComprobanteField = value
        End Set
    End Property

    <XmlAttribute()> _
    Public Property metodoDePago() As String
        Get
            Return metodoDePagoField
        End Get
        Set(ByVal value As String)
            metodoDePagoField = value
        End Set
    End Property

    ''' <summary>
    ''' Attribute written as LugarExpedicion with a capital L, taken directly from the property
    ''' name.
    ''' </summary>
    <XmlAttribute()> _
    Public Property LugarExpedicion() As String
        Get
            Return lugarExpedicionField
        End Get
        Set(ByVal value As String)
            lugarExpedicionField = value
        End Set
    End Property

    ''' <summary>
    ''' Attribute written as NumCtaPago; the account text is passed through unchanged.
    ''' </summary>
    <XmlAttribute()> _
    Public Property NumCtaPago() As String
        Get
            Return numCtaPagoField
        End Get
        Set(ByVal value As String)
            numCtaPagoField = value
        End Set
    End Property

    ''' <summary>
    ''' The four FolioFiscalOrig attributes are set independently; nothing here requires that they
    ''' appear together, so the caller decides whether to fill all of them or none.
    ''' </summary>
    <XmlAttribute()> _
    Public Property FolioFiscalOrig() As String
        Get
            Return folioFiscalOrigField
        End Get
        Set(ByVal value As String)
            folioFiscalOrigField = value
        End Set
    End Property

    <XmlAttribute()> _
    Public Property SerieFolioFiscalOrig() As String
        Get
            Return serieFolioFiscalOrigField
        End Get
        Set(ByVal value As String)
            serieFolioFiscalOrigField = value
        End Set
    End Property

    ''' <summary>
    ''' Date carried as plain text, so the caller formats it; no parsing happens on write or read.
    ''' </summary>
    <XmlAttribute()> _
    Public Property FechaFolioFiscalOrig() As String
        Get
            Return fechaFolioFiscalOrigField
        End Get
        Set(ByVal value As String)
            fechaFolioFiscalOrigField = value
        End Set
    End Property

    ''' <summary>
    ''' Amount as text, written unchanged like the other money attributes.
    ''' </summary>
    <XmlAttribute()> _
    Public Property MontoFolioFiscalOrig() As String
        Get
            Return montoFolioFiscalOrigField
        End Get
        Set(ByVal value As String)
            montoFolioFiscalOrigField = value
        End Set
    End Property
End Class

''' <summary>
''' Content of the Emisor element: child elements DomicilioFiscal, ExpedidoEn and RegimenFiscal in
''' that declared order, followed by the rfc and nombre attributes.
''' </summary>
<System.Serializable(), _
 System.CodeDom.Compiler.GeneratedCode("xsd", "2.0.50727.3038"), _
 System.Diagnostics.DebuggerStepThrough(), _
 XmlType(AnonymousType:=True, [Namespace]:="http://www.sat.gob.mx/cfd/2"), _
 System.ComponentModel.DesignerCategory("code")> _
Public Class ComprobanteEmisor

    Private domicilioFiscalField As t_UbicacionFiscal
    Private expedidoEnField As t_Ubicacion
    Private regimenFiscalField As ComprobanteEmisorRegimenFiscal()
    Private rfcField As String
    Private nombreField As String

    ''' <summary>
    ''' Uses t_UbicacionFiscal, while ExpedidoEn uses t_Ubicacion; the two classes have the same
    ''' members but are separate named types in the cfd/2 namespace.
    ''' </summary>
    Public Property DomicilioFiscal() As t_UbicacionFiscal
        Get
            Return domicilioFiscalField
        End Get
        Set(ByVal value As t_UbicacionFiscal)
            domicilioFiscalField = value
        End Set
    End Property

    Public Property ExpedidoEn() As t_Ubicacion
        Get
            Return expedidoEnField
        End Get
        Set(ByVal value As t_Ubicacion)
            expedidoEnField = value
        End Set
    End Property

    ''' <summary>
    ''' XmlElement on an array writes each entry as its own RegimenFiscal element directly under
    ''' Emisor, with no wrapper, unlike Conceptos. Two entries therefore give two sibling
    ''' RegimenFiscal elements.
    ''' </summary>
    <XmlElement("RegimenFiscal")> _
    Public Property RegimenFiscal() As ComprobanteEmisorRegimenFiscal()
        Get
            Return regimenFiscalField
        End Get
        Set(ByVal value As ComprobanteEmisorRegimenFiscal())
            regimenFiscalField = value
        End Set
    End Property

    ''' <summary>
    ''' Attribute written as lowercase rfc; the text is not checked for format here.
    ''' </summary>
    <XmlAttribute()> _
    Public Property rfc() As String
        Get
            Return rfcField
        End Get
        Set(ByVal value As String)
            rfcField = value
        End Set
    End Property

    <XmlAttribute()> _
    Public Property nombre() As String
        Get
            Return nombreField
        End Get
        Set(ByVal value As String)
            nombreField = value
        End Set
    End Property
End Class

''' <summary>
''' Named schema type rather than anonymous, so it carries its own type name in the cfd/2 namespace.
''' Every address part is an attribute, and each part left as Nothing is left out of the element.
''' </summary>
<System.Serializable(), _
 System.CodeDom.Compiler.GeneratedCode("xsd", "2.0.50727.3038"), _
 XmlType([Namespace]:="http://www.sat.gob.mx/cfd/2"), _
 System.ComponentModel.DesignerCategory("code"), _
 System.Diagnostics.DebuggerStepThrough()> _
Public Class t_UbicacionFiscal

    Private calleField As String
    Private noExteriorField As String
    Private noInteriorField As String
    Private coloniaField As String
    Private localidadField As String
    Private referenciaField As String
    Private municipioField As String
    Private estadoField As String
    Private paisField As String
    Private codigoPostalField As String

    <XmlAttribute()> _
    Public Property calle() As String
        Get
            Return calleField
        End Get
        Set(ByVal value As String)
            calleField = value
        End Set
    End Property

    <XmlAttribute()> _
    Public Property noExterior() As String
        Get
            Return noExteriorField
        End Get
        Set(ByVal value As String)
            noExteriorField = value
        End Set
    End Property

    <XmlAttribute()> _
    Public Property noInterior() As String
        Get
            Return noInteriorField
        End Get
        Set(ByVal value As String)
            noInteriorField = value
        End Set
    End Property

    <XmlAttribute()> _
    Public Property colonia() As String
        Get
            Return coloniaField
        End Get
        Set(ByVal value As String)
            coloniaField = value
        End Set
    End Property

    <XmlAttribute()> _
    Public Property localidad() As String
        Get
            Return localidadField
        End Get
        Set(ByVal value As String)
            localidadField = value
        End Set
    End Property

    <XmlAttribute()> _
    Public Property referencia() As String
        Get
            Return referenciaField
        End Get
        Set(ByVal value As String)
            referenciaField = value
        End Set
    End Property

    <XmlAttribute()> _
    Public Property municipio() As String
        Get
            Return municipioField
        End Get
        Set(ByVal value As String)
            municipioField = value
        End Set
    End Property

    <XmlAttribute()> _
    Public Property estado() As String
        Get
            Return estadoField
        End Get
        Set(ByVal value As String)
            estadoField = value
        End Set
    End Property

    <XmlAttribute()> _
    Public Property pais() As String
        Get
            Return paisField
        End Get
        Set(ByVal value As String)
            paisField = value
        End Set
    End Property

    <XmlAttribute()> _
    Public Property codigoPostal() As String
        Get
            Return codigoPostalField
        End Get
        Set(ByVal value As String)
            codigoPostalField = value
        End Set
    End Property
End Class

''' <summary>
''' Customs data shared by two places: a ComprobanteConcepto Items entry and the InformacionAduanera
''' array of ComprobanteConceptoParte.
''' </summary>
<System.Serializable(), _
 XmlType([Namespace]:="http://www.sat.gob.mx/cfd/2"), _
 System.ComponentModel.DesignerCategory("code"), _
 System.Diagnostics.DebuggerStepThrough(), _
 System.CodeDom.Compiler.GeneratedCode("xsd", "2.0.50727.3038")> _
Public Class t_InformacionAduanera

    Private numeroField As String
    Private fechaField As String
    Private aduanaField As String

    <XmlAttribute()> _
    Public Property numero() As String
        Get
            Return numeroField
        End Get
        Set(ByVal value As String)
            numeroField = value
        End Set
    End Property

    ''' <summary>
    ''' DataType "string" makes the serializer treat fecha as plain text, so no date conversion
    ''' happens and the caller supplies the date already formatted.
    ''' </summary>
    <XmlAttribute(DataType:="string")> _
    Public Property fecha() As String
        Get
            Return fechaField
        End Get
        Set(ByVal value As String)
            fechaField = value
        End Set
    End Property

    <XmlAttribute()> _
    Public Property aduana() As String
        Get
            Return aduanaField
        End Get
        Set(ByVal value As String)
            aduanaField = value
        End Set
    End Property
End Class

''' <summary>
''' Has the same ten attributes as t_UbicacionFiscal but is a separate type, used for
''' Emisor.ExpedidoEn and Receptor.Domicilio; an edit to one class does not carry over to the other.
''' </summary>
<System.Serializable(), _
 XmlType([Namespace]:="http://www.sat.gob.mx/cfd/2"), _
 System.ComponentModel.DesignerCategory("code"), _
 System.Diagnostics.DebuggerStepThrough(), _
 System.CodeDom.Compiler.GeneratedCode("xsd", "2.0.50727.3038")> _
Public Class t_Ubicacion

    Private calleField As String
    Private noExteriorField As String
    Private noInteriorField As String
    Private coloniaField As String
    Private localidadField As String
    Private referenciaField As String
    Private municipioField As String
    Private estadoField As String
    Private paisField As String
    Private codigoPostalField As String

    <XmlAttribute()> _
    Public Property calle() As String
        Get
            Return calleField
        End Get
        Set(ByVal value As String)
            calleField = value
        End Set
    End Property

    <XmlAttribute()> _
    Public Property noExterior() As String
        Get
            Return noExteriorField
        End Get
        Set(ByVal value As String)
            noExteriorField = value
        End Set
    End Property

    <XmlAttribute()> _
    Public Property noInterior() As String
        Get
            Return noInteriorField
        End Get
        Set(ByVal value As String)
            noInteriorField = value
        End Set
    End Property

    <XmlAttribute()> _
    Public Property colonia() As String
        Get
            Return coloniaField
        End Get
        Set(ByVal value As String)
            coloniaField = value
        End Set
    End Property

    <XmlAttribute()> _
    Public Property localidad() As String
        Get
            Return localidadField
        End Get
        Set(ByVal value As String)
            localidadField = value
        End Set
    End Property

    <XmlAttribute()> _
    Public Property referencia() As String
        Get
            Return referenciaField
        End Get
        Set(ByVal value As String)
            referenciaField = value
        End Set
    End Property

    <XmlAttribute()> _
    Public Property municipio() As String
        Get
            Return municipioField
        End Get
        Set(ByVal value As String)
            municipioField = value
        End Set
    End Property

    <XmlAttribute()> _
    Public Property estado() As String
        Get
            Return estadoField
        End Get
        Set(ByVal value As String)
            estadoField = value
        End Set
    End Property

    <XmlAttribute()> _
    Public Property pais() As String
        Get
            Return paisField
        End Get
        Set(ByVal value As String)
            paisField = value
        End Set
    End Property

    <XmlAttribute()> _
    Public Property codigoPostal() As String
        Get
            Return codigoPostalField
        End Get
        Set(ByVal value As String)
            codigoPostalField = value
        End Set
    End Property
End Class

''' <summary>
''' Content of each RegimenFiscal element, which carries a single attribute.
''' </summary>
<System.Serializable(), _
 XmlType(AnonymousType:=True, [Namespace]:="http://www.sat.gob.mx/cfd/2"), _
 System.Diagnostics.DebuggerStepThrough(), _
 System.CodeDom.Compiler.GeneratedCode("xsd", "2.0.50727.3038"), _
 System.ComponentModel.DesignerCategory("code")> _
Public Class ComprobanteEmisorRegimenFiscal

    Private regimenField As String

    ''' <summary>
    ''' Attribute written as Regimen with a capital R, following the property name.
    ''' </summary>
    <XmlAttribute()> _
    Public Property Regimen() As String
        Get
            Return regimenField
        End Get
        Set(ByVal value As String)
            regimenField = value
        End Set
    End Property
End Class

''' <summary>
''' Content of the Receptor element: an optional Domicilio child plus the rfc and nombre attributes.
''' </summary>
<System.Serializable(), _
 XmlType(AnonymousType:=True, [Namespace]:="http://www.sat.gob.mx/cfd/2"), _
 System.ComponentModel.DesignerCategory("code"), _
 System.Diagnostics.DebuggerStepThrough(), _
 System.CodeDom.Compiler.GeneratedCode("xsd", "2.0.50727.3038")> _
Public Class ComprobanteReceptor

    Private domicilioField As t_Ubicacion
    Private rfcField As String
    Private nombreField As String

    ''' <summary>
    ''' Child element named Domicilio using the t_Ubicacion layout; Nothing omits it.
    ''' </summary>
    Public Property Domicilio() As t_Ubicacion
        Get
            Return domicilioField
        End Get
        Set(ByVal value As t_Ubicacion)
            domicilioField = value
        End Set
    End Property

    <XmlAttribute()> _
    Public Property rfc() As String
        Get
            Return rfcField
        End Get
        Set(ByVal value As String)
            rfcField = value
        End Set
    End Property

    <XmlAttribute()> _
    Public Property nombre() As String
        Get
            Return nombreField
        End Get
        Set(ByVal value As String)
            nombreField = value
        End Set
    End Property
End Class

''' <summary>
''' One Concepto line inside the Conceptos wrapper. Its attributes carry quantity, unit, description
''' and amounts as text, and its mixed child elements are held in Items.
''' </summary>
<System.Serializable(), _
 System.Diagnostics.DebuggerStepThrough(), _
 System.ComponentModel.DesignerCategory("code"), _
 XmlType(AnonymousType:=True, [Namespace]:="http://www.sat.gob.mx/cfd/2"), _
 System.CodeDom.Compiler.GeneratedCode("xsd", "2.0.50727.3038")> _
Public Class ComprobanteConcepto

    ''' <summary>
    ''' Backing array for the mixed children; its element order is the order they are written in.
    ''' </summary>
    Private itemsField As Object()
    Private cantidadField As String
    Private unidadField As String
    Private noIdentificacionField As String
    Private descripcionField As String
    Private valorUnitarioField As String
    Private importeField As String

    ''' <summary>
    ''' Each entry's element name is picked from its runtime type through these four mappings. For
    ''' example, an array holding a t_InformacionAduanera and then a
    ''' ComprobanteConceptoCuentaPredial writes InformacionAduanera followed by CuentaPredial. When
    ''' reading, the element name selects the type that gets created. An entry of any other type
    ''' cannot be mapped and makes serialization fail.
    ''' </summary>
    <XmlElement("ComplementoConcepto", GetType(ComprobanteConceptoComplementoConcepto)), _
     XmlElement("CuentaPredial", GetType(ComprobanteConceptoCuentaPredial)), _
     XmlElement("Parte", GetType(ComprobanteConceptoParte)), _
     XmlElement("InformacionAduanera", GetType(t_InformacionAduanera))> _
    Public Property Items() As Object()
        Get
            Return itemsField
        End Get
        Set(ByVal value As Object())
            itemsField = value
        End Set
    End Property

    ''' <summary>
    ''' Quantity as text; nothing here multiplies it by valorUnitario.
    ''' </summary>
    <XmlAttribute()> _
    Public Property cantidad() As String
        Get
            Return cantidadField
        End Get
        Set(ByVal value As String)
            cantidadField = value
        End Set
    End Property

    <XmlAttribute()> _
    Public Property unidad() As String
        Get
            Return unidadField
        End Get
        Set(ByVal value As String)
            unidadField = value
        End Set
    End Property

    <XmlAttribute()> _
    Public Property noIdentificacion() As String
        Get
            Return noIdentificacionField
        End Get
        Set(ByVal value As String)
            noIdentificacionField = value
        End Set
    End Property

    <XmlAttribute()> _
    Public Property descripcion() As String
        Get
            Return descripcionField
        End Get
        Set(ByVal value As String)
            descripcionField = value
        End Set
    End Property

    ''' <summary>
    ''' Unit price as text, e.g. "50.00"; it feeds no calculation in this class.
    ''' </summary>
    <XmlAttribute()> _
    Public Property valorUnitario() As String
        Get
            Return valorUnitarioField
        End Get
        Set(ByVal value As String)
            valorUnitarioField = value
        End Set
    End Property

    ''' <summary>
    ''' Set directly by the caller: with cantidad "2" and valorUnitario "50.00" this stays whatever
    ''' was assigned, such as "100.00", because no product is computed here.
    ''' </summary>
    <XmlAttribute()> _
    Public Property importe() As String
        Get
            Return importeField
        End Get
        Set(ByVal value As String)
            importeField = value
        End Set
    End Property
End Class

''' <summary>
''' Content of a CuentaPredial child of a concept, holding only the numero attribute.
''' </summary>
<System.Serializable(), _
 System.CodeDom.Compiler.GeneratedCode("xsd", "2.0.50727.3038"), _
 System.Diagnostics.DebuggerStepThrough(), _
 XmlType(AnonymousType:=True, [Namespace]:="http://www.sat.gob.mx/cfd/2"), _
 System.ComponentModel.DesignerCategory("code")> _
Public Class ComprobanteConceptoCuentaPredial

    Private numeroField As String

    <XmlAttribute()> _
    Public Property numero() As String
        Get
            Return numeroField
        End Get
        Set(ByVal value As String)
            numeroField = value
        End Set
    End Property
End Class

''' <summary>
''' A component of a concept, written as a Parte element among Items. It has the same attributes as
''' ComprobanteConcepto, but its only child elements are InformacionAduanera entries.
''' </summary>
<System.Serializable(), _
 System.CodeDom.Compiler.GeneratedCode("xsd", "2.0.50727.3038"), _
 System.ComponentModel.DesignerCategory("code"), _
 System.Diagnostics.DebuggerStepThrough(), _
 XmlType(AnonymousType:=True, [Namespace]:="http://www.sat.gob.mx/cfd/2")> _
Public Class ComprobanteConceptoParte

    Private informacionAduaneraField As t_InformacionAduanera()
    Private cantidadField As String
    Private unidadField As String
    Private noIdentificacionField As String
    Private descripcionField As String
    Private valorUnitarioField As String
    Private valorUnitarioFieldSpecified As Boolean
    Private importeField As String
    Private importeFieldSpecified As Boolean

    ''' <summary>
    ''' Each array entry becomes a sibling InformacionAduanera element directly under Parte, with no
    ''' wrapper; Nothing writes none.
    ''' </summary>
    <XmlElement("InformacionAduanera")> _
    Public Property InformacionAduanera() As t_InformacionAduanera()
        Get
            Return informacionAduaneraField
        End Get
        Set(ByVal value As t_InformacionAduanera())
            informacionAduaneraField = value
        End Set
    End Property

    <XmlAttribute()> _
    Public Property cantidad() As String
        Get
            Return cantidadField
        End Get
        Set(ByVal value As String)
            cantidadField = value
        End Set
    End Property

    <XmlAttribute()> _
    Public Property unidad() As String
        Get
            Return unidadField
        End Get
        Set(ByVal value As String)
            unidadField = value
        End Set
    End Property

    <XmlAttribute()> _
    Public Property noIdentificacion() As String
        Get
            Return noIdentificacionField
        End Get
        Set(ByVal value As String)
            noIdentificacionField = value
        End Set
    End Property

    <XmlAttribute()> _
    Public Property descripcion() As String
        Get
            Return descripcionField
        End Get
        Set(ByVal value As String)
            descripcionField = value
        End Set
    End Property

    ''' <summary>
    ''' Optional unit price as text; Nothing removes the attribute from the Parte element.
    ''' </summary>
    <XmlAttribute()> _
    Public Property valorUnitario() As String
        Get
            Return valorUnitarioField
        End Get
        Set(ByVal value As String)
            valorUnitarioField = value
        End Set
    End Property

    ''' <summary>
    ''' Optional amount as text, supplied by the caller rather than derived from cantidad and
    ''' valorUnitario.
    ''' </summary>
    <XmlAttribute()> _
    Public Property importe() As String
        Get
            Return importeField
        End Get
        Set(ByVal value As String)
            importeField = value
        End Set
    End Property
End Class

''' <summary>
''' One retained-tax entry: the kind of tax comes from ComprobanteImpuestosRetencionImpuesto and the
''' amount is text.
''' </summary>
<System.Serializable(), _
 XmlType(AnonymousType:=True, [Namespace]:="http://www.sat.gob.mx/cfd/2"), _
 System.ComponentModel.DesignerCategory("code"), _
 System.Diagnostics.DebuggerStepThrough(), _
 System.CodeDom.Compiler.GeneratedCode("xsd", "2.0.50727.3038")> _
Public Class ComprobanteImpuestosRetencion

    Private impuestoField As ComprobanteImpuestosRetencionImpuesto
    Private importeField As String

    ''' <summary>
    ''' Typed attribute, so only the values defined by ComprobanteImpuestosRetencionImpuesto can be
    ''' written.
    ''' </summary>
    <XmlAttribute()> _
    Public Property impuesto() As ComprobanteImpuestosRetencionImpuesto
        Get
            Return impuestoField
        End Get
        Set(ByVal value As ComprobanteImpuestosRetencionImpuesto)
            impuestoField = value
        End Set
    End Property

    ''' <summary>
    ''' Retained amount written verbatim; no total across entries is kept here.
    ''' </summary>
    <XmlAttribute()> _
    Public Property importe() As String
        Get
            Return importeField
        End Get
        Set(ByVal value As String)
            importeField = value
        End Set
    End Property
End Class

''' <summary>
''' One transferred-tax entry, holding the kind of tax, its rate and its amount as separate
''' attributes.
''' </summary>
<System.Serializable(), _
 System.ComponentModel.DesignerCategory("code"), _
 System.CodeDom.Compiler.GeneratedCode("xsd", "2.0.50727.3038"), _
 System.Diagnostics.DebuggerStepThrough(), _
 XmlType(AnonymousType:=True, [Namespace]:="http://www.sat.gob.mx/cfd/2")> _
Public Class ComprobanteImpuestosTraslado

    Private impuestoField As ComprobanteImpuestosTrasladoImpuesto
    Private tasaField As String
    Private importeField As String

    ''' <summary>
    ''' Typed by ComprobanteImpuestosTrasladoImpuesto, which limits the tax kinds this attribute can
    ''' hold.
    ''' </summary>
    <XmlAttribute()> _
    Public Property impuesto() As ComprobanteImpuestosTrasladoImpuesto
        Get
            Return impuestoField
        End Get
        Set(ByVal value As ComprobanteImpuestosTrasladoImpuesto)
            impuestoField = value
        End Set
    End Property

    ''' <summary>
    ''' Rate stored as text; it is not applied to any base amount in this class.
    ''' </summary>
    <XmlAttribute()> _
    Public Property tasa() As String
        Get
            Return tasaField
        End Get
        Set(ByVal value As String)
            tasaField = value
        End Set
    End Property

    ''' <summary>
    ''' Supplied by the caller: with tasa "16.00" nothing here computes the resulting amount, so
    ''' importe holds whatever text is assigned.
    ''' </summary>
    <XmlAttribute()> _
    Public Property importe() As String
        Get
            Return importeField
        End Get
        Set(ByVal value As String)
            importeField = value
        End Set
    End Property
End Class

End Namespace

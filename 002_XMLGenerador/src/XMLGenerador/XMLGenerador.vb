Namespace XMLGenerador
'''<remarks/>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.18020"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true, [Namespace]:="http://www.sat.gob.mx/ComercioExterior11"),  _
 System.Xml.Serialization.XmlRootAttribute([Namespace]:="http://www.sat.gob.mx/ComercioExterior11", IsNullable:=false)>  _
Partial Public Class ComercioExterior

    ''' <summary>
    ''' Backing field for the single Emisor child element. While it is Nothing the serializer writes
    ''' no Emisor element, so the issuer block appears only after a ComercioExteriorEmisor has been
    ''' assigned.
    ''' </summary>
    Private emisorField As ComercioExteriorEmisor

    ''' <summary>
    ''' Holds the owners. Because the property carries XmlElement("Propietario"), each array entry
    ''' is written as its own Propietario element directly under the root, with no wrapper. Two
    ''' owners give two sibling elements, and Nothing or an empty array gives none.
    ''' </summary>
    Private propietarioField() As ComercioExteriorPropietario

    ''' <summary>
    ''' Backing field for the Receptor child element. Like Emisor, leaving it Nothing omits the
    ''' element entirely.
    ''' </summary>
    Private receptorField As ComercioExteriorReceptor

    ''' <summary>
    ''' Uses the same unwrapped layout as Propietario. Each ComercioExteriorDestinatario in the
    ''' array becomes a Destinatario element, written in array order.
    ''' </summary>
    Private destinatarioField() As ComercioExteriorDestinatario

    ''' <summary>
    ''' Unlike the two arrays above, goods are wrapped. The property's XmlArrayItem attribute makes
    ''' the serializer write one Mercancias element with a Mercancia child per entry, so three goods
    ''' yield Mercancias holding three Mercancia children.
    ''' </summary>
    Private mercanciasField() As ComercioExteriorMercancia

    ''' <summary>
    ''' Written as a root attribute whenever it is not Nothing, since no Specified flag gates it.
    ''' Nothing in this class gives it a default value.
    ''' </summary>
    Private versionField As String

    ''' <summary>
    ''' A string attribute is normally omitted only when Nothing. Here the paired
    ''' MotivoTrasladoSpecified flag also gates it, and XmlSerializer writes the attribute only
    ''' while that flag is True.
    ''' </summary>
    Private motivoTrasladoField As String

    ''' <summary>
    ''' Starts False, so assigning MotivoTraslado alone produces no attribute and both must be set.
    ''' When reading XML back, the serializer sets this flag True if the attribute was present.
    ''' </summary>
    Private motivoTrasladoFieldSpecified As Boolean

    ''' <summary>
    ''' Has no Specified companion, so it is emitted whenever it holds a non-Nothing string.
    ''' </summary>
    Private tipoOperacionField As String

    ''' <summary>
    ''' Gated by ClaveDePedimentoSpecified in the same way as MotivoTraslado.
    ''' </summary>
    Private claveDePedimentoField As String

    ''' <summary>
    ''' Defaults to False, which hides ClaveDePedimento even when that string has been set.
    ''' </summary>
    Private claveDePedimentoFieldSpecified As Boolean

    ''' <summary>
    ''' An Integer cannot be Nothing. Without the flag below, the default 0 would always be written,
    ''' so the flag alone decides whether the attribute appears.
    ''' </summary>
    Private certificadoOrigenField As Integer

    ''' <summary>
    ''' For example, CertificadoOrigen = 1 with this flag True writes CertificadoOrigen="1". With
    ''' the flag False nothing is written, whatever the value.
    ''' </summary>
    Private certificadoOrigenFieldSpecified As Boolean

    ''' <summary>
    ''' Plain string attribute with no flag, emitted whenever it is not Nothing.
    ''' </summary>
    Private numCertificadoOrigenField As String

    ''' <summary>
    ''' Also ungated, so setting it to any non-Nothing string puts it in the output.
    ''' </summary>
    Private numeroExportadorConfiableField As String

    ''' <summary>
    ''' Gated by IncotermSpecified, so a non-Nothing value is still dropped until that flag is True.
    ''' </summary>
    Private incotermField As String

    Private incotermFieldSpecified As Boolean

    ''' <summary>
    ''' Same Integer-plus-flag pattern as CertificadoOrigen. The value 0 reaches the XML only if
    ''' SubdivisionSpecified is True.
    ''' </summary>
    Private subdivisionField As Integer

    Private subdivisionFieldSpecified As Boolean

    ''' <summary>
    ''' Written as an attribute with no flag. The XML writer escapes characters such as ampersands
    ''' and quotes in the text, so callers pass the raw string.
    ''' </summary>
    Private observacionesField As String

    ''' <summary>
    ''' XmlSerializer formats a Decimal culture-invariantly and keeps its stored scale, so 18.5000D
    ''' writes "18.5000" with a period even on a machine whose locale uses commas. No rounding
    ''' happens here.
    ''' </summary>
    Private tipoCambioUSDField As Decimal

    ''' <summary>
    ''' Without this flag True the exchange rate is omitted, even when it is non-zero.
    ''' </summary>
    Private tipoCambioUSDFieldSpecified As Boolean

    ''' <summary>
    ''' Written exactly as stored, like TipoCambioUSD. Any rounding of the total must already have
    ''' been applied to the value assigned here.
    ''' </summary>
    Private totalUSDField As Decimal

    ''' <summary>
    ''' Defaults to False, so the default 0 total never appears unless this is set.
    ''' </summary>
    Private totalUSDFieldSpecified As Boolean

    '''<remarks/>
    Public Property Emisor() As ComercioExteriorEmisor
        Get
            ' Returns the stored instance itself, not a copy. Edits made through the returned
            ' object show up in the next serialization.
            Return Me.emisorField
        End Get
        Set(ByVal value As ComercioExteriorEmisor)
            Me.emisorField = value
        End Set
    End Property

    '''<remarks/>
    <System.Xml.Serialization.XmlElementAttribute("Propietario")>  _
    Public Property Propietario() As ComercioExteriorPropietario()
        Get
            ' Returns the same array object, so replacing an element through it changes what gets
            ' serialized.
            Return Me.propietarioField
        End Get
        Set(ByVal value As ComercioExteriorPropietario())
            Me.propietarioField = value
        End Set
    End Property

    '''<remarks/>
    Public Property Receptor() As ComercioExteriorReceptor
        Get
            Return Me.receptorField
        End Get
        Set(ByVal value As ComercioExteriorReceptor)
            Me.receptorField = value
        End Set
    End Property

    '''<remarks/>
    <System.Xml.Serialization.XmlElementAttribute("Destinatario")>  _
    Public Property Destinatario() As ComercioExteriorDestinatario()
        Get
            Return Me.destinatarioField
        End Get
        Set(ByVal value As ComercioExteriorDestinatario())
            Me.destinatarioField = value
        End Set
    End Property

    '''<remarks/>
    <System.Xml.Serialization.XmlArrayItemAttribute("Mercancia", IsNullable:=false)>  _
    Public Property Mercancias() As ComercioExteriorMercancia()
        Get
            Return Me.mercanciasField
        End Get
        Set(ByVal value As ComercioExteriorMercancia())
            ' Assigning a new array replaces the goods list entirely. Nothing is merged with the
            ' previous contents.
            Me.mercanciasField = value
        End Set
    End Property

    '''<remarks/>
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property Version() As String
        Get
            ' Reads back whatever was assigned, or Nothing if Version was never set.
            Return Me.versionField
        End Get
        Set(ByVal value As String)
            Me.versionField = value
        End Set
    End Property

    '''<remarks/>
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property MotivoTraslado() As String
        Get
            Return Me.motivoTrasladoField
        End Get
        Set(ByVal value As String)
            Me.motivoTrasladoField = value
        End Set
    End Property

    '''<remarks/>
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property MotivoTrasladoSpecified() As Boolean
        Get
            ' The serializer calls this getter while writing to decide whether MotivoTraslado is
            ' emitted.
            Return Me.motivoTrasladoFieldSpecified
        End Get
        Set(ByVal value As Boolean)
            Me.motivoTrasladoFieldSpecified = value
        End Set
    End Property

    '''<remarks/>
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property TipoOperacion() As String
        Get
            Return Me.tipoOperacionField
        End Get
        Set(ByVal value As String)
            Me.tipoOperacionField = value
        End Set
    End Property

    '''<remarks/>
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property ClaveDePedimento() As String
        Get
            Return Me.claveDePedimentoField
        End Get
        Set(ByVal value As String)
            Me.claveDePedimentoField = value
        End Set
    End Property

    '''<remarks/>
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property ClaveDePedimentoSpecified() As Boolean
        Get
            Return Me.claveDePedimentoFieldSpecified
        End Get
        Set(ByVal value As Boolean)
            Me.claveDePedimentoFieldSpecified = value
        End Set
    End Property

    '''<remarks/>
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property CertificadoOrigen() As Integer
        Get
            Return Me.certificadoOrigenField
        End Get
        Set(ByVal value As Integer)
            ' Storing a value does not touch CertificadoOrigenSpecified. That flag must be set
            ' separately for the attribute to appear.
            Me.certificadoOrigenField = value
        End Set
    End Property

    '''<remarks/>
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property CertificadoOrigenSpecified() As Boolean
        Get
            Return Me.certificadoOrigenFieldSpecified
        End Get
        Set(ByVal value As Boolean)
            Me.certificadoOrigenFieldSpecified = value
        End Set
    End Property

    '''<remarks/>
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property NumCertificadoOrigen() As String
        Get
            Return Me.numCertificadoOrigenField
        End Get
        Set(ByVal value As String)
            Me.numCertificadoOrigenField = value
        End Set
    End Property

    '''<remarks/>
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property NumeroExportadorConfiable() As String
        Get
            Return Me.numeroExportadorConfiableField
        End Get
        Set(ByVal value As String)
            Me.numeroExportadorConfiableField = value
        End Set
    End Property

    '''<remarks/>
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property Incoterm() As String
        Get
            Return Me.incotermField
        End Get
        Set(ByVal value As String)
            Me.incotermField = value
        End Set
    End Property

    '''<remarks/>
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property IncotermSpecified() As Boolean
        Get
            Return Me.incotermFieldSpecified
        End Get
        Set(ByVal value As Boolean)
            Me.incotermFieldSpecified = value
        End Set
    End Property

    '''<remarks/>
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property Subdivision() As Integer
        Get
            Return Me.subdivisionField
        End Get
        Set(ByVal value As Integer)
            ' As with CertificadoOrigen, assigning a Subdivision value leaves SubdivisionSpecified
            ' unchanged.
            Me.subdivisionField = value
        End Set
    End Property

    '''<remarks/>
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property SubdivisionSpecified() As Boolean
        Get
            Return Me.subdivisionFieldSpecified
        End Get
        Set(ByVal value As Boolean)
            Me.subdivisionFieldSpecified = value
        End Set
    End Property

    '''<remarks/>
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property Observaciones() As String
        Get
            Return Me.observacionesField
        End Get
        Set(ByVal value As String)
            Me.observacionesField = value
        End Set
    End Property

    '''<remarks/>
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property TipoCambioUSD() As Decimal
        Get
            Return Me.tipoCambioUSDField
        End Get
        Set(ByVal value As Decimal)
            ' Setting the rate leaves TipoCambioUSDSpecified as it was, so a rate assigned on its
            ' own is still omitted.
            Me.tipoCambioUSDField = value
        End Set
    End Property

    '''<remarks/>
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property TipoCambioUSDSpecified() As Boolean
        Get
            Return Me.tipoCambioUSDFieldSpecified
        End Get
        Set(ByVal value As Boolean)
            Me.tipoCambioUSDFieldSpecified = value
        End Set
    End Property

    '''<remarks/>
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property TotalUSD() As Decimal
        Get
            Return Me.totalUSDField
        End Get
        Set(ByVal value As Decimal)
            Me.totalUSDField = value
        End Set
    End Property

    '''<remarks/>
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property TotalUSDSpecified() As Boolean
        Get
            Return Me.totalUSDFieldSpecified
        End Get
        Set(ByVal value As Boolean)
            ' Controls TotalUSD only. TipoCambioUSDSpecified is independent, so either attribute
            ' can appear without the other.
            Me.totalUSDFieldSpecified = value
        End Set
    End Property
End Class

'''<remarks/>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.18020"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true, [Namespace]:="http://www.sat.gob.mx/ComercioExterior11")>  _
Partial Public Class ComercioExteriorEmisor

    ''' <summary>
    ''' Child element of Emisor. When it is Nothing, the issuer element is written with no Domicilio
    ''' inside it.
    ''' </summary>
    Private domicilioField As ComercioExteriorEmisorDomicilio

    ''' <summary>
    ''' Attribute of Emisor with no Specified flag, emitted whenever it is not Nothing.
    ''' </summary>
    Private curpField As String

    '''<remarks/>
    Public Property Domicilio() As ComercioExteriorEmisorDomicilio
        Get
            Return Me.domicilioField
        End Get
        Set(ByVal value As ComercioExteriorEmisorDomicilio)
            Me.domicilioField = value
        End Set
    End Property

    '''<remarks/>
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property Curp() As String
        Get
            Return Me.curpField
        End Get
        Set(ByVal value As String)
            Me.curpField = value
        End Set
    End Property
End Class

'''<remarks/>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.18020"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true, [Namespace]:="http://www.sat.gob.mx/ComercioExterior11")>  _
Partial Public Class ComercioExteriorEmisorDomicilio

    ''' <summary>
    ''' Address attributes of the issuer. Calle, NumeroExterior, NumeroInterior, Referencia, Estado,
    ''' Pais and CodigoPostal have no flags and appear whenever they are non-Nothing.
    ''' </summary>
    Private calleField As String

    Private numeroExteriorField As String

    Private numeroInteriorField As String

    ''' <summary>
    ''' Colonia, Localidad and Municipio each pair with a Specified flag, so these three are omitted
    ''' unless their flag is True.
    ''' </summary>
    Private coloniaField As String

    ''' <summary>
    ''' Defaults to False. Setting Colonia without also setting ColoniaSpecified leaves the
    ''' attribute out.
    ''' </summary>
    Private coloniaFieldSpecified As Boolean

    Private localidadField As String

    ''' <summary>
    ''' Gates Localidad in the same way.
    ''' </summary>
    Private localidadFieldSpecified As Boolean

    Private referenciaField As String

    Private municipioField As String

    ''' <summary>
    ''' Gates Municipio in the same way.
    ''' </summary>
    Private municipioFieldSpecified As Boolean

    ''' <summary>
    ''' Written whenever it is not Nothing, because it has no flag.
    ''' </summary>
    Private estadoField As String

    Private paisField As String

    ''' <summary>
    ''' Serialized as a string, so a leading zero in a postal code such as "01000" is kept, which a
    ''' numeric type would drop.
    ''' </summary>
    Private codigoPostalField As String

    '''<remarks/>
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property Calle() As String
        Get
            Return Me.calleField
        End Get
        Set(ByVal value As String)
            Me.calleField = value
        End Set
    End Property

    '''<remarks/>
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property NumeroExterior() As String
        Get
            Return Me.numeroExteriorField
        End Get
        Set(ByVal value As String)
            Me.numeroExteriorField = value
        End Set
    End Property

    '''<remarks/>
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property NumeroInterior() As String
        Get
            Return Me.numeroInteriorField
        End Get
        Set(ByVal value As String)
            Me.numeroInteriorField = value
        End Set
    End Property

    '''<remarks/>
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property Colonia() As String
        Get
            Return Me.coloniaField
        End Get
        Set(ByVal value As String)
            Me.coloniaField = value
        End Set
    End Property

    '''<remarks/>
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property ColoniaSpecified() As Boolean
        Get
            Return Me.coloniaFieldSpecified
        End Get
        Set(ByVal value As Boolean)
            Me.coloniaFieldSpecified = value
        End Set
    End Property

    '''<remarks/>
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property Localidad() As String
        Get
            Return Me.localidadField
        End Get
        Set(ByVal value As String)
            Me.localidadField = value
        End Set
    End Property

    '''<remarks/>
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property LocalidadSpecified() As Boolean
        Get
            Return Me.localidadFieldSpecified
        End Get
        Set(ByVal value As Boolean)
            Me.localidadFieldSpecified = value
        End Set
    End Property

    '''<remarks/>
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property Referencia() As String
        Get
            Return Me.referenciaField
        End Get
        Set(ByVal value As String)
            Me.referenciaField = value
        End Set
    End Property

    '''<remarks/>
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property Municipio() As String
        Get
            Return Me.municipioField
        End Get
        Set(ByVal value As String)
            Me.municipioField = value
        End Set
    End Property

    '''<remarks/>
    <System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property MunicipioSpecified() As Boolean
        Get
            Return Me.municipioFieldSpecified
        End Get
        Set(ByVal value As Boolean)
            Me.municipioFieldSpecified = value
        End Set
    End Property

    '''<remarks/>
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property Estado() As String
        Get
            Return Me.estadoField
        End Get
        Set(ByVal value As String)
            Me.estadoField = value
        End Set
    End Property

    '''<remarks/>
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property Pais() As String
        Get
            Return Me.paisField
        End Get
        Set(ByVal value As String)
            Me.paisField = value
        End Set
    End Property

    '''<remarks/>
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property CodigoPostal() As String
        Get
            Return Me.codigoPostalField
        End Get
        Set(ByVal value As String)
            Me.codigoPostalField = value
        End Set
    End Property
End Class

'''<remarks/>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.18020"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true, [Namespace]:="http://www.sat.gob.mx/ComercioExterior11")>  _
Partial Public Class ComercioExteriorPropietario

    ''' <summary>
    ''' Both Propietario values are attributes on each Propietario element, and each is omitted
    ''' independently when Nothing.
    ''' </summary>
    Private numRegIdTribField As String

    ''' <summary>
    ''' Has no Specified companion, so any non-Nothing string is emitted.
    ''' </summary>
    Private residenciaFiscalField As String

    '''<remarks/>
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property NumRegIdTrib() As String
        Get
            Return Me.numRegIdTribField
        End Get
        Set(ByVal value As String)
            ' Every Propietario entry in the array keeps its own values. Nothing here is shared
            ' between owners.
            Me.numRegIdTribField = value
        End Set
    End Property

    '''<remarks/>
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property ResidenciaFiscal() As String
        Get
            Return Me.residenciaFiscalField
        End Get
        Set(ByVal value As String)
            Me.residenciaFiscalField = value
        End Set
    End Property
End Class

'''<remarks/>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.18020"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true, [Namespace]:="http://www.sat.gob.mx/ComercioExterior11")>  _
Partial Public Class ComercioExteriorReceptor

    ''' <summary>
    ''' Child element of Receptor. When it is Nothing, the receiver element is written with no
    ''' Domicilio inside it.
    ''' </summary>
    Private domicilioField As ComercioExteriorReceptorDomicilio

    ''' <summary>
    ''' Attribute on Receptor, written whenever it is not Nothing, like the NumRegIdTrib of
    ''' Propietario.
    ''' </summary>
    Private numRegIdTribField As String

    '''<remarks/>
    Public Property Domicilio() As ComercioExteriorReceptorDomicilio
        Get
            Return Me.domicilioField
        End Get
        Set(ByVal value As ComercioExteriorReceptorDomicilio)
            ' Stores the reference that was passed in. Later changes to that
            ' ComercioExteriorReceptorDomicilio object appear when the document is serialized.
            Me.domicilioField = value
        End Set
    End Property

    '''<remarks/>
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property NumRegIdTrib() As String
        Get
            Return Me.numRegIdTribField
        End Get
        Set(ByVal value As String)
            ' No validation happens here, so any string, including an empty one, is stored and
            ' written as given.
            Me.numRegIdTribField = value
        End Set
    End Property
End Class

End Namespace

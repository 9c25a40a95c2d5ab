Imports System.Xml.Serialization

Namespace XMLGenerador.cfdiv33Pagos
'''<remarks/>
<Global.System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.6.1055.0"),  _
 Global.System.SerializableAttribute(),  _
 Global.System.Diagnostics.DebuggerStepThroughAttribute(),  _
 Global.System.ComponentModel.DesignerCategoryAttribute("code"),  _
 Global.System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true, Namespace:="http://www.sat.gob.mx/Pagos"),  _
 Global.System.Xml.Serialization.XmlRootAttribute(Namespace:="http://www.sat.gob.mx/Pagos", IsNullable:=false)>  _
Partial Public Class Pagos
    
    ''' <summary>
    ''' Each element of this array is written as its own Pago element directly under the root, with
    ''' no wrapping element, in array order. A Nothing array writes no Pago elements. On
    ''' deserialization the array gets one entry per Pago element found.
    ''' </summary>
    Private pagoField() As PagosPago
    
    ''' <summary>
    ''' Written as the Version attribute on the root element. These classes never fill it, so the
    ''' caller must set it, and a Nothing value leaves the attribute out entirely.
    ''' </summary>
    Private versionField As String
    
    '''<remarks/>
    <Global.System.Xml.Serialization.XmlElementAttribute("Pago")>  _
    Public Property Pago() As PagosPago()
        Get
            Return Me.pagoField
        End Get
        Set
            ' The setter stores the caller's array reference as is, so changes made later to that
            ' same array's elements are what gets serialized.
            Me.pagoField = value
        End Set
    End Property
    
    '''<remarks/>
    <Global.System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property Version() As String
        Get
            Return Me.versionField
        End Get
        Set
            Me.versionField = value
        End Set
    End Property
End Class

'''<remarks/>
<Global.System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.6.1055.0"),  _
 Global.System.SerializableAttribute(),  _
 Global.System.Diagnostics.DebuggerStepThroughAttribute(),  _
 Global.System.ComponentModel.DesignerCategoryAttribute("code"),  _
 Global.System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true, Namespace:="http://www.sat.gob.mx/Pagos")>  _
Partial Public Class PagosPago
    
    ''' <summary>
    ''' Each related document is emitted as a repeated DoctoRelacionado child of this Pago, in array
    ''' order, with no wrapper element. Nothing produces no such children.
    ''' </summary>
    Private doctoRelacionadoField() As PagosPagoDoctoRelacionado
    
    ''' <summary>
    ''' Each entry becomes a separate Impuestos child of this Pago, and each carries its own
    ''' retention and transfer lists and totals. Nothing produces no Impuestos elements.
    ''' </summary>
    Private impuestosField() As PagosPagoImpuestos
    
    ''' <summary>
    ''' There is no Specified companion, so this attribute is always written in xs:dateTime form,
    ''' even when never assigned. In that case it carries the Date default. The DateTimeKind of the
    ''' value decides whether a time zone offset is appended.
    ''' </summary>
    Private fechaPagoField As Date
    
    ''' <summary>
    ''' String attributes in these classes without a Specified flag are written when non-Nothing and
    ''' omitted when Nothing. On reading, an absent attribute leaves the field Nothing.
    ''' </summary>
    Private formaDePagoPField As String
    
    Private monedaPField As String
    
    ''' <summary>
    ''' A Decimal cannot be Nothing, so whether this value reaches the XML is decided only by
    ''' tipoCambioPFieldSpecified and not by the value itself.
    ''' </summary>
    Private tipoCambioPField As Decimal
    
    ''' <summary>
    ''' Follows the XmlSerializer convention for an XmlIgnore'd property named after another member
    ''' plus "Specified". When False, TipoCambioP is left out of the output. Deserialization sets it
    ''' True when the attribute is present.
    ''' </summary>
    Private tipoCambioPFieldSpecified As Boolean
    
    ''' <summary>
    ''' Always written, because there is no Specified flag, so an unset amount appears as Monto="0".
    ''' Decimals are formatted with the invariant culture and keep their scale: 1500.50D is written
    ''' as 1500.50 and 1500.5D as 1500.5.
    ''' </summary>
    Private montoField As Decimal
    
    Private numOperacionField As String
    
    Private rfcEmisorCtaOrdField As String
    
    Private nomBancoOrdExtField As String
    
    Private ctaOrdenanteField As String
    
    Private rfcEmisorCtaBenField As String
    
    Private ctaBeneficiarioField As String
    
    Private tipoCadPagoField As String
    
    ''' <summary>
    ''' Unlike the other strings, TipoCadPago has a Specified flag. With this False, the attribute
    ''' is omitted even when tipoCadPagoField holds text, so both must be set for it to appear.
    ''' </summary>
    Private tipoCadPagoFieldSpecified As Boolean
    
    ''' <summary>
    ''' The bytes are written as Base64 text in the CertPago attribute and decoded back to bytes on
    ''' reading. Nothing omits the attribute.
    ''' </summary>
    Private certPagoField() As Byte
    
    Private cadPagoField As String
    
    ''' <summary>
    ''' Serialized as Base64 in the same way as certPagoField. The bytes are stored as given, and
    ''' nothing here computes or checks them.
    ''' </summary>
    Private selloPagoField() As Byte
    
    '''<remarks/>
    <Global.System.Xml.Serialization.XmlElementAttribute("DoctoRelacionado")>  _
    Public Property DoctoRelacionado() As PagosPagoDoctoRelacionado()
        Get
            Return Me.doctoRelacionadoField
        End Get
        Set
            Me.doctoRelacionadoField = value
        End Set
    End Property
    
    '''<remarks/>
    <Global.System.Xml.Serialization.XmlElementAttribute("Impuestos")>  _
    Public Property Impuestos() As PagosPagoImpuestos()
        Get
            Return Me.impuestosField
        End Get
        Set
            Me.impuestosField = value
        End Set
    End Property
    
    '''<remarks/>
    <Global.System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property FechaPago() As Date
        Get
            Return Me.fechaPagoField
        End Get
        Set
            Me.fechaPagoField = value
        End Set
    End Property
    
    '''<remarks/>
    <Global.System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property FormaDePagoP() As String
        Get
            Return Me.formaDePagoPField
        End Get
        Set
            Me.formaDePagoPField = value
        End Set
    End Property
    
    '''<remarks/>
    <Global.System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property MonedaP() As String
        Get
            Return Me.monedaPField
        End Get
        Set
            Me.monedaPField = value
        End Set
    End Property
    
    '''<remarks/>
    <Global.System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property TipoCambioP() As Decimal
        Get
            Return Me.tipoCambioPField
        End Get
        Set
            ' Assigning a rate here does not touch TipoCambioPSpecified. Setting TipoCambioP =
            ' 18.5 alone still writes no TipoCambioP attribute until the flag is set to True.
            Me.tipoCambioPField = value
        End Set
    End Property
    
    '''<remarks/>
    <Global.System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property TipoCambioPSpecified() As Boolean
        Get
            Return Me.tipoCambioPFieldSpecified
        End Get
        Set
            ' Callers must set this to True for TipoCambioP to be serialized. Reading a document
            ' with the attribute sets it True, and reading one without the attribute leaves it
            ' False.
            Me.tipoCambioPFieldSpecified = value
        End Set
    End Property
    
    '''<remarks/>
    <Global.System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property Monto() As Decimal
        Get
            Return Me.montoField
        End Get
        Set
            Me.montoField = value
        End Set
    End Property
    
    '''<remarks/>
    <Global.System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property NumOperacion() As String
        Get
            Return Me.numOperacionField
        End Get
        Set
            Me.numOperacionField = value
        End Set
    End Property
    
    '''<remarks/>
    <Global.System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property RfcEmisorCtaOrd() As String
        Get
            Return Me.rfcEmisorCtaOrdField
        End Get
        Set
            Me.rfcEmisorCtaOrdField = value
        End Set
    End Property
    
    '''<remarks/>
    <Global.System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property NomBancoOrdExt() As String
        Get
            Return Me.nomBancoOrdExtField
        End Get
        Set
            Me.nomBancoOrdExtField = value
        End Set
    End Property
    
    '''<remarks/>
    <Global.System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property CtaOrdenante() As String
        Get
            Return Me.ctaOrdenanteField
        End Get
        Set
            Me.ctaOrdenanteField = value
        End Set
    End Property
    
    '''<remarks/>
    <Global.System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property RfcEmisorCtaBen() As String
        Get
            Return Me.rfcEmisorCtaBenField
        End Get
        Set
            Me.rfcEmisorCtaBenField = value
        End Set
    End Property
    
    '''<remarks/>
    <Global.System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property CtaBeneficiario() As String
        Get
            Return Me.ctaBeneficiarioField
        End Get
        Set
            Me.ctaBeneficiarioField = value
        End Set
    End Property
    
    '''<remarks/>
    <Global.System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property TipoCadPago() As String
        Get
            Return Me.tipoCadPagoField
        End Get
        Set
            Me.tipoCadPagoField = value
        End Set
    End Property
    
    '''<remarks/>
    <Global.System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property TipoCadPagoSpecified() As Boolean
        Get
            Return Me.tipoCadPagoFieldSpecified
        End Get
        Set
            Me.tipoCadPagoFieldSpecified = value
        End Set
    End Property
    
    '''<remarks/>
    <Global.System.Xml.Serialization.XmlAttributeAttribute(DataType:="base64Binary")>  _
    Public Property CertPago() As Byte()
        Get
            Return Me.certPagoField
        End Get
        Set
            Me.certPagoField = value
        End Set
    End Property
    
    '''<remarks/>
    <Global.System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property CadPago() As String
        Get
            Return Me.cadPagoField
        End Get
        Set
            Me.cadPagoField = value
        End Set
    End Property
    
    '''<remarks/>
    <Global.System.Xml.Serialization.XmlAttributeAttribute(DataType:="base64Binary")>  _
    Public Property SelloPago() As Byte()
        Get
            Return Me.selloPagoField
        End Get
        Set
            Me.selloPagoField = value
        End Set
    End Property
End Class

'''<remarks/>
<Global.System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.6.1055.0"),  _
 Global.System.SerializableAttribute(),  _
 Global.System.Diagnostics.DebuggerStepThroughAttribute(),  _
 Global.System.ComponentModel.DesignerCategoryAttribute("code"),  _
 Global.System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true, Namespace:="http://www.sat.gob.mx/Pagos")>  _
Partial Public Class PagosPagoDoctoRelacionado
    
    ''' <summary>
    ''' Written as the IdDocumento attribute when non-Nothing. Nothing in this class relates it to
    ''' the Serie and Folio values.
    ''' </summary>
    Private idDocumentoField As String
    
    Private serieField As String
    
    Private folioField As String
    
    Private monedaDRField As String
    
    ''' <summary>
    ''' Emitted only when tipoCambioDRFieldSpecified is True. Otherwise the stored value, even a
    ''' non-zero one, stays out of the XML.
    ''' </summary>
    Private tipoCambioDRField As Decimal
    
    Private tipoCambioDRFieldSpecified As Boolean
    
    Private metodoDePagoDRField As String
    
    ''' <summary>
    ''' Held as a String but declared with XML type integer. The text is therefore not limited to
    ''' the range of any .NET integer type, and the caller must supply a whole-number string such as
    ''' "2".
    ''' </summary>
    Private numParcialidadField As String
    
    ''' <summary>
    ''' ImpSaldoAnt, ImpPagado and ImpSaldoInsoluto are stored independently, and no code here
    ''' derives one from the others. With a previous balance of 1000 and a payment of 400, the
    ''' caller must assign 600 to ImpSaldoInsoluto itself.
    ''' </summary>
    Private impSaldoAntField As Decimal
    
    ''' <summary>
    ''' Each of the three amounts has its own flag. To write all three in the balance example,
    ''' ImpSaldoAntSpecified, ImpPagadoSpecified and ImpSaldoInsolutoSpecified must each be set
    ''' True, or the corresponding attribute is dropped.
    ''' </summary>
    Private impSaldoAntFieldSpecified As Boolean
    
    Private impPagadoField As Decimal
    
    Private impPagadoFieldSpecified As Boolean
    
    Private impSaldoInsolutoField As Decimal
    
    Private impSaldoInsolutoFieldSpecified As Boolean
    
    '''<remarks/>
    <Global.System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property IdDocumento() As String
        Get
            Return Me.idDocumentoField
        End Get
        Set
            Me.idDocumentoField = value
        End Set
    End Property
    
    '''<remarks/>
    <Global.System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property Serie() As String
        Get
            Return Me.serieField
        End Get
        Set
            Me.serieField = value
        End Set
    End Property
    
    '''<remarks/>
    <Global.System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property Folio() As String
        Get
            Return Me.folioField
        End Get
        Set
            Me.folioField = value
        End Set
    End Property
    
    '''<remarks/>
    <Global.System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property MonedaDR() As String
        Get
            Return Me.monedaDRField
        End Get
        Set
            Me.monedaDRField = value
        End Set
    End Property
    
    '''<remarks/>
    <Global.System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property TipoCambioDR() As Decimal
        Get
            Return Me.tipoCambioDRField
        End Get
        Set
            Me.tipoCambioDRField = value
        End Set
    End Property
    
    '''<remarks/>
    <Global.System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property TipoCambioDRSpecified() As Boolean
        Get
            Return Me.tipoCambioDRFieldSpecified
        End Get
        Set
            Me.tipoCambioDRFieldSpecified = value
        End Set
    End Property
    
    '''<remarks/>
    <Global.System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property MetodoDePagoDR() As String
        Get
            Return Me.metodoDePagoDRField
        End Get
        Set
            Me.metodoDePagoDRField = value
        End Set
    End Property
    
    '''<remarks/>
    <Global.System.Xml.Serialization.XmlAttributeAttribute(DataType:="integer")>  _
    Public Property NumParcialidad() As String
        Get
            Return Me.numParcialidadField
        End Get
        Set
            Me.numParcialidadField = value
        End Set
    End Property
    
    '''<remarks/>
    <Global.System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property ImpSaldoAnt() As Decimal
        Get
            Return Me.impSaldoAntField
        End Get
        Set
            Me.impSaldoAntField = value
        End Set
    End Property
    
    '''<remarks/>
    <Global.System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property ImpSaldoAntSpecified() As Boolean
        Get
            Return Me.impSaldoAntFieldSpecified
        End Get
        Set
            ' Only the flag changes here. The stored ImpSaldoAnt value is kept either way, so
            ' setting the flag back to True later writes the earlier amount again.
            Me.impSaldoAntFieldSpecified = value
        End Set
    End Property
    
    '''<remarks/>
    <Global.System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property ImpPagado() As Decimal
        Get
            Return Me.impPagadoField
        End Get
        Set
            Me.impPagadoField = value
        End Set
    End Property
    
    '''<remarks/>
    <Global.System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property ImpPagadoSpecified() As Boolean
        Get
            Return Me.impPagadoFieldSpecified
        End Get
        Set
            Me.impPagadoFieldSpecified = value
        End Set
    End Property
    
    '''<remarks/>
    <Global.System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property ImpSaldoInsoluto() As Decimal
        Get
            Return Me.impSaldoInsolutoField
        End Get
        Set
            Me.impSaldoInsolutoField = value
        End Set
    End Property
    
    '''<remarks/>
    <Global.System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property ImpSaldoInsolutoSpecified() As Boolean
        Get
            Return Me.impSaldoInsolutoFieldSpecified
        End Get
        Set
            Me.impSaldoInsolutoFieldSpecified = value
        End Set
    End Property
End Class

'''<remarks/>
<Global.System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.6.1055.0"),  _
 Global.System.SerializableAttribute(),  _
 Global.System.Diagnostics.DebuggerStepThroughAttribute(),  _
 Global.System.ComponentModel.DesignerCategoryAttribute("code"),  _
 Global.System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true, Namespace:="http://www.sat.gob.mx/Pagos")>  _
Partial Public Class PagosPagoImpuestos
    
    ''' <summary>
    ''' Because of XmlArrayItem, this list is written as one Retenciones wrapper element with one
    ''' Retencion child per entry, unlike the Pago-level arrays, which repeat without a wrapper.
    ''' </summary>
    Private retencionesField() As PagosPagoImpuestosRetencion
    
    ''' <summary>
    ''' Serialized as a Traslados wrapper containing one Traslado element per entry, in array order.
    ''' </summary>
    Private trasladosField() As PagosPagoImpuestosTraslado
    
    ''' <summary>
    ''' Not computed from retencionesField. The total is whatever the caller assigns. With
    ''' retentions of 100 and 60, the caller must set 160 here for the totals to agree.
    ''' </summary>
    Private totalImpuestosRetenidosField As Decimal
    
    ''' <summary>
    ''' When False, TotalImpuestosRetenidos is omitted even if a non-zero total was stored.
    ''' </summary>
    Private totalImpuestosRetenidosFieldSpecified As Boolean
    
    ''' <summary>
    ''' Independent of trasladosField in the same way. Transfers of 160 and 16 need 176 assigned by
    ''' the caller.
    ''' </summary>
    Private totalImpuestosTrasladadosField As Decimal
    
    ''' <summary>
    ''' Controls emission of TotalImpuestosTrasladados exactly as the retention flag does for its
    ''' total.
    ''' </summary>
    Private totalImpuestosTrasladadosFieldSpecified As Boolean
    
    '''<remarks/>
    <Global.System.Xml.Serialization.XmlArrayItemAttribute("Retencion", IsNullable:=false)>  _
    Public Property Retenciones() As PagosPagoImpuestosRetencion()
        Get
            Return Me.retencionesField
        End Get
        Set
            Me.retencionesField = value
        End Set
    End Property
    
    '''<remarks/>
    <Global.System.Xml.Serialization.XmlArrayItemAttribute("Traslado", IsNullable:=false)>  _
    Public Property Traslados() As PagosPagoImpuestosTraslado()
        Get
            Return Me.trasladosField
        End Get
        Set
            Me.trasladosField = value
        End Set
    End Property
    
    '''<remarks/>
    <Global.System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property TotalImpuestosRetenidos() As Decimal
        Get
            Return Me.totalImpuestosRetenidosField
        End Get
        Set
            Me.totalImpuestosRetenidosField = value
        End Set
    End Property
    
    '''<remarks/>
    <Global.System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property TotalImpuestosRetenidosSpecified() As Boolean
        Get
            Return Me.totalImpuestosRetenidosFieldSpecified
        End Get
        Set
            Me.totalImpuestosRetenidosFieldSpecified = value
        End Set
    End Property
    
    '''<remarks/>
    <Global.System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property TotalImpuestosTrasladados() As Decimal
        Get
            Return Me.totalImpuestosTrasladadosField
        End Get
        Set
            Me.totalImpuestosTrasladadosField = value
        End Set
    End Property
    
    '''<remarks/>
    <Global.System.Xml.Serialization.XmlIgnoreAttribute()>  _
    Public Property TotalImpuestosTrasladadosSpecified() As Boolean
        Get
            Return Me.totalImpuestosTrasladadosFieldSpecified
        End Get
        Set
            Me.totalImpuestosTrasladadosFieldSpecified = value
        End Set
    End Property
End Class

'''<remarks/>
<Global.System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.6.1055.0"),  _
 Global.System.SerializableAttribute(),  _
 Global.System.Diagnostics.DebuggerStepThroughAttribute(),  _
 Global.System.ComponentModel.DesignerCategoryAttribute("code"),  _
 Global.System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true, Namespace:="http://www.sat.gob.mx/Pagos")>  _
Partial Public Class PagosPagoImpuestosRetencion
    
    ''' <summary>
    ''' Has no Specified flag, so it is always written. An entry created without assigning it
    ''' serializes the field's default value.
    ''' </summary>
    Private impuestoField As c_Impuesto
    
    ''' <summary>
    ''' Always emitted with the invariant culture. A Retencion whose amount was never set appears
    ''' with Importe="0".
    ''' </summary>
    Private importeField As Decimal
    
    '''<remarks/>
    <Global.System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property Impuesto() As c_Impuesto
        Get
            Return Me.impuestoField
        End Get
        Set
            Me.impuestoField = value
        End Set
    End Property
    
    '''<remarks/>
    <Global.System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property Importe() As Decimal
        Get
            Return Me.importeField
        End Get
        Set
            Me.importeField = value
        End Set
    End Property
End Class

'''<remarks/>
<Global.System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.6.1055.0"),  _
 Global.System.SerializableAttribute(),  _
 Global.System.Diagnostics.DebuggerStepThroughAttribute(),  _
 Global.System.ComponentModel.DesignerCategoryAttribute("code"),  _
 Global.System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true, Namespace:="http://www.sat.gob.mx/Pagos")>  _
Partial Public Class PagosPagoImpuestosTraslado
    
    Private impuestoField As c_Impuesto
    
    ''' <summary>
    ''' Always written for every Traslado, in the same way as impuestoField, so each entry should
    ''' have it assigned before serialization.
    ''' </summary>
    Private tipoFactorField As c_TipoFactor
    
    ''' <summary>
    ''' Always written, even when left at 0, because there is no Specified companion. The decimal
    ''' keeps its scale, so 0.160000D is written as 0.160000.
    ''' </summary>
    Private tasaOCuotaField As Decimal
    
    ''' <summary>
    ''' The amount is stored as given, and nothing in this class multiplies it from tasaOCuotaField
    ''' or checks it against that rate.
    ''' </summary>
    Private importeField As Decimal
    
    '''<remarks/>
    <Global.System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property Impuesto() As c_Impuesto
        Get
            Return Me.impuestoField
        End Get
        Set
            Me.impuestoField = value
        End Set
    End Property
    
    '''<remarks/>
    <Global.System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property TipoFactor() As c_TipoFactor
        Get
            Return Me.tipoFactorField
        End Get
        Set
            Me.tipoFactorField = value
        End Set
    End Property
    
    '''<remarks/>
    <Global.System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property TasaOCuota() As Decimal
        Get
            Return Me.tasaOCuotaField
        End Get
        Set
            Me.tasaOCuotaField = value
        End Set
    End Property
    
    '''<remarks/>
    <Global.System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property Importe() As Decimal
        Get
            Return Me.importeField
        End Get
        Set
            ' Stores the value without rounding. Any limit on decimal places must be applied by
            ' the caller before assignment, since the written text follows the Decimal's scale.
            Me.importeField = value
        End Set
    End Property
End Class
End Namespace

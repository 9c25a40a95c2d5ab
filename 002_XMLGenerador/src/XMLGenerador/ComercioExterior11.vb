Imports System.CodeDom.Compiler
Imports System.ComponentModel
Imports System.Xml.Serialization

Namespace XMLGenerador
	''' <remarks/>
	<GeneratedCodeAttribute("xsd", "4.0.30319.18020"),  _
	 SerializableAttribute(),  _
	 DebuggerStepThroughAttribute(),  _
	 DesignerCategoryAttribute("code"),  _
	 XmlTypeAttribute(AnonymousType:=true, [Namespace]:="http://www.sat.gob.mx/ComercioExterior11")>  _
	Public Class ComercioExteriorReceptorDomicilio
		
		''' <summary>
		''' The receptor's address as ten string fields, each backing one attribute of the same name
		''' on the Domicilio element. A field left as Nothing writes no attribute. An empty string
		''' still writes the attribute, with an empty value. None of the setters check, trim or
		''' limit what they store, so any length or catalog rule the schema has must be met before
		''' serializing.
		''' </summary>
		Private calleField As String
		
		Private numeroExteriorField As String
		
		Private numeroInteriorField As String
		
		Private coloniaField As String
		
		Private localidadField As String
		
		Private referenciaField As String
		
		Private municipioField As String
		
		Private estadoField As String
		
		Private paisField As String
		
		Private codigoPostalField As String
		
		''' <remarks/>
		<XmlAttributeAttribute()>  _
		Public Property Calle() As String
			Get
				Return Me.calleField
			End Get
			Set
				' The value is stored exactly as given. A street name with surrounding spaces
				' reaches the XML with those spaces, apart from any normalization the XML writer
				' itself does.
				Me.calleField = value
			End Set
		End Property
		
		''' <remarks/>
		<XmlAttributeAttribute()>  _
		Public Property NumeroExterior() As String
			Get
				Return Me.numeroExteriorField
			End Get
			Set
				Me.numeroExteriorField = value
			End Set
		End Property
		
		''' <remarks/>
		<XmlAttributeAttribute()>  _
		Public Property NumeroInterior() As String
			Get
				Return Me.numeroInteriorField
			End Get
			Set
				Me.numeroInteriorField = value
			End Set
		End Property
		
		''' <remarks/>
		<XmlAttributeAttribute()>  _
		Public Property Colonia() As String
			Get
				Return Me.coloniaField
			End Get
			Set
				Me.coloniaField = value
			End Set
		End Property
		
		''' <remarks/>
		<XmlAttributeAttribute()>  _
		Public Property Localidad() As String
			Get
				Return Me.localidadField
			End Get
			Set
				Me.localidadField = value
			End Set
		End Property
		
		''' <remarks/>
		<XmlAttributeAttribute()>  _
		Public Property Referencia() As String
			Get
				Return Me.referenciaField
			End Get
			Set
				Me.referenciaField = value
			End Set
		End Property
		
		''' <remarks/>
		<XmlAttributeAttribute()>  _
		Public Property Municipio() As String
			Get
				Return Me.municipioField
			End Get
			Set
				Me.municipioField = value
			End Set
		End Property
		
		''' <remarks/>
		<XmlAttributeAttribute()>  _
		Public Property Estado() As String
			Get
				Return Me.estadoField
			End Get
			Set
				Me.estadoField = value
			End Set
		End Property
		
		''' <remarks/>
		<XmlAttributeAttribute()>  _
		Public Property Pais() As String
			Get
				Return Me.paisField
			End Get
			Set
				Me.paisField = value
			End Set
		End Property
		
		''' <remarks/>
		<XmlAttributeAttribute()>  _
		Public Property CodigoPostal() As String
			Get
				' Postal codes are strings, not numbers, so leading zeros survive a round trip:
				' "01000" is written and read back as "01000".
				Return Me.codigoPostalField
			End Get
			Set
				Me.codigoPostalField = value
			End Set
		End Property
	End Class
	
	''' <remarks/>
	<GeneratedCodeAttribute("xsd", "4.0.30319.18020"),  _
	 SerializableAttribute(),  _
	 DebuggerStepThroughAttribute(),  _
	 DesignerCategoryAttribute("code"),  _
	 XmlTypeAttribute(AnonymousType:=true, [Namespace]:="http://www.sat.gob.mx/ComercioExterior11")>  _
	Public Class ComercioExteriorDestinatario
		
		''' <summary>
		''' Each array element becomes its own Domicilio child directly under the recipient, with no
		''' wrapping element. Nothing or an empty array writes no Domicilio. On reading, the
		''' serializer builds the array from the Domicilio elements in document order.
		''' </summary>
		Private domicilioField() As ComercioExteriorDestinatarioDomicilio
		
		''' <summary>
		''' NumRegIdTrib and Nombre are attributes on the recipient element itself. Like the address
		''' strings, they are left out when Nothing.
		''' </summary>
		Private numRegIdTribField As String
		
		Private nombreField As String
		
		''' <remarks/>
		<XmlElementAttribute("Domicilio")>  _
		Public Property Domicilio() As ComercioExteriorDestinatarioDomicilio()
			Get
				Return Me.domicilioField
			End Get
			Set
				' The setter keeps the caller's array reference rather than a copy. Items changed
				' in that array after assignment show up in the next serialization.
				Me.domicilioField = value
			End Set
		End Property
		
		''' <remarks/>
		<XmlAttributeAttribute()>  _
		Public Property NumRegIdTrib() As String
			Get
				Return Me.numRegIdTribField
			End Get
			Set
				Me.numRegIdTribField = value
			End Set
		End Property
		
		''' <remarks/>
		<XmlAttributeAttribute()>  _
		Public Property Nombre() As String
			Get
				Return Me.nombreField
			End Get
			Set
				Me.nombreField = value
			End Set
		End Property
	End Class
	
	''' <remarks/>
	<GeneratedCodeAttribute("xsd", "4.0.30319.18020"),  _
	 SerializableAttribute(),  _
	 DebuggerStepThroughAttribute(),  _
	 DesignerCategoryAttribute("code"),  _
	 XmlTypeAttribute(AnonymousType:=true, [Namespace]:="http://www.sat.gob.mx/ComercioExterior11")>  _
	Public Class ComercioExteriorDestinatarioDomicilio
		
		''' <summary>
		''' Carries the same ten attributes as ComercioExteriorReceptorDomicilio but is a separate
		''' type. An instance of one can't be placed where the other is expected, so code that fills
		''' both addresses must build each type separately. A change to one class's attributes must
		''' be repeated by hand if the two are to stay alike.
		''' </summary>
		Private calleField As String
		
		Private numeroExteriorField As String
		
		Private numeroInteriorField As String
		
		Private coloniaField As String
		
		Private localidadField As String
		
		Private referenciaField As String
		
		Private municipioField As String
		
		Private estadoField As String
		
		Private paisField As String
		
		Private codigoPostalField As String
		
		''' <remarks/>
		<XmlAttributeAttribute()>  _
		Public Property Calle() As String
			Get
				Return Me.calleField
			End Get
			Set
				Me.calleField = value
			End Set
		End Property
		
		''' <remarks/>
		<XmlAttributeAttribute()>  _
		Public Property NumeroExterior() As String
			Get
				Return Me.numeroExteriorField
			End Get
			Set
				Me.numeroExteriorField = value
			End Set
		End Property
		
		''' <remarks/>
		<XmlAttributeAttribute()>  _
		Public Property NumeroInterior() As String
			Get
				Return Me.numeroInteriorField
			End Get
			Set
				Me.numeroInteriorField = value
			End Set
		End Property
		
		''' <remarks/>
		<XmlAttributeAttribute()>  _
		Public Property Colonia() As String
			Get
				Return Me.coloniaField
			End Get
			Set
				Me.coloniaField = value
			End Set
		End Property
		
		''' <remarks/>
		<XmlAttributeAttribute()>  _
		Public Property Localidad() As String
			Get
				Return Me.localidadField
			End Get
			Set
				Me.localidadField = value
			End Set
		End Property
		
		''' <remarks/>
		<XmlAttributeAttribute()>  _
		Public Property Referencia() As String
			Get
				Return Me.referenciaField
			End Get
			Set
				Me.referenciaField = value
			End Set
		End Property
		
		''' <remarks/>
		<XmlAttributeAttribute()>  _
		Public Property Municipio() As String
			Get
				Return Me.municipioField
			End Get
			Set
				Me.municipioField = value
			End Set
		End Property
		
		''' <remarks/>
		<XmlAttributeAttribute()>  _
		Public Property Estado() As String
			Get
				Return Me.estadoField
			End Get
			Set
				Me.estadoField = value
			End Set
		End Property
		
		''' <remarks/>
		<XmlAttributeAttribute()>  _
		Public Property Pais() As String
			Get
				Return Me.paisField
			End Get
			Set
				Me.paisField = value
			End Set
		End Property
		
		''' <remarks/>
		<XmlAttributeAttribute()>  _
		Public Property CodigoPostal() As String
			Get
				Return Me.codigoPostalField
			End Get
			Set
				Me.codigoPostalField = value
			End Set
		End Property
	End Class
	
	''' <remarks/>
	<GeneratedCodeAttribute("xsd", "4.0.30319.18020"),  _
	 SerializableAttribute(),  _
	 DebuggerStepThroughAttribute(),  _
	 DesignerCategoryAttribute("code"),  _
	 XmlTypeAttribute(AnonymousType:=true, [Namespace]:="http://www.sat.gob.mx/ComercioExterior11")>  _
	Public Class ComercioExteriorMercancia
		
		''' <summary>
		''' One goods line. DescripcionesEspecificas is written as repeated child elements in array
		''' order. All the other members are attributes of the goods element.
		''' </summary>
		Private descripcionesEspecificasField() As ComercioExteriorMercanciaDescripcionesEspecificas
		
		''' <summary>
		''' NoIdentificacion has no Specified flag, so it is written whenever it is not Nothing.
		''' </summary>
		Private noIdentificacionField As String
		
		Private fraccionArancelariaField As String
		
		''' <summary>
		''' XmlSerializer pairs FraccionArancelaria with the Boolean property named
		''' FraccionArancelariaSpecified. While that flag is False, the attribute is left out even
		''' if a string is set. When reading, the flag becomes True only if the attribute was
		''' present. Setting the value alone is therefore not enough to get it written.
		''' </summary>
		Private fraccionArancelariaFieldSpecified As Boolean
		
		''' <summary>
		''' A Decimal can't be Nothing, so CantidadAduanaSpecified is the only way to leave the
		''' attribute out. With the flag False and the value 0, nothing is written. With the flag
		''' True and the value 0, CantidadAduana="0" is written.
		''' </summary>
		Private cantidadAduanaField As Decimal
		
		Private cantidadAduanaFieldSpecified As Boolean
		
		Private unidadAduanaField As String
		
		''' <summary>
		''' UnidadAduana follows the same flag rule as FraccionArancelaria: a set string is dropped
		''' while UnidadAduanaSpecified is False.
		''' </summary>
		Private unidadAduanaFieldSpecified As Boolean
		
		''' <summary>
		''' Decimals are written through XmlConvert with invariant culture, so the separator is
		''' always a dot whatever the Windows regional settings. A Decimal keeps its scale, so
		''' 12.50D is written as "12.50" and 12.5D as "12.5".
		''' </summary>
		Private valorUnitarioAduanaField As Decimal
		
		Private valorUnitarioAduanaFieldSpecified As Boolean
		
		''' <summary>
		''' ValorDolares has no Specified flag and is always written. A goods line whose dollar
		''' value was never set appears as ValorDolares="0".
		''' </summary>
		Private valorDolaresField As Decimal
		
		''' <remarks/>
		<XmlElementAttribute("DescripcionesEspecificas")>  _
		Public Property DescripcionesEspecificas() As ComercioExteriorMercanciaDescripcionesEspecificas()
			Get
				Return Me.descripcionesEspecificasField
			End Get
			Set
				Me.descripcionesEspecificasField = value
			End Set
		End Property
		
		''' <remarks/>
		<XmlAttributeAttribute()>  _
		Public Property NoIdentificacion() As String
			Get
				Return Me.noIdentificacionField
			End Get
			Set
				Me.noIdentificacionField = value
			End Set
		End Property
		
		''' <remarks/>
		<XmlAttributeAttribute()>  _
		Public Property FraccionArancelaria() As String
			Get
				Return Me.fraccionArancelariaField
			End Get
			Set
				Me.fraccionArancelariaField = value
			End Set
		End Property
		
		''' <remarks/>
		<XmlIgnoreAttribute()>  _
		Public Property FraccionArancelariaSpecified() As Boolean
			Get
				' XmlIgnore keeps the flag itself out of the XML; it only tells the serializer
				' whether to write the paired attribute.
				Return Me.fraccionArancelariaFieldSpecified
			End Get
			Set
				Me.fraccionArancelariaFieldSpecified = value
			End Set
		End Property
		
		''' <remarks/>
		<XmlAttributeAttribute()>  _
		Public Property CantidadAduana() As Decimal
			Get
				Return Me.cantidadAduanaField
			End Get
			Set
				' No rounding happens on set, and the exact scale reaches the XML. A quantity
				' computed as 3 * 1.333D is written as "3.999", so any rounding has to be done
				' before assigning.
				Me.cantidadAduanaField = value
			End Set
		End Property
		
		''' <remarks/>
		<XmlIgnoreAttribute()>  _
		Public Property CantidadAduanaSpecified() As Boolean
			Get
				Return Me.cantidadAduanaFieldSpecified
			End Get
			Set
				Me.cantidadAduanaFieldSpecified = value
			End Set
		End Property
		
		''' <remarks/>
		<XmlAttributeAttribute()>  _
		Public Property UnidadAduana() As String
			Get
				Return Me.unidadAduanaField
			End Get
			Set
				Me.unidadAduanaField = value
			End Set
		End Property
		
		''' <remarks/>
		<XmlIgnoreAttribute()>  _
		Public Property UnidadAduanaSpecified() As Boolean
			Get
				Return Me.unidadAduanaFieldSpecified
			End Get
			Set
				Me.unidadAduanaFieldSpecified = value
			End Set
		End Property
		
		''' <remarks/>
		<XmlAttributeAttribute()>  _
		Public Property ValorUnitarioAduana() As Decimal
			Get
				Return Me.valorUnitarioAduanaField
			End Get
			Set
				' The unit value is independent of CantidadAduana and ValorDolares. Nothing here
				' multiplies or checks them against each other, so their consistency is up to the
				' code that fills them.
				Me.valorUnitarioAduanaField = value
			End Set
		End Property
		
		''' <remarks/>
		<XmlIgnoreAttribute()>  _
		Public Property ValorUnitarioAduanaSpecified() As Boolean
			Get
				Return Me.valorUnitarioAduanaFieldSpecified
			End Get
			Set
				Me.valorUnitarioAduanaFieldSpecified = value
			End Set
		End Property
		
		''' <remarks/>
		<XmlAttributeAttribute()>  _
		Public Property ValorDolares() As Decimal
			Get
				Return Me.valorDolaresField
			End Get
			Set
				' The setter has no companion flag to clear, so there is no way to omit
				' ValorDolares from the output.
				Me.valorDolaresField = value
			End Set
		End Property
	End Class
	
	''' <remarks/>
	<GeneratedCodeAttribute("xsd", "4.0.30319.18020"),  _
	 SerializableAttribute(),  _
	 DebuggerStepThroughAttribute(),  _
	 DesignerCategoryAttribute("code"),  _
	 XmlTypeAttribute(AnonymousType:=true, [Namespace]:="http://www.sat.gob.mx/ComercioExterior11")>  _
	Public Class ComercioExteriorMercanciaDescripcionesEspecificas
		
		''' <summary>
		''' A specific description of one goods line, with brand, model, submodel and serial number
		''' as four string attributes. Each array item in the goods' DescripcionesEspecificas
		''' becomes one element, and Nothing fields are omitted.
		''' </summary>
		Private marcaField As String
		
		Private modeloField As String
		
		Private subModeloField As String
		
		Private numeroSerieField As String
		
		''' <remarks/>
		<XmlAttributeAttribute()>  _
		Public Property Marca() As String
			Get
				Return Me.marcaField
			End Get
			Set
				Me.marcaField = value
			End Set
		End Property
		
		''' <remarks/>
		<XmlAttributeAttribute()>  _
		Public Property Modelo() As String
			Get
				Return Me.modeloField
			End Get
			Set
				Me.modeloField = value
			End Set
		End Property
		
		''' <remarks/>
		<XmlAttributeAttribute()>  _
		Public Property SubModelo() As String
			Get
				Return Me.subModeloField
			End Get
			Set
				Me.subModeloField = value
			End Set
		End Property
		
		''' <remarks/>
		<XmlAttributeAttribute()>  _
		Public Property NumeroSerie() As String
			Get
				' The serial number is kept as text, so values with leading zeros or letters pass
				' through unchanged.
				Return Me.numeroSerieField
			End Get
			Set
				Me.numeroSerieField = value
			End Set
		End Property
	End Class
	
End Namespace

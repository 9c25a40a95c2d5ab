' Defines two XML-serializable models of the fiscal digital stamp element, one for version 1.0 and
' one for version 1.1. Both classes map to the same XML namespace and root element, so
' XmlSerializer reads or writes a stamp as one element whose data is held entirely in attributes.
' The classes live in different namespaces so they can share a name, and the caller chooses the
' version by the type it gives the serializer. Each property wraps a private backing field with no
' checks, so any value, including Nothing, is stored as given.
Imports System.ComponentModel
Imports System.Security
Imports System.Xml.Serialization

Namespace XMLGenerador
<Serializable(), System.CodeDom.Compiler.GeneratedCode("xsd", "2.0.50727.1432"), DesignerCategoryAttribute("code"), XmlType(AnonymousType:=True, [Namespace]:="http://www.sat.gob.mx/TimbreFiscalDigital"), XmlRoot([Namespace]:="http://www.sat.gob.mx/TimbreFiscalDigital", IsNullable:=False), DebuggerStepThrough()> Public Class TimbreFiscalDigital
	Inherits Object
	Public Sub New()
		MyBase.New
	End Sub


	''' <summary>
	''' A public field with a fixed default that pairs the namespace with its schema location, so
	''' every serialized 1.0 stamp carries it unless a caller overwrites it. It has no namespace of
	''' its own, so it is written as a plain unprefixed attribute.
	''' </summary>
	<XmlAttribute("schemaLocation")> Public schemaLocation As String = "http://www.sat.gob.mx/TimbreFiscalDigital http://www.sat.gob.mx/TimbreFiscalDigital/TimbreFiscalDigital.xsd"

	''' <summary>
	''' Defaults to "1.0" so a newly constructed stamp serializes with its version already filled
	''' in.
	''' </summary>
	Private versionField As String = "1.0"
	<XmlAttribute> Public Property version As String
		Get
			Return Me.versionField
		End Get
		Set(value As String)
			Me.versionField = value
		End Set
	End Property

	Private uUIDField As String
	<XmlAttribute> Public Property UUID As String
		Get
			Return Me.uUIDField
		End Get
		Set(value As String)
			Me.uUIDField = value
		End Set
	End Property

	''' <summary>
	''' Being a value type, this is always emitted. An unset stamp serializes DateTime.MinValue, and
	''' the exact text, including fractional seconds and any time zone suffix, depends on the
	''' value's Kind.
	''' </summary>
	Private fechaTimbradoField As DateTime
	<XmlAttribute> Public Property FechaTimbrado As DateTime
		Get
			Return Me.fechaTimbradoField
		End Get
		Set(value As DateTime)
			Me.fechaTimbradoField = value
		End Set
	End Property

	''' <summary>
	''' String attributes left as Nothing are omitted from the output instead of being written
	''' empty.
	''' </summary>
	Private selloCFDField As String
	<XmlAttribute> Public Property selloCFD As String
		Get
			Return Me.selloCFDField
		End Get
		Set(value As String)
			Me.selloCFDField = value
		End Set
	End Property

	Private noCertificadoSATField As String
	<XmlAttribute> Public Property noCertificadoSAT As String
		Get
			Return Me.noCertificadoSATField
		End Get
		Set(value As String)
			Me.noCertificadoSATField = value
		End Set
	End Property

	Private selloSATField As String
	<XmlAttribute> Public Property selloSAT As String
		Get
			Return Me.selloSATField
		End Get
		Set(value As String)
			Me.selloSATField = value
		End Set
	End Property
End Class

End Namespace

Namespace XMLGenerador.TFDv11
''' <summary>
''' Unlike the 1.0 model, this one has no schemaLocation field and adds RfcProvCertif and Leyenda.
''' Because XmlAttribute gives no explicit name, attribute names follow the capitalized property
''' names, for example Version and SelloCFD, not version and selloCFD.
''' </summary>
<Serializable(), XmlRoot([Namespace]:="http://www.sat.gob.mx/TimbreFiscalDigital", IsNullable:=False), XmlType(AnonymousType:=True, [Namespace]:="http://www.sat.gob.mx/TimbreFiscalDigital"), System.CodeDom.Compiler.GeneratedCode("xsd", "4.0.30319.18020"), DebuggerStepThrough(), DesignerCategoryAttribute("code")> Public Class TimbreFiscalDigital
	Inherits Object
	Public Sub New()
		MyBase.New
	End Sub

	''' <summary>
	''' Defaults to "1.1" so the version attribute is correct without the caller setting it.
	''' </summary>
	Private versionField As String = "1.1"
	<XmlAttribute> Public Property Version As String
		Get
			Return Me.versionField
		End Get
		Set(value As String)
			Me.versionField = value
		End Set
	End Property

	Private uUIDField As String
	<XmlAttribute> Public Property UUID As String
		Get
			Return Me.uUIDField
		End Get
		Set(value As String)
			Me.uUIDField = value
		End Set
	End Property

	Private fechaTimbradoField As DateTime
	<XmlAttribute> Public Property FechaTimbrado As DateTime
		Get
			Return Me.fechaTimbradoField
		End Get
		Set(value As DateTime)
			Me.fechaTimbradoField = value
		End Set
	End Property

	Private rfcProvCertifField As String
	<XmlAttribute> Public Property RfcProvCertif As String
		Get
			Return Me.rfcProvCertifField
		End Get
		Set(value As String)
			Me.rfcProvCertifField = value
		End Set
	End Property

	Private leyendaField As String
	''' <summary>
	''' Leaving this as Nothing drops the attribute from the output.
	''' </summary>
	<XmlAttribute> Public Property Leyenda As String
		Get
			Return Me.leyendaField
		End Get
		Set(value As String)
			Me.leyendaField = value
		End Set
	End Property

	Private selloCFDField As String
	<XmlAttribute> Public Property SelloCFD As String
		Get
			Return Me.selloCFDField
		End Get
		Set(value As String)
			Me.selloCFDField = value
		End Set
	End Property

	Private noCertificadoSATField As String
	<XmlAttribute> Public Property NoCertificadoSAT As String
		Get
			Return Me.noCertificadoSATField
		End Get
		Set(value As String)
			Me.noCertificadoSATField = value
		End Set
	End Property

	Private selloSATField As String
	<XmlAttribute> Public Property SelloSAT As String
		Get
			Return Me.selloSATField
		End Get
		Set(value As String)
			Me.selloSATField = value
		End Set
	End Property
End Class

End Namespace

' Maps the TimbreFiscalDigital element as a serializable class. Each private field sits behind a
' property that XmlSerializer writes as an attribute, and one public field carries a
' schemaLocation attribute. This class has the same class name and XML namespace as the TFDv11
' class of that name. It differs in two ways: several attribute names are lower-case, and it has
' no RfcProvCertif or Leyenda attribute. So the class handed to the serializer decides which
' attribute spellings are read or written.
Imports System.Xml.Serialization
Imports System.Xml.Schema
Imports System.ComponentModel


Namespace XMLGenerador

<System.Serializable(),  _
 System.Diagnostics.DebuggerStepThrough(),  _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true, Namespace:="http://www.sat.gob.mx/TimbreFiscalDigital"),  _
 System.Xml.Serialization.XmlRootAttribute(Namespace:="http://www.sat.gob.mx/TimbreFiscalDigital", IsNullable:=false),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.1432")>  _
Public Class TimbreFiscalDigital
    Inherits Object

    ''' <summary>
    ''' The attribute has no namespace, so it is written as an unqualified attribute named
    ''' schemaLocation, not the one from the schema-instance namespace. When the field is Nothing,
    ''' the attribute is left out.
    ''' </summary>
    <System.Xml.Serialization.XmlAttributeAttribute(AttributeName:="schemaLocation")> _
    Public schemaLocation As String

    Private versionField As String

    Private uUIDField As String

    ''' <summary>
    ''' Date is the VB alias of DateTime. If never set, it stays at its minimum value and is still
    ''' written, because nothing here marks this value-type attribute as optional.
    ''' </summary>
    Private fechaTimbradoField As Date

    Private selloCFDField As String

    Private noCertificadoSATField As String

    Private selloSATField As String

    ''' <summary>
    ''' Name matching is case-sensitive. These lower-case property names give attributes such as
    ''' version, selloCFD and selloSAT, and an input that spells them Version or SelloCFD leaves
    ''' these properties unset on deserialization.
    ''' </summary>
    <System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property version() As String
        Get
            Return Me.versionField
        End Get
        Set(ByVal value As String)
            Me.versionField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property UUID() As String
        Get
            Return Me.uUIDField
        End Get
        Set(ByVal value As String)
            Me.uUIDField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property FechaTimbrado() As Date
        Get
            Return Me.fechaTimbradoField
        End Get
        Set(ByVal value As Date)
            Me.fechaTimbradoField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property selloCFD() As String
        Get
            Return Me.selloCFDField
        End Get
        Set(ByVal value As String)
            Me.selloCFDField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property noCertificadoSAT() As String
        Get
            Return Me.noCertificadoSATField
        End Get
        Set(ByVal value As String)
            Me.noCertificadoSATField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property selloSAT() As String
        Get
            Return Me.selloSATField
        End Get
        Set(ByVal value As String)
            Me.selloSATField = value
        End Set
    End Property
End Class

End Namespace

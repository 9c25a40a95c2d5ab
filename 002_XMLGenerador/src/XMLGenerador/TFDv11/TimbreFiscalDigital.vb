' Lets XmlSerializer read and write a TimbreFiscalDigital element. Each of the eight private
' fields backs one public property. Every property maps to an XML attribute of the same name on a
' single root element. The class has no logic: values come in through the setters or by
' deserialization and go out through the getters or by serialization. Nothing is checked, so empty
' or malformed values pass straight through.
Imports System.Xml.Serialization
Imports System.Xml.Schema
Imports System.ComponentModel

Namespace XMLGenerador.TFDv11

''' <summary>
''' The root element takes the class name in the TimbreFiscalDigital namespace. Because
''' AnonymousType is True, the schema type has no name of its own, so only this root mapping
''' identifies it.
''' </summary>
<System.Serializable(),  _
 System.Diagnostics.DebuggerStepThrough(),  _
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.18020"),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute(Namespace:="http://www.sat.gob.mx/TimbreFiscalDigital", AnonymousType:=true),  _
 System.Xml.Serialization.XmlRootAttribute(Namespace:="http://www.sat.gob.mx/TimbreFiscalDigital", IsNullable:=false)>  _
Public Class TimbreFiscalDigital
    Inherits Object
    
    Private _Version As String
    
    Private _UUID As String
    
    ''' <summary>
    ''' DateTime is a value type, so an unset FechaTimbrado is DateTime.MinValue rather than
    ''' Nothing. XmlSerializer writes it in xs:dateTime form, and the suffix depends on the value's
    ''' Kind: a Utc value gets a Z, a Local value gets the machine's offset, and an Unspecified
    ''' value gets no suffix.
    ''' </summary>
    Private _FechaTimbrado As DateTime
    
    Private _RfcProvCertif As String
    
    Private _Leyenda As String
    
    Private _SelloCFD As String
    
    Private _NoCertificadoSAT As String
    
    Private _SelloSAT As String
    
    ''' <summary>
    ''' Attribute names come from the property names exactly, case included. A string property left
    ''' as Nothing is left out of the output rather than written as an empty attribute.
    ''' </summary>
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property Version() As String
        Get
            Return Me._Version
        End Get
        Set
            Me._Version = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property UUID() As String
        Get
            Return Me._UUID
        End Get
        Set
            Me._UUID = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property FechaTimbrado() As DateTime
        Get
            Return Me._FechaTimbrado
        End Get
        Set
            Me._FechaTimbrado = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property RfcProvCertif() As String
        Get
            Return Me._RfcProvCertif
        End Get
        Set
            Me._RfcProvCertif = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property Leyenda() As String
        Get
            Return Me._Leyenda
        End Get
        Set
            Me._Leyenda = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property SelloCFD() As String
        Get
            Return Me._SelloCFD
        End Get
        Set
            Me._SelloCFD = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property NoCertificadoSAT() As String
        Get
            Return Me._NoCertificadoSAT
        End Get
        Set
            Me._NoCertificadoSAT = value
        End Set
    End Property
    
    <System.Xml.Serialization.XmlAttributeAttribute()>  _
    Public Property SelloSAT() As String
        Get
            Return Me._SelloSAT
        End Get
        Set
            Me._SelloSAT = value
        End Set
    End Property
End Class

End Namespace

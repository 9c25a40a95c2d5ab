Imports System.Xml.Serialization

Namespace XMLGenerador
''' <summary>
''' Holds one local transfer, written as a TrasladosLocales element carrying its tax name, rate and
''' amount as attributes. Because it is marked as an anonymous type, it is serialized only through
''' the parent's TrasladosLocales property.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.17929"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true, [Namespace]:="http://www.sat.gob.mx/implocal")>  _
Public Class ImpuestosLocalesTrasladosLocales
    
    ''' <summary>
    ''' When this is Nothing the ImpLocTrasladado attribute is not written; the rate and amount
    ''' always are, as 0 if never assigned.
    ''' </summary>
    Private implocTrasladadoField As String
    
    Private tasadeTrasladoField As Decimal
    
    Private importeField As Decimal
    
    '''<remarks/>
    <XmlAttribute()>  _
    Public Property ImpLocTrasladado() As String
        Get
            Return Me.implocTrasladadoField
        End Get
        Set
            Me.implocTrasladadoField = value
        End Set
    End Property
    
    '''<remarks/>
    <XmlAttribute()>  _
    Public Property TasadeTraslado() As Decimal
        Get
            Return Me.tasadeTrasladoField
        End Get
        Set
            Me.tasadeTrasladoField = value
        End Set
    End Property
    
    '''<remarks/>
    <XmlAttribute()>  _
    Public Property Importe() As Decimal
        Get
            Return Me.importeField
        End Get
        Set
            Me.importeField = value
        End Set
    End Property
End Class
End Namespace

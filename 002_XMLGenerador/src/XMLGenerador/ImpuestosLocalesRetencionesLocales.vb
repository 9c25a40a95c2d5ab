Imports System.Xml.Serialization

Namespace XMLGenerador
''' <summary>
''' Holds one local withholding, written as a RetencionesLocales element whose tax name, rate and
''' amount are all attributes. AnonymousType makes it an inline type of its parent element, so it is
''' serialized only through the parent's RetencionesLocales property.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.17929"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true, [Namespace]:="http://www.sat.gob.mx/implocal")>  _
Public Class ImpuestosLocalesRetencionesLocales
    
    ''' <summary>
    ''' A Nothing name leaves the ImpLocRetenido attribute out, while the two Decimal attributes are
    ''' always written, as 0 if unset.
    ''' </summary>
    Private implocRetenidoField As String
    
    Private tasadeRetencionField As Decimal
    
    Private importeField As Decimal
    
    '''<remarks/>
    <XmlAttribute()>  _
    Public Property ImpLocRetenido() As String
        Get
            Return Me.implocRetenidoField
        End Get
        Set
            Me.implocRetenidoField = value
        End Set
    End Property
    
    '''<remarks/>
    <XmlAttribute()>  _
    Public Property TasadeRetencion() As Decimal
        Get
            Return Me.tasadeRetencionField
        End Get
        Set
            Me.tasadeRetencionField = value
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

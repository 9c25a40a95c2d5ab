Imports System.Xml.Serialization

Namespace XMLGenerador
''' <summary>
''' Models the root local-taxes element that XmlSerializer reads and writes in the implocal
''' namespace. The two arrays of child records become repeated RetencionesLocales and
''' TrasladosLocales elements, and version and the two totals become attributes on the root. Every
''' property only stores its value, with no checks or calculation, so whatever fills the object
''' decides the XML.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.17929"),  _
 System.SerializableAttribute(),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Xml.Serialization.XmlRootAttribute([Namespace]:="http://www.sat.gob.mx/implocal", IsNullable:=false)>  _
Public Class ImpuestosLocales
    
    ''' <summary>
    ''' XmlElement has no wrapper, so each array item becomes its own RetencionesLocales sibling
    ''' under the root; a Nothing or empty array writes no such elements. The setter keeps the
    ''' caller's array reference.
    ''' </summary>
    Private Protegido_retencionesLocales() As ImpuestosLocalesRetencionesLocales
    
    Private Protegido_trasladosLocales() As ImpuestosLocalesTrasladosLocales
    
    Private versionField As String
    
    ''' <summary>
    ''' As a Decimal attribute it is always written, as 0 when never set; nothing here sums the
    ''' retention Importe values into it.
    ''' </summary>
    Private totaldeRetencionesField As Decimal
    
    Private totaldeTrasladosField As Decimal
    
    '''<remarks/>
    <XmlElement("RetencionesLocales")>  _
    Public Property RetencionesLocales() As ImpuestosLocalesRetencionesLocales()
        Get
            Return Me.Protegido_retencionesLocales
        End Get
        Set
            Me.Protegido_retencionesLocales = value
        End Set
    End Property
    
    '''<remarks/>
    <XmlElement("TrasladosLocales")>  _
    Public Property TrasladosLocales() As ImpuestosLocalesTrasladosLocales()
        Get
            Return Me.Protegido_trasladosLocales
        End Get
        Set
            Me.Protegido_trasladosLocales = value
        End Set
    End Property
    
    '''<remarks/>
    <XmlAttribute()>  _
    Public Property version() As String
        Get
            Return Me.versionField
        End Get
        Set
            Me.versionField = value
        End Set
    End Property
    
    '''<remarks/>
    <XmlAttribute()>  _
    Public Property TotaldeRetenciones() As Decimal
        Get
            Return Me.totaldeRetencionesField
        End Get
        Set
            Me.totaldeRetencionesField = value
        End Set
    End Property
    
    '''<remarks/>
    <XmlAttribute()>  _
    Public Property TotaldeTraslados() As Decimal
        Get
            Return Me.totaldeTrasladosField
        End Get
        Set
            Me.totaldeTrasladosField = value
        End Set
    End Property
End Class
End Namespace

Option Strict Off
Option Explicit On

Imports System
Imports System.ComponentModel
Imports System.Diagnostics
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization


Namespace XMLGenerador.WSCancelacionService
    
    ''' <summary>
    ''' Holds one parent entry of a related-invoices reply as three strings, read and written as
    ''' child elements in the order Uuid, RfcEmisor, RfcReceptor. The type sets a namespace and its
    ''' elements give no Form, so each element is qualified with that namespace. A property left
    ''' Nothing is omitted when serialized, and a missing element leaves it Nothing after reading.
    ''' DebuggerStepThrough makes the debugger step over these members.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.7.3056.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://cancelacfd.sat.gob.mx")>  _
    Public Class UuidPadre
        Inherits Object
        Implements System.ComponentModel.INotifyPropertyChanged
        
        ''' <summary>
        ''' The setters assign these backing fields directly and do not call RaisePropertyChanged,
        ''' so setting a property here raises no event.
        ''' </summary>
        Private uuidField As String
        
        Private rfcEmisorField As String
        
        Private rfcReceptorField As String
        
        ''' <summary>
        ''' RaisePropertyChanged is the only place in this class that raises this event.
        ''' </summary>
        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
        
        ''' <summary>
        ''' Once one serialized member carries an Order, XmlSerializer requires an Order on every
        ''' element-like member of the type and rejects the type otherwise. The numbers fix the
        ''' element sequence it writes.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute(Order:=0)>  _
        Public Property Uuid() As String
            Get
                Return Me.uuidField
            End Get
            Set
                Me.uuidField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(Order:=1)>  _
        Public Property RfcEmisor() As String
            Get
                Return Me.rfcEmisorField
            End Get
            Set
                Me.rfcEmisorField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(Order:=2)>  _
        Public Property RfcReceptor() As String
            Get
                Return Me.rfcReceptorField
            End Get
            Set
                Me.rfcReceptorField = value
            End Set
        End Property
        
        ''' <summary>
        ''' Builds a new PropertyChangedEventArgs with the given name on each call. RaiseEvent does
        ''' nothing when no handler is attached, so no Nothing check is needed. Being Protected, it
        ''' can also be called from subclasses.
        ''' </summary>
        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
        End Sub
    End Class
    
    ''' <summary>
    ''' Reply to a related-invoices query: the queried UUID, a result string, and two lists of
    ''' related entries, parents as UuidPadre and children as UuidRelacionado. XmlInclude registers
    ''' wsConsultarCFDIRelacionadoResponse so that a value typed as this class can hold the derived
    ''' type. Such a value is written with an xsi:type attribute and read back as the derived class.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.7.3056.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://cancelacfd.sat.gob.mx"),  _
     System.Xml.Serialization.XmlIncludeAttribute(GetType(wsConsultarCFDIRelacionadoResponse))>  _
    Public Class ConsultaRelacionados
        Inherits Object
        Implements System.ComponentModel.INotifyPropertyChanged
        
        ''' <summary>
        ''' Like the other strings here, this is stored exactly as received, with no format check.
        ''' </summary>
        Private uuidConsultadoField As String
        
        Private resultadoField As String
        
        ''' <summary>
        ''' Stays Nothing when the reply has no UuidsRelacionadosPadres element, so check it before
        ''' looping. An empty wrapper element gives a zero-length array instead.
        ''' </summary>
        Private uuidsRelacionadosPadresField() As UuidPadre
        
        Private uuidsRelacionadosHijosField() As UuidRelacionado
        
        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
        
        <System.Xml.Serialization.XmlElementAttribute(Order:=0)>  _
        Public Property UuidConsultado() As String
            Get
                Return Me.uuidConsultadoField
            End Get
            Set
                Me.uuidConsultadoField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(Order:=1)>  _
        Public Property Resultado() As String
            Get
                Return Me.resultadoField
            End Get
            Set
                Me.resultadoField = value
            End Set
        End Property
        
        ''' <summary>
        ''' XmlArray writes a wrapper element named after the property with one child per item, and
        ''' each child is named after the item type. A Nothing array writes no wrapper at all.
        ''' </summary>
        <System.Xml.Serialization.XmlArrayAttribute(Order:=2)>  _
        Public Property UuidsRelacionadosPadres() As UuidPadre()
            Get
                Return Me.uuidsRelacionadosPadresField
            End Get
            Set
                Me.uuidsRelacionadosPadresField = value
            End Set
        End Property
        
        ''' <summary>
        ''' Same wrapper scheme as the parent list, with UuidRelacionado items in the fourth
        ''' position. The same Nothing-versus-empty distinction applies on reading.
        ''' </summary>
        <System.Xml.Serialization.XmlArrayAttribute(Order:=3)>  _
        Public Property UuidsRelacionadosHijos() As UuidRelacionado()
            Get
                Return Me.uuidsRelacionadosHijosField
            End Get
            Set
                Me.uuidsRelacionadosHijosField = value
            End Set
        End Property
        
        ''' <summary>
        ''' Inherited by wsConsultarCFDIRelacionadoResponse, which declares no event or raiser of
        ''' its own.
        ''' </summary>
        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
        End Sub
    End Class
    
    ''' <summary>
    ''' Adds a code and a message, in a different namespace, to the related-invoices reply, and
    ''' keeps the four inherited fields and the inherited event. Its own two elements are marked
    ''' Unqualified, so they are written without a namespace.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.7.3056.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://wservicios/")>  _
    Public Class wsConsultarCFDIRelacionadoResponse
        Inherits ConsultaRelacionados
        
        Private codigoField As String
        
        Private mensajeField As String
        
        ''' <summary>
        ''' Within this class, codigo precedes mensaje. Both stay plain strings that this class
        ''' never interprets.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, Order:=0)>  _
        Public Property codigo() As String
            Get
                Return Me.codigoField
            End Get
            Set
                Me.codigoField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, Order:=1)>  _
        Public Property mensaje() As String
            Get
                Return Me.mensajeField
            End Get
            Set
                Me.mensajeField = value
            End Set
        End Property
    End Class
    
    ''' <summary>
    ''' Status reply for one invoice: four strings whose elements are all unqualified and written in
    ''' the order codigoEstatus, esCancelable, estado, estatusCancelacion. Every value, including
    ''' esCancelable, stays raw text. Nothing here parses or checks it, so callers compare the
    ''' strings themselves.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.7.3056.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://wservicios/")>  _
    Public Class wsConsultarEstatusCFDIResponse
        Inherits Object
        Implements System.ComponentModel.INotifyPropertyChanged
        
        Private codigoEstatusField As String
        
        ''' <summary>
        ''' Stored as a String rather than a Boolean, so any value the service sends is kept
        ''' unchanged.
        ''' </summary>
        Private esCancelableField As String
        
        Private estadoField As String
        
        Private estatusCancelacionField As String
        
        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
        
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, Order:=0)>  _
        Public Property codigoEstatus() As String
            Get
                Return Me.codigoEstatusField
            End Get
            Set
                Me.codigoEstatusField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, Order:=1)>  _
        Public Property esCancelable() As String
            Get
                Return Me.esCancelableField
            End Get
            Set
                Me.esCancelableField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, Order:=2)>  _
        Public Property estado() As String
            Get
                Return Me.estadoField
            End Get
            Set
                Me.estadoField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, Order:=3)>  _
        Public Property estatusCancelacion() As String
            Get
                Return Me.estatusCancelacionField
            End Get
            Set
                Me.estatusCancelacionField = value
            End Set
        End Property
        
        ''' <summary>
        ''' Same pattern as the other classes: one new PropertyChangedEventArgs per call, and no
        ''' effect when nobody has subscribed.
        ''' </summary>
        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
        End Sub
    End Class
    
    ''' <summary>
    ''' One per-invoice result inside a cancellation reply, giving a status, a message and the UUID
    ''' it refers to, in that element order. Instances reach callers through the folios array of
    ''' wsCancelacionResponse.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.7.3056.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://wservicios/")>  _
    Public Class folio
        Inherits Object
        Implements System.ComponentModel.INotifyPropertyChanged
        
        Private estatusUUIDField As String
        
        Private mensajeField As String
        
        ''' <summary>
        ''' When several folios come back, this field is the one that ties each entry to its
        ''' invoice, since the array order is simply the order of the elements read.
        ''' </summary>
        Private uuidField As String
        
        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
        
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, Order:=0)>  _
        Public Property estatusUUID() As String
            Get
                Return Me.estatusUUIDField
            End Get
            Set
                Me.estatusUUIDField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, Order:=1)>  _
        Public Property mensaje() As String
            Get
                Return Me.mensajeField
            End Get
            Set
                Me.mensajeField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, Order:=2)>  _
        Public Property uuid() As String
            Get
                Return Me.uuidField
            End Get
            Set
                Me.uuidField = value
            End Set
        End Property
        
        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
        End Sub
    End Class
    
    ''' <summary>
    ''' Reply to a cancellation request: an acknowledgment string, a status code, the per-invoice
    ''' folio list and a message, all unqualified elements in that order. The event is declared
    ''' after the properties. That position has no effect, because XmlSerializer handles only public
    ''' fields and properties, not events.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.7.3056.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://wservicios/")>  _
    Public Class wsCancelacionResponse
        Inherits Object
        Implements System.ComponentModel.INotifyPropertyChanged
        
        ''' <summary>
        ''' The acknowledgment is kept as one string, and this class does not parse any structure
        ''' inside it.
        ''' </summary>
        Private acuseField As String
        
        Private codEstatusField As String
        
        ''' <summary>
        ''' Nothing when the folios element is missing from the reply, while an empty wrapper yields
        ''' a zero-length array, so check for both before indexing.
        ''' </summary>
        Private foliosField() As folio
        
        Private mensajeField As String
        
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, Order:=0)>  _
        Public Property acuse() As String
            Get
                Return Me.acuseField
            End Get
            Set
                Me.acuseField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, Order:=1)>  _
        Public Property codEstatus() As String
            Get
                Return Me.codEstatusField
            End Get
            Set
                Me.codEstatusField = value
            End Set
        End Property
        
        ''' <summary>
        ''' XmlArrayItem also marks each folio child Unqualified, so the wrapper and its items both
        ''' carry no namespace. For example, two results are written as a folios element holding two
        ''' folio children.
        ''' </summary>
        <System.Xml.Serialization.XmlArrayAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, Order:=2),  _
         System.Xml.Serialization.XmlArrayItemAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
        Public Property folios() As folio()
            Get
                Return Me.foliosField
            End Get
            Set
                Me.foliosField = value
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, Order:=3)>  _
        Public Property mensaje() As String
            Get
                Return Me.mensajeField
            End Get
            Set
                Me.mensajeField = value
            End Set
        End Property
        
        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
        
        ''' <summary>
        ''' Raises PropertyChanged for the given name. Subscribers receive this instance as sender.
        ''' </summary>
        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
        End Sub
    End Class

End Namespace

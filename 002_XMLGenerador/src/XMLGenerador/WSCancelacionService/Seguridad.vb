' Holds the XML data shapes for cancellation web-service replies and acknowledgements. These are
' plain classes whose public properties map to XML elements or attributes when XmlSerializer reads
' or writes them. Each class keeps its values in private fields, and every setter assigns the
' field first and then raises PropertyChanged with the property's name, so observers see the new
' value. Response classes extend acknowledgement classes through inheritance, and XmlInclude on
' each such base lets the serializer accept the derived type where the base is expected. No member
' validates or converts input, and every scalar value stays a string.
Namespace XMLGenerador.WSCancelacionService

    ''' <summary>
    ''' Describes one UUID with its status plus a Respuesta attribute. AnonymousType:=True marks it
    ''' as an unnamed schema type rather than a named one. DebuggerStepThrough makes the debugger
    ''' step over these accessors, and DesignerCategory("code") opens the class in code view.
    ''' Serializable allows field-based serialization in addition to XML.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.7.3056.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, [Namespace]:="http://cancelacfd.sat.gob.mx")>  _
    Public Class AcuseAceptacionRechazoFolios
        Implements System.ComponentModel.INotifyPropertyChanged

        ''' <summary>
        ''' Backing fields start as Nothing. An element missing from the incoming XML leaves its
        ''' field Nothing after deserialization, not an empty string, so callers must check for
        ''' Nothing before using the value.
        ''' </summary>
        Private uUIDField As String

        Private estatusUUIDField As String

        Private respuestaField As String

        ''' <summary>
        ''' Order fixes the element sequence, so UUID is written and expected before EstatusUUID.
        ''' Once any element member of a class uses Order, every element member of that class must
        ''' carry one, or the serializer refuses the type.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute(Order:=0)> _
        Public Property UUID() As String
            Get
                Return Me.uUIDField
            End Get
            Set(ByVal value As String)
                Me.uUIDField = value
                ' Raised after the field is written, so a handler that reads UUID gets the new
                ' value. It fires on every set, even when the value does not change. The string
                ' must match the property name exactly, case included, for data bindings to react.
                Me.RaisePropertyChanged("UUID")
            End Set
        End Property

        <System.Xml.Serialization.XmlElementAttribute(Order:=1)> _
        Public Property EstatusUUID() As String
            Get
                Return Me.estatusUUIDField
            End Get
            Set(ByVal value As String)
                Me.estatusUUIDField = value
                Me.RaisePropertyChanged("EstatusUUID")
            End Set
        End Property

        ''' <summary>
        ''' XmlAttribute makes Respuesta an attribute of the containing element rather than a child
        ''' element. That is why it has no Order and does not take part in the element sequence.
        ''' </summary>
        <System.Xml.Serialization.XmlAttributeAttribute()> _
        Public Property Respuesta() As String
            Get
                Return Me.respuestaField
            End Get
            Set(ByVal value As String)
                Me.respuestaField = value
                Me.RaisePropertyChanged("Respuesta")
            End Set
        End Property

        ''' <summary>
        ''' Setters also fire this event while XmlSerializer fills a new instance, but at that point
        ''' nothing has subscribed yet.
        ''' </summary>
        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged

        ''' <summary>
        ''' RaiseEvent does nothing when no handler is attached, so setting properties on an
        ''' unobserved instance costs only the event-args allocation.
        ''' </summary>
        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
        End Sub
    End Class

    ''' <summary>
    ''' Reply to an acceptance or rejection request. It adds a message, a folio list,
    ''' acknowledgement text, two RFC values, a status code and a date on top of its base
    ''' AcuseAceptacionRechazo. Its folios use wsSolicitudAceptacionRechazoResponseFolios, not
    ''' AcuseAceptacionRechazoFolios, because the two live in different type namespaces.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.7.3056.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://wservicios/")>  _
    Public Class wsSolicitudAceptacionRechazoResponse
        Inherits AcuseAceptacionRechazo

        ''' <summary>
        ''' All scalar fields are strings and stay Nothing until set, either by a caller or by
        ''' deserialization of the matching element.
        ''' </summary>
        Private mensajeField As String

        Private foliosField() As wsSolicitudAceptacionRechazoResponseFolios

        Private acuseField As String

        Private rfcReceptorField As String

        Private rfcPacField As String

        Private codEstatusField As String

        Private fechaField As String

        ''' <summary>
        ''' Form Unqualified writes and expects the mensaje element without a namespace. An element
        ''' that carries the type namespace instead would not bind to this property.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, Order:=0)>  _
        Public Property mensaje() As String
            Get
                Return Me.mensajeField
            End Get
            Set(value As String)
                Me.mensajeField = value
                ' No RaisePropertyChanged is declared in this class, so this call and the other
                ' setters here use the one inherited from AcuseAceptacionRechazo.
                Me.RaisePropertyChanged("mensaje")
            End Set
        End Property

        ''' <summary>
        ''' XmlElement on an array flattens it: each item becomes its own folios element with no
        ''' wrapper around the list. For example, three folios give three sibling folios elements.
        ''' IsNullable lets a Nothing item be written as an element marked xsi:nil instead of being
        ''' dropped.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute("folios", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable:=True, Order:=1)>  _
        Public Property folios() As wsSolicitudAceptacionRechazoResponseFolios()
            Get
                Return Me.foliosField
            End Get
            Set(value As wsSolicitudAceptacionRechazoResponseFolios())
                Me.foliosField = value
                Me.RaisePropertyChanged("folios")
            End Set
        End Property

        ''' <summary>
        ''' acuse is kept as one string. This class does not parse or check its content.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, Order:=2)>  _
        Public Property acuse() As String
            Get
                Return Me.acuseField
            End Get
            Set(value As String)
                Me.acuseField = value
                Me.RaisePropertyChanged("acuse")
            End Set
        End Property

        ''' <summary>
        ''' rfcReceptor and rfcPac are unqualified elements at positions 3 and 4. Swapping their
        ''' Order values would change the sequence the serializer writes and expects.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, Order:=3)>  _
        Public Property rfcReceptor() As String
            Get
                Return Me.rfcReceptorField
            End Get
            Set(value As String)
                Me.rfcReceptorField = value
                Me.RaisePropertyChanged("rfcReceptor")
            End Set
        End Property

        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, Order:=4)>  _
        Public Property rfcPac() As String
            Get
                Return Me.rfcPacField
            End Get
            Set(value As String)
                Me.rfcPacField = value
                Me.RaisePropertyChanged("rfcPac")
            End Set
        End Property

        ''' <summary>
        ''' codEstatus is text, so any check against it is a string comparison that depends on exact
        ''' spelling.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, Order:=5)>  _
        Public Property codEstatus() As String
            Get
                Return Me.codEstatusField
            End Get
            Set(value As String)
                Me.codEstatusField = value
                Me.RaisePropertyChanged("codEstatus")
            End Set
        End Property

        ''' <summary>
        ''' fecha holds the raw text of the reply, and no date parsing happens here. Callers must
        ''' convert it themselves and cope with any format they receive.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, Order:=6)>  _
        Public Property fecha() As String
            Get
                Return Me.fechaField
            End Get
            Set(value As String)
                Me.fechaField = value
                Me.RaisePropertyChanged("fecha")
            End Set
        End Property

    End Class

    ''' <summary>
    ''' Has the same three members as AcuseAceptacionRechazoFolios but belongs to a different type
    ''' namespace. The two are distinct types, so an instance of one cannot be assigned where the
    ''' other is expected.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.7.3056.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True, [Namespace]:="http://wservicios/")>  _
    Public Class wsSolicitudAceptacionRechazoResponseFolios
        Implements System.ComponentModel.INotifyPropertyChanged

        Private uUIDField As String

        Private estatusUUIDField As String

        Private respuestaField As String

        ''' <summary>
        ''' UUID and EstatusUUID carry no Form setting, unlike the unqualified members of
        ''' wsSolicitudAceptacionRechazoResponse, so their namespace handling follows the serializer
        ''' default.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute(Order:=0)>  _
        Public Property UUID() As String
            Get
                Return Me.uUIDField
            End Get
            Set(value As String)
                Me.uUIDField = value
                Me.RaisePropertyChanged("UUID")
            End Set
        End Property

        <System.Xml.Serialization.XmlElementAttribute(Order:=1)>  _
        Public Property EstatusUUID() As String
            Get
                Return Me.estatusUUIDField
            End Get
            Set(value As String)
                Me.estatusUUIDField = value
                Me.RaisePropertyChanged("EstatusUUID")
            End Set
        End Property

        ''' <summary>
        ''' As in AcuseAceptacionRechazoFolios, Respuesta is an attribute on each folios element,
        ''' not a child element.
        ''' </summary>
        <System.Xml.Serialization.XmlAttributeAttribute()>  _
        Public Property Respuesta() As String
            Get
                Return Me.respuestaField
            End Get
            Set(value As String)
                Me.respuestaField = value
                Me.RaisePropertyChanged("Respuesta")
            End Set
        End Property

        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged

        ''' <summary>
        ''' Each folio raises its own PropertyChanged. A change to one folio does not raise the
        ''' folios event on the containing response, which fires only when the whole array is
        ''' replaced.
        ''' </summary>
        Protected Sub RaisePropertyChanged(propertyName As String)
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
        End Sub
    End Class

    ''' <summary>
    ''' Holds a UUID and a response for one folio. Unlike the Folios classes, respuesta here is an
    ''' element placed before UUID, and both elements are unqualified. The same data therefore has a
    ''' different XML shape than it has in those classes.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.7.3056.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://wservicios/")>  _
    Public Class wsFolioSolicitud
        Implements System.ComponentModel.INotifyPropertyChanged

        Private respuestaField As String

        Private uUIDField As String

        ''' <summary>
        ''' Order 0 puts respuesta ahead of UUID, the reverse of the Folios classes, so the two
        ''' shapes cannot read each other's XML.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, Order:=0)>  _
        Public Property respuesta() As String
            Get
                Return Me.respuestaField
            End Get
            Set(value As String)
                Me.respuestaField = value
                Me.RaisePropertyChanged("respuesta")
            End Set
        End Property

        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, Order:=1)> _
        Public Property UUID() As String
            Get
                Return Me.uUIDField
            End Get
            Set(value As String)
                Me.uUIDField = value
                Me.RaisePropertyChanged("UUID")
            End Set
        End Property

        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged

        Protected Sub RaisePropertyChanged(propertyName As String)
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
        End Sub
    End Class

    ''' <summary>
    ''' XmlInclude registers wsBuzonPeticionesCancelacionResponse, so a serializer built for this
    ''' base can also write and read that derived type, marked with xsi:type.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.7.3056.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://cancelacfd.sat.gob.mx"),  _
     System.Xml.Serialization.XmlIncludeAttribute(GetType(wsBuzonPeticionesCancelacionResponse))>  _
    Public Class AcusePeticionesPendientes
        Implements System.ComponentModel.INotifyPropertyChanged

        ''' <summary>
        ''' Holds the whole list of UUIDs as one array, which is Nothing until set.
        ''' </summary>
        Private uUIDField() As String

        Private codEstatusField As String

        ''' <summary>
        ''' XmlElement with an explicit name on a String array writes each entry as a sibling UUID
        ''' element with no wrapper. For example, two UUIDs give two consecutive UUID elements.
        ''' Replacing the array raises the event, but changing one entry in place does not.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute("UUID", Order:=0)>  _
        Public Property UUID() As String()
            Get
                Return Me.uUIDField
            End Get
            Set(value As String())
                Me.uUIDField = value
                Me.RaisePropertyChanged("UUID")
            End Set
        End Property

        ''' <summary>
        ''' CodEstatus is written as an attribute, so it appears on the element itself regardless of
        ''' how many UUID elements follow.
        ''' </summary>
        <System.Xml.Serialization.XmlAttributeAttribute()>  _
        Public Property CodEstatus() As String
            Get
                Return Me.codEstatusField
            End Get
            Set(value As String)
                Me.codEstatusField = value
                Me.RaisePropertyChanged("CodEstatus")
            End Set
        End Property

        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged

        ''' <summary>
        ''' Protected so that wsBuzonPeticionesCancelacionResponse can raise this same event for its
        ''' own mensaje property.
        ''' </summary>
        Protected Sub RaisePropertyChanged(propertyName As String)
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
        End Sub
    End Class

    ''' <summary>
    ''' Adds only an unqualified mensaje element to AcusePeticionesPendientes. It inherits the UUID
    ''' list, the CodEstatus attribute and the change event from that base.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.7.3056.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://wservicios/")>  _
    Public Class wsBuzonPeticionesCancelacionResponse
        Inherits AcusePeticionesPendientes

        Private mensajeField As String

        ''' <summary>
        ''' mensaje uses Form Unqualified, while the inherited UUID elements carry no Form setting,
        ''' so the two parts of this type follow different namespace rules.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, Order:=0)> _
        Public Property mensaje() As String
            Get
                Return Me.mensajeField
            End Get
            Set(value As String)
                Me.mensajeField = value
                Me.RaisePropertyChanged("mensaje")
            End Set
        End Property

    End Class

    ''' <summary>
    ''' One related document: a UUID with issuer and receiver RFC values, written as elements in
    ''' that order.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.7.3056.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://cancelacfd.sat.gob.mx")>  _
    Public Class UuidRelacionado
        Implements System.ComponentModel.INotifyPropertyChanged

        ''' <summary>
        ''' The field name differs only in case from the Uuid property. VB is case-insensitive, so
        ''' it is reached only through the Me qualifier.
        ''' </summary>
        Private uuidField As String

        Private rfcEmisorField As String

        Private rfcReceptorField As String

        <System.Xml.Serialization.XmlElementAttribute(Order:=0)>  _
        Public Property Uuid() As String
            Get
                Return Me.uuidField
            End Get
            Set(value As String)
                Me.uuidField = value
                Me.RaisePropertyChanged("Uuid")
            End Set
        End Property

        <System.Xml.Serialization.XmlElementAttribute(Order:=1)>  _
        Public Property RfcEmisor() As String
            Get
                Return Me.rfcEmisorField
            End Get
            Set(value As String)
                Me.rfcEmisorField = value
                Me.RaisePropertyChanged("RfcEmisor")
            End Set
        End Property

        <System.Xml.Serialization.XmlElementAttribute(Order:=2)>  _
        Public Property RfcReceptor() As String
            Get
                Return Me.rfcReceptorField
            End Get
            Set(value As String)
                Me.rfcReceptorField = value
                Me.RaisePropertyChanged("RfcReceptor")
            End Set
        End Property

        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged

        Protected Sub RaisePropertyChanged(propertyName As String)
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
        End Sub
    End Class

    ''' <summary>
    ''' Has the same fields and element order as UuidRelacionado but is a separate type. This keeps
    ''' the parent list and the child list of ConsultaRelacionados as distinct element types in XML.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.7.3056.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://cancelacfd.sat.gob.mx")>  _
    Public Class UuidPadre
        Implements System.ComponentModel.INotifyPropertyChanged

        Private uuidField As String

        Private rfcEmisorField As String

        Private rfcReceptorField As String

        <System.Xml.Serialization.XmlElementAttribute(Order:=0)>  _
        Public Property Uuid() As String
            Get
                Return Me.uuidField
            End Get
            Set(value As String)
                Me.uuidField = value
                Me.RaisePropertyChanged("Uuid")
            End Set
        End Property

        <System.Xml.Serialization.XmlElementAttribute(Order:=1)>  _
        Public Property RfcEmisor() As String
            Get
                Return Me.rfcEmisorField
            End Get
            Set(value As String)
                Me.rfcEmisorField = value
                Me.RaisePropertyChanged("RfcEmisor")
            End Set
        End Property

        <System.Xml.Serialization.XmlElementAttribute(Order:=2)>  _
        Public Property RfcReceptor() As String
            Get
                Return Me.rfcReceptorField
            End Get
            Set(value As String)
                Me.rfcReceptorField = value
                Me.RaisePropertyChanged("RfcReceptor")
            End Set
        End Property

        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged

        Protected Sub RaisePropertyChanged(propertyName As String)
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
        End Sub
    End Class

    ''' <summary>
    ''' Result of a related-document query: the queried UUID, a result text, and separate arrays of
    ''' parent and child relations. XmlInclude lets a serializer for this base also handle
    ''' wsConsultarCFDIRelacionadoResponse.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.7.3056.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://cancelacfd.sat.gob.mx"),  _
     System.Xml.Serialization.XmlIncludeAttribute(GetType(wsConsultarCFDIRelacionadoResponse))>  _
    Public Class ConsultaRelacionados
        Implements System.ComponentModel.INotifyPropertyChanged

        Private uuidConsultadoField As String

        Private resultadoField As String

        ''' <summary>
        ''' The parent and child arrays start as Nothing. A reply without a wrapper element leaves
        ''' them that way, so callers must check before looping over them.
        ''' </summary>
        Private uuidsRelacionadosPadresField() As UuidPadre

        Private uuidsRelacionadosHijosField() As UuidRelacionado

        <System.Xml.Serialization.XmlElementAttribute(Order:=0)>  _
        Public Property UuidConsultado() As String
            Get
                Return Me.uuidConsultadoField
            End Get
            Set(value As String)
                Me.uuidConsultadoField = value
                Me.RaisePropertyChanged("UuidConsultado")
            End Set
        End Property

        <System.Xml.Serialization.XmlElementAttribute(Order:=1)>  _
        Public Property Resultado() As String
            Get
                Return Me.resultadoField
            End Get
            Set(value As String)
                Me.resultadoField = value
                Me.RaisePropertyChanged("Resultado")
            End Set
        End Property

        ''' <summary>
        ''' XmlArray wraps the list in one UuidsRelacionadosPadres element. With no XmlArrayItem
        ''' given, each entry is written inside it as a UuidPadre element named after its type. For
        ''' example, two parents give one wrapper holding two UuidPadre children.
        ''' </summary>
        <System.Xml.Serialization.XmlArrayAttribute(Order:=2)>  _
        Public Property UuidsRelacionadosPadres() As UuidPadre()
            Get
                Return Me.uuidsRelacionadosPadresField
            End Get
            Set(value As UuidPadre())
                Me.uuidsRelacionadosPadresField = value
                Me.RaisePropertyChanged("UuidsRelacionadosPadres")
            End Set
        End Property

        ''' <summary>
        ''' Uses the same wrapper rule as the parent list, with children named UuidRelacionado. The
        ''' wrapper comes after UuidsRelacionadosPadres because of Order 3.
        ''' </summary>
        <System.Xml.Serialization.XmlArrayAttribute(Order:=3)>  _
        Public Property UuidsRelacionadosHijos() As UuidRelacionado()
            Get
                Return Me.uuidsRelacionadosHijosField
            End Get
            Set(value As UuidRelacionado())
                Me.uuidsRelacionadosHijosField = value
                Me.RaisePropertyChanged("UuidsRelacionadosHijos")
            End Set
        End Property

        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged

        ''' <summary>
        ''' Protected so that wsConsultarCFDIRelacionadoResponse can raise this event for its codigo
        ''' and mensaje properties.
        ''' </summary>
        Protected Sub RaisePropertyChanged(propertyName As String)
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
        End Sub
    End Class

    ''' <summary>
    ''' Adds unqualified codigo and mensaje elements to ConsultaRelacionados. It inherits the
    ''' queried UUID, the result text, both relation arrays and the change event from that base.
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
        ''' codigo is kept as text, with no numeric conversion. A code with leading zeros therefore
        ''' keeps them, and comparisons must be string comparisons.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, Order:=0)>  _
        Public Property codigo() As String
            Get
                Return Me.codigoField
            End Get
            Set(value As String)
                Me.codigoField = value
                Me.RaisePropertyChanged("codigo")
            End Set
        End Property

        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, Order:=1)>  _
        Public Property mensaje() As String
            Get
                Return Me.mensajeField
            End Get
            Set(value As String)
                Me.mensajeField = value
                Me.RaisePropertyChanged("mensaje")
            End Set
        End Property

    End Class

    ''' <summary>
    ''' Status reply for a single document, with four unqualified string elements. It stands alone,
    ''' with no base class, and declares its own change event.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.7.3056.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://wservicios/")>  _
    Public Class wsConsultarEstatusCFDIResponse
        Implements System.ComponentModel.INotifyPropertyChanged

        Private codigoEstatusField As String

        Private esCancelableField As String

        Private estadoField As String

        Private estatusCancelacionField As String

        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, Order:=0)> _
        Public Property codigoEstatus() As String
            Get
                Return Me.codigoEstatusField
            End Get
            Set(value As String)
                Me.codigoEstatusField = value
                Me.RaisePropertyChanged("codigoEstatus")
            End Set
        End Property

        ''' <summary>
        ''' esCancelable is a String, not a Boolean, so the text is kept exactly as received. Code
        ''' that tests it must compare strings and match spelling and case.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, Order:=1)> _
        Public Property esCancelable() As String
            Get
                Return Me.esCancelableField
            End Get
            Set(value As String)
                Me.esCancelableField = value
                Me.RaisePropertyChanged("esCancelable")
            End Set
        End Property

        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, Order:=2)> _
        Public Property estado() As String
            Get
                Return Me.estadoField
            End Get
            Set(value As String)
                Me.estadoField = value
                Me.RaisePropertyChanged("estado")
            End Set
        End Property

        ''' <summary>
        ''' estatusCancelacion may be absent from a reply. In that case it stays Nothing, not empty,
        ''' after deserialization.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, Order:=3)> _
        Public Property estatusCancelacion() As String
            Get
                Return Me.estatusCancelacionField
            End Get
            Set(value As String)
                Me.estatusCancelacionField = value
                Me.RaisePropertyChanged("estatusCancelacion")
            End Set
        End Property

        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged

        ''' <summary>
        ''' Private to this class's hierarchy. Because nothing here derives from
        ''' wsConsultarEstatusCFDIResponse, only its four setters call it.
        ''' </summary>
        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
        End Sub

    End Class

End Namespace

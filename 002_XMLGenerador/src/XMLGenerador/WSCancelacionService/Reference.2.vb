Option Strict Off
Option Explicit On


Namespace XMLGenerador.WSCancelacionService
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.7.3056.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true, [Namespace]:="http://cancelacfd.sat.gob.mx")>  _
    Public Class AcuseAceptacionRechazoFolios
        Inherits Object
        Implements System.ComponentModel.INotifyPropertyChanged
        
        ''' <summary>
        ''' Backing fields hold whatever the caller assigned or the XmlSerializer read, with no
        ''' checks; a field left as Nothing makes the serializer omit that element or attribute
        ''' rather than write an empty one.
        ''' </summary>
        Private uUIDField As String
        
        Private estatusUUIDField As String
        
        Private respuestaField As String
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Order:=0)>  _
        Public Property UUID() As String
            Get
                Return Me.uUIDField
            End Get
            Set
                ' The value is stored before the notification goes out, so a handler that reads
                ' UUID back sees the new value; the event fires on every assignment, even when the
                ' value is unchanged.
                Me.uUIDField = value
                Me.RaisePropertyChanged("UUID")
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Order:=1)>  _
        Public Property EstatusUUID() As String
            Get
                Return Me.estatusUUIDField
            End Get
            Set
                Me.estatusUUIDField = value
                Me.RaisePropertyChanged("EstatusUUID")
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlAttributeAttribute()>  _
        Public Property Respuesta() As String
            Get
                ' Respuesta is written as an attribute on the enclosing element, not as a child,
                ' so it has no place in the Order sequence that UUID and EstatusUUID follow.
                Return Me.respuestaField
            End Get
            Set
                Me.respuestaField = value
                Me.RaisePropertyChanged("Respuesta")
            End Set
        End Property
        
        ''' <summary>
        ''' Bound controls subscribe here; when nobody has subscribed, RaiseEvent does nothing, so
        ''' setting properties during deserialization costs only the field assignment.
        ''' </summary>
        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
        
        '''<remarks/>
        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            ' Every call creates fresh event arguments with Me as sender, so one handler can serve
            ' many instances and tell them apart; the name passed must match the property's name
            ' exactly for bindings to refresh.
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
        End Sub
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.7.3056.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://wservicios/")>  _
    Public Class wsSolicitudAceptacionRechazoResponse
        Inherits AcuseAceptacionRechazo
        
        ''' <summary>
        ''' Members declared here are written after the inherited members, and the Order values
        ''' restart at 0 for this class's own elements.
        ''' </summary>
        Private mensajeField As String
        
        ''' <summary>
        ''' Each array entry becomes its own sibling element named folios, with no wrapper element
        ''' around the group; a Nothing or empty array writes no folios elements at all.
        ''' </summary>
        Private foliosField() As wsSolicitudAceptacionRechazoResponseFolios
        
        Private acuseField As String
        
        Private rfcReceptorField As String
        
        Private rfcPacField As String
        
        Private codEstatusField As String
        
        Private fechaField As String
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, Order:=0)>  _
        Public Property mensaje() As String
            Get
                Return Me.mensajeField
            End Get
            Set
                Me.mensajeField = value
                ' This calls the RaisePropertyChanged inherited from the base class, so
                ' subscribers attached through the base type's event also see changes to the
                ' members added here.
                Me.RaisePropertyChanged("mensaje")
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute("folios", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, IsNullable:=true, Order:=1)>  _
        Public Property folios() As wsSolicitudAceptacionRechazoResponseFolios()
            Get
                ' Because IsNullable is true, a Nothing entry inside the array is written as an
                ' empty folios element marked nil rather than skipped, so positions in the array
                ' stay aligned when it is read back.
                Return Me.foliosField
            End Get
            Set
                ' Only replacing the whole array raises the notification; changing a single entry
                ' in place does not, so a binding shows the new entry only after the array is
                ' reassigned.
                Me.foliosField = value
                Me.RaisePropertyChanged("folios")
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, Order:=2)>  _
        Public Property acuse() As String
            Get
                ' The acuse text is stored and returned exactly as received, and nothing here
                ' interprets or checks its content.
                Return Me.acuseField
            End Get
            Set
                Me.acuseField = value
                Me.RaisePropertyChanged("acuse")
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, Order:=3)>  _
        Public Property rfcReceptor() As String
            Get
                Return Me.rfcReceptorField
            End Get
            Set
                ' Like the other element members here, rfcReceptor is written unqualified, so its
                ' element name carries no namespace even though the class's type namespace is set.
                Me.rfcReceptorField = value
                Me.RaisePropertyChanged("rfcReceptor")
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, Order:=4)>  _
        Public Property rfcPac() As String
            Get
                Return Me.rfcPacField
            End Get
            Set
                Me.rfcPacField = value
                Me.RaisePropertyChanged("rfcPac")
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, Order:=5)>  _
        Public Property codEstatus() As String
            Get
                ' codEstatus stays a plain string; callers that compare it against expected codes
                ' must do so as text, since nothing here parses it into a number.
                Return Me.codEstatusField
            End Get
            Set
                Me.codEstatusField = value
                Me.RaisePropertyChanged("codEstatus")
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, Order:=6)>  _
        Public Property fecha() As String
            Get
                ' fecha is also kept as text, so no date parsing or time-zone conversion happens
                ' on the way in or out, and a malformed value survives unchanged.
                Return Me.fechaField
            End Get
            Set
                Me.fechaField = value
                Me.RaisePropertyChanged("fecha")
            End Set
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.7.3056.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=true, [Namespace]:="http://wservicios/")>  _
    Public Class wsSolicitudAceptacionRechazoResponseFolios
        Inherits Object
        Implements System.ComponentModel.INotifyPropertyChanged
        
        ''' <summary>
        ''' This type has the same three members and ordering as AcuseAceptacionRechazoFolios but
        ''' belongs to a different XML namespace, so instances of one cannot be read as the other.
        ''' </summary>
        Private uUIDField As String
        
        Private estatusUUIDField As String
        
        Private respuestaField As String
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Order:=0)>  _
        Public Property UUID() As String
            Get
                Return Me.uUIDField
            End Get
            Set
                Me.uUIDField = value
                Me.RaisePropertyChanged("UUID")
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Order:=1)>  _
        Public Property EstatusUUID() As String
            Get
                Return Me.estatusUUIDField
            End Get
            Set
                ' EstatusUUID must stay after UUID because Order 1 fixes the sequence the
                ' serializer writes and expects on reading.
                Me.estatusUUIDField = value
                Me.RaisePropertyChanged("EstatusUUID")
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlAttributeAttribute()>  _
        Public Property Respuesta() As String
            Get
                Return Me.respuestaField
            End Get
            Set
                Me.respuestaField = value
                Me.RaisePropertyChanged("Respuesta")
            End Set
        End Property
        
        ''' <summary>
        ''' Each class declares its own event because these types share no common base; a handler
        ''' attached to one class's event never hears changes on another.
        ''' </summary>
        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
        
        '''<remarks/>
        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
        End Sub
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.7.3056.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://wservicios/")>  _
    Public Class wsFolioSolicitud
        Inherits Object
        Implements System.ComponentModel.INotifyPropertyChanged
        
        ''' <summary>
        ''' Unlike the other classes, respuesta is a child element here, not an attribute, and it
        ''' comes before UUID in the sequence.
        ''' </summary>
        Private respuestaField As String
        
        Private uUIDField As String
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, Order:=0)>  _
        Public Property respuesta() As String
            Get
                Return Me.respuestaField
            End Get
            Set
                Me.respuestaField = value
                Me.RaisePropertyChanged("respuesta")
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, Order:=1)>  _
        Public Property UUID() As String
            Get
                Return Me.uUIDField
            End Get
            Set
                Me.uUIDField = value
                Me.RaisePropertyChanged("UUID")
            End Set
        End Property
        
        ''' <summary>
        ''' Subscribers receive the names respuesta and UUID, using the same casing as the
        ''' properties.
        ''' </summary>
        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
        
        '''<remarks/>
        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
        End Sub
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.7.3056.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://cancelacfd.sat.gob.mx"),  _
     System.Xml.Serialization.XmlIncludeAttribute(GetType(wsBuzonPeticionesCancelacionResponse))>  _
    Public Class AcusePeticionesPendientes
        Inherits Object
        Implements System.ComponentModel.INotifyPropertyChanged
        
        ''' <summary>
        ''' An array of identifiers, written as repeated sibling UUID elements with no wrapper; two
        ''' identifiers produce two UUID elements in array order.
        ''' </summary>
        Private uUIDField() As String
        
        Private codEstatusField As String
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute("UUID", Order:=0)>  _
        Public Property UUID() As String()
            Get
                Return Me.uUIDField
            End Get
            Set
                ' Assigning a new array notifies once for the whole set, while editing its
                ' elements afterwards raises nothing.
                Me.uUIDField = value
                Me.RaisePropertyChanged("UUID")
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlAttributeAttribute()>  _
        Public Property CodEstatus() As String
            Get
                ' CodEstatus is written as an attribute on the enclosing element and is read back
                ' as raw text.
                Return Me.codEstatusField
            End Get
            Set
                Me.codEstatusField = value
                Me.RaisePropertyChanged("CodEstatus")
            End Set
        End Property
        
        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
        
        '''<remarks/>
        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            ' Being Protected, this method is also what the derived mailbox response class uses to
            ' raise the same event.
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
        End Sub
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.7.3056.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://wservicios/")>  _
    Public Class wsBuzonPeticionesCancelacionResponse
        Inherits AcusePeticionesPendientes
        
        ''' <summary>
        ''' mensaje is the only member the derived class adds; its element is written after the
        ''' inherited UUID elements, and the inherited CodEstatus attribute sits on the same
        ''' enclosing element.
        ''' </summary>
        Private mensajeField As String
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Unqualified, Order:=0)>  _
        Public Property mensaje() As String
            Get
                Return Me.mensajeField
            End Get
            Set
                Me.mensajeField = value
                ' The notification is raised through the inherited method, so the one
                ' PropertyChanged event declared in the base reports both inherited and new
                ' members.
                Me.RaisePropertyChanged("mensaje")
            End Set
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.7.3056.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://cancelacfd.sat.gob.mx")>  _
    Public Class UuidRelacionado
        Inherits Object
        Implements System.ComponentModel.INotifyPropertyChanged
        
        ''' <summary>
        ''' The element here is named Uuid, which XML treats as distinct from the UUID used by the
        ''' other classes, since element names are case-sensitive.
        ''' </summary>
        Private uuidField As String
        
        Private rfcEmisorField As String
        
        Private rfcReceptorField As String
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Order:=0)>  _
        Public Property Uuid() As String
            Get
                Return Me.uuidField
            End Get
            Set
                Me.uuidField = value
                ' The name passed matches this class's property casing, Uuid, which bindings need
                ' in order to find the property.
                Me.RaisePropertyChanged("Uuid")
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Order:=1)>  _
        Public Property RfcEmisor() As String
            Get
                Return Me.rfcEmisorField
            End Get
            Set
                Me.rfcEmisorField = value
                ' RfcEmisor comes second in the sequence, between Uuid and RfcReceptor, and a
                ' reader expecting a different order would not match these elements.
                Me.RaisePropertyChanged("RfcEmisor")
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Order:=2)>  _
        Public Property RfcReceptor() As String
            Get
                Return Me.rfcReceptorField
            End Get
            Set
                Me.rfcReceptorField = value
                Me.RaisePropertyChanged("RfcReceptor")
            End Set
        End Property
        
        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
        
        '''<remarks/>
        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            ' The event goes to handlers synchronously on the thread that called the setter, so a
            ' handler that updates a form control runs on whatever thread assigned the value.
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
        End Sub
    End Class

End Namespace

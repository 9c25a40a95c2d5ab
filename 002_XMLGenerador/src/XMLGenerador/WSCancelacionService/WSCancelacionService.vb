' XML-serializable classes for parts of an XML digital signature and for an acceptance/rejection
' acknowledgement that carries one. Each class keeps its values in private fields behind
' properties. Each setter raises PropertyChanged with the property's name, so observers see every
' assignment, even when the value is unchanged. XmlElement Order fixes the sequence of child
' elements, and XmlAttribute members are written as attributes of the owning element.
' AcuseAceptacionRechazo takes its Signature element from the signature namespace, while its own
' type lives in a different namespace.
Namespace XMLGenerador.WSCancelacionService

    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.7.3056.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.w3.org/2000/09/xmldsig#")>  _
    Public Class SignedInfoType
        Inherits Object
        Implements System.ComponentModel.INotifyPropertyChanged

        Private canonicalizationMethodField As CanonicalizationMethodType

        Private signatureMethodField As SignatureMethodType

        Private referenceField As ReferenceType

        Private idField As String

        ''' <summary>
        ''' Orders 0 to 2 keep CanonicalizationMethod, SignatureMethod and Reference in this
        ''' sequence. XmlSerializer rejects a type where some elements carry Order and others don't,
        ''' so a new element member needs an Order too.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute(Order:=0)>  _
        Public Property CanonicalizationMethod() As CanonicalizationMethodType
            Get
                Return Me.canonicalizationMethodField
            End Get
            Set
                Me.canonicalizationMethodField = value
                ' There is no equality check, so assigning the same value again still raises the
                ' event.
                Me.RaisePropertyChanged("CanonicalizationMethod")
            End Set
        End Property

        <System.Xml.Serialization.XmlElementAttribute(Order:=1)>  _
        Public Property SignatureMethod() As SignatureMethodType
            Get
                Return Me.signatureMethodField
            End Get
            Set
                Me.signatureMethodField = value
                Me.RaisePropertyChanged("SignatureMethod")
            End Set
        End Property

        <System.Xml.Serialization.XmlElementAttribute(Order:=2)>  _
        Public Property Reference() As ReferenceType
            Get
                Return Me.referenceField
            End Get
            Set
                Me.referenceField = value
                Me.RaisePropertyChanged("Reference")
            End Set
        End Property

        ''' <summary>
        ''' Written as the Id attribute, typed as an XML ID. A property left Nothing is simply
        ''' omitted.
        ''' </summary>
        <System.Xml.Serialization.XmlAttributeAttribute(DataType:="ID")>  _
        Public Property Id() As String
            Get
                Return Me.idField
            End Get
            Set
                Me.idField = value
                Me.RaisePropertyChanged("Id")
            End Set
        End Property

        ''' <summary>
        ''' Stays Nothing until a handler subscribes. RaiseEvent does nothing in that case.
        ''' </summary>
        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged

        ''' <summary>
        ''' Each class declares its own copy of this helper. The name passed in must match the
        ''' property's name exactly for bound observers to react.
        ''' </summary>
        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
        End Sub
    End Class

    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.7.3056.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.w3.org/2000/09/xmldsig#")>  _
    Public Class CanonicalizationMethodType
        Inherits Object
        Implements System.ComponentModel.INotifyPropertyChanged

        ''' <summary>
        ''' Holds both the text and the child elements of the method element, since no fixed schema
        ''' exists for its content.
        ''' </summary>
        Private anyField() As System.Xml.XmlNode

        Private algorithmField As String

        ''' <summary>
        ''' XmlText together with XmlAnyElement on an XmlNode array collects text nodes and any
        ''' unknown child elements into Any in document order. On output they are written back the
        ''' same way.
        ''' </summary>
        <System.Xml.Serialization.XmlTextAttribute(),  _
         System.Xml.Serialization.XmlAnyElementAttribute(Order:=0)>  _
        Public Property Any() As System.Xml.XmlNode()
            Get
                Return Me.anyField
            End Get
            Set
                Me.anyField = value
                Me.RaisePropertyChanged("Any")
            End Set
        End Property

        ''' <summary>
        ''' Serialized as the Algorithm attribute, an identifier in URI form. The serializer treats
        ''' it as a plain string.
        ''' </summary>
        <System.Xml.Serialization.XmlAttributeAttribute(DataType:="anyURI")>  _
        Public Property Algorithm() As String
            Get
                Return Me.algorithmField
            End Get
            Set
                Me.algorithmField = value
                Me.RaisePropertyChanged("Algorithm")
            End Set
        End Property

        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged

        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
        End Sub
    End Class

    ''' <summary>
    ''' XmlInclude registers wsSolicitudAceptacionRechazoResponse with the serializer. This lets an
    ''' instance of that type be written or read where this type is declared.
    ''' </summary>
    <Serializable(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.7.3056.0"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://cancelacfd.sat.gob.mx"),  _
     System.Xml.Serialization.XmlIncludeAttribute(GetType(wsSolicitudAceptacionRechazoResponse))>  _
    Public Class AcuseAceptacionRechazo
        Inherits Object
        Implements System.ComponentModel.INotifyPropertyChanged

        ''' <summary>
        ''' Each array item is written as its own repeated Folios element with no wrapping element.
        ''' A Nothing or empty array produces no Folios elements at all.
        ''' </summary>
        Private foliosField() As AcuseAceptacionRechazoFolios

        Private signatureField As SignatureType

        Private rfcReceptorField As String

        Private rfcPacField As String

        Private codEstatusField As String

        ''' <summary>
        ''' Date is a value type, so Fecha is always written as a dateTime attribute. If it was
        ''' never set, it holds Date.MinValue.
        ''' </summary>
        Private fechaField As Date

        <System.Xml.Serialization.XmlElementAttribute("Folios", Order:=0)>  _
        Public Property Folios() As AcuseAceptacionRechazoFolios()
            Get
                Return Me.foliosField
            End Get
            Set
                Me.foliosField = value
                Me.RaisePropertyChanged("Folios")
            End Set
        End Property

        ''' <summary>
        ''' This element overrides the class namespace so that Signature is read and written in the
        ''' signature namespace.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute([Namespace]:="http://www.w3.org/2000/09/xmldsig#", Order:=1)>  _
        Public Property Signature() As SignatureType
            Get
                Return Me.signatureField
            End Get
            Set
                Me.signatureField = value
                Me.RaisePropertyChanged("Signature")
            End Set
        End Property

        ''' <summary>
        ''' A Nothing string leaves the attribute out, and an empty string writes it with no value.
        ''' RfcPac and CodEstatus below behave the same way.
        ''' </summary>
        <System.Xml.Serialization.XmlAttributeAttribute()>  _
        Public Property RfcReceptor() As String
            Get
                Return Me.rfcReceptorField
            End Get
            Set
                Me.rfcReceptorField = value
                Me.RaisePropertyChanged("RfcReceptor")
            End Set
        End Property

        <System.Xml.Serialization.XmlAttributeAttribute()>  _
        Public Property RfcPac() As String
            Get
                Return Me.rfcPacField
            End Get
            Set
                Me.rfcPacField = value
                Me.RaisePropertyChanged("RfcPac")
            End Set
        End Property

        <System.Xml.Serialization.XmlAttributeAttribute()>  _
        Public Property CodEstatus() As String
            Get
                Return Me.codEstatusField
            End Get
            Set
                Me.codEstatusField = value
                Me.RaisePropertyChanged("CodEstatus")
            End Set
        End Property

        <System.Xml.Serialization.XmlAttributeAttribute()>  _
        Public Property Fecha() As Date
            Get
                Return Me.fechaField
            End Get
            Set
                Me.fechaField = value
                Me.RaisePropertyChanged("Fecha")
            End Set
        End Property

        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged

        ''' <summary>
        ''' Raised after the field is updated, so a handler reading the property sees the new value.
        ''' </summary>
        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
        End Sub
    End Class
End Namespace

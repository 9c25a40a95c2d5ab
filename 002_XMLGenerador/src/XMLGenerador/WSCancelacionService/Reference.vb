Option Strict On
Option Explicit On


Namespace XMLGenerador.WSCancelacionService
    
    ''' <summary>
    ''' Holds an XML digital signature element from the xmldsig namespace; XmlSerializer fills
    ''' SignedInfo, SignatureValue, KeyInfo and Object from child elements in that order and Id from
    ''' an attribute.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.7.3056.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.w3.org/2000/09/xmldsig#")>  _
    Public Class SignatureType
        Inherits Object
        Implements System.ComponentModel.INotifyPropertyChanged
        
        ''' <summary>
        ''' Backing fields hold exactly what each property setter was given; no setter checks or
        ''' copies its value.
        ''' </summary>
        Private signedInfoField As SignedInfoType
        
        ''' <summary>
        ''' Raw signature bytes; the base64Binary data type makes the serializer decode the element
        ''' text into bytes on read and encode them back to base64 on write, so callers never handle
        ''' the text form.
        ''' </summary>
        Private signatureValueField() As Byte
        
        Private keyInfoField As Produccion.KeyInfoType
        
        ''' <summary>
        ''' The Object element name is given in the property attribute because the property is named
        ''' [Object], bracketed to escape the Visual Basic keyword; with no XmlArray wrapper, each
        ''' array entry maps to one Object element sitting directly inside the signature.
        ''' </summary>
        Private objectField() As Produccion.ObjectType
        
        Private idField As String
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Order:=0)>  _
        Public Property SignedInfo() As SignedInfoType
            Get
                Return Me.signedInfoField
            End Get
            Set
                Me.signedInfoField = value
                Me.RaisePropertyChanged("SignedInfo")
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary", Order:=1)>  _
        Public Property SignatureValue() As Byte()
            Get
                Return Me.signatureValueField
            End Get
            Set
                ' The caller's array is stored as is, so changing its bytes afterwards also
                ' changes this signature value.
                Me.signatureValueField = value
                Me.RaisePropertyChanged("SignatureValue")
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Order:=2)>  _
        Public Property KeyInfo() As Produccion.KeyInfoType
            Get
                Return Me.keyInfoField
            End Get
            Set
                Me.keyInfoField = value
                Me.RaisePropertyChanged("KeyInfo")
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute("Object", Order:=3)>  _
        Public Property [Object]() As Produccion.ObjectType()
            Get
                Return Me.objectField
            End Get
            Set
                Me.objectField = value
                Me.RaisePropertyChanged("Object")
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlAttributeAttribute(DataType:="ID")>  _
        Public Property Id() As String
            Get
                ' Id is mapped with the XML Schema ID type and written as an attribute of the
                ' signature element, not as a child element.
                Return Me.idField
            End Get
            Set
                Me.idField = value
                Me.RaisePropertyChanged("Id")
            End Set
        End Property
        
        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
        
        ''' <summary>
        ''' Raises PropertyChanged for the named property, with Me as the sender.
        ''' </summary>
        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
        End Sub
    End Class
    
    '''<comentarios/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.7.3056.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.w3.org/2000/09/xmldsig#")>  _
    Public Class SignedInfoType
        Inherits Object
        Implements System.ComponentModel.INotifyPropertyChanged
        
        ''' <summary>
        ''' Canonicalization method, signature method and reference are read as child elements in
        ''' Order 0 to 2, matching their order inside SignedInfo.
        ''' </summary>
        Private canonicalizationMethodField As CanonicalizationMethodType
        
        Private signatureMethodField As CFDI33FD.SignatureMethodType
        
        ''' <summary>
        ''' Typed as one ReferenceType, not an array, so this object holds at most one Reference.
        ''' </summary>
        Private referenceField As CFDI33FD.ReferenceType
        
        Private idField As String
        
        '''<comentarios/>
        <System.Xml.Serialization.XmlElementAttribute(Order:=0)>  _
        Public Property CanonicalizationMethod() As CanonicalizationMethodType
            Get
                Return Me.canonicalizationMethodField
            End Get
            Set
                Me.canonicalizationMethodField = value
                Me.RaisePropertyChanged("CanonicalizationMethod")
            End Set
        End Property
        
        '''<comentarios/>
        <System.Xml.Serialization.XmlElementAttribute(Order:=1)>  _
        Public Property SignatureMethod() As CFDI33FD.SignatureMethodType
            Get
                Return Me.signatureMethodField
            End Get
            Set
                Me.signatureMethodField = value
                Me.RaisePropertyChanged("SignatureMethod")
            End Set
        End Property
        
        '''<comentarios/>
        <System.Xml.Serialization.XmlElementAttribute(Order:=2)>  _
        Public Property Reference() As CFDI33FD.ReferenceType
            Get
                Return Me.referenceField
            End Get
            Set
                Me.referenceField = value
                Me.RaisePropertyChanged("Reference")
            End Set
        End Property
        
        '''<comentarios/>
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
        
        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
        
        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
        End Sub
    End Class
    
    '''<comentarios/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.7.3056.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://www.w3.org/2000/09/xmldsig#")>  _
    Public Class CanonicalizationMethodType
        Inherits Object
        Implements System.ComponentModel.INotifyPropertyChanged
        
        ''' <summary>
        ''' Combining XmlText and XmlAnyElement puts both text nodes and unknown child elements of
        ''' the method element into this one XmlNode array, in document order, so its content is
        ''' kept without a fixed schema.
        ''' </summary>
        Private anyField() As System.Xml.XmlNode
        
        ''' <summary>
        ''' Algorithm attribute typed as anyURI; the URI is stored as text and is not resolved or
        ''' checked here.
        ''' </summary>
        Private algorithmField As String
        
        '''<comentarios/>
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
        
        '''<comentarios/>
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
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.7.3056.0"),  _
     System.SerializableAttribute(),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://cancelacfd.sat.gob.mx"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlIncludeAttribute(GetType(wsSolicitudAceptacionRechazoResponse))>  _
    Public Class AcuseAceptacionRechazo
        Inherits Object
        Implements System.ComponentModel.INotifyPropertyChanged
        
        ''' <summary>
        ''' The XmlInclude on this class registers wsSolicitudAceptacionRechazoResponse as a derived
        ''' type, so the serializer can read or write an instance of that type wherever an
        ''' AcuseAceptacionRechazo is expected.
        ''' </summary>
        Private foliosField() As AcuseAceptacionRechazoFolios
        
        ''' <summary>
        ''' Signature lives in the xmldsig namespace while the acknowledgement uses its own
        ''' namespace, so the Signature property attribute names that namespace explicitly.
        ''' </summary>
        Private signatureField As SignatureType
        
        ''' <summary>
        ''' RfcReceptor, RfcPac, CodEstatus and Fecha are all XML attributes of the acknowledgement
        ''' element, and the three string values are kept exactly as received.
        ''' </summary>
        Private rfcReceptorField As String
        
        Private rfcPacField As String
        
        Private codEstatusField As String
        
        ''' <summary>
        ''' Date is a value type with no matching Specified flag, so Fecha is always written when
        ''' serializing, and if the attribute is missing on read it stays at Date's default value,
        ''' midnight of January 1 of year 1.
        ''' </summary>
        Private fechaField As Date
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute("Folios", Order:=0)>  _
        Public Property Folios() As AcuseAceptacionRechazoFolios()
            Get
                ' The element name is applied straight to the array, so repeated Folios elements
                ' sit directly under the acknowledgement, one AcuseAceptacionRechazoFolios each,
                ' rather than inside a wrapper element.
                Return Me.foliosField
            End Get
            Set
                ' Setting Folios replaces the whole array reference; Nothing is accepted, and then
                ' no Folios element is written.
                Me.foliosField = value
                Me.RaisePropertyChanged("Folios")
            End Set
        End Property
        
        '''<remarks/>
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
        
        '''<remarks/>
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
        
        '''<remarks/>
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
        
        '''<remarks/>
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
        
        '''<remarks/>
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
        
        ''' <summary>
        ''' The event is declared to satisfy INotifyPropertyChanged; a listener attached here hears
        ''' only what RaisePropertyChanged sends.
        ''' </summary>
        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
        
        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
        End Sub
    End Class
    
End Namespace

Namespace XMLGenerador.CFDI33FD

    ''' <summary>
    ''' Maps to an element of the XML Signature namespace, so XmlSerializer reads and writes these
    ''' members under that namespace. Transforms, DigestMethod and DigestValue become child elements
    ''' in the order declared, while Id, URI and Type become attributes.
    ''' </summary>
    <System.Serializable(),
     System.Xml.Serialization.XmlType([Namespace]:="http://www.w3.org/2000/09/xmldsig#"),
     System.ComponentModel.DesignerCategory("code"),
     System.CodeDom.Compiler.GeneratedCode("System.Xml", "4.7.2612.0"),
     System.Diagnostics.DebuggerStepThrough()>
    Public Class ReferenceType
        Private transformsField() As Produccion.TransformType
        Private digestMethodField As Produccion.DigestMethodType
        Private digestValueField() As Byte
        Private idField As String
        Private uRIField As String
        Private typeField As String

        Public Sub New()
        End Sub

        ''' <summary>
        ''' Serialized as a Transforms wrapper element with one Transform child per array entry.
        ''' IsNullable False means a null entry produces no element, rather than an element marked
        ''' xsi:nil.
        ''' </summary>
        <System.Xml.Serialization.XmlArrayItem("Transform", IsNullable:=False)>
        Public Property Transforms() As Produccion.TransformType()
            Get
                Return Nothing
            End Get
            Set(value As Produccion.TransformType())
            End Set
        End Property

        Public Property DigestMethod() As Produccion.DigestMethodType
            Get
                Return Nothing
            End Get
            Set(value As Produccion.DigestMethodType)
            End Set
        End Property

        ''' <summary>
        ''' The base64Binary data type makes XmlSerializer write the digest bytes as Base64 text and
        ''' decode that text back into bytes on read.
        ''' </summary>
        <System.Xml.Serialization.XmlElement(DataType:="base64Binary")>
        Public Property DigestValue() As Byte()
            Get
                Return Nothing
            End Get
            Set(value As Byte())
            End Set
        End Property

        ''' <summary>
        ''' Written as an attribute whose schema type is xs:ID, so the value must be a valid XML
        ''' name that is unique within the document.
        ''' </summary>
        <System.Xml.Serialization.XmlAttribute(DataType:="ID")>
        Public Property Id() As String
            Get
                Return Nothing
            End Get
            Set(value As String)
            End Set
        End Property

        ''' <summary>
        ''' Both URI and Type are attributes with schema type xs:anyURI. Type needs brackets because
        ''' Type is a reserved word in Visual Basic.
        ''' </summary>
        <System.Xml.Serialization.XmlAttribute(DataType:="anyURI")>
        Public Property URI() As String
            Get
                Return Nothing
            End Get
            Set(value As String)
            End Set
        End Property

        <System.Xml.Serialization.XmlAttribute(DataType:="anyURI")>
        Public Property [Type]() As String
            Get
                Return Nothing
            End Get
            Set(value As String)
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Maps to a signature method element in the XML Signature namespace. The Algorithm attribute
    ''' names the method, and the element's child content is split between Items and Text.
    ''' </summary>
    <System.Serializable(),
     System.Xml.Serialization.XmlType([Namespace]:="http://www.w3.org/2000/09/xmldsig#"),
     System.CodeDom.Compiler.GeneratedCode("System.Xml", "4.7.2612.0"),
     System.Diagnostics.DebuggerStepThrough(),
     System.ComponentModel.DesignerCategory("code")>
    Public Class SignatureMethodType
        Private itemsField() As Object
        Private textField() As String
        Private algorithmField As String

        Public Sub New()
        End Sub

        ''' <summary>
        ''' A HMACOutputLength child is deserialized into Items as a string that holds an integer.
        ''' Any other child element is caught by XmlAnyElement as an XmlElement, so one array can
        ''' hold both kinds, in document order.
        ''' </summary>
        <System.Xml.Serialization.XmlElement("HMACOutputLength", GetType(String), DataType:="integer"),
         System.Xml.Serialization.XmlAnyElement()>
        Public Property Items() As Object()
            Get
                Return Nothing
            End Get
            Set(value As Object())
            End Set
        End Property

        ''' <summary>
        ''' Loose text that appears between the child elements is gathered here, one string per text
        ''' node.
        ''' </summary>
        <System.Xml.Serialization.XmlText()>
        Public Property Text() As String()
            Get
                Return Nothing
            End Get
            Set(value As String())
            End Set
        End Property

        <System.Xml.Serialization.XmlAttribute(DataType:="anyURI")>
        Public Property Algorithm() As String
            Get
                Return Nothing
            End Get
            Set(value As String)
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Carries the outcome of the asynchronous Cancelacion_2 call. It inherits Error, Cancelled and
    ''' UserState from AsyncCompletedEventArgs, which a handler checks before it uses Result.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCode("System.Web.Services", "4.7.2556.0"),
     System.ComponentModel.DesignerCategory("code"),
     System.Diagnostics.DebuggerStepThrough()>
    Public Class Cancelacion_2CompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs

        Private results() As Object

        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub

        Public ReadOnly Property Result() As Produccion.wsCancelacionResponse
            Get
                Return Nothing
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Same shape as the Cancelacion_2 arguments and returns the same wsCancelacionResponse type,
    ''' but it belongs to the Cancelacion_1 operation.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThrough(),
     System.CodeDom.Compiler.GeneratedCode("System.Web.Services", "4.7.2556.0"),
     System.ComponentModel.DesignerCategory("code")>
    Public Class Cancelacion_1CompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs

        Private results() As Object

        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub

        Public ReadOnly Property Result() As Produccion.wsCancelacionResponse
            Get
                Return Nothing
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Completion arguments for the asynchronous authenticate call, typed to wsAutenticarResponse.
    ''' </summary>
    <System.ComponentModel.DesignerCategory("code"),
     System.Diagnostics.DebuggerStepThrough(),
     System.CodeDom.Compiler.GeneratedCode("System.Web.Services", "4.7.2556.0")>
    Public Class AutenticarCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs

        Private results() As Object

        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub

        Public ReadOnly Property Result() As Produccion.wsAutenticarResponse
            Get
                Return Nothing
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Completion arguments for the asynchronous stamp call, with Result typed as
    ''' wsTimbradoResponse.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCode("System.Web.Services", "4.7.2556.0"),
     System.Diagnostics.DebuggerStepThrough(),
     System.ComponentModel.DesignerCategory("code")>
    Public Class TimbrarCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs

        Private results() As Object

        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub

        Public ReadOnly Property Result() As wsTimbradoResponse
            Get
                Return Nothing
            End Get
        End Property
    End Class

End Namespace

Imports System.Xml.Schema
Imports System.Xml.Serialization

' The data types of the Formas Digitales proxy (wsForcogsa.asmx.vb), missing from the repository
' (CFDI33FD and the other Formas Digitales proxies point here for the types they lack). Members as
' the service returns them and as the callers read them.
Namespace XMLGenerador.Produccion

    <XmlType([Namespace]:="http://wservicios/")> Public Class wsAutenticarResponse
        <XmlElement(Form:=XmlSchemaForm.Unqualified)> Public Property mensaje As String
        <XmlElement(Form:=XmlSchemaForm.Unqualified)> Public Property token As String
    End Class

    <XmlType([Namespace]:="http://wservicios/")> Public Class wsTimbradoResponse
        <XmlElement(Form:=XmlSchemaForm.Unqualified)> Public Property cfdi As String
        <XmlElement(Form:=XmlSchemaForm.Unqualified)> Public Property codigo As String
        <XmlElement(Form:=XmlSchemaForm.Unqualified)> Public Property mensaje As String
    End Class

    <XmlType([Namespace]:="http://wservicios/")> Public Class folio
        <XmlElement(Form:=XmlSchemaForm.Unqualified)> Public Property estatusUUID As String
        <XmlElement(Form:=XmlSchemaForm.Unqualified)> Public Property mensaje As String
        <XmlElement(Form:=XmlSchemaForm.Unqualified)> Public Property uuid As String
    End Class

    <XmlType([Namespace]:="http://wservicios/")> Public Class wsCancelacionResponse
        <XmlElement(Form:=XmlSchemaForm.Unqualified)> Public Property acuse As String
        <XmlElement(Form:=XmlSchemaForm.Unqualified)> Public Property codEstatus As String
        ''' <summary>
        ''' Read as a folios element holding one folio child per entry. XmlArrayItem names no
        ''' element, so each item's element name comes from the type, folio.
        ''' </summary>
        <XmlArray(Form:=XmlSchemaForm.Unqualified), XmlArrayItem(Form:=XmlSchemaForm.Unqualified)> Public Property folios As folio()
        <XmlElement(Form:=XmlSchemaForm.Unqualified)> Public Property mensaje As String
    End Class

    ' Cancelacion_2's signed request; only its Id is declared.
    <XmlType([Namespace]:="http://www.w3.org/2000/09/xmldsig#")> Public Class SignatureType
        ''' <summary>
        ''' DataType ID declares the attribute as xs:ID in the schema the serializer describes.
        ''' </summary>
        <XmlAttribute(DataType:="ID")> Public Property Id As String
    End Class

    ' The XML Signature types that the CFDI33FD, CFDI33FDPruebas and WSCancelacionService copies of
    ' SignatureType name and nobody reads: declared once here, without members.
    <XmlType([Namespace]:="http://www.w3.org/2000/09/xmldsig#")> Public Class TransformType
    End Class

    ''' <summary>
    ''' Empty classes: an instance serializes to an element with no content, and on reading, any
    ''' child content is discarded as unknown.
    ''' </summary>
    <XmlType([Namespace]:="http://www.w3.org/2000/09/xmldsig#")> Public Class DigestMethodType
    End Class

    <XmlType([Namespace]:="http://www.w3.org/2000/09/xmldsig#")> Public Class KeyInfoType
    End Class

    <XmlType([Namespace]:="http://www.w3.org/2000/09/xmldsig#")> Public Class ObjectType
    End Class

    Public Class AutenticarCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        ''' <summary>
        ''' The object array handed back when the asynchronous call completes. Index 0 holds the web
        ''' method's return value.
        ''' </summary>
        Private ReadOnly results() As Object
        Friend Sub New(results() As Object, e As Exception, cancelled As Boolean, userState As Object)
            MyBase.New(e, cancelled, userState)
            Me.results = results
        End Sub
        Public ReadOnly Property Result As wsAutenticarResponse
            Get
                ' Throws a TargetInvocationException wrapping Error when the call failed, or an
                ' InvalidOperationException when it was cancelled, so results is never read after
                ' a failure.
                RaiseExceptionIfNecessary()
                ' A Nothing result passes through. Any object that is not a wsAutenticarResponse
                ' raises InvalidCastException here.
                Return CType(results(0), wsAutenticarResponse)
            End Get
        End Property
    End Class

    Public Class TimbrarCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        Private ReadOnly results() As Object
        Friend Sub New(results() As Object, e As Exception, cancelled As Boolean, userState As Object)
            MyBase.New(e, cancelled, userState)
            Me.results = results
        End Sub
        Public ReadOnly Property Result As wsTimbradoResponse
            Get
                RaiseExceptionIfNecessary()
                ' Same pattern as the authentication arguments, typed to the stamping reply.
                Return CType(results(0), wsTimbradoResponse)
            End Get
        End Property
    End Class

    Public Class Cancelacion_1CompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        Private ReadOnly results() As Object
        Friend Sub New(results() As Object, e As Exception, cancelled As Boolean, userState As Object)
            MyBase.New(e, cancelled, userState)
            Me.results = results
        End Sub
        Public ReadOnly Property Result As wsCancelacionResponse
            Get
                RaiseExceptionIfNecessary()
                ' Both cancellation calls read their reply through this cast.
                Return CType(results(0), wsCancelacionResponse)
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Inherits a Result typed as wsCancelacionResponse, because Cancelacion_2 returns the same
    ''' reply as Cancelacion_1. It adds only its own type name.
    ''' </summary>
    Public Class Cancelacion_2CompletedEventArgs
        Inherits Cancelacion_1CompletedEventArgs
        Friend Sub New(results() As Object, e As Exception, cancelled As Boolean, userState As Object)
            MyBase.New(results, e, cancelled, userState)
        End Sub
    End Class

End Namespace

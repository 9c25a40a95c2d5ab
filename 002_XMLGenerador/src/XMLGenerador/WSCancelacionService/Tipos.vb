Imports System.ServiceModel
Imports System.Xml.Schema
Imports System.Xml.Serialization

' The types of the cancellation proxy (Reference.4/.5, WSCancelacion.vb) missing from the repository:
' the credentials type accesos (no member is read) and the message wrappers of Cancelacion_1 and
' Cancelacion_2, with the members WSCancelacionClient sets and reads.
Namespace XMLGenerador.WSCancelacionService

    <XmlType([Namespace]:="http://wservicios/")> Public Class accesos
    End Class

    <MessageContract(WrapperName:="Cancelacion_1", WrapperNamespace:="http://wservicios/", IsWrapped:=True)>
    Public Class Cancelacion_1Request
        ''' <summary>
        ''' Order sets each element's position inside the Cancelacion_1 wrapper, counting up from 0.
        ''' </summary>
        <MessageBodyMember([Namespace]:="http://wservicios/", Order:=0), XmlElement(Form:=XmlSchemaForm.Unqualified)> Public rfcEmisor As String
        <MessageBodyMember([Namespace]:="http://wservicios/", Order:=1), XmlElement(Form:=XmlSchemaForm.Unqualified)> Public fecha As String
        ''' <summary>
        ''' XmlElement on an array writes one folios element per string directly in the wrapper,
        ''' with no enclosing list; an empty array writes none.
        ''' </summary>
        <MessageBodyMember([Namespace]:="http://wservicios/", Order:=2), XmlElement("folios", Form:=XmlSchemaForm.Unqualified)> Public folios() As String
        ''' <summary>
        ''' base64Binary sends these byte arrays as Base64 text.
        ''' </summary>
        <MessageBodyMember([Namespace]:="http://wservicios/", Order:=3), XmlElement(Form:=XmlSchemaForm.Unqualified, DataType:="base64Binary")> Public publicKey() As Byte
        <MessageBodyMember([Namespace]:="http://wservicios/", Order:=4), XmlElement(Form:=XmlSchemaForm.Unqualified, DataType:="base64Binary")> Public privateKey() As Byte
        <MessageBodyMember([Namespace]:="http://wservicios/", Order:=5), XmlElement(Form:=XmlSchemaForm.Unqualified)> Public password As String
        <MessageBodyMember([Namespace]:="http://wservicios/", Order:=6), XmlElement(Form:=XmlSchemaForm.Unqualified)> Public accesos As accesos
    End Class

    <MessageContract(WrapperName:="Cancelacion_2", WrapperNamespace:="http://wservicios/", IsWrapped:=True)>
    Public Class Cancelacion_2Request
        <MessageBodyMember([Namespace]:="http://wservicios/", Order:=0), XmlElement(Form:=XmlSchemaForm.Unqualified)> Public rfcEmisor As String
        <MessageBodyMember([Namespace]:="http://wservicios/", Order:=1), XmlElement(Form:=XmlSchemaForm.Unqualified)> Public fecha As String
        <MessageBodyMember([Namespace]:="http://wservicios/", Order:=2), XmlElement("folios", Form:=XmlSchemaForm.Unqualified)> Public folios() As String
        ''' <summary>
        ''' Takes the place of publicKey, privateKey and password, which moves accesos to Order 4 in
        ''' this request.
        ''' </summary>
        <MessageBodyMember([Namespace]:="http://wservicios/", Order:=3), XmlElement(Form:=XmlSchemaForm.Unqualified)> Public signatureType As SignatureType
        <MessageBodyMember([Namespace]:="http://wservicios/", Order:=4), XmlElement(Form:=XmlSchemaForm.Unqualified)> Public accesos As accesos
    End Class

    <MessageContract(WrapperName:="Cancelacion_1Response", WrapperNamespace:="http://wservicios/", IsWrapped:=True)>
    Public Class Cancelacion_1Response
        ''' <summary>
        ''' Bracketed because Return is a keyword; the element is still named return.
        ''' </summary>
        <MessageBodyMember([Namespace]:="http://wservicios/", Order:=0), XmlElement(Form:=XmlSchemaForm.Unqualified)> Public [return] As wsCancelacionResponse
    End Class

    <MessageContract(WrapperName:="Cancelacion_2Response", WrapperNamespace:="http://wservicios/", IsWrapped:=True)>
    Public Class Cancelacion_2Response
        <MessageBodyMember([Namespace]:="http://wservicios/", Order:=0), XmlElement(Form:=XmlSchemaForm.Unqualified)> Public [return] As wsCancelacionResponse
    End Class

End Namespace

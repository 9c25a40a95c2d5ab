Imports System.ServiceModel
Imports System.Xml.Schema
Imports System.Xml.Serialization

' Types of the stamp-query proxy (Reference.vb) that it names and the built files lack: the reply of
' ConsultaCFDI (no member is read) and the ConsultaTransacciones reply wrapper, which stands only in
' WSConsultaCFDI.vb, a file that otherwise repeats Reference.vb and stays out of the build.
' The credentials type accesos is the cancellation proxy's (WSCancelacionService).
Namespace XMLGenerador.ConsultaTimbres

    <XmlType([Namespace]:="http://consulta.services.ws.forcogsa.com/")> Public Class wsConsultaCFDIResponse
    End Class

    <MessageContract(WrapperName:="ConsultaTransaccionesResponse", WrapperNamespace:="http://consulta.services.ws.forcogsa.com/", IsWrapped:=True)>
    Public Class ConsultaTransaccionesResponse
        <MessageBodyMember([Namespace]:="http://consulta.services.ws.forcogsa.com/", Order:=0), XmlElement(Form:=XmlSchemaForm.Unqualified)> Public [return] As wsConsultaTransaccionesResponse
    End Class

End Namespace

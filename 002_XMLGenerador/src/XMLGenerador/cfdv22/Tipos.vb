Imports System.Xml
Imports System.Xml.Serialization

' The 2.2 classes that pdf.vb refers to but does not declare: the taxes node, the complement and
' addenda nodes, the schema's enumerations, and the LoadXml that a printer calls. Same
' conventions as pdf.vb (cfdv22.xsd, namespace http://www.sat.gob.mx/cfd/2).
Namespace XMLGenerador.cfdv22

    Partial Public Class Comprobante
        ' Reads a 2.2 document from its XML text.
        Public Shared Function LoadXml(ByVal xml As String) As Comprobante
            Using lector As New IO.StringReader(xml)
                Return CType(New XmlSerializer(GetType(Comprobante)).Deserialize(lector), Comprobante)
            End Using
        End Function
    End Class

    ' Retenciones come before Traslados in this node. The totals are optional: Nothing omits them.
    <XmlType(AnonymousType:=True, [Namespace]:="http://www.sat.gob.mx/cfd/2")> _
    Public Class ComprobanteImpuestos
        <XmlArrayItem("Retencion", IsNullable:=False)> Public Property Retenciones As ComprobanteImpuestosRetencion()
        <XmlArrayItem("Traslado", IsNullable:=False)> Public Property Traslados As ComprobanteImpuestosTraslado()
        <XmlAttribute()> Public Property totalImpuestosRetenidos As String
        <XmlAttribute()> Public Property totalImpuestosTrasladados As String
    End Class

    ' Complement, addenda and concept complement carry foreign elements as they are.
    <XmlType(AnonymousType:=True, [Namespace]:="http://www.sat.gob.mx/cfd/2")> _
    Public Class ComprobanteComplemento
        <XmlAnyElement()> Public Property Any As XmlElement()
    End Class

    <XmlType(AnonymousType:=True, [Namespace]:="http://www.sat.gob.mx/cfd/2")> _
    Public Class ComprobanteAddenda
        <XmlAnyElement()> Public Property Any As XmlElement()
    End Class

    <XmlType(AnonymousType:=True, [Namespace]:="http://www.sat.gob.mx/cfd/2")> _
    Public Class ComprobanteConceptoComplementoConcepto
        <XmlAnyElement()> Public Property Any As XmlElement()
    End Class

    Public Enum ComprobanteTipoDeComprobante
        ingreso
        egreso
        traslado
    End Enum

    Public Enum ComprobanteImpuestosRetencionImpuesto
        ISR
        IVA
    End Enum

    Public Enum ComprobanteImpuestosTrasladoImpuesto
        IVA
        IEPS
    End Enum

    ' The printers test a transfer's impuesto against c_Impuesto.IVA: same values as the transfer
    ' enum.
    Public Enum c_Impuesto
        IVA = ComprobanteImpuestosTrasladoImpuesto.IVA
        IEPS = ComprobanteImpuestosTrasladoImpuesto.IEPS
    End Enum

End Namespace

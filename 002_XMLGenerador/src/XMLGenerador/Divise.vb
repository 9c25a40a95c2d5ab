' An XmlSerializer model of a complement with the child elements complementoconcepto, retirofondo,
' sumafondosinvertidos, transferencia and identificacion. The agregar methods fill it piece by
' piece, and fromXmlTable reads one back from text. Repeated elements are arrays that grow by one
' slot per append, while single ones are replaced.
Imports System.Xml,System.Xml.Serialization,System.IO,System.Type

Namespace XMLGenerador
Public Class Divise
    <XmlElement("complementoconcepto")> Public subComplemento As subComplemento9

    <XmlElement("retirofondo")> Public retiroFondo As retirofondo9()
    <XmlElement("sumafondosinvertidos")> Public sumaDeFondos As sumaDeFondos9
    <XmlElement("transferencia")> Public transferencia100 As transferencia101


    <XmlElement("identificacion")> Public identificacion As identificacion10()


    ''' <summary>
    ''' ReDim Preserve to upper bound Length adds one slot: an array of 2 becomes 3, and j = 2 is
    ''' the new last slot. With no array yet, a one-slot array is created.
    ''' </summary>
    Public Sub agregarIdentificacion(ByVal newObject As identificacion10)
        Dim identificacion1 As identificacion10() = Me.identificacion

        Dim j As Integer
        If Not (identificacion1 Is Nothing) Then
            ReDim Preserve identificacion1(identificacion1.Length)
            j = identificacion1.Length - 1
        Else
            ReDim identificacion1(0)
            j = 0
        End If
        identificacion1(j) = newObject
        Me.identificacion = identificacion1
    End Sub


    Public Sub agregarTransferencia(ByVal newObject As transferencia101)
        Me.transferencia100 = newObject
    End Sub

    Public Sub agregarSumaDeFondos(ByVal newObject As sumaDeFondos9)
        Me.sumaDeFondos = newObject
    End Sub

    ''' <summary>
    ''' The same append as agregarIdentificacion, applied to retiroFondo.
    ''' </summary>
    Public Sub agregarAntiguedadVehiculo(ByVal newObject As retirofondo9)
        Dim retirofondo99 As retirofondo9() = Me.retiroFondo

        Dim j As Integer
        If Not (retirofondo99 Is Nothing) Then
            ReDim Preserve retirofondo99(retirofondo99.Length)
            j = retirofondo99.Length - 1
        Else
            ReDim retirofondo99(0)
            j = 0
        End If
        retirofondo99(j) = newObject
        Me.retiroFondo = retirofondo99
    End Sub

    ''' <summary>
    ''' Deserializes the text into a Divise, returned as Object, so callers must cast it. Text that
    ''' does not fit the model throws from XmlSerializer.
    ''' </summary>
    Shared Function fromXmlTable(ByVal xmlString As String) As Object
        Dim ts As New XmlSerializer(GetType(Divise))
        fromXmlTable = ts.Deserialize(New StringReader(xmlString))
    End Function
End Class

' The complement's parts that Divise names, missing from the repository; no member of them is read.
Public Class subComplemento9
End Class
Public Class retirofondo9
End Class
Public Class sumaDeFondos9
End Class
Public Class transferencia101
End Class
Public Class identificacion10
End Class
End Namespace

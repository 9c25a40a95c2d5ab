Option Strict Off
Imports System.Data.SqlClient
Imports Newtonsoft.Json
Imports System.Security.Cryptography.X509Certificates
Imports System.ServiceModel
Imports System.Xml.XPath
Imports System.Xml.Serialization

Namespace XMLGenerador
    ''' <summary>
    ''' Classes mirror a JSON file listing so that a deserializer such as Newtonsoft.Json can fill
    ''' them. A RootObject holds a list of Datum items, and each Datum nests a From for its owner's
    ''' name and id and a SharedWith for its access setting. Letras shares no state with these
    ''' classes, and its function builds a fresh table of Spanish number words on every call.
    ''' </summary>
    Public Class From
        Public Property name As String
        Public Property id As String
    End Class

    Public Class SharedWith
        Public Property access As String
    End Class

    Public Class Datum
        Public Property id As String
        Public Property from As From
        Public Property name As String
        Public Property description As String
        Public Property parent_id As String
        Public Property size As Integer
        Public Property upload_location As String
        Public Property comments_count As Integer
        Public Property comments_enabled As Boolean
        Public Property is_embeddable As Boolean
        Public Property count As Integer
        Public Property link As String
        ''' <summary>
        ''' The brackets let the keyword Type serve as the property name.
        ''' </summary>
        Public Property [type] As String
        Public Property shared_with As SharedWith
        ''' <summary>
        ''' Both timestamps stay strings, so any date parsing or comparison must happen after
        ''' deserialization.
        ''' </summary>
        Public Property created_time As String
        Public Property updated_time As String
    End Class

    Public Class RootObject
        Public Property data As List(Of Datum)
    End Class

    Public Class Letras

        Public Function ack(numero As String) As String

            Dim Num2Text As String

            ' A VB upper bound of 19 gives twenty slots, indexed zero to nineteen.
            Dim toText(19) As Object

            ' Slot zero holds a placeholder, so each index equals its number; for example,
            ' toText(7) is "SIETE".
            toText(0) = "ERROR"
            toText(1) = "UN"
            toText(2) = "DOS"
            toText(3) = "TRES"
            toText(4) = "CUATRO"
            toText(5) = "CINCO"
            toText(6) = "SEIS"
            toText(7) = "SIETE"
            toText(8) = "OCHO"
            toText(9) = "NUEVE"

            toText(10) = "DIEZ"
            toText(11) = "ONCE"
            toText(12) = "DOCE"
            toText(13) = "TRECE"
            toText(14) = "CATORCE"
            toText(15) = "QUINCE"
            toText(16) = "DIECISEIS"
            toText(17) = "DIECISIETE"
            toText(18) = "DIECIOCHO"
            toText(19) = "DIECINUEVE"


            Return Num2Text
        End Function

    End Class

End Namespace

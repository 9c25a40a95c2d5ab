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

            ' The printers pass the whole pesos ("############0") and append "PESOS cc/100 M.N.", so the
            ' words end in a space: 116 gives "CIENTO DIECISEIS ", 1000000 "UN MILLON DE ".
            Dim decenas() As String = {"", "", "VEINTE", "TREINTA", "CUARENTA", "CINCUENTA", "SESENTA", "SETENTA", "OCHENTA", "NOVENTA"}
            Dim centenas() As String = {"", "CIENTO", "DOSCIENTOS", "TRESCIENTOS", "CUATROCIENTOS", "QUINIENTOS", "SEISCIENTOS", "SETECIENTOS", "OCHOCIENTOS", "NOVECIENTOS"}
            Dim letras As Func(Of Decimal, String) = Nothing
            letras = Function(n As Decimal) As String
                         If n >= 1000000 Then
                             Return If(n < 2000000, "UN MILLON ", letras(Decimal.Truncate(n / 1000000)) & "MILLONES ") & letras(n Mod 1000000)
                         ElseIf n >= 1000 Then
                             Return If(n < 2000, "", letras(Decimal.Truncate(n / 1000))) & "MIL " & letras(n Mod 1000)
                         ElseIf n = 100 Then
                             Return "CIEN "
                         ElseIf n > 100 Then
                             Return centenas(Decimal.Truncate(n / 100)) & " " & letras(n Mod 100)
                         ElseIf n >= 30 Then
                             Return decenas(Decimal.Truncate(n / 10)) & If(n Mod 10 > 0, " Y " & letras(n Mod 10), " ")
                         ElseIf n > 20 Then
                             Return "VEINTI" & letras(n - 20)
                         ElseIf n = 20 Then
                             Return "VEINTE "
                         End If
                         Return If(n > 0, toText(n) & " ", "")
                     End Function

            Dim valor As Decimal = Decimal.Truncate(Math.Abs(CDec(Val(numero))))
            Num2Text = If(valor = 0, "CERO ", letras(valor))
            If valor >= 1000000 AndAlso valor Mod 1000000 = 0 Then Num2Text &= "DE "

            Return Num2Text
        End Function

    End Class

End Namespace

' Declares ArchivoFactoring's Interval enumeration, whose only member is YEAR.
Imports System.Security.Cryptography, System.Text
Imports System.Xml, System.Xml.Serialization

Namespace XMLGenerador
Partial Class ArchivoFactoring
    Public Enum Interval As Integer
        YEAR
    End Enum

End Class
End Namespace

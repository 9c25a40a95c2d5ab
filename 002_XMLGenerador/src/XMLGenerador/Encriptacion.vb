Namespace XMLGenerador
''' <summary>
''' Cipher of Cnx.cfg and of the certificate name: oh encrypts (PuntoVenta writes Cnx.cfg, MostrarCertificado stores
''' the name) and oi decrypts (CadenaConexion reads Cnx.cfg), both with the Utilerias cipher.
''' </summary>
Public Class Encriptacion
    Inherits Utilerias

    Public Function oh(ByVal texto As String) As String
        Return Encrypt(texto)
    End Function

    Public Function oi(ByVal texto As String) As String
        Return Desencrypt(texto)
    End Function

    ' KeyWords unwraps a hidden literal in the original; no decoder is written here: it hands its
    ' text back unchanged.
    Public Function KeyWords(ByVal texto As String) As String
        Return texto
    End Function
End Class
End Namespace

' Provides reversible text encryption with Triple DES, turning a string into Base64 ciphertext and
' back. Both methods derive the key the same way from the same field, so Desencrypt can read back
' what Encrypt produced.
Imports System.Security.Cryptography
Imports System.Text


Namespace XMLGenerador


Public Class Utilerias
  ''' <summary>
  ''' The provider is shared by both methods, and each method resets its Key and Mode before
  ''' creating a transform.
  ''' </summary>
  Dim tripleDes As New TripleDESCryptoServiceProvider    ' Objeto de encriptación triple DES
  Dim hashMd5 As New MD5CryptoServiceProvider            ' Objeto md5
  Dim clave As String = "CLAVE_PLACEHOLDER"
  Dim clave2 As String = "CLAVE2_PLACEHOLDER"

  Public Function Encrypt(ByVal texto As String) As String
    Dim resultado As String
    ' Blank or whitespace-only input returns an empty string without touching the cipher.
    If Trim(texto) = "" Then
      Encrypt = ""
      Exit Function
    End If
    'Genera un key MD5 Hash de 128 bits (16 bytes)
    tripleDes.Key = hashMd5.ComputeHash((New UnicodeEncoding).GetBytes(clave))
    ' The key is the 16-byte MD5 digest of the UTF-16 bytes of clave. Default PKCS7 padding rounds
    ' output up to 8-byte blocks, so a 5-character input gives 8 cipher bytes, or 12 Base64
    ' characters.
    tripleDes.Mode = CipherMode.ECB                                 ' Modo de codificación
    Dim encriptador As ICryptoTransform = tripleDes.CreateEncryptor() 'Crea un objeto para encriptar los datos
    ' Text is taken as ASCII, so characters outside that range are replaced by '?' before
    ' encryption.
    Dim bytes() As Byte = Encoding.ASCII.GetBytes(texto)
    resultado = Convert.ToBase64String(encriptador.TransformFinalBlock(bytes, 0, bytes.Length))
    Encrypt = resultado
    Return Encrypt
  End Function

  Public Function Desencrypt(ByVal texto As String) As String
    Dim resultado As String
    If Trim(texto) = "" Then
      Desencrypt = ""
      Exit Function
    End If
    tripleDes.Key = hashMd5.ComputeHash((New UnicodeEncoding).GetBytes(clave))
    tripleDes.Mode = CipherMode.ECB
    Dim desencriptador As ICryptoTransform = tripleDes.CreateDecryptor()
    ' Input must be Base64 for whole 8-byte blocks made with the same key; otherwise
    ' FromBase64String or TransformFinalBlock throws.
    Dim bytes() As Byte = Convert.FromBase64String(texto)
    resultado = Encoding.ASCII.GetString(desencriptador.TransformFinalBlock(bytes, 0, bytes.Length))
    Desencrypt = resultado
    Return Desencrypt
  End Function


End Class

End Namespace

Imports System.Security.Cryptography
Imports System.Text
Imports System.Web.Services
Imports System.Web.Services.Protocols

Namespace XMLGenerador
Public Class Utilerias

    Private mTripleDES As TripleDESCryptoServiceProvider
    Private mHashMD5 As MD5CryptoServiceProvider
    Private mContrasena As String
    Private mVector As String

    Public Function Encriptar(ByVal texto As String) As String
        mTripleDES = New TripleDESCryptoServiceProvider
        mHashMD5 = New MD5CryptoServiceProvider

        mContrasena = "CLAVE_PLACEHOLDER"
        mVector = "VECTOR_PLACEHOLDER"

        'Conversión del string en un arreglo de bytes
        Dim ByteArray As Byte() = UnicodeEncoding.ASCII.GetBytes(texto)

        'Variable para guardar la llave encriptada
        Dim Key As Byte()

        'Conversión del vector de inicialización en un arreglo de bytes
        Dim IV As Byte() = UnicodeEncoding.ASCII.GetBytes(mVector)

        'Conversión de la contraseña en un arreglo de bytes
        Dim Contraseña As Byte() = UnicodeEncoding.ASCII.GetBytes(mContrasena)

        'Arreglo de bytes donde se guardara la llave generada
        Dim RealKey As Byte()

        'Generación de la llave -En este caso se muestra una encriptación de 256 bits
        RealKey = New PasswordDeriveBytes(Contraseña, Nothing).GetBytes(256 / 8)

        'Encriptación de la llave con el hash MD5
        Key = mHashMD5.ComputeHash(RealKey)

        'Limpia la memoria utilizada para generar la llave
        Array.Clear(RealKey, 0, RealKey.Length)

        'Asigna el modo del TripleDES
        mTripleDES.Mode = CipherMode.ECB

        'Crea una instancia del encriptador TripleDES con los parámetros dados
        Dim Encryptor As ICryptoTransform = mTripleDES.CreateEncryptor(Key, IV)

        'Encripta el arreglo de bytes del string original
        Dim EncryptedByteArray As Byte() = Encryptor.TransformFinalBlock(ByteArray, 0, ByteArray.Length)

        'Limpia la memoria utilizada para encriptar los datos
        Array.Clear(Key, 0, Key.Length)

        'Retorna los datos encriptados en un string
        Return ByteArrayToString(EncryptedByteArray)

    End Function

    Public Function Desencriptar(ByVal texto As String) As String
        mTripleDES = New TripleDESCryptoServiceProvider
        mHashMD5 = New MD5CryptoServiceProvider

        mContrasena = "CLAVE_PLACEHOLDER"
        mVector = "VECTOR_PLACEHOLDER"

        'Conversión de la cadena a un arreglo de bytes
        Dim ByteArray As Byte() = StringToByteArray(texto)

        'Variable para guardar la clave desencriptada
        Dim Clave As Byte()

        'Conversión del Vector de inicialización en un arreglo de bytes
        Dim IV As Byte() = UnicodeEncoding.ASCII.GetBytes(mVector)

        'Conversión de la contraseña en un arreglo de bytes
        Dim Contraseña As Byte() = UnicodeEncoding.ASCII.GetBytes(mContrasena)

        'Variable de tipo arreglo de bytes donde se almacenara la clave
        Dim RealKey As Byte()

        'Generación de la clave de encriptación -en este caso se muestra una encriptacion de 256 bits
        RealKey = New PasswordDeriveBytes(Contraseña, Nothing).GetBytes(256 / 8)

        'Encriptación de la llave con el hash MD5
        Clave = mHashMD5.ComputeHash(RealKey)

        'Limpia la memoria utilizada para generar la llave
        Array.Clear(RealKey, 0, RealKey.Length)

        'Asignacion del modo del servicio Triple DES
        mTripleDES.Mode = CipherMode.ECB

        'Asiganción de la clave del servicio y el Vector de inicialización
        Dim Decryptor As ICryptoTransform = mTripleDES.CreateDecryptor(Clave, IV)

        'Desencripción de Arreglo de bytes
        Dim DecryptedByteArray As Byte() = Decryptor.TransformFinalBlock(ByteArray, 0, ByteArray.Length)

        'Limpia la memoria utilizada para la desencriptacion
        Array.Clear(Clave, 0, Clave.Length)

        'Retorna los datos desencriptador en un string
        Return System.Text.Encoding.UTF8.GetString(DecryptedByteArray)

    End Function


End Class
End Namespace

' Stand-in for the Chilkat .NET component (assembly ChilkatDotNet2016, namespace Chilkat): only the
' members XMLGen calls, on BouncyCastle. Rsa.UnlockComponent is a licence check: this stand-in holds
' no licence key, so it always refuses.
Imports System.IO
Imports System.Text
Imports System.Xml.Linq
Imports Org.BouncyCastle.Crypto
Imports Org.BouncyCastle.Crypto.Parameters
Imports Org.BouncyCastle.Math
Imports Org.BouncyCastle.Security
Imports Org.BouncyCastle.X509

Namespace Chilkat

    Friend Module KeyXml
        Private Function B64(ByVal n As BigInteger) As String
            Return Convert.ToBase64String(n.ToByteArrayUnsigned())
        End Function

        ''' <summary>The key as &lt;RSAKeyValue&gt; XML (Modulus and Exponent, plus the private parts when given).</summary>
        Function ToXml(ByVal pub As RsaKeyParameters) As String
            Dim x As New XElement("RSAKeyValue", New XElement("Modulus", B64(pub.Modulus)), New XElement("Exponent", B64(pub.Exponent)))
            Dim k = TryCast(pub, RsaPrivateCrtKeyParameters)
            If k IsNot Nothing Then
                x.Element("Exponent").Value = B64(k.PublicExponent)
                x.Add(New XElement("P", B64(k.P)), New XElement("Q", B64(k.Q)), New XElement("DP", B64(k.DP)),
                      New XElement("DQ", B64(k.DQ)), New XElement("InverseQ", B64(k.QInv)), New XElement("D", B64(k.Exponent)))
            End If
            Return x.ToString(SaveOptions.DisableFormatting)
        End Function
    End Module

    Public Class Cert
        Implements IDisposable
        Private cert As X509Certificate

        Public Property LastErrorText As String = ""

        ''' <summary>Loads a DER (SAT .cer) or PEM certificate.</summary>
        Public Function LoadFromFile(ByVal path As String) As Boolean
            Try
                cert = New X509CertificateParser().ReadCertificate(File.ReadAllBytes(path))
                If cert Is Nothing Then Throw New InvalidDataException("no certificate in " & path)
                LastErrorText = ""
                Return True
            Catch ex As Exception
                cert = Nothing
                LastErrorText = "LoadFromFile: " & ex.Message
                Return False
            End Try
        End Function

        ''' <summary>The DER certificate as base64 on one line, followed by CRLF.</summary>
        Public Function GetEncoded() As String
            If cert Is Nothing Then Return Nothing
            Return Convert.ToBase64String(cert.GetEncoded()) & vbCrLf
        End Function

        Public Function ExportPublicKey() As PublicKey
            If cert Is Nothing Then LastErrorText = "ExportPublicKey: no certificate loaded" : Return Nothing
            Return New PublicKey With {.Key = CType(cert.GetPublicKey(), RsaKeyParameters)}
        End Function

        ''' <summary>The first byte of the key usage extension: digitalSignature = 128, nonRepudiation = 64, ... (0 when absent).</summary>
        Public ReadOnly Property IntendedKeyUsage As Integer
            Get
                Dim bits = If(cert Is Nothing, Nothing, cert.GetKeyUsage())
                If bits Is Nothing Then Return 0
                Return Enumerable.Range(0, Math.Min(8, bits.Length)).Where(Function(i) bits(i)).Sum(Function(i) 128 >> i)
            End Get
        End Property

        Public Sub Dispose() Implements IDisposable.Dispose
            cert = Nothing
        End Sub
    End Class

    Public Class PublicKey
        Friend Key As RsaKeyParameters

        Public Function GetOpenSslPem() As String
            Dim der = SubjectPublicKeyInfoFactory.CreateSubjectPublicKeyInfo(Key).GetDerEncoded()
            Dim b64 = Convert.ToBase64String(der)
            Dim sb As New StringBuilder("-----BEGIN PUBLIC KEY-----" & vbCrLf)
            For i = 0 To b64.Length - 1 Step 64
                sb.Append(b64.Substring(i, Math.Min(64, b64.Length - i))).Append(vbCrLf)
            Next
            Return sb.Append("-----END PUBLIC KEY-----" & vbCrLf).ToString()
        End Function

        Public Function GetXml() As String
            Return ToXml(Key)
        End Function
    End Class

    Public Class PrivateKey
        Private key As RsaPrivateCrtKeyParameters

        Public Property LastErrorText As String = ""

        ''' <summary>Loads an encrypted PKCS#8 DER key (SAT .key) with its password.</summary>
        Public Function LoadPkcs8EncryptedFile(ByVal path As String, ByVal password As String) As Boolean
            Try
                key = CType(PrivateKeyFactory.DecryptKey(If(password, "").ToCharArray(), File.ReadAllBytes(path)), RsaPrivateCrtKeyParameters)
                LastErrorText = ""
                Return True
            Catch ex As Exception
                key = Nothing
                LastErrorText = "LoadPkcs8EncryptedFile: cannot decrypt the key (wrong password or not an encrypted PKCS#8 RSA key): " & ex.Message
                Return False
            End Try
        End Function

        Public Function GetXml() As String
            If key Is Nothing Then Return Nothing
            Return ToXml(key)
        End Function
    End Class

    Public Class Rsa
        Private key As RsaPrivateCrtKeyParameters

        Public Property LastErrorText As String = ""
        ''' <summary>Text form of signatures: "base64" or "hex".</summary>
        Public Property EncodingMode As String = "base64"
        ''' <summary>Encoding of the strings that are signed.</summary>
        Public Property Charset As String = "utf-8"
        ''' <summary>True reverses the signature bytes.</summary>
        Public Property LittleEndian As Boolean

        ''' <summary>Licence check: the stand-in holds no licence key, so every unlock code is refused.</summary>
        Public Function UnlockComponent(ByVal unlockCode As String) As Boolean
            LastErrorText = "UnlockComponent: the component is not unlocked. The unlock code was refused: this stand-in holds no licence key."
            Return False
        End Function

        ''' <summary>Imports a private key given as &lt;RSAKeyValue&gt; XML.</summary>
        Public Function ImportPrivateKey(ByVal keyXml As String) As Boolean
            Try
                Dim x = XElement.Parse(keyXml)
                Dim n = Function(name As String) New BigInteger(1, Convert.FromBase64String(x.Element(name).Value))
                key = New RsaPrivateCrtKeyParameters(n("Modulus"), n("Exponent"), n("D"), n("P"), n("Q"), n("DP"), n("DQ"), n("InverseQ"))
                LastErrorText = ""
                Return True
            Catch ex As Exception
                key = Nothing
                LastErrorText = "ImportPrivateKey: not an RSA private key in XML form: " & ex.Message
                Return False
            End Try
        End Function

        ''' <summary>Signs the text (in Charset) with PKCS#1 v1.5 and hash "SHA-1", "MD5" or "SHA-256"; the signature comes back in EncodingMode.</summary>
        Public Function SignStringENC(ByVal str As String, ByVal hashAlg As String) As String
            If key Is Nothing Then LastErrorText = "SignStringENC: no private key imported" : Return Nothing
            Dim signer = SignerUtilities.GetSigner(hashAlg.Replace("-", "").ToUpperInvariant() & "withRSA")
            signer.Init(True, key)
            Dim data = Encoding.GetEncoding(Charset).GetBytes(str)
            signer.BlockUpdate(data, 0, data.Length)
            Dim sig = signer.GenerateSignature()
            If LittleEndian Then Array.Reverse(sig)
            If String.Equals(EncodingMode, "hex", StringComparison.OrdinalIgnoreCase) Then Return BitConverter.ToString(sig).Replace("-", "")
            Return Convert.ToBase64String(sig)
        End Function
    End Class

End Namespace

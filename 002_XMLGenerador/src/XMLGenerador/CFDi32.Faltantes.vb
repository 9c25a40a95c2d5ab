Imports System.IO

Namespace XMLGenerador
Partial Public Class CFDi32

    ''' <summary>The stamp GeneraXML and VerificarTimbrado (CFDi32.4) read: cv, joined in the constructor.</summary>
    Private TimbreFiscal As TimbreFiscalDigital

    ''' <summary>
    ''' The issuer's certificate (tbaSistema.Certificado) as base64 DER text, for cu.certificado;
    ''' the same as CFDi32OleDB.extraerCertificado.
    ''' </summary>
    Private Function ea() As String
        Try
            Return Convert.ToBase64String(ei(File.Open(cs.Tables("emisor").Rows(0).Item("Certificado"), FileMode.Open, FileAccess.Read)))
        Catch ex As Exception
            MsgBox("Error el leer certificado" & vbNewLine & ex.Message)
            End
        End Try
    End Function

    ''' <summary>
    ''' Text for the CFDI's attributes and the QR: trimmed and without double spaces, which the
    ''' tax mailbox refuses. XmlSerializer escapes the XML itself.
    ''' </summary>
    Private Function eo(ByVal c As String) As String
        c = Trim(c)
        While c.Contains("  ")
            c = c.Replace("  ", " ")
        End While
        Return c
    End Function

    ''' <summary>
    ''' The cadena original as signed: the Rsa signs it with Charset "utf-8", so the text stays as
    ''' it is.
    ''' </summary>
    Private Function cadenaUTF8(ByVal c As String) As String
        Return c
    End Function

End Class
End Namespace

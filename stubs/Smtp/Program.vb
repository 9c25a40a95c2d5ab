' Stand-in for the mail server XMLGen sends through (q.EnvioCorreo: System.Net.Mail.SmtpClient with the
' host, port, account, password and SSL flag of the tbaSis row). The SMTP dialogue is netDumbster's; this
' program only listens on 127.0.0.1 and writes each message it receives to a folder as <n>.eml.
' No TLS: the tbaSis row says ServidorSMTPSSL = 0. The account and password are taken as given (AUTH PLAIN).
' It runs on dotnet, not Mono: under Mono netDumbster drops every message that has an attachment.
'
' Start: dotnet Smtp.dll [--port 2525] [--dir <folder>]   (folder: ./correo by default)
Imports System.IO
Imports System.Net
Imports netDumbster.smtp

Module Program

    Sub Main(ByVal args As String())
        Dim port As Integer = 2525
        Dim carpeta As String = "correo"
        For i = 0 To args.Length - 2
            Select Case args(i)
                Case "--port" : port = Integer.Parse(args(i + 1))
                Case "--dir" : carpeta = args(i + 1)
            End Select
        Next
        carpeta = Path.GetFullPath(carpeta)
        Directory.CreateDirectory(carpeta)

        Dim servidor = Configuration.Configure().WithAddress(IPAddress.Loopback).WithPort(port).Build()   ' netDumbster raises MessageReceived only with its message store on
        Dim cuenta As Integer = Directory.GetFiles(carpeta, "*.eml").Length
        AddHandler servidor.MessageReceived,
            Sub(s, e)
                Dim para = String.Join(", ", e.Message.ToAddresses.Select(Function(a) a.Address))
                Dim archivo = Path.Combine(carpeta, Threading.Interlocked.Increment(cuenta).ToString("0000") & ".eml")
                File.WriteAllText(archivo, e.Message.Data)
                Console.WriteLine(archivo & ": " & e.Message.FromAddress.Address & " -> " & para)
                servidor.ClearReceivedEmail()
            End Sub
        Console.WriteLine("SMTP stand-in on 127.0.0.1:" & port & ", messages to " & carpeta)
        Threading.Thread.Sleep(Threading.Timeout.Infinite)
    End Sub

End Module

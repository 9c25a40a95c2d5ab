' Stand-in for the print server's WCF service that XMLGen's PrintServer= job calls
' (IService1.GetData(impresora, datos, bytes, filename, tipo) at http://<host>/Service1.svc, basicHttp).
' Instead of printing, it writes what it is sent to a folder, one subfolder per printer: Tipo T sends
' text (datos), written as <n>.txt; any other Tipo sends a file (bytes, filename), written under its
' own name with <n>- in front. GetData answers with the path written.
'
' Start: PrintServer.exe [--port 8093] [--dir <folder>]   (folder: ./impresiones by default)
Imports System.IO
Imports System.ServiceModel
Imports XMLGenerador.PrintServer

Module Program

    Sub Main(ByVal args As String())
        Dim port As Integer = 8093
        For i = 0 To args.Length - 2
            Select Case args(i)
                Case "--port" : port = Integer.Parse(args(i + 1))
                Case "--dir" : Servicio.Carpeta = Path.GetFullPath(args(i + 1))
            End Select
        Next
        Directory.CreateDirectory(Servicio.Carpeta)

        ' The client sends files in one message (no streaming): the same large limits as its binding.
        Dim binding As New BasicHttpBinding()
        binding.MaxReceivedMessageSize = 2000000000
        binding.MaxBufferSize = 2000000000
        binding.ReaderQuotas.MaxArrayLength = 200000000
        Dim host As New ServiceHost(GetType(Servicio))
        host.AddServiceEndpoint(GetType(IService1), binding, "http://127.0.0.1:" & port & "/Service1.svc")
        host.Open()
        Console.WriteLine("PrintServer stand-in on http://127.0.0.1:" & port & "/Service1.svc, jobs to " & Servicio.Carpeta)
        Threading.Thread.Sleep(Threading.Timeout.Infinite)
    End Sub

End Module

<ServiceBehavior(ConcurrencyMode:=ConcurrencyMode.Single, InstanceContextMode:=InstanceContextMode.Single)>
Public Class Servicio
    Implements IService1

    Public Shared Carpeta As String = Path.GetFullPath("impresiones")
    Private trabajos As Integer = 0

    Public Function GetData(ByVal impresora As String, ByVal datos As String, ByVal bytes() As Byte, ByVal filename As String, ByVal tipo As String) As String Implements IService1.GetData
        Dim destino = Path.Combine(Carpeta, Limpio(If(impresora, "")))
        Directory.CreateDirectory(destino)
        trabajos += 1
        Dim archivo As String
        If tipo = "T" Then
            archivo = Path.Combine(destino, trabajos.ToString("0000") & ".txt")
            File.WriteAllText(archivo, If(datos, ""))
        Else
            If bytes Is Nothing Then Throw New FaultException("No file was sent")
            archivo = Path.Combine(destino, trabajos.ToString("0000") & "-" & Limpio(Path.GetFileName(If(filename, "").Replace("\", "/"))))
            File.WriteAllBytes(archivo, bytes)
        End If
        Console.WriteLine(tipo & " -> " & archivo)
        Return archivo
    End Function

    Public Function GetDataUsingDataContract(ByVal composite As CompositeType) As CompositeType Implements IService1.GetDataUsingDataContract
        Throw New FaultException("GetDataUsingDataContract is not offered")
    End Function

    Private Shared Function Limpio(ByVal nombre As String) As String
        nombre = nombre.Replace("\"c, "_"c)
        For Each c In Path.GetInvalidFileNameChars()
            nombre = nombre.Replace(c, "_"c)
        Next
        Return If(nombre = "", "_", nombre)
    End Function

End Class

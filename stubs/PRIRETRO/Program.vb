' Stand-in for the PRIRETRO sign-in/locator WCF service (basicHttp) that XMLGen's PRIRETRO.Usuario= job
' calls: GetIP(usuario, pass) with an Authorization SOAP header (namespace http://yournamespace.com/v1).
' The one user given on the command line gets {"1", <address of this machine, as the caller reached it>};
' a call without the header, or with another user or password, gets {"0", <reason>}. Module1 repoints
' the database to the address on "1" and shows the second item either way.
'
' Start: PRIRETRO.exe --user <u> --pass <p> [--port 8094]
'   (service at http://127.0.0.1:<port>/ServicioPRIRETRO.svc)
Imports System.ServiceModel
Imports XMLGenerador.PRIRETROService

Module Program

    Sub Main(ByVal args As String())
        Dim port As Integer = 8094
        For i = 0 To args.Length - 2
            Select Case args(i)
                Case "--port" : port = Integer.Parse(args(i + 1))
                Case "--user" : Servicio.Usuario = args(i + 1)
                Case "--pass" : Servicio.Pass = args(i + 1)
            End Select
        Next
        If Servicio.Usuario Is Nothing Or Servicio.Pass Is Nothing Then
            Console.Error.WriteLine("PRIRETRO.exe --user <u> --pass <p> [--port 8094]")
            Environment.Exit(1)
        End If

        Dim host As New ServiceHost(GetType(Servicio))
        host.AddServiceEndpoint(GetType(IServicioPRIRETRO), New BasicHttpBinding(), "http://127.0.0.1:" & port & "/ServicioPRIRETRO.svc")
        host.Open()
        Console.WriteLine("PRIRETRO stand-in on http://127.0.0.1:" & port & "/ServicioPRIRETRO.svc for user " & Servicio.Usuario)
        Threading.Thread.Sleep(Threading.Timeout.Infinite)
    End Sub

End Module

<ServiceBehavior(InstanceContextMode:=InstanceContextMode.Single)>
Public Class Servicio
    Implements IServicioPRIRETRO

    Public Shared Usuario, Pass As String

    Public Function GetIP(ByVal request As GetIPRequest) As GetIPResponse Implements IServicioPRIRETRO.GetIP
        Dim respuesta As New ArrayOfString
        Dim cabeceras = OperationContext.Current.IncomingMessageHeaders
        If cabeceras.FindHeader("Authorization", "http://yournamespace.com/v1") < 0 Then
            respuesta.AddRange({"0", "Solicitud sin autorización"})
        ElseIf request.Body Is Nothing OrElse request.Body.usuario <> Usuario OrElse request.Body.pass <> Pass Then
            respuesta.AddRange({"0", "Usuario o contraseña incorrectos"})
        Else
            respuesta.AddRange({"1", cabeceras.To.Host})
        End If
        Console.WriteLine("GetIP(" & If(request.Body?.usuario, "") & ") -> " & String.Join(", ", respuesta))
        Return New GetIPResponse(New GetIPResponseBody(respuesta))
    End Function

    Public Function ValidaUsuario(ByVal request As ValidaUsuarioRequest) As ValidaUsuarioResponse Implements IServicioPRIRETRO.ValidaUsuario
        Throw New FaultException("ValidaUsuario is not offered")
    End Function

    Public Function UpdateIP(ByVal request As UpdateIPRequest) As UpdateIPResponse Implements IServicioPRIRETRO.UpdateIP
        Throw New FaultException("UpdateIP is not offered")
    End Function

    Public Function GetPublicIP(ByVal request As GetPublicIPRequest) As GetPublicIPResponse Implements IServicioPRIRETRO.GetPublicIP
        Throw New FaultException("GetPublicIP is not offered")
    End Function

    Public Function GetDataUsingDataContract(ByVal request As GetDataUsingDataContractRequest) As GetDataUsingDataContractResponse Implements IServicioPRIRETRO.GetDataUsingDataContract
        Throw New FaultException("GetDataUsingDataContract is not offered")
    End Function

End Class

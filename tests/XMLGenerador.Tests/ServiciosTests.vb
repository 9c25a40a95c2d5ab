Imports XMLGenerador

''' <summary>
''' Certificado, addpath, TimbresSW, AbrirCajon=, PrintServer= and PRIRETRO.Usuario= run as XMLGen.exe
''' (CorrerXMLGen) against the SQL Server stand-in with data/cfdi40.sql and their stand-ins on the ports
''' XMLGen.exe.config names (PAC 8090, PRIRETRO 8094; PuntoVenta always probes SQL Server's 1433);
''' AbrirCajon= with CUPS' PDF printer.
''' </summary>
<Collection("Cnx.cfg")>
Public Class ServiciosTests
    Implements IDisposable

    Private sql As Process
    Private cnxCfg As String
    Private ReadOnly temporal As String = Path.Combine(Path.GetTempPath(), "servicios_" & Guid.NewGuid().ToString("N"))

    Public Sub New()
        Directory.CreateDirectory(temporal)
    End Sub

    ' On a free port, or on the one given.
    Private Sub BaseDeDatos(Optional puerto As Integer = 0)
        If puerto = 0 Then
            sql = IniciarSqlServer("cfdi40.sql", puerto)
        Else
            sql = Iniciar("SqlServer.exe", "--port " & puerto & " """ & Dato("cfdi40.sql") & """")
        End If
        cnxCfg = EscribirCnx(puerto)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        If cnxCfg IsNot Nothing Then File.Delete(cnxCfg)
        If sql IsNot Nothing Then Detener(sql)
        Directory.Delete(temporal, True)
    End Sub

    ' Runs accion with HOME in the temporary folder (the profile addpath writes, Mono's registry), for the
    ' programs it starts too.
    Private Sub ConHome(accion As Action)
        Dim home = Environment.GetEnvironmentVariable("HOME")
        Environment.SetEnvironmentVariable("HOME", temporal)
        Try
            accion()
        Finally
            Environment.SetEnvironmentVariable("HOME", home)
        End Try
    End Sub

    Private Shared Function Lanzar(programa As String, args As String) As Process
        Try
            Return Process.Start(New ProcessStartInfo(programa, args) With {.UseShellExecute = False, .RedirectStandardOutput = True, .RedirectStandardError = True})
        Catch ex As ComponentModel.Win32Exception
            Throw New InvalidOperationException("Falta " & programa & " (apt-get install cups printer-driver-cups-pdf)", ex)
        End Try
    End Function

    <Fact>
    Public Sub CertificadoSeDetieneEnLaLicenciaDeChilkat()
        ' Certificado: MostrarCertificado passes the FIEL check (acu: a CSD's key usage) and stops at
        ' Chilkat's UnlockComponent in act, a licence check the stand-in refuses: no dates are stored.
        BaseDeDatos()
        Ejecutar("UPDATE tbaSistema SET Certificado=@p0, CertificadoLlavePrivada=@p1", Dato("csd.cer"), Dato("csd.key"))
        Assert.True(CBool(GetType(Encriptacion).Assembly.GetType("XMLGenerador.q").GetMethod("acu").Invoke(Nothing, {Dato("csd.cer")})))
        Dim textos = CorrerXMLGen("Certificado", segundos:=60)
        Assert.StartsWith("UnlockComponent: the component is not unlocked", Assert.Single(textos))
        Assert.True(IsDBNull(Consultar("SELECT CertificadoVigenciaInicio FROM tbaSistema").Rows(0)(0)))
    End Sub

    <Fact>
    Public Sub AddpathAgregaLaCarpetaDelProgramaAlPath()
        ' addpath: addCert starts addpath.exe from the program's folder (Application.StartupPath: the
        ' program's own start, not the test host's) and does not wait for it.
        Dim perfil = Path.Combine(temporal, ".profile")
        ConHome(Sub() Assert.Empty(CorrerXMLGen("addpath", segundos:=60)))
        Dim limite = DateTime.Now.AddSeconds(30)
        While Not File.Exists(perfil) AndAlso DateTime.Now < limite
            Threading.Thread.Sleep(100)
        End While
        Threading.Thread.Sleep(500)
        Dim carpeta = AppDomain.CurrentDomain.BaseDirectory.TrimEnd("/"c, "\"c)
        Assert.Equal({"export PATH=""$PATH:" & carpeta & """"}, File.ReadAllLines(perfil))
    End Sub

    <Fact>
    Public Sub TimbresSWMuestraElSaldoDelPAC()
        BaseDeDatos()
        Ejecutar("UPDATE tbaSistema SET PACTimbrar=4")
        Dim pac = Iniciar("PAC.exe", "--port 8090 --saldo 37")
        Try
            Assert.Equal({"La cantidad de timbres que le restan es de 37"}, CorrerXMLGen("TimbresSW", segundos:=60))
        Finally
            Detener(pac)
        End Try
    End Sub

    <Fact>
    Public Sub AbrirCajonImprimeEnLaImpresora()
        ' AbrirCajon=PDF: an empty page to CUPS' PDF printer (the cash drawer's printer).
        Dim lista = Function()
                        Dim p = Lanzar("lpstat", "-W all -o PDF")
                        Dim texto = p.StandardOutput.ReadToEnd()
                        p.WaitForExit()
                        Return texto.Split({vbLf}, StringSplitOptions.RemoveEmptyEntries).Select(Function(l) l.Split(" "c)(0)).ToList()
                    End Function
        Dim impresora = Lanzar("lpstat", "-p PDF")
        impresora.WaitForExit()
        Assert.True(impresora.ExitCode = 0, "Sin la impresora PDF de CUPS (lpadmin -p PDF -E -v cups-pdf:/ ...): " & impresora.StandardError.ReadToEnd())
        Dim antes = lista()
        Assert.Empty(CorrerXMLGen("AbrirCajon=PDF", segundos:=60))
        Dim limite = DateTime.Now.AddSeconds(10)
        While lista().Except(antes).Count() = 0 AndAlso DateTime.Now < limite
            Threading.Thread.Sleep(200)
        End While
        Assert.Single(lista().Except(antes))
    End Sub

    <Fact>
    Public Sub PrintServerEntregaElArchivoAlServidor()
        ' PrintServer=<host>,Tipo=..,Archivo=..,Impresora=..: a file from the folder above the current one.
        Dim puerto = PuertoLibre()
        Dim destino = Path.Combine(temporal, "impresiones")
        Dim servidor = Iniciar("PrintServer.exe", "--port " & puerto & " --dir """ & destino & """")
        Dim archivo = "ticket_" & puerto & ".pdf"
        Dim origen = Path.Combine(Directory.GetParent(Environment.CurrentDirectory).FullName, archivo)
        File.WriteAllText(origen, "%PDF-1.4 ticket")
        Try
            Assert.Empty(CorrerXMLGen("PrintServer=127.0.0.1:" & puerto & ",Tipo=P,Archivo=" & archivo & ",Impresora=Caja1", segundos:=60))
        Finally
            File.Delete(origen)
            Detener(servidor)
        End Try
        Assert.Equal("%PDF-1.4 ticket", File.ReadAllText(Path.Combine(destino, "Caja1", "0001-" & archivo)))
    End Sub

    <Fact>
    Public Sub PRIRETROApuntaLaConexionAlServidorQueDa()
        ' The user's point of sale is this machine: Cnx.cfg now names its SQL Server (port 1433) and still works.
        BaseDeDatos(1433)
        Dim priretro = Iniciar("PRIRETRO.exe", "--user cajero --pass secreto --port 8094")
        Try
            ConHome(Sub() Assert.Equal({"127.0.0.1"}, CorrerXMLGen("PRIRETRO.Usuario=cajero,PRIRETRO.Pass=secreto", segundos:=60)))
        Finally
            Detener(priretro)
        End Try
        Assert.Contains(";Data Source=127.0.0.1\SQL2008,1433;", New Encriptacion().oi(File.ReadAllText(cnxCfg, Text.Encoding.Default)))
        Assert.Equal("EKU9003173C9", Consultar("SELECT RFC FROM tbaSistema").Rows(0)(0))
    End Sub

    <Fact>
    Public Sub PRIRETROConOtraContrasenaMuestraElRechazo()
        BaseDeDatos(1433)
        Dim antes = File.ReadAllText(cnxCfg, Text.Encoding.Default)
        Dim priretro = Iniciar("PRIRETRO.exe", "--user cajero --pass secreto --port 8094")
        Try
            ConHome(Sub() Assert.Equal({"Usuario o contraseña incorrectos"}, CorrerXMLGen("PRIRETRO.Usuario=cajero,PRIRETRO.Pass=otra", segundos:=60)))
        Finally
            Detener(priretro)
        End Try
        Assert.Equal(antes, File.ReadAllText(cnxCfg, Text.Encoding.Default))
    End Sub
End Class

Imports System.Data
Imports System.Data.SqlClient
Imports System.Threading.Tasks
Imports XMLGenerador

''' <summary>
''' The point-of-sale database as XMLGen reaches it: Cnx.cfg written with the program's own
''' cipher, CadenaConexion, and SqlClient against the SQL Server stand-in (stubs/SqlServer),
''' started here on a free port with the schema and data/venta.sql.
''' </summary>
<Collection("Cnx.cfg")>
Public Class BaseDatosTests
    Implements IDisposable

    Private ReadOnly servidor As Process
    Private ReadOnly puerto As Integer
    Private ReadOnly cnxCfg As String

    Public Sub New()
        Dim exe = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "SqlServer.exe")
        Dim args = "--port 0 """ & Dato("venta.sql") & """"
        Dim enMono = Type.GetType("Mono.Runtime") IsNot Nothing
        servidor = Process.Start(New ProcessStartInfo(If(enMono, "mono", exe), If(enMono, """" & exe & """ ", "") & args) With {
            .UseShellExecute = False, .RedirectStandardOutput = True, .RedirectStandardError = True})
        ' First line: "Escuchando en 127.0.0.1:<port>".
        Dim linea = Task.Run(Function() servidor.StandardOutput.ReadLine())
        If Not linea.Wait(60000) OrElse linea.Result Is Nothing Then
            servidor.Kill()
            Throw New InvalidOperationException("SqlServer no arrancó: " & servidor.StandardError.ReadToEnd())
        End If
        puerto = CInt(linea.Result.Substring(linea.Result.LastIndexOf(":"c) + 1))

        ' CadenaConexion reads Cnx.cfg from the program's folder cut at its last "\" (on Linux
        ' there is none, so the current folder), keeping pieces 1 to 4 of the decrypted text.
        Dim carpeta = AppDomain.CurrentDomain.BaseDirectory.TrimEnd("\"c, "/"c)
        cnxCfg = Path.Combine(Path.GetFullPath(Mid(carpeta, 1, InStrRev(carpeta, "\")) & "."), "Cnx.cfg")
        File.WriteAllText(cnxCfg, New Encriptacion().oh("Provider=SQLOLEDB.1;Data Source=127.0.0.1," & puerto & ";Initial Catalog=PV;User ID=sa;Password=pv;Persist Security Info=False"), Text.Encoding.Default)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        File.Delete(cnxCfg)
        If Not servidor.HasExited Then servidor.Kill()
        servidor.WaitForExit(10000)
        servidor.Dispose()
    End Sub

    Private Shared Function Dato(nombre As String) As String
        Dim d = New DirectoryInfo(AppDomain.CurrentDomain.BaseDirectory)
        While Not File.Exists(Path.Combine(d.FullName, "data", nombre))
            d = d.Parent
        End While
        Return Path.Combine(d.FullName, "data", nombre)
    End Function

    ' q is a Friend module of XMLGen.
    Private Shared Function CadenaConexion(c As Boolean) As String
        Return GetType(Encriptacion).Assembly.GetType("XMLGenerador.q").GetMethod("CadenaConexion").Invoke(Nothing, New Object() {c})
    End Function

    ' Runs the CFDi32 constructor aside: a MsgBox there would block its thread, not the test.
    Private Shared Function Cargar(idVenta As Long) As DataSet
        Dim cfdi As CFDi32 = Nothing
        Dim hilo As New Threading.Thread(Sub() cfdi = New CFDi32(idVenta, 1)) With {.IsBackground = True}
        hilo.Start()
        Assert.True(hilo.Join(60000), "CFDi32 no terminó (¿un MsgBox?)")
        Return GetType(CFDi32).GetField("cs", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(cfdi)
    End Function

    Private Sub Ejecutar(sql As String, ParamArray valores() As Object)
        Using cn As New SqlConnection(CadenaConexion(False))
            cn.Open()
            Dim cmd As New SqlCommand(sql, cn)
            For i = 0 To valores.Length - 1
                cmd.Parameters.AddWithValue("@p" & i, valores(i))
            Next
            cmd.ExecuteNonQuery()
        End Using
    End Sub

    <Fact>
    Public Sub CFDi32LeeLaVentaYCreaLaCarpetaDelMes()
        Dim rutaFE = Path.Combine(Path.GetTempPath(), "fe" & puerto)
        Ejecutar("UPDATE tbaSistema SET RutaFE = @p0", rutaFE & "\")
        Try
            Dim cs = Cargar(1)
            Assert.Equal("A", cs.Tables("Venta").Rows(0)("Serie"))
            Assert.Equal(233.16D, CDec(cs.Tables("Venta").Rows(0)("Total")))
            Assert.Equal("Cliente Uno", cs.Tables("Venta").Rows(0)("Nombre"))
            Assert.Equal("EKU9003173C9", cs.Tables("Emisor").Rows(0)("RFC"))
            Assert.Equal({"Producto uno", "Producto dos"}, cs.Tables("Conceptos").Rows.Cast(Of DataRow).Select(Function(r) r("descripcion")))
            Assert.Equal("Efectivo caja 1", cs.Tables("ventafpago").Rows(0)("FormaPago"))
            Assert.NotNull(cs.Tables("Retenciones"))
            Assert.True(Directory.Exists(Path.Combine(rutaFE, "2024-03")))
        Finally
            If Directory.Exists(rutaFE) Then Directory.Delete(rutaFE, True)
        End Try
    End Sub

    <Fact>
    Public Sub CFDi32SigueSinLaTablaDeImpuestos()
        ' The taxes query fails with a SqlException that its own Catch swallows.
        Dim rutaFE = Path.Combine(Path.GetTempPath(), "fe" & puerto)
        Ejecutar("DROP TABLE TbaVentaImp")
        Ejecutar("UPDATE tbaSistema SET RutaFE = @p0", rutaFE & "\")
        Try
            Dim cs = Cargar(1)
            Assert.Null(cs.Tables("Retenciones"))
            Assert.Equal(1, cs.Tables("Venta").Rows.Count)
            Assert.Equal(2, cs.Tables("Conceptos").Rows.Count)
        Finally
            If Directory.Exists(rutaFE) Then Directory.Delete(rutaFE, True)
        End Try
    End Sub

    <Fact>
    Public Sub CadenaConexionTomaLasPiezasUnoACuatroDeCnxCfg()
        Assert.Equal("Data Source=127.0.0.1," & puerto & ";Initial Catalog=PV;User ID=sa;Password=pv;", CadenaConexion(False))
        Assert.Equal("Provider=SQLOLEDB;Data Source=127.0.0.1," & puerto & ";Initial Catalog=PV;User ID=sa;Password=pv;", CadenaConexion(True))
    End Sub
End Class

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
        servidor = IniciarSqlServer("venta.sql", puerto)
        cnxCfg = EscribirCnx(puerto)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        File.Delete(cnxCfg)
        Detener(servidor)
    End Sub

    ' Runs the CFDi32 constructor aside: a MsgBox there would block its thread, not the test.
    Private Shared Function Cargar(idVenta As Long) As DataSet
        Dim cfdi As CFDi32 = Nothing
        Dim hilo As New Threading.Thread(Sub() cfdi = New CFDi32(idVenta, 1)) With {.IsBackground = True}
        hilo.Start()
        Assert.True(hilo.Join(60000), "CFDi32 no terminó (¿un MsgBox?)")
        Return GetType(CFDi32).GetField("cs", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(cfdi)
    End Function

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

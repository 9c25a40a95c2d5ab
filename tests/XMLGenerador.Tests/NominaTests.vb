Imports XMLGenerador

''' <summary>
''' Nomina=&lt;IDNomina&gt; as Module1 calls it: New INomina(id, 1), then nothing more (an empty Try).
''' The constructor loads the payroll, its company and lines, makes RutaFE\yyyy-MM\ for the payment
''' date and trims the values; nothing on this path builds or seals the payroll CFDI, so the
''' Chilkat licence check (CrearSelloDigital) is not reached. SQL Server stand-in with data/nomina.sql.
''' </summary>
<Collection("Cnx.cfg")>
Public Class NominaTests
    Implements IDisposable

    Private ReadOnly sql As Process
    Private ReadOnly cnxCfg, rutaFE As String

    Public Sub New()
        Dim puerto As Integer
        sql = IniciarSqlServer("nomina.sql", puerto)
        cnxCfg = EscribirCnx(puerto)
        rutaFE = Path.Combine(Path.GetTempPath(), "nomina_" & puerto)
        Ejecutar("UPDATE tSistema SET RutaFE=@p0", rutaFE & "\")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        File.Delete(cnxCfg)
        Detener(sql)
        If Directory.Exists(rutaFE) Then Directory.Delete(rutaFE, True)
    End Sub

    <Fact>
    Public Sub NominaCreaLaCarpetaDelMesDePago()
        Assert.Empty(Mensajes(Sub() GC.KeepAlive(New INomina(1, 1))))
        Assert.True(Directory.Exists(Path.Combine(rutaFE, "2026-11")))
    End Sub

    <Fact>
    Public Sub NominaCargaLaLocalidadDeExpedicionYLlenaElComplemento()
        Dim nomina = New INomina(1, 1)
        Dim ds As Data.DataSet = GetType(INomina).GetField("ds", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(nomina)
        Assert.Equal("Tlalpan", ds.Tables("Emisor").Rows(0)("epoblacion"))
        nomina.Llenar() ' reads the employee's CURP and social security number
    End Sub

    <Fact>
    Public Sub NominaInexistenteLlegaAlMensajeDeModule1()
        ' The constructor finds no payroll row; Module1's Catch shows the exception's message.
        Assert.Equal({"Error al generar el sello digital version 3" & vbLf & "There is no row at position 0."}, CorrerXMLGen("Nomina=99"))
        Assert.False(Directory.Exists(rutaFE))
    End Sub
End Class

Imports System.Reflection
Imports XMLGenerador

''' <summary>
''' Taecel airtime and service payments: the Taecel.* and Recarga= cases of Module1 run as XMLGen.exe
''' (CorrerXMLGen) against the Taecel stand-in, hosted in this process on the port of the TaecelURL setting
''' (an unpaid account: only Fondear, here, sets its funds), and the SQL Server stand-in with data/taecel.sql.
''' </summary>
<Collection("Cnx.cfg")>
Public Class TaecelTests
    Implements IDisposable

    ''' <summary>
    ''' The port here must match the "--port" argument and the probed port in the Taecel
    ''' initializer.
    ''' </summary>
    Private Const Url As String = "http://127.0.0.1:8091/app/api/"
    Private ReadOnly sql As Process
    Private ReadOnly cnxCfg As String

    Public Sub New()
        Fondear("1", 0D)
        Fondear("2", 0D)
        Dim puerto As Integer
        ' The port in puerto goes from the server start into the connection file written next.
        sql = IniciarSqlServer("taecel.sql", puerto)
        cnxCfg = EscribirCnx(puerto)
        ' My.MySettings is Friend to the assembly of RecargaSaldo, so reflection fetches its
        ' Default instance; the change only affects this process's settings object, which
        ' in-process calls such as the RecargaSaldo check in the registration test read.
        Dim ajustes = CType(GetType(RecargaSaldo).Assembly.GetType("My.MySettings").GetProperty("Default").GetValue(Nothing), System.Configuration.ApplicationSettingsBase)
        ajustes("TaecelURL") = Url
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' The connection file is removed before the server is stopped.
        File.Delete(cnxCfg)
        Detener(sql)
    End Sub

    ' The stand-in's Main, started once for the whole run in this process (it listens until the process ends).
    Private Shared ReadOnly Taecel As New Lazy(Of Type)(
        Function()
            ' Program is looked up as a type with no namespace in the Taecel assembly.
            Dim programa = Assembly.Load("Taecel").GetType("Program")
            ' Main blocks while it listens, so it runs on a background thread that won't keep the
            ' test process alive; the key and nip given here define the single account the tests
            ' fund.
            Dim hilo As New Threading.Thread(Sub() programa.GetMethod("Main").Invoke(Nothing, {New String() {"--port", "8091", "--key", "KEYPRUEBA", "--nip", "1234"}})) With {.IsBackground = True}
            hilo.Start()
            ' Probes up to 100 times, 100 ms apart (about 10 seconds), until a connection
            ' succeeds; if none does, the loop ends and the type is returned anyway.
            For intento = 1 To 100
                Try
                    Using c As New Net.Sockets.TcpClient("127.0.0.1", 8091)
                    End Using
                    ' The connection is opened and closed only to prove the port is listening.
                    Exit For
                Catch ex As Net.Sockets.SocketException
                    Threading.Thread.Sleep(100)
                End Try
            Next
            Return programa
        End Function)

    ' Only tests fund the account: the balance of a bag of the account KEYPRUEBA, set in the stand-in's state.
    Private Shared Sub Fondear(bolsa As String, monto As Decimal)
        Saldos()(bolsa) = monto
    End Sub

    ' The bags' balances of the account KEYPRUEBA in the stand-in's state.
    Private Shared Function Saldos() As Collections.IDictionary
        ' Cuentas is a private static list, and its first element is taken as the account created
        ' from the key in the initializer.
        Dim cuenta = CType(Taecel.Value.GetField("Cuentas", BindingFlags.NonPublic Or BindingFlags.Static).GetValue(Nothing), Collections.IList)(0)
        Return CType(cuenta.GetType().GetField("Saldos").GetValue(cuenta), Collections.IDictionary)
    End Function

    Private Shared Function Cuenta(sql As String) As Integer
        ' Returns the first column of the first row, which suits the COUNT(*) queries below.
        Return Consultar(sql).Rows(0).Item(0)
    End Function

    <Fact>
    Public Sub UpdateCargaElCatalogoSinDuplicar()
        ' The second pass must leave every count unchanged, which shows that update adds no
        ' duplicates.
        For vez = 1 To 2
            Assert.Equal({"Catálogos taecel actualizados"}, CorrerXMLGen("Taecel.update"))
            Assert.Equal({2, 4, 2, 3, 6}, {Cuenta("SELECT COUNT(*) FROM taecel_Bolsas"), Cuenta("SELECT COUNT(*) FROM taecel_categorias"),
                                           Cuenta("SELECT COUNT(*) FROM taecel_TipoComision"), Cuenta("SELECT COUNT(*) FROM taecel_TipoCarriers"),
                                           Cuenta("SELECT COUNT(*) FROM taecel_Carriers")})
            ' Nine products of the stand-in (TEL020 was already there, with no stock row) besides P1; stock rows for the eight new ones.
            Assert.Equal(10, Cuenta("SELECT COUNT(*) FROM TbaProducto"))
            ' Only the eight newly added products get stock rows.
            Assert.Equal(8, Cuenta("SELECT COUNT(*) FROM TbaExistencia"))
        Next
        Dim cfe = Consultar("SELECT p.Descripcion, p.CodigoSAT, p.IDCategoria, c.CargoTrans, c.IDTipoCargo FROM TbaProducto p INNER JOIN taecel_Carriers c ON c.IDCarrier=p.IDCarrier WHERE p.Codigo='CFE000'").Rows(0)
        ' CargoTrans goes through CInt so "10" matches however the stored decimal is formatted.
        Assert.Equal({"CFE", "01010101", "3", "10", "2"}, {cfe(0), cfe(1), CStr(cfe(2)), CStr(CInt(cfe(3))), CStr(cfe(4))})
    End Sub

    <Fact>
    Public Sub EjecutarSinSaldoBorraElRenglonSiNoSeReintenta()
        ' "No" is the answer to the retry question after the insufficient-funds error.
        Dim textos = CorrerXMLGen("Taecel.Ejecutar=1", {"No"})
        Assert.Single(textos)
        Assert.StartsWith("Error en solicitud Taecel(Saldo insuficiente en la bolsa Tiempo Aire", textos(0))
        ' Only P1 remains on sale 1, so the unpaid airtime line was deleted.
        Assert.Equal({"P1"}, Consultar("SELECT p.Codigo FROM TbaVentaDet vd INNER JOIN TbaProducto p ON p.IDProducto=vd.IDProducto WHERE vd.IDVenta=1").Rows.Cast(Of DataRow).Select(Function(r) r(0)))
    End Sub

    <Fact>
    Public Sub EjecutarConSaldoAnotaLaTransaccion()
        Fondear("1", 100D)
        Assert.Empty(CorrerXMLGen("Taecel.Ejecutar=1"))
        ' DBNull becomes Nothing so that Assert.Null can check the unpaid line.
        Dim contratos = Consultar("SELECT Contrato FROM TbaVentaDet ORDER BY IDVentaDet").Rows.Cast(Of DataRow).Select(Function(r) If(IsDBNull(r(0)), Nothing, r(0))).ToList()
        ' Contrato takes the form Taecel=, a transaction number of 7 followed by six digits, then
        ' ",1".
        Assert.Matches("^Taecel=7\d{6},1$", contratos(0))
        Assert.Null(contratos(1))
    End Sub

    <Fact>
    Public Sub EjecutarQueFallaDejaLasRecargasYaPagadas()
        ' A second airtime line with no phone number fails after the first one was paid.
        Ejecutar("INSERT INTO TbaVentaDet (IDVenta, IDProducto, Descripcion2, Cantidad, ImporteNeto) VALUES (1, 1, NULL, 1, 20)")
        Fondear("1", 100D)
        Dim textos = CorrerXMLGen("Taecel.Ejecutar=1")
        Assert.Single(textos)
        Assert.StartsWith("Error al intentar recargar", textos(0))
        ' The failing line was removed, and the one that was paid keeps its contract.
        Dim contratos = Consultar("SELECT Contrato FROM TbaVentaDet WHERE IDProducto=1").Rows.Cast(Of DataRow).Select(Function(r) r(0)).ToList()
        Assert.Single(contratos)
        Assert.Matches("^Taecel=7\d{6},1$", contratos(0))
    End Sub

    <Fact>
    Public Sub EjecutarPagaElServicioConSusCentavos()
        ' CFE: a service payment, its fixed $10 charge taken from the line's amount.
        Ejecutar("INSERT INTO taecel_Carriers (IDCarrier, Descripcion, IDTipoCarrier, IDCategoria, IDBolsa, CargoTrans, IDTipoCargo, ComisionCliente) VALUES (4, 'CFE', 2, 3, 2, 10, 2, 0)")
        Ejecutar("INSERT INTO TbaProducto (Codigo, Descripcion, IDCarrier, IDBolsa, IDCategoria) VALUES ('CFE000', 'CFE', 4, 2, 3)")
        Ejecutar("INSERT INTO TbaVenta (Serie, NoDoc, TipoDoc) VALUES ('A', 2, 'F')")
        ' IDProducto 3 relies on CFE000 taking the next identity after P1 and TEL020.
        Ejecutar("INSERT INTO TbaVentaDet (IDVenta, IDProducto, Descripcion2, Cantidad, ImporteNeto) VALUES (2, 3, '123456789012', 1, 160.55)")
        Fondear("2", 200D)
        Assert.Empty(CorrerXMLGen("Taecel.Ejecutar=2"))
        ' Worked example: the line is 160.55, less the fixed charge of 10, so 150.55 is paid; 200
        ' − 150.55 = 49.45 is left in bag 2.
        Assert.Equal(49.45D, Saldos()("2"))
    End Sub

    <Fact>
    Public Sub BalanceGuardaElSaldoDeLaBolsa()
        Fondear("1", 150D)
        Assert.Empty(CorrerXMLGen("Taecel.Balance"))
        Assert.Equal(150D, CDec(Consultar("SELECT Saldo FROM taecel_Bolsas WHERE IDBolsa=1").Rows(0).Item(0)))
    End Sub

    <Fact>
    Public Sub ReportaCompraMuestraLaReferencia()
        ' "Cancel" answers the dialog that shows the reference.
        Dim textos = CorrerXMLGen("Taecel.ReportaCompra", {"Cancel"})
        Assert.Single(textos)
        Assert.Contains("con la siguiente referencia TC100001.", textos(0))
    End Sub

    <Fact>
    Public Sub RegistroGuardaKeyYNipQueElServicioAcepta()
        ' The tripled quotes keep the whole argument, spaces included, as one command-line
        ' argument.
        Dim textos = CorrerXMLGen("""Taecel.Registro=Ana.Luna,Correo=ana@example.com,Telefono=5511112222,nomComercial=Abarrotes Ana""")
        Assert.Single(textos)
        Dim sistema = Consultar("SELECT TaecelKEY, TaecelNIP FROM TbaSistema").Rows(0)
        Assert.NotEqual("KEYPRUEBA", sistema(0))
        Assert.Contains("Su nombre de usuario es: ana@example.com" & vbLf, textos(0))
        Assert.EndsWith("NIP: " & sistema(1) & vbLf & "KEY: " & sistema(0), textos(0))
        ' The new account is known to the service (and unpaid).
        Assert.StartsWith("Saldo insuficiente", New RecargaSaldo().RecargaSaldo("5512345678", "TEL020", "0").Descripcion)
    End Sub

    <Fact>
    Public Sub RegistroSinTelefonoTerminaEnSuMensaje()
        Dim textos = CorrerXMLGen("Taecel.Registro=Ana.Luna,Correo=ana@example.com")
        ' With no Telefono, parsing indexes past the end of the fields; only this message comes
        ' back and the stored KEY stays unchanged.
        Assert.Equal({"Error al obtener balance" & vbLf & "Index was outside the bounds of the array."}, textos)
        Assert.Equal("KEYPRUEBA", Consultar("SELECT TaecelKEY FROM TbaSistema").Rows(0).Item(0))
    End Sub

    <Fact>
    Public Sub HelpMuestraComoFunciona()
        ' "3" is the answer given to the help prompt, after which two texts are expected.
        Dim textos = CorrerXMLGen("Taecel.Help", {"3"})
        Assert.Equal(2, textos.Count)
        Assert.StartsWith("1. Compra de saldos", textos(0))
        Assert.StartsWith("1. Reporta tu compra a taecel.com desde $50", textos(1))
    End Sub

    <Fact>
    Public Sub RecargaSinSaldoMuestraElFault()
        ' The quoted argument carries phone, product code and 0 as one value.
        Dim textos = CorrerXMLGen("""Recarga=5512345678 TEL020 0""")
        Assert.Single(textos)
        Assert.StartsWith("Error" & vbLf & "Taecel" & vbLf & "Saldo insuficiente en la bolsa Tiempo Aire", textos(0))
    End Sub

    <Fact>
    Public Sub RecargaConSaldoMuestraElStatusExitosa()
        Fondear("1", 100D)
        Dim textos = CorrerXMLGen("""Recarga=5512345678 TEL020 0""")
        Assert.Single(textos)
        Dim lineas = textos(0).Split(vbLf)
        Assert.Equal("Status", lineas(0))
        Assert.Contains("Status: Exitosa", lineas)
        Assert.Contains("Referencia: 5512345678", lineas)
        ' 20.00 is the amount reported for TEL020.
        Assert.Contains("Monto: 20.00", lineas)
    End Sub
End Class

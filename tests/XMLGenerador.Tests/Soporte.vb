Imports System.Data
Imports System.Data.SqlClient
Imports System.Threading.Tasks
Imports System.Windows.Forms
Imports XMLGenerador

''' <summary>
''' Shared by the test classes: the stand-ins started from the test's folder, Cnx.cfg, SQL on the
''' program's own connection, and the message boxes the program shows.
''' </summary>
Friend Module Soporte

    ''' <summary>Starts a stand-in built beside the tests (under Mono when running on it; a .dll on dotnet)
    ''' and waits for its first line of output, which it returns in primeraLinea.</summary>
    Function Iniciar(exe As String, args As String, Optional ByRef primeraLinea As String = Nothing) As Process
        exe = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, exe)
        Dim anfitrion = If(exe.EndsWith(".dll"), "dotnet", If(Type.GetType("Mono.Runtime") IsNot Nothing, "mono", Nothing))
        Dim p = Process.Start(New ProcessStartInfo(If(anfitrion, exe), If(anfitrion Is Nothing, "", """" & exe & """ ") & args) With {
            .UseShellExecute = False, .RedirectStandardOutput = True, .RedirectStandardError = True})
        Dim linea = Task.Run(Function() p.StandardOutput.ReadLine())
        If Not linea.Wait(60000) OrElse linea.Result Is Nothing Then
            If Not p.HasExited Then p.Kill()
            Throw New InvalidOperationException(exe & " no arrancó: " & p.StandardError.ReadToEnd())
        End If
        primeraLinea = linea.Result
        Return p
    End Function

    ''' <summary>The SQL Server stand-in on a free port with the schema and data/&lt;datos&gt;. The pooled
    ''' connections go first: one to an earlier stand-in on the same port would read from a closed socket.</summary>
    Function IniciarSqlServer(datos As String, ByRef puerto As Integer) As Process
        SqlConnection.ClearAllPools()
        Dim linea As String = Nothing
        Dim p = Iniciar("SqlServer.exe", "--port 0 """ & Dato(datos) & """", linea)
        ' First line: "Escuchando en 127.0.0.1:<port>".
        puerto = CInt(linea.Substring(linea.LastIndexOf(":"c) + 1))
        Return p
    End Function

    ''' <summary>Writes Cnx.cfg where CadenaConexion reads it: the program's folder cut at its last
    ''' "\" (on Linux there is none, so the current folder). Returns its path.</summary>
    Function EscribirCnx(puerto As Integer) As String
        Dim carpeta = AppDomain.CurrentDomain.BaseDirectory.TrimEnd("\"c, "/"c)
        Dim cnxCfg = Path.Combine(Path.GetFullPath(Mid(carpeta, 1, InStrRev(carpeta, "\")) & "."), "Cnx.cfg")
        File.WriteAllText(cnxCfg, New Encriptacion().oh("Provider=SQLOLEDB.1;Data Source=127.0.0.1," & puerto & ";Initial Catalog=PV;User ID=sa;Password=pv;Persist Security Info=False"), Text.Encoding.Default)
        Return cnxCfg
    End Function

    Sub Detener(p As Process)
        If Not p.HasExited Then p.Kill()
        p.WaitForExit(10000)
        p.Dispose()
    End Sub

    Function Dato(nombre As String) As String
        Dim d = New DirectoryInfo(AppDomain.CurrentDomain.BaseDirectory)
        While Not File.Exists(Path.Combine(d.FullName, "data", nombre))
            d = d.Parent
        End While
        Return Path.Combine(d.FullName, "data", nombre)
    End Function

    ' q is a Friend module of XMLGen.
    Function CadenaConexion(c As Boolean) As String
        Return GetType(Encriptacion).Assembly.GetType("XMLGenerador.q").GetMethod("CadenaConexion").Invoke(Nothing, New Object() {c})
    End Function

    Sub Ejecutar(sql As String, ParamArray valores() As Object)
        Using cn As New SqlConnection(CadenaConexion(False))
            cn.Open()
            Dim cmd As New SqlCommand(sql, cn)
            For i = 0 To valores.Length - 1
                cmd.Parameters.AddWithValue("@p" & i, valores(i))
            Next
            cmd.ExecuteNonQuery()
        End Using
    End Sub

    Function Consultar(sql As String, ParamArray valores() As Object) As DataTable
        Using da As New SqlDataAdapter(sql, CadenaConexion(False))
            For i = 0 To valores.Length - 1
                da.SelectCommand.Parameters.AddWithValue("@p" & i, valores(i))
            Next
            Dim t As New DataTable
            da.Fill(t)
            Return t
        End Using
    End Function

    ''' <summary>Runs accion aside and answers every message box it shows (Mono's MessageBox form,
    ''' read through its msgbox_text field), returning their texts. A call that does not end in time
    ''' fails the test instead of hanging it.</summary>
    Function Mensajes(accion As Action, Optional segundos As Integer = 120) As List(Of String)
        Dim textos As New List(Of String)
        Dim vistos As New HashSet(Of Form)
        Dim fallo As Exception = Nothing
        Dim hilo As New Threading.Thread(Sub()
                                             Try
                                                 accion()
                                             Catch ex As Exception
                                                 fallo = ex
                                             End Try
                                         End Sub) With {.IsBackground = True}
        hilo.SetApartmentState(Threading.ApartmentState.STA)
        hilo.Start()
        Dim limite = DateTime.Now.AddSeconds(segundos)
        While Not hilo.Join(100)
            If DateTime.Now > limite Then Throw New TimeoutException("No terminó en " & segundos & " s; mensajes: " & String.Join(" | ", textos))
            For Each f As Form In Application.OpenForms.Cast(Of Form).ToList()
                Dim campo = f.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
                If campo IsNot Nothing AndAlso f.Visible AndAlso vistos.Add(f) Then
                    textos.Add(CStr(campo.GetValue(f)))
                    f.BeginInvoke(New Action(Sub() f.Close()))
                End If
            Next
        End While
        If fallo IsNot Nothing Then Throw New Exception("La llamada lanzó: " & fallo.Message, fallo)
        Return textos
    End Function

    Function PuertoLibre() As Integer
        Dim l As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
        l.Start()
        Dim puerto = CType(l.LocalEndpoint, Net.IPEndPoint).Port
        l.Stop()
        Return puerto
    End Function

    ''' <summary>Runs XMLGen's start as its own program (XMLGenArranque.exe: Module1.Main with args, under Mono when
    ''' running on it, MONO_IOMAP=all, this test's DISPLAY) in the current folder, where EscribirCnx leaves Cnx.cfg.
    ''' respuestas answer its MsgBox/InputBox in order (for a message box the button: "No", "Cancel"...; for an
    ''' InputBox the text to enter); a message box with none left is closed. Returns the texts shown. Past the
    ''' time limit it kills the program and fails.</summary>
    Function CorrerXMLGen(args As String, Optional respuestas As String() = Nothing, Optional segundos As Integer = 120) As List(Of String)
        If String.IsNullOrEmpty(Environment.GetEnvironmentVariable("DISPLAY")) Then Throw New InvalidOperationException("Sin DISPLAY: corra las pruebas con xvfb-run")
        Dim exe = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "XMLGenArranque.exe")
        Dim enMono = Type.GetType("Mono.Runtime") IsNot Nothing
        Dim psi As New ProcessStartInfo(If(enMono, "mono", exe), If(enMono, """" & exe & """ ", "") & args) With {
            .UseShellExecute = False, .RedirectStandardOutput = True, .WorkingDirectory = Environment.CurrentDirectory}
        psi.EnvironmentVariables("MONO_IOMAP") = "all"
        psi.EnvironmentVariables("XMLGEN_RESPUESTAS") = If(respuestas Is Nothing, "", String.Join("|", respuestas))
        Using p = Process.Start(psi)
            Dim salida = p.StandardOutput.ReadToEndAsync()
            If Not p.WaitForExit(segundos * 1000) Then
                p.Kill()
                Throw New TimeoutException("XMLGen " & args & " no terminó en " & segundos & " s: " & salida.Result)
            End If
            ' XMLGenArranque ends with 1 when Module1.Main throws.
            Assert.True(p.ExitCode = 0, "XMLGen " & args & " terminó con " & p.ExitCode & ": " & salida.Result)
            ' "MsgBox: <text>" / "InputBox: <prompt>", line breaks as \n and "\" as \\.
            Return (From linea In salida.Result.Split({vbLf}, StringSplitOptions.RemoveEmptyEntries)
                    Let caja = Text.RegularExpressions.Regex.Match(linea, "^(?:MsgBox|InputBox): (.*)$")
                    Where caja.Success
                    Select Text.RegularExpressions.Regex.Replace(caja.Groups(1).Value, "\\(.)", Function(m) If(m.Groups(1).Value = "n", vbLf, m.Groups(1).Value))).ToList()
        End Using
    End Function
End Module

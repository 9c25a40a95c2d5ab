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

    ''' <summary>The SQL Server stand-in on a free port with the schema and data/&lt;datos&gt;.</summary>
    Function IniciarSqlServer(datos As String, ByRef puerto As Integer) As Process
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

    ''' <summary>Runs XMLGen.exe as its own program (mono, MONO_IOMAP=all, this test's DISPLAY) in the current
    ''' folder, where EscribirCnx leaves Cnx.cfg. Each MsgBox/InputBox it opens is read from Mono's call trace
    ''' and answered with xdotool, by its caption: respuestas in order (keys for a message box: "Return", "n",
    ''' "Escape"; for an InputBox, the text to type before Return); Return when none is left. Returns the texts
    ''' shown. Past the time limit it kills the program and fails.</summary>
    Function CorrerXMLGen(args As String, Optional respuestas As String() = Nothing, Optional segundos As Integer = 120) As List(Of String)
        If String.IsNullOrEmpty(Environment.GetEnvironmentVariable("DISPLAY")) Then Throw New InvalidOperationException("Sin DISPLAY: corra las pruebas con xvfb-run")
        Xdotool("version")
        Dim psi As New ProcessStartInfo("mono", "--trace=M:System.Windows.Forms.MessageBox:Show,M:Microsoft.VisualBasic.Interaction:InputBox """ &
                                        Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "XMLGen.exe") & """ " & args) With {
            .UseShellExecute = False, .RedirectStandardOutput = True, .RedirectStandardError = True, .WorkingDirectory = Environment.CurrentDirectory}
        psi.EnvironmentVariables("MONO_IOMAP") = "all"
        ' ENTER: <method> (<types>)([STRING:0x..:<text>], [STRING:0x..:<caption>], ...
        Dim entrada As New Text.RegularExpressions.Regex("ENTER: (?:System\.Windows\.Forms\.MessageBox:Show|Microsoft\.VisualBasic\.Interaction:(?<input>InputBox)) \([^)]*\)" &
                                                          "\(\[STRING:0x[0-9a-f]+:(?<texto>.*?)\], \[STRING:0x[0-9a-f]+:(?<titulo>.*?)\]", Text.RegularExpressions.RegexOptions.Singleline)
        Dim salida As New Text.StringBuilder
        Dim textos As New List(Of String)
        Using p As New Process With {.StartInfo = psi}
            AddHandler p.OutputDataReceived, Sub(s, e)
                                                 SyncLock salida
                                                     If e.Data IsNot Nothing Then salida.Append(e.Data).Append(vbLf)
                                                 End SyncLock
                                             End Sub
            AddHandler p.ErrorDataReceived, Sub(s, e)
                                            End Sub
            p.Start()
            p.BeginOutputReadLine()
            p.BeginErrorReadLine()
            Dim limite = DateTime.Now.AddSeconds(segundos)
            Do Until p.WaitForExit(200)
                If DateTime.Now > limite Then
                    p.Kill()
                    Throw New TimeoutException("XMLGen " & args & " no terminó en " & segundos & " s; mensajes: " & String.Join(" | ", textos))
                End If
                Dim cajas As Text.RegularExpressions.MatchCollection
                SyncLock salida
                    cajas = entrada.Matches(salida.ToString())
                End SyncLock
                If cajas.Count = textos.Count Then Continue Do
                Dim caja = cajas(textos.Count)
                Dim buscar = "search --onlyvisible --name ""^" & Text.RegularExpressions.Regex.Replace(caja.Groups("titulo").Value, "[.\[\]()*+?{}|^$\\]", "\$0") & "$"""
                Dim ventana = Xdotool(buscar).Split({vbLf}, StringSplitOptions.RemoveEmptyEntries).FirstOrDefault()
                If ventana Is Nothing Then Continue Do
                textos.Add(caja.Groups("texto").Value)
                Dim respuesta = If(respuestas IsNot Nothing AndAlso textos.Count <= respuestas.Length, respuestas(textos.Count - 1), "")
                Threading.Thread.Sleep(500)
                If caja.Groups("input").Success Then
                    If respuesta <> "" Then Xdotool("windowfocus --sync " & ventana & " type """ & respuesta & """")
                    respuesta = "Return"
                End If
                ' The key again while the same box stays open (one sent before the box took the focus is lost).
                Dim otraVez = DateTime.Now
                While Xdotool(buscar).Contains(ventana) AndAlso Not p.HasExited AndAlso DateTime.Now < limite
                    If DateTime.Now >= otraVez Then
                        Xdotool("windowfocus --sync " & ventana & " key " & If(respuesta = "", "Return", respuesta))
                        otraVez = DateTime.Now.AddSeconds(3)
                    End If
                    Threading.Thread.Sleep(100)
                End While
            Loop
            p.WaitForExit()
        End Using
        Return textos
    End Function

    Private Function Xdotool(args As String) As String
        Dim p As Process
        Try
            p = Process.Start(New ProcessStartInfo("xdotool", args) With {.UseShellExecute = False, .RedirectStandardOutput = True, .RedirectStandardError = True})
        Catch ex As System.ComponentModel.Win32Exception
            Throw New InvalidOperationException("Falta xdotool (apt-get install xdotool): responde los mensajes de XMLGen.exe", ex)
        End Try
        Dim texto = p.StandardOutput.ReadToEndAsync()
        If Not p.WaitForExit(10000) Then p.Kill()
        Return texto.Result
    End Function
End Module

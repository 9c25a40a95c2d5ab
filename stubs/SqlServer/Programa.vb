' Stand-in for the SQL Server that holds XMLGen's point-of-sale database. Listens on 127.0.0.1,
' speaks TDS to System.Data.SqlClient and keeps the data in SQLite.
'   SqlServer.exe [--port N] [--db archivo.sqlite] [--schema schema.sql] [datos.sql ...]
' --port 0 takes a free port; the line "Escuchando en 127.0.0.1:N" tells which.
Imports System.Net
Imports System.Net.Sockets
Imports System.Threading

Module Programa
    Function Main(args() As String) As Integer
        Dim puerto = 1433, archivo = ":memory:", esquema As String = Nothing
        Dim datos As New List(Of String)
        Dim i = 0
        While i < args.Length
            Select Case args(i).ToLowerInvariant()
                Case "--port" : i += 1 : puerto = CInt(args(i))
                Case "--db" : i += 1 : archivo = args(i)
                Case "--schema" : i += 1 : esquema = args(i)
                Case Else : datos.Add(args(i))
            End Select
            i += 1
        End While
        If esquema Is Nothing Then esquema = BuscarEsquema()

        Dim motor As New Motor(archivo)
        For Each f In {esquema}.Concat(datos)
            Try
                motor.Cargar(f)
            Catch ex As Exception
                Console.Error.WriteLine(f & ": " & ex.Message)
                Return 1
            End Try
        Next

        Dim oyente As New TcpListener(IPAddress.Loopback, puerto)
        oyente.Start()
        Console.WriteLine("Escuchando en 127.0.0.1:" & CType(oyente.LocalEndpoint, IPEndPoint).Port)
        Console.Out.Flush()
        Do
            Dim cliente = oyente.AcceptTcpClient()
            cliente.NoDelay = True
            Dim hilo As New Thread(AddressOf New Sesion(cliente, motor).Atender) With {.IsBackground = True}
            hilo.Start()
        Loop
    End Function

    ' 002_XMLGenerador/db/schema.sql, looked for upward from the program's folder.
    Private Function BuscarEsquema() As String
        Dim d = New DirectoryInfo(AppDomain.CurrentDomain.BaseDirectory)
        While d IsNot Nothing
            Dim f = Path.Combine(d.FullName, "002_XMLGenerador", "db", "schema.sql")
            If File.Exists(f) Then Return f
            d = d.Parent
        End While
        Throw New FileNotFoundException("No se encuentra 002_XMLGenerador/db/schema.sql; use --schema")
    End Function
End Module

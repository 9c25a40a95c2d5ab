' Stand-in for one SQL Server client connection: the TDS 7.4 exchange that System.Data.SqlClient
' (Mono's) holds with the server: PRELOGIN (no encryption), LOGIN7, SQL batches, RPC
' sp_executesql with typed parameters and ATTENTION; answers with typed result sets, row counts
' and ERROR tokens.
Imports System.Net.Sockets
Imports System.Numerics
Imports System.Text.RegularExpressions

Public Class Sesion
    Private ReadOnly red As NetworkStream
    Private ReadOnly motor As Motor
    Private tamanoPaquete As Integer = 4096

    Public Sub New(cliente As TcpClient, motor As Motor)
        red = cliente.GetStream()
        Me.motor = motor
    End Sub

    Public Sub Atender()
        Try
            Do
                Dim tipo As Byte
                Dim datos = LeerMensaje(tipo)
                If datos Is Nothing Then Exit Do
                Select Case tipo
                    ' The PRELOGIN reply always reports encryption as not supported, so the client
                    ' never starts TLS, whereas a real SQL Server can offer or require encryption.
                    Case 18 : Enviar(Prelogin(), 4)
                    Case 16 : Enviar(Login(New Lector(datos)), 4)
                    Case 1 : Enviar(Lote(New Lector(datos)), 4)
                    Case 3 : Enviar(Rpc(New Lector(datos)), 4)
                    Case 6 : Enviar(Done(&HFD, &H20, 0, 0), 4)
                    Case Else : Enviar(Falla(New NotSupportedException("Paquete TDS " & tipo & " no soportado"), &HFD), 4)
                End Select
            Loop
        Catch ex As IOException
        Catch ex As ObjectDisposedException
        Finally
            red.Close()
        End Try
    End Sub

    ' ---- packets ----

    Private Function LeerMensaje(ByRef tipo As Byte) As Byte()
        Dim todo As New MemoryStream
        Dim cab(7) As Byte
        Do
            If Not Leer(cab, 8) Then Return Nothing
            If todo.Length = 0 Then tipo = cab(0)
            Dim largo = cab(2) * 256 + cab(3) - 8
            Dim cuerpo(largo - 1) As Byte
            If Not Leer(cuerpo, largo) Then Return Nothing
            todo.Write(cuerpo, 0, largo)
        Loop Until (cab(1) And 1) = 1
        Return todo.ToArray()
    End Function

    Private Function Leer(b() As Byte, n As Integer) As Boolean
        Dim hecho = 0
        While hecho < n
            Dim k = red.Read(b, hecho, n - hecho)
            If k <= 0 Then Return False
            hecho += k
        End While
        Return True
    End Function

    Private Sub Enviar(e As Escritor, tipo As Byte)
        Dim datos = e.ToArray()
        Dim cabe = tamanoPaquete - 8, pos = 0, numero As Byte = 1
        Do
            Dim n = Math.Min(cabe, datos.Length - pos)
            Dim ultimo = pos + n >= datos.Length
            Dim paquete(n + 7) As Byte
            paquete(0) = tipo
            paquete(1) = If(ultimo, 1, 0)
            paquete(2) = (n + 8) \ 256 : paquete(3) = (n + 8) Mod 256
            paquete(5) = 51
            paquete(6) = numero
            Array.Copy(datos, pos, paquete, 8, n)
            red.Write(paquete, 0, paquete.Length)
            pos += n : numero = CByte((numero + 1) Mod 256)
            If ultimo Then Exit Do
        Loop
    End Sub

    ' ---- login ----

    Private Function Prelogin() As Escritor
        ' VERSION, ENCRYPTION = ENCRYPT_NOT_SUP, INSTOPT = 0, THREADID, MARS = off.
        Dim opciones = {(0, New Byte() {11, 0, 0, 0, 0, 0}), (1, New Byte() {2}), (2, New Byte() {0}), (3, New Byte() {}), (4, New Byte() {0})}
        Dim e As New Escritor
        Dim pos = opciones.Length * 5 + 1
        For Each o In opciones
            e.WriteByte(CByte(o.Item1)) : e.UShortBE(pos) : e.UShortBE(o.Item2.Length)
            pos += o.Item2.Length
        Next
        e.WriteByte(&HFF)
        For Each o In opciones
            e.Write(o.Item2, 0, o.Item2.Length)
        Next
        Return e
    End Function

    ''' <summary>
    ''' Only the requested packet size and the database name are read from LOGIN7, and user name and
    ''' password are never checked, so every login succeeds and any database name is echoed back as
    ''' the current one. A real SQL Server rejects bad credentials and unknown databases.
    ''' </summary>
    Private Function Login(l As Lector) As Escritor
        l.Pos = 8 : Dim pedido = l.Int32()
        If pedido >= 512 AndAlso pedido <= 32767 Then tamanoPaquete = pedido
        l.Pos = 68 : Dim ib = l.U16(), cch = l.U16()
        l.Pos = ib : Dim baseDatos = If(cch > 0, l.Ucs2(cch), "master")
        Dim e As New Escritor
        e.EnvCambio(1, e.BVarchar(baseDatos), e.BVarchar("master"))
        e.EnvCambio(7, e.BBytes({9, 4, &HD0, 0, &H34}), e.BBytes({}))
        e.EnvCambio(4, e.BVarchar(tamanoPaquete.ToString()), e.BVarchar("4096"))
        Dim ack As New Escritor
        ack.WriteByte(1) : ack.Write({&H74, 0, 0, 4}, 0, 4)
        ack.Append(ack.BVarchar("SqlServer"))
        ack.Write({11, 0, 0, 0}, 0, 4)
        e.WriteByte(&HAD) : e.U16(ack.Length) : e.Append(ack.ToArray())
        e.Append(Done(&HFD, 0, 0, 0).ToArray())
        Return e
    End Function

    ' ---- requests ----

    Private Shared Sub SaltarCabeceras(l As Lector)
        Dim total = l.Int32()
        l.Pos = total
    End Sub

    Private Function Lote(l As Lector) As Escritor
        SaltarCabeceras(l)
        Dim sql = l.Ucs2((l.Datos.Length - l.Pos) \ 2)
        Return Responder(sql, New Dictionary(Of String, Object), False)
    End Function

    Private Function Rpc(l As Lector) As Escritor
        SaltarCabeceras(l)
        Dim largo = l.U16()
        Dim nombre = If(largo = &HFFFF, "#" & l.U16(), l.Ucs2(largo))
        l.U16()
        Dim valores As New List(Of KeyValuePair(Of String, Object))
        While l.Pos < l.Datos.Length
            Dim n = l.Ucs2(l.Byte1())
            l.Byte1()
            valores.Add(New KeyValuePair(Of String, Object)(n, l.Valor()))
        End While
        ' Only sp_executesql, called by name or by procedure id 10, is run here. Any other
        ' procedure name gets error 2812, even one that SQL Server would find and execute.
        If nombre <> "#10" AndAlso Not nombre.EndsWith("sp_executesql", StringComparison.OrdinalIgnoreCase) Then
            Return Falla(New InvalidOperationException("Could not find stored procedure '" & nombre & "'."), &HFE, 2812)
        End If
        Dim parametros As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
        ' The first two parameters of sp_executesql are skipped: the statement text is taken from
        ' valores(0), and the parameter declaration list is ignored. No parameter is ever sent
        ' back as output.
        For Each p In valores.Skip(2)
            parametros(p.Key) = p.Value
        Next
        Return Responder(CStr(valores(0).Value), parametros, True)
    End Function

    ' Runs the batch and writes its result sets and counts; an error ends the batch.
    Private Function Responder(sql As String, parametros As Dictionary(Of String, Object), rpc As Boolean) As Escritor
        Dim e As New Escritor
        Dim fin As Byte = If(rpc, &HFF, &HFD)
        Try
            For Each r In motor.Ejecutar(sql, parametros)
                If r.Columnas IsNot Nothing Then
                    e.Metadatos(r.Columnas)
                    For Each f In r.Filas
                        e.Fila(r.Columnas, f)
                    Next
                End If
                e.Append(Done(fin, &H11, If(r.Columnas Is Nothing, &HC3, &HC1), r.Afectadas).ToArray())
            Next
        Catch ex As Exception
            e.Error1(ex)
            e.Append(Done(If(rpc, &HFE, &HFD), 2, 0, 0).ToArray())
            Return e
        End Try
        If rpc Then
            e.WriteByte(&H79) : e.Int32(0)
            e.Append(Done(&HFE, 0, 0, 0).ToArray())
        Else
            e.Append(Done(&HFD, 0, 0, 0).ToArray())
        End If
        Return e
    End Function

    Private Function Falla(ex As Exception, token As Byte, Optional numero As Integer = 0) As Escritor
        Dim e As New Escritor
        e.Error1(ex, numero)
        e.Append(Done(token, 2, 0, 0).ToArray())
        Return e
    End Function

    Private Shared Function Done(token As Byte, estado As Integer, comando As Integer, filas As Long) As Escritor
        Dim e As New Escritor
        e.WriteByte(token) : e.U16(estado) : e.U16(comando) : e.Int64(filas)
        Return e
    End Function
End Class

' Reads the little-endian values of a request.
Public Class Lector
    Public Datos() As Byte
    Public Pos As Integer

    Public Sub New(d() As Byte)
        Datos = d
    End Sub

    Public Function Byte1() As Byte
        Pos += 1
        Return Datos(Pos - 1)
    End Function
    Public Function U16() As Integer
        Pos += 2
        Return BitConverter.ToUInt16(Datos, Pos - 2)
    End Function
    Public Function Int32() As Integer
        Pos += 4
        Return BitConverter.ToInt32(Datos, Pos - 4)
    End Function
    Public Function Toma(n As Integer) As Byte()
        Dim b(n - 1) As Byte
        Array.Copy(Datos, Pos, b, 0, n)
        Pos += n
        Return b
    End Function
    Public Function Ucs2(caracteres As Integer) As String
        Return Encoding.Unicode.GetString(Toma(caracteres * 2))
    End Function

    Private Function Entero(b() As Byte) As Long
        Select Case b.Length
            Case 1 : Return b(0)
            Case 2 : Return BitConverter.ToInt16(b, 0)
            Case 4 : Return BitConverter.ToInt32(b, 0)
        End Select
        Return BitConverter.ToInt64(b, 0)
    End Function

    Private Shared ReadOnly Base1900 As New DateTime(1900, 1, 1)

    ' One parameter: TYPE_INFO, then the value in that type's form.
    Public Function Valor() As Object
        Dim t = Byte1()
        Select Case t
            Case &H30, &H32 : Return Entero(Toma(1))
            Case &H34 : Return Entero(Toma(2))
            Case &H38 : Return Entero(Toma(4))
            Case &H7F : Return Entero(Toma(8))
            Case &H3B : Return CDbl(BitConverter.ToSingle(Toma(4), 0))
            Case &H3E : Return BitConverter.ToDouble(Toma(8), 0)
            Case &H3D : Return Fecha(Toma(8))
            Case &H3A : Return Fecha(Toma(4))
            Case &H3C, &H7A : Return Dinero(Toma(If(t = &H3C, 8, 4)))
            Case &H26, &H68, &H6D, &H6E, &H6F, &H24
                Byte1()
                Dim n = Byte1()
                If n = 0 Then Return DBNull.Value
                Dim b = Toma(n)
                Select Case t
                    Case &H26, &H68 : Return Entero(b)
                    Case &H6D : Return If(n = 4, CDbl(BitConverter.ToSingle(b, 0)), BitConverter.ToDouble(b, 0))
                    Case &H6E : Return Dinero(b)
                    Case &H6F : Return Fecha(b)
                End Select
                Return New Guid(b)
            Case &H6A, &H6C
                Byte1() : Byte1()
                Dim escala = Byte1()
                Dim n = Byte1()
                If n = 0 Then Return DBNull.Value
                Dim signo = Byte1()
                Dim magnitud = New BigInteger(Toma(n - 1).Concat({CByte(0)}).ToArray())
                Dim d = CDec(magnitud) / CDec(BigInteger.Pow(10, escala))
                Return If(signo = 0, -d, d)
            Case &H28, &H29, &H2A, &H2B
                Dim escala = If(t = &H28, 0, Byte1())
                Dim n = Byte1()
                If n = 0 Then Return DBNull.Value
                Dim b = Toma(n)
                Dim largoHora = If(t = &H28, 0, If(escala <= 2, 3, If(escala <= 4, 4, 5)))
                Dim hora = TimeSpan.FromTicks(CLng(New BigInteger(b.Take(largoHora).Concat({CByte(0)}).ToArray()) * BigInteger.Pow(10, 7 - escala)))
                If t = &H29 Then Return hora
                Dim dias = b(largoHora) + b(largoHora + 1) * 256 + b(largoHora + 2) * 65536
                Return DateTime.MinValue.AddDays(dias).Add(hora)
            Case &HA7, &HAF, &HE7, &HEF, &HA5, &HAD
                Dim maximo = U16()
                If t <> &HA5 AndAlso t <> &HAD Then Toma(5)
                Dim b = If(maximo = &HFFFF, Plp(), Corto())
                If b Is Nothing Then Return DBNull.Value
                If t = &HE7 OrElse t = &HEF Then Return Encoding.Unicode.GetString(b)
                If t = &HA7 OrElse t = &HAF Then Return Encoding.GetEncoding(1252).GetString(b)
                Return b
            Case &H23, &H63, &H22
                Int32()
                If t <> &H22 Then Toma(5)
                Dim n = Int32()
                If n = -1 Then Return DBNull.Value
                Dim b = Toma(n)
                Return If(t = &H63, Encoding.Unicode.GetString(b), If(t = &H23, Encoding.GetEncoding(1252).GetString(b), CObj(b)))
        End Select
        Throw New NotSupportedException("Tipo de parámetro TDS " & t & " no soportado")
    End Function

    Private Function Corto() As Byte()
        Dim n = U16()
        Return If(n = &HFFFF, Nothing, Toma(n))
    End Function

    Private Function Plp() As Byte()
        Dim total = BitConverter.ToUInt64(Toma(8), 0)
        If total = &HFFFFFFFFFFFFFFFFUL Then Return Nothing
        Dim m As New MemoryStream
        Do
            Dim n = Int32()
            If n = 0 Then Exit Do
            m.Write(Toma(n), 0, n)
        Loop
        Return m.ToArray()
    End Function

    Private Shared Function Dinero(b() As Byte) As Decimal
        If b.Length = 4 Then Return BitConverter.ToInt32(b, 0) / 10000D
        Return ((CLng(BitConverter.ToInt32(b, 0)) << 32) Or BitConverter.ToUInt32(b, 4)) / 10000D
    End Function

    Private Shared Function Fecha(b() As Byte) As DateTime
        If b.Length = 4 Then Return Base1900.AddDays(BitConverter.ToUInt16(b, 0)).AddMinutes(BitConverter.ToUInt16(b, 2))
        Return Base1900.AddDays(BitConverter.ToInt32(b, 0)).AddMilliseconds(Math.Round(BitConverter.ToUInt32(b, 4) * 10 / 3.0))
    End Function
End Class

' Writes the little-endian tokens of a response.
Public Class Escritor
    Inherits MemoryStream

    Public Sub U16(v As Integer)
        Write(BitConverter.GetBytes(CUShort(v And &HFFFF)), 0, 2)
    End Sub
    Public Sub UShortBE(v As Integer)
        WriteByte(CByte(v \ 256)) : WriteByte(CByte(v Mod 256))
    End Sub
    Public Sub Int32(v As Integer)
        Write(BitConverter.GetBytes(v), 0, 4)
    End Sub
    Public Sub Int64(v As Long)
        Write(BitConverter.GetBytes(v), 0, 8)
    End Sub
    Public Sub Append(b() As Byte)
        Write(b, 0, b.Length)
    End Sub
    Public Function BVarchar(s As String) As Byte()
        Return {CByte(s.Length)}.Concat(Encoding.Unicode.GetBytes(s)).ToArray()
    End Function
    Public Function BBytes(b() As Byte) As Byte()
        Return {CByte(b.Length)}.Concat(b).ToArray()
    End Function

    Public Sub EnvCambio(tipo As Byte, nuevo() As Byte, viejo() As Byte)
        WriteByte(&HE3) : U16(1 + nuevo.Length + viejo.Length) : WriteByte(tipo)
        Append(nuevo) : Append(viejo)
    End Sub

    Public Sub Error1(ex As Exception, Optional numero As Integer = 0)
        Dim mensaje = ex.Message
        ' Error numbers are inferred from SQLite's message text. Missing table becomes 208,
        ' missing column 207, syntax error 102 and UNIQUE failure 2627. Any other failure, such as
        ' a foreign key failure, becomes 50000 with SQLite's own message, and severity is always
        ' 16, unlike SQL Server's own numbers and texts.
        Dim m = Regex.Match(mensaje, "no such (table|column): (?:\w+\.)?([^']+)")
        If numero = 0 Then
            numero = 50000
            If m.Success Then
                numero = If(m.Groups(1).Value = "table", 208, 207)
                mensaje = If(numero = 208, "Invalid object name '", "Invalid column name '") & m.Groups(2).Value & "'."
            End If
            If mensaje.Contains("syntax error") Then numero = 102
            If mensaje.Contains("UNIQUE constraint") Then numero = 2627
        End If
        Dim cuerpo As New Escritor
        cuerpo.Int32(numero) : cuerpo.WriteByte(1) : cuerpo.WriteByte(16)
        cuerpo.U16(mensaje.Length) : cuerpo.Append(Encoding.Unicode.GetBytes(mensaje))
        cuerpo.Append(BVarchar("SqlServer")) : cuerpo.Append(BVarchar("")) : cuerpo.Int32(1)
        WriteByte(&HAA) : U16(cuerpo.Length) : Append(cuerpo.ToArray())
    End Sub

    Public Sub Metadatos(cols As List(Of Columna))
        WriteByte(&H81) : U16(cols.Count)
        For Each c In cols
            ' Every column is sent as nullable with user type 0, whatever its declaration, whereas
            ' SQL Server reports each column's declared nullability.
            Int32(0) : U16(1)   ' user type, flags: nullable
            Select Case c.Tipo
                Case Clase.Entero : WriteByte(&H26) : WriteByte(CByte(c.Tamano))
                Case Clase.Bit : WriteByte(&H68) : WriteByte(1)
                Case Clase.Flotante : WriteByte(&H6D) : WriteByte(8)
                Case Clase.Fecha : WriteByte(&H6F) : WriteByte(8)
                Case Clase.Guid : WriteByte(&H24) : WriteByte(16)
                Case Clase.Dec : WriteByte(&H6A) : WriteByte(17) : WriteByte(c.Precision) : WriteByte(c.Escala)
                Case Clase.Texto
                    WriteByte(&HE7) : U16(If(c.Largo, &HFFFF, 8000))
                    ' Every text column is sent with this one collation, regardless of the
                    ' collation it was declared with.
                    Append({9, 4, &HD0, 0, &H34})   ' SQL_Latin1_General_CP1_CI_AS (code page 1252)
                Case Clase.Binario : WriteByte(&HA5) : U16(If(c.Largo, &HFFFF, 8000))
            End Select
            Append(BVarchar(c.Nombre))
        Next
    End Sub

    Public Sub Fila(cols As List(Of Columna), valores() As Object)
        WriteByte(&HD1)
        For i = 0 To cols.Count - 1
            Dim c = cols(i)
            Dim v = Motor.Convertir(valores(i), c)
            Dim nulo = IsDBNull(v)
            Select Case c.Tipo
                Case Clase.Entero
                    If nulo Then WriteByte(0) Else WriteByte(CByte(c.Tamano)) : Write(BitConverter.GetBytes(CLng(v)), 0, c.Tamano)
                Case Clase.Bit
                    If nulo Then WriteByte(0) Else WriteByte(1) : WriteByte(If(CBool(v), 1, 0))
                Case Clase.Flotante
                    If nulo Then WriteByte(0) Else WriteByte(8) : Append(BitConverter.GetBytes(CDbl(v)))
                Case Clase.Fecha
                    If nulo Then
                        WriteByte(0)
                    Else
                        Dim f As DateTime = v
                        WriteByte(8) : Int32((f.Date - New DateTime(1900, 1, 1)).Days)
                        Write(BitConverter.GetBytes(CUInt(Math.Round(f.TimeOfDay.TotalMilliseconds * 0.3))), 0, 4)
                    End If
                Case Clase.Guid
                    If nulo Then WriteByte(0) Else WriteByte(16) : Append(CType(v, Guid).ToByteArray())
                Case Clase.Dec
                    If nulo Then
                        WriteByte(0)
                    Else
                        Dim d As Decimal = v
                        Dim entero = Decimal.Truncate(Math.Abs(d) * CDec(Math.Pow(10, c.Escala)))
                        Dim partes = Decimal.GetBits(entero)
                        WriteByte(17) : WriteByte(If(d < 0, 0, 1))
                        Int32(partes(0)) : Int32(partes(1)) : Int32(partes(2)) : Int32(0)
                    End If
                Case Clase.Texto, Clase.Binario
                    Dim b = If(nulo, Nothing, If(c.Tipo = Clase.Texto, Encoding.Unicode.GetBytes(CStr(v)), CType(v, Byte())))
                    If c.Largo Then
                        If b Is Nothing Then
                            Int64(-1)
                        Else
                            Int64(b.Length)
                            If b.Length > 0 Then Int32(b.Length) : Append(b)
                            Int32(0)
                        End If
                    ElseIf b Is Nothing Then
                        U16(&HFFFF)
                    Else
                        U16(b.Length) : Append(b)
                    End If
            End Select
        Next
    End Sub
End Class

' Stand-in for SQL Server's query engine: runs the translated statements on one SQLite database
' (Microsoft.Data.Sqlite) and types each result column as SQL Server would (from the declared type
' kept in SQLite; for expressions from their operands' declared types, else from the values).
Imports System.Globalization
Imports System.Text.RegularExpressions
Imports Microsoft.Data.Sqlite

''' <summary>
''' Ejecutar takes one lock for each batch and handles one translated statement at a time. For each
''' statement it binds only the parameters whose names appear in that statement, each converted by
''' Valor into what SQLite stores. It then reads every row and types each column through Declarado
''' and Tipar. Convertir later turns a stored value back into its column's type.
''' </summary>
Public Enum Clase
    Entero
    Dec
    Flotante
    Bit
    Fecha
    Texto
    Binario
    Guid
End Enum

Public Class Columna
    Public Nombre As String
    Public Tipo As Clase
    Public Tamano As Integer = 4          ' bytes of an integer
    Public Precision As Byte = 18
    Public Escala As Byte = 0
    Public Largo As Boolean               ' text/binary sent as (MAX)
End Class

Public Class Resultado
    Public Columnas As List(Of Columna)   ' Nothing: the statement returns no rows
    Public Filas As New List(Of Object())
    Public Afectadas As Integer
End Class

Public Class Motor
    Public Shared ReadOnly Inv As CultureInfo = CultureInfo.InvariantCulture
    Private ReadOnly cn As SqliteConnection
    Private ReadOnly traductor As New Traductor
    Public ReadOnly Candado As New Object
    ' SQLSERVER_TRAZA=1 prints each translated statement.
    Private Shared ReadOnly Traza As Boolean = Environment.GetEnvironmentVariable("SQLSERVER_TRAZA") = "1"

    Public Sub New(archivo As String)
        cn = New SqliteConnection("Data Source=" & archivo)
        cn.Open()
    End Sub

    Public Sub Cargar(archivo As String)
        Ejecutar(File.ReadAllText(archivo), New Dictionary(Of String, Object))
    End Sub

    Public Function Ejecutar(sql As String, parametros As Dictionary(Of String, Object)) As List(Of Resultado)
        Dim res As New List(Of Resultado)
        SyncLock Candado
            For Each s In traductor.Traducir(sql)
                If Traza Then Console.Error.WriteLine(s)
                Using cmd = cn.CreateCommand()
                    cmd.CommandText = s
                    For Each p In parametros
                        If Regex.IsMatch(s, Regex.Escape(p.Key) & "\b", RegexOptions.IgnoreCase) Then cmd.Parameters.AddWithValue(p.Key, Valor(p.Value))
                    Next
                    Dim r As New Resultado
                    Using lector = cmd.ExecuteReader()
                        If lector.FieldCount > 0 Then
                            While lector.Read()
                                Dim fila(lector.FieldCount - 1) As Object
                                lector.GetValues(fila)
                                r.Filas.Add(fila)
                            End While
                            r.Columnas = Enumerable.Range(0, lector.FieldCount).Select(Function(i) Tipar(lector.GetName(i), Declarado(s, lector, i), r.Filas.Select(Function(f) f(i)))).ToList()
                        End If
                        r.Afectadas = If(r.Columnas Is Nothing, Math.Max(lector.RecordsAffected, 0), r.Filas.Count)
                    End Using
                    res.Add(r)
                End Using
            Next
        End SyncLock
        Return res
    End Function

    ' The declared type of column i; for an expression (SQLite names only a storage class), its operands'.
    Private Function Declarado(s As String, lector As SqliteDataReader, i As Integer) As String
        Dim d = lector.GetDataTypeName(i)
        If {"INTEGER", "REAL", "TEXT", "BLOB"}.Contains(d.ToUpperInvariant()) Then Return If(traductor.TipoDeExpresion(s, lector.GetName(i)), d)
        Return d
    End Function

    ' What SQLite stores for a parameter value that SqlClient sent.
    Private Shared Function Valor(v As Object) As Object
        If v Is Nothing OrElse IsDBNull(v) Then Return DBNull.Value
        Select Case True
            Case TypeOf v Is DateTime
                Dim f As DateTime = v
                Return f.ToString(If(f.Millisecond = 0, "yyyy-MM-dd HH:mm:ss", "yyyy-MM-dd HH:mm:ss.fff"), Inv)
            Case TypeOf v Is DateTimeOffset : Return Valor(CType(v, DateTimeOffset).DateTime)
            Case TypeOf v Is TimeSpan : Return CType(v, TimeSpan).ToString("c", Inv)
            ' Decimal parameters are stored as doubles here, so digits that SQL Server's decimal
            ' would keep exactly can be lost.
            Case TypeOf v Is Decimal, TypeOf v Is Single : Return Convert.ToDouble(v, Inv)
            Case TypeOf v Is Boolean : Return If(CBool(v), 1L, 0L)
            Case TypeOf v Is System.Guid : Return v.ToString().ToUpperInvariant()
            Case TypeOf v Is Byte, TypeOf v Is Short, TypeOf v Is Integer : Return Convert.ToInt64(v)
        End Select
        ' Text in SQL Server's yyyyMMdd date form compares with the stored dates once written as they are.
        Dim f2 As DateTime
        If TypeOf v Is String AndAlso Regex.IsMatch(v, "^(19|20)\d{6}( \d{2}:\d{2}(:\d{2})?)?$") AndAlso
            DateTime.TryParseExact(v, {"yyyyMMdd", "yyyyMMdd HH:mm", "yyyyMMdd HH:mm:ss"}, Inv, DateTimeStyles.None, f2) Then Return Valor(f2)
        Return v
    End Function

    Private Shared ReadOnly PareceFecha As New Regex("^\d{4}-\d{2}-\d{2}( \d{2}:\d{2}:\d{2}(\.\d+)?)?$")

    Private Shared Function Tipar(nombre As String, declarado As String, valores As IEnumerable(Of Object)) As Columna
        Dim c As New Columna With {.Nombre = nombre}
        Dim partes = declarado.ToUpperInvariant().Split(" "c)(0).Split("_"c)
        Select Case partes(0)
            Case "BIGINT" : c.Tipo = Clase.Entero : c.Tamano = 8
            Case "INT" : c.Tipo = Clase.Entero
            Case "SMALLINT" : c.Tipo = Clase.Entero : c.Tamano = 2
            Case "TINYINT" : c.Tipo = Clase.Entero : c.Tamano = 1
            Case "BIT" : c.Tipo = Clase.Bit
            Case "DECIMAL", "NUMERIC"
                c.Tipo = Clase.Dec
                If partes.Length > 1 Then c.Precision = CByte(partes(1))
                If partes.Length > 2 Then c.Escala = CByte(partes(2))
            Case "MONEY", "SMALLMONEY" : c.Tipo = Clase.Dec : c.Precision = 19 : c.Escala = 4
            Case "FLOAT" : c.Tipo = Clase.Flotante
            Case "DATETIME", "DATE", "SMALLDATETIME", "DATETIME2" : c.Tipo = Clase.Fecha
            Case "NVARCHAR", "VARCHAR", "NCHAR", "CHAR", "NTEXT", "TIME"
                c.Tipo = Clase.Texto
                c.Largo = partes.Length > 1 AndAlso partes(1) = "MAX" OrElse partes(0) = "NTEXT"
            Case "VARBINARY", "BINARY", "IMAGE"
                c.Tipo = Clase.Binario
                c.Largo = partes.Length > 1 AndAlso partes(1) = "MAX" OrElse partes(0) = "IMAGE"
            Case "UNIQUEIDENTIFIER" : c.Tipo = Clase.Guid
            ' SQL Server fixes an expression column's type from the expression, whatever rows come
            ' back; here it follows the values returned. For example, 5 and 7 give INT, adding
            ' 3000000000 gives BIGINT, and no rows give text unless SQLite reports INTEGER. The
            ' same query can therefore be typed differently on different data.
            Case Else
                ' An expression (SQLite names it INTEGER/REAL/TEXT/BLOB): typed from its values.
                Dim v = valores.Where(Function(x) Not IsDBNull(x)).ToList()
                If v.Count = 0 Then
                    ' No value to look at: a declared INTEGER (an IDENTITY column) stays a number.
                    c.Tipo = If(partes(0) = "INTEGER", Clase.Entero, Clase.Texto)
                ElseIf v.All(Function(x) TypeOf x Is Long) Then
                    c.Tipo = Clase.Entero
                    If v.Any(Function(x) CLng(x) > Integer.MaxValue OrElse CLng(x) < Integer.MinValue) Then c.Tamano = 8
                ElseIf v.All(Function(x) TypeOf x Is Long OrElse TypeOf x Is Double) Then
                    c.Tipo = Clase.Flotante
                ElseIf v.All(Function(x) TypeOf x Is String AndAlso PareceFecha.IsMatch(x)) Then
                    c.Tipo = Clase.Fecha
                ElseIf v.All(Function(x) TypeOf x Is Byte()) Then
                    c.Tipo = Clase.Binario
                Else
                    c.Tipo = Clase.Texto
                End If
        End Select
        If c.Tipo = Clase.Texto AndAlso valores.Any(Function(x) TypeOf x Is String AndAlso CStr(x).Length > 4000) Then c.Largo = True
        If c.Tipo = Clase.Binario AndAlso valores.Any(Function(x) TypeOf x Is Byte() AndAlso CType(x, Byte()).Length > 8000) Then c.Largo = True
        Return c
    End Function

    Private Shared ReadOnly FormatosFecha() As String = {"yyyy-MM-dd HH:mm:ss.FFFFFFF", "yyyy-MM-dd HH:mm:ss", "yyyy-MM-dd HH:mm", "yyyy-MM-dd",
        "yyyyMMdd HH:mm:ss.FFFFFFF", "yyyyMMdd HH:mm:ss", "yyyyMMdd HH:mm", "yyyyMMdd", "yyyy-MM-ddTHH:mm:ss.FFFFFFF", "yyyy-MM-ddTHH:mm:ss"}

    ' A stored value read back as the column's type.
    Public Shared Function Convertir(v As Object, c As Columna) As Object
        If IsDBNull(v) Then Return v
        Select Case c.Tipo
            Case Clase.Entero : Return Convert.ToInt64(v, Inv)
            Case Clase.Bit : Return Convert.ToDouble(v, Inv) <> 0
            Case Clase.Dec : Return Math.Round(Convert.ToDecimal(v, Inv), c.Escala, MidpointRounding.AwayFromZero)
            Case Clase.Flotante : Return Convert.ToDouble(v, Inv)
            Case Clase.Fecha
                If TypeOf v Is Long Then v = CLng(v).ToString(Inv)
                Return DateTime.ParseExact(CStr(v).Trim(), FormatosFecha, Inv, DateTimeStyles.None)
            Case Clase.Binario : Return If(TypeOf v Is Byte(), v, Encoding.UTF8.GetBytes(Convert.ToString(v, Inv)))
            Case Clase.Guid : Return If(TypeOf v Is Byte(), New System.Guid(CType(v, Byte())), System.Guid.Parse(CStr(v)))
        End Select
        Return If(TypeOf v Is Double, CDbl(v).ToString("R", Inv), Convert.ToString(v, Inv))
    End Function
End Class

' Stand-in for SQL Server's T-SQL dialect: turns the T-SQL that XMLGen's queries and the schema use
' (TOP n, GETDATE(), ISNULL, + on strings, CAST/CONVERT, [names], dbo., N'..', SCOPE_IDENTITY(),
' IDENTITY, NVARCHAR(MAX)) into SQLite statements, one string per statement of the batch.
Imports System.Text.RegularExpressions

Public Class Traductor
    ' Names of the columns declared as text; "a + b" joins strings when a side is one of these.
    Public ReadOnly ColumnasTexto As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
    ' Declared type of each column name ("DECIMAL_18_6"); a name declared in several tables keeps each.
    Private ReadOnly Declarados As New Dictionary(Of String, HashSet(Of String))(StringComparer.OrdinalIgnoreCase)

    Private Shared ReadOnly Lexico As New Regex(
        "\s+|--[^\n]*|/\*.*?\*/|N?'(?:[^']|'')*'|\[[^\]]*\]|""[^""]*""|@@?\w+|\d+(?:\.\d+)?(?:[eE][-+]?\d+)?|\w+|<>|!=|<=|>=|\|\||.",
        RegexOptions.Singleline)

    Private Class Tok
        Public Texto As String
        Public Sub New(t As String)
            Texto = t
        End Sub
        Public ReadOnly Property Blanco As Boolean
            Get
                Return Char.IsWhiteSpace(Texto(0)) OrElse Texto.StartsWith("--") OrElse Texto.StartsWith("/*")
            End Get
        End Property
        Public Function Es(ParamArray p() As String) As Boolean
            Return p.Any(Function(x) String.Equals(x, Texto, StringComparison.OrdinalIgnoreCase))
        End Function
        Public ReadOnly Property EsCadena As Boolean
            Get
                Return Texto.StartsWith("'") OrElse Texto.StartsWith("N'")
            End Get
        End Property
        Public ReadOnly Property EsNombre As Boolean
            Get
                Return Char.IsLetter(Texto(0)) OrElse Texto(0) = "_"c OrElse Texto(0) = "["c OrElse Texto(0) = """"c
            End Get
        End Property
    End Class

    ' Splits the batch at the ";" outside parentheses and translates each statement.
    Public Function Traducir(sql As String) As List(Of String)
        Dim toks = Lexico.Matches(sql).Cast(Of Match)().Select(Function(m) New Tok(m.Value)).Where(Function(t) Not (t.Texto.StartsWith("--") OrElse t.Texto.StartsWith("/*"))).ToList()
        Dim res As New List(Of String)
        Dim ini = 0, nivel = 0
        For i = 0 To toks.Count
            If i = toks.Count OrElse (toks(i).Texto = ";" AndAlso nivel = 0) Then
                Dim s = Sentencia(toks, ini, i)
                If s IsNot Nothing Then res.Add(s)
                ini = i + 1
            ElseIf toks(i).Texto = "(" Then
                nivel += 1
            ElseIf toks(i).Texto = ")" Then
                nivel -= 1
            End If
        Next
        Return res
    End Function

    Private Function Sentencia(t As List(Of Tok), ini As Integer, fin As Integer) As String
        Dim p = Siguiente(t, ini - 1, fin)
        If p < 0 Then Return Nothing
        ' SET NOCOUNT ON and other session options: nothing to do here.
        If t(p).Es("SET") Then
            Dim q = Siguiente(t, p, fin)
            If q >= 0 AndAlso Not t(q).Texto.StartsWith("@") Then Return Nothing
        End If
        ' DELETE alias FROM tabla alias JOIN ... -> DELETE FROM tabla WHERE rowid IN (SELECT alias.rowid FROM ...)
        Dim alias1 = Siguiente(t, p, fin)
        Dim desde = If(alias1 > 0, Siguiente(t, alias1, fin), -1)
        If t(p).Es("DELETE") AndAlso desde > 0 AndAlso Not t(alias1).Es("FROM") AndAlso t(desde).Es("FROM") Then
            Return "DELETE FROM " & Traducir(t, Siguiente(t, desde, fin), Siguiente(t, desde, fin) + 1, False) &
                " WHERE rowid IN (SELECT " & t(alias1).Texto & ".rowid " & Traducir(t, desde, fin, False) & ")"
        End If
        Dim ddl = t(p).Es("CREATE")
        Return Traducir(t, ini, fin, ddl).Trim()
    End Function

    Private Shared Function Siguiente(t As List(Of Tok), i As Integer, fin As Integer) As Integer
        For j = i + 1 To fin - 1
            If Not t(j).Blanco Then Return j
        Next
        Return -1
    End Function

    Private Shared Function Cierre(t As List(Of Tok), abre As Integer, fin As Integer) As Integer
        Dim nivel = 0
        For j = abre To fin - 1
            If t(j).Texto = "(" Then nivel += 1
            If t(j).Texto = ")" Then
                nivel -= 1
                If nivel = 0 Then Return j
            End If
        Next
        Throw New FormatException("Falta ')'")
    End Function

    ' Translates tokens ini..fin-1. "ddl" is set inside CREATE TABLE, where the column types change.
    Private Function Traducir(t As List(Of Tok), ini As Integer, fin As Integer, ddl As Boolean) As String
        Dim sal As New List(Of String)
        Dim limites As New Dictionary(Of Integer, String)
        Dim nivel = 0
        Dim i = ini
        While i < fin
            Dim k = t(i)
            Dim sig = Siguiente(t, i, fin)
            If k.Blanco Then
                sal.Add(" ")
            ElseIf k.Texto = "(" Then
                nivel += 1 : sal.Add("(")
            ElseIf k.Texto = ")" Then
                If limites.ContainsKey(nivel) Then sal.Add(" LIMIT " & limites(nivel)) : limites.Remove(nivel)
                nivel -= 1 : sal.Add(")")
            ElseIf k.Texto.StartsWith("N'") Then
                sal.Add(k.Texto.Substring(1))
            ElseIf k.Texto.Trim("["c, "]"c).Equals("dbo", StringComparison.OrdinalIgnoreCase) AndAlso sig > 0 AndAlso t(sig).Texto = "." Then
                i = sig
            ElseIf k.Texto.StartsWith("[") Then
                sal.Add("""" & k.Texto.Substring(1, k.Texto.Length - 2) & """")
            ElseIf k.Es("TOP") Then
                ' TOP n / TOP (n) becomes LIMIT n at the end of the same SELECT.
                Dim j = sig
                If t(j).Texto = "(" Then
                    Dim c = Cierre(t, j, fin)
                    limites(nivel) = Traducir(t, j + 1, c, ddl)
                    i = c
                Else
                    limites(nivel) = t(j).Texto
                    i = j
                End If
            ElseIf k.Es("GETDATE") AndAlso sig > 0 AndAlso t(sig).Texto = "(" Then
                sal.Add("datetime('now','localtime')")
                i = Cierre(t, sig, fin)
            ElseIf k.Es("SCOPE_IDENTITY") AndAlso sig > 0 AndAlso t(sig).Texto = "(" Then
                sal.Add("(CASE WHEN changes()>0 THEN last_insert_rowid() END)")
                i = Cierre(t, sig, fin)
            ElseIf k.Es("@@IDENTITY") Then
                sal.Add("last_insert_rowid()")
            ElseIf k.Es("ISNULL") Then
                sal.Add("IFNULL")
            ElseIf k.Es("LEN") AndAlso sig > 0 AndAlso t(sig).Texto = "(" Then
                sal.Add("length")
            ElseIf (k.Es("CAST") OrElse k.Es("CONVERT")) AndAlso sig > 0 AndAlso t(sig).Texto = "(" AndAlso Not ddl Then
                Dim c = Cierre(t, sig, fin)
                sal.Add(Conversion(t, sig + 1, c, k.Es("CAST")))
                i = c
            ElseIf k.Es("IDENTITY") AndAlso ddl Then
                ' INT IDENTITY(1,1) PRIMARY KEY -> INTEGER PRIMARY KEY (SQLite's own counter).
                Dim u = sal.FindLastIndex(Function(x) x <> " ")
                If u >= 0 AndAlso sal(u).StartsWith("INT") Then sal(u) = "INTEGER"
                If sig > 0 AndAlso t(sig).Texto = "(" Then i = Cierre(t, sig, fin)
            ElseIf ddl AndAlso nivel = 1 AndAlso TipoColumna(k.Texto) IsNot Nothing AndAlso EsNombreDeColumnaAntes(sal) Then
                ' Column type: its arguments go into the name (SQLite keeps the declared name),
                ' plus the storage class SQLite needs: REAL for decimals, TEXT for dates.
                Dim nombre = k.Texto.ToUpperInvariant()
                If sig > 0 AndAlso t(sig).Texto = "(" Then
                    Dim c = Cierre(t, sig, fin)
                    nombre &= "_" & String.Join("_", t.Skip(sig + 1).Take(c - sig - 1).Where(Function(x) Not x.Blanco AndAlso x.Texto <> ",").Select(Function(x) x.Texto.ToUpperInvariant()))
                    i = c
                End If
                Dim u = sal.FindLastIndex(Function(x) x <> " ")
                ColumnaDeclarada(sal(u), nombre, TipoColumna(k.Texto))
                sal.Add(nombre & TipoColumna(k.Texto))
            ElseIf k.Texto = "+" AndAlso (EsTexto(t, Anterior(t, i, ini), True) OrElse EsTexto(t, sig, False)) Then
                sal.Add("||")
            Else
                sal.Add(k.Texto)
            End If
            i += 1
        End While
        If limites.ContainsKey(nivel) Then sal.Add(" LIMIT " & limites(nivel))
        Return String.Concat(sal)
    End Function

    Private Shared Function EsNombreDeColumnaAntes(sal As List(Of String)) As Boolean
        Dim u = sal.FindLastIndex(Function(x) x <> " ")
        Dim v = If(u > 0, sal.FindLastIndex(u - 1, Function(x) x <> " "), -1)
        Return u >= 0 AndAlso v >= 0 AndAlso (sal(v) = "(" OrElse sal(v) = ",") AndAlso (Char.IsLetter(sal(u)(0)) OrElse sal(u)(0) = """"c)
    End Function

    Private Sub ColumnaDeclarada(nombre As String, tipo As String, afinidad As String)
        nombre = nombre.Trim(""""c)
        If afinidad.Contains("NOCASE") Then ColumnasTexto.Add(nombre)
        If Not Declarados.ContainsKey(nombre) Then Declarados(nombre) = New HashSet(Of String)
        Declarados(nombre).Add(tipo)
    End Sub

    Private Shared ReadOnly Numericos() As String = {"INT", "BIGINT", "SMALLINT", "TINYINT", "BIT", "DECIMAL", "NUMERIC", "MONEY", "SMALLMONEY", "FLOAT", "REAL"}
    Private Shared ReadOnly FuncionesNumericas() As String = {"SUM", "MAX", "MIN", "AVG", "COUNT", "TOTAL", "IFNULL", "COALESCE", "ABS", "ROUND"}

    ' SQL Server types an expression over numeric columns as a number, rows or none. The type of the
    ' expression named "columna" in the first SELECT list of sentencia, from its operands' declared
    ' types: a decimal (38, the largest scale) when one is, else FLOAT when one is, else an integer.
    ' Nothing when it has no declared operand, or an operand, literal or function that is not numeric.
    Public Function TipoDeExpresion(sentencia As String, columna As String) As String
        Dim toks = Lexico.Matches(sentencia).Cast(Of Match)().Select(Function(m) New Tok(m.Value)).Where(Function(x) Not x.Blanco).ToList()
        Dim ini = toks.FindIndex(Function(x) x.Es("SELECT"))
        If ini < 0 Then Return Nothing
        Dim items As New List(Of List(Of Tok)) From {New List(Of Tok)}
        Dim nivel = 0
        For Each k In toks.Skip(ini + 1)
            If k.Texto = "(" Then nivel += 1
            If k.Texto = ")" Then nivel -= 1
            If nivel < 0 OrElse (nivel = 0 AndAlso k.Es("FROM")) Then Exit For
            If nivel = 0 AndAlso k.Texto = "," Then items.Add(New List(Of Tok)) Else items.Last().Add(k)
        Next
        ' SQLite names a column by its alias, else by the expression's text.
        Dim expr = items.FirstOrDefault(Function(e) e.Count > 2 AndAlso e(e.Count - 2).Es("AS") AndAlso e.Last().Texto.Trim("["c, "]"c, """"c).Equals(columna, StringComparison.OrdinalIgnoreCase))
        If expr IsNot Nothing Then
            expr = expr.Take(expr.Count - 2).ToList()
        Else
            expr = items.FirstOrDefault(Function(e) String.Concat(e.Select(Function(x) x.Texto)) = columna.Replace(" ", ""))
            If expr Is Nothing Then Return Nothing
        End If
        Dim tipos As New List(Of String)
        For j = 0 To expr.Count - 1
            Dim k = expr(j)
            If k.EsCadena OrElse k.Texto = "||" OrElse k.Es("TEXT") Then Return Nothing
            If j + 1 < expr.Count AndAlso expr(j + 1).Texto = "(" Then
                If Not FuncionesNumericas.Any(Function(f) k.Es(f)) Then Return Nothing
            ElseIf k.EsNombre AndAlso Declarados.ContainsKey(k.Texto.Trim("["c, "]"c, """"c)) Then
                tipos.AddRange(Declarados(k.Texto.Trim("["c, "]"c, """"c)))
            End If
        Next
        If tipos.Count = 0 OrElse tipos.Any(Function(x) Not Numericos.Contains(x.Split("_"c)(0))) Then Return Nothing
        Dim decimales = tipos.Where(Function(x) {"DECIMAL", "NUMERIC", "MONEY", "SMALLMONEY"}.Contains(x.Split("_"c)(0))).ToList()
        If decimales.Any() Then Return "DECIMAL_38_" & decimales.Max(Function(x) If(x.Contains("MONEY"), 4, If(x.Split("_"c).Length > 2, CInt(x.Split("_"c)(2)), 0)))
        If tipos.Any(Function(x) x = "FLOAT" OrElse x = "REAL") Then Return "FLOAT"
        Return If(tipos.Contains("BIGINT"), "BIGINT", "INT")
    End Function

    ' Storage class added after a T-SQL column type, or Nothing when the word is not a type.
    Private Shared Function TipoColumna(tipo As String) As String
        Select Case tipo.ToUpperInvariant()
            Case "DECIMAL", "NUMERIC", "MONEY", "SMALLMONEY" : Return " REAL"
            Case "DATETIME", "DATE", "SMALLDATETIME", "DATETIME2", "TIME" : Return " TEXT"
            Case "NVARCHAR", "VARCHAR", "NCHAR", "CHAR", "NTEXT", "TEXT" : Return " COLLATE NOCASE"
            Case "VARBINARY", "BINARY", "IMAGE" : Return " BLOB"
            Case "INT", "BIGINT", "SMALLINT", "TINYINT", "BIT", "FLOAT", "REAL", "UNIQUEIDENTIFIER" : Return ""
        End Select
        Return Nothing
    End Function

    Private Shared Function Anterior(t As List(Of Tok), i As Integer, ini As Integer) As Integer
        For j = i - 1 To ini Step -1
            If Not t(j).Blanco Then Return j
        Next
        Return -1
    End Function

    ' A string literal, or a name (a.b: the last part) declared as text.
    Private Function EsTexto(t As List(Of Tok), j As Integer, haciaAtras As Boolean) As Boolean
        If j < 0 Then Return False
        If t(j).EsCadena Then Return True
        If Not haciaAtras Then
            While j + 2 < t.Count AndAlso t(j + 1).Texto = "." AndAlso t(j + 2).EsNombre
                j += 2
            End While
        End If
        Return t(j).EsNombre AndAlso ColumnasTexto.Contains(t(j).Texto.Trim("["c, "]"c, """"c))
    End Function

    ' CAST(expr AS type) / CONVERT(type, expr[, style]) between a and b (inside the parentheses).
    Private Function Conversion(t As List(Of Tok), a As Integer, b As Integer, esCast As Boolean) As String
        Dim nivel = 0, corte = -1
        For j = a To b - 1
            If t(j).Texto = "(" Then nivel += 1
            If t(j).Texto = ")" Then nivel -= 1
            If nivel = 0 AndAlso ((esCast AndAlso t(j).Es("AS")) OrElse (Not esCast AndAlso t(j).Texto = "," AndAlso corte < 0)) Then corte = j
        Next
        Dim tipo As String, expr As String
        If esCast Then
            expr = Traducir(t, a, corte, False)
            tipo = t(Siguiente(t, corte, b)).Texto
        Else
            tipo = t(Siguiente(t, a - 1, b)).Texto
            Dim finExpr = b
            nivel = 0
            For j = corte + 1 To b - 1
                If t(j).Texto = "(" Then nivel += 1
                If t(j).Texto = ")" Then nivel -= 1
                If nivel = 0 AndAlso t(j).Texto = "," Then finExpr = j : Exit For
            Next
            expr = Traducir(t, corte + 1, finExpr, False)
        End If
        Select Case tipo.ToUpperInvariant()
            Case "DATE" : Return "date(" & expr & ")"
            Case "DATETIME", "SMALLDATETIME", "DATETIME2" : Return "(" & expr & ")"
            Case "VARCHAR", "NVARCHAR", "CHAR", "NCHAR", "TEXT", "NTEXT" : Return "CAST(" & expr & " AS TEXT)"
            Case "INT", "BIGINT", "SMALLINT", "TINYINT", "BIT" : Return "CAST(" & expr & " AS INTEGER)"
            Case Else : Return "CAST(" & expr & " AS REAL)"
        End Select
    End Function
End Class

Imports System.Drawing.Color
Imports System.IO
Imports System.Text
Imports System.Xml, System.Xml.Serialization
Imports System.Web
Imports System.Web.Script.Serialization
Imports Newtonsoft.Json

Namespace Modulo
''' <summary>
''' Members of a Module are shared, so each field below exists once for the whole program, and Sub
''' New runs a single time, before the first member of GeneraDesdeParte is used.
''' </summary>
Module GeneraDesdeParte
        ''' <summary>
        ''' lector, lineaLeida, contenido, cadena and contador are Friend, so any code in the same
        ''' assembly can read or replace them; only contenido is created in Sub New, and the others
        ''' hold Nothing or zero until something assigns them.
        ''' </summary>
        Friend lector As StreamReader
        Friend lineaLeida As String
        Friend contenido As StringBuilder
        Friend cadena As String
        Friend contador As Integer
        ''' <summary>
        ''' Public, unlike the other fields, so code outside the assembly can reach the invoice; Sub
        ''' New fills it with a cfdv22.Comprobante built by its parameterless constructor.
        ''' </summary>
        Public comprobante As XMLGenerador.cfdv22.Comprobante
        Private cadenaBase As String
        Private textoAux As String
        Private letras As XMLGenerador.Letras
    ''' <summary>
    ''' Sub New sets paginas to a one-element array whose only slot, index 0, starts as Nothing.
    ''' </summary>
    Private paginas() As Root.Reports.Page
    Private reporte As Root.Reports.Report
    Private fuente As Root.Reports.FontDef
    Private fuenteNormal As Root.Reports.FontProp
    Private fuenteColor As Root.Reports.FontProp
    Private fuenteAzul As Root.Reports.FontProp
    Private fuenteResaltada As Root.Reports.FontProp
    Private fuenteChica As Root.Reports.FontProp
    Private fuenteMediana As Root.Reports.FontProp
    Private brocha As Root.Reports.BrushProp
    Private pluma As Root.Reports.PenProp
    Private archivo As FileStream
    ''' <summary>
    ''' Integer fields of a module start at zero, so indiceRenglon and indiceColumna are zero even
    ''' when Sub New skips their assignments.
    ''' </summary>
    Private indicePagina As Integer
        Private indiceRenglon As Integer
        Private indiceColumna As Integer
        Private indiceAux As Integer
        Private datos As DataSet

        ''' <summary>
        ''' Order matters here: Inicializa runs before any value is fetched, and reporte must exist
        ''' before fuente, brocha and pluma, which are all constructed against it.
        ''' </summary>
        Sub New()
            Inicializa()
            ' ObtenValorInicial is declared without As and returns Object, so CStr converts its
            ' result to String before storing it.
            cadenaBase = CStr(ObtenValorInicial())
            contenido = New StringBuilder("")
            letras = New XMLGenerador.Letras()
            comprobante = New XMLGenerador.cfdv22.Comprobante()
            paginas = New Root.Reports.Page(0) {}
            ' Every FontDef, BrushProp and PenProp below receives this Report instance, so this
            ' line must stay ahead of them.
            reporte = New Root.Reports.Report(New Root.Reports.PdfFormatter())
            ' The integer 1 is cast to the StandardFont enumeration, which selects whichever
            ' member has that value; every font property below shares this one FontDef.
            fuente = New Root.Reports.FontDef(reporte, CType(1, Root.Reports.FontDef.StandardFont))
            ' fuenteNormal, fuenteColor and fuenteAzul share size 2.0 and differ only in colour;
            ' the FontPropMM variant takes its size in millimetres.
            fuenteNormal = New Root.Reports.FontPropMM(fuente, 2.0, Color.Black)
            fuenteColor = New Root.Reports.FontPropMM(fuente, 2.0, ObtenColorA())
            fuenteAzul = New Root.Reports.FontPropMM(fuente, 2.0, Color.DarkBlue)
            Dim bandera As Boolean = Verifica1()
            ' Verifica2 as shown returns True, so Not Verifica2() is False and this block is
            ' skipped, leaving fuenteResaltada, fuenteChica, fuenteMediana, brocha and pluma as
            ' Nothing.
            If Not Verifica2() Then
                fuenteResaltada = New Root.Reports.FontPropMM(fuente, 2.0, ObtenColorB())
                fuenteChica = New Root.Reports.FontPropMM(fuente, 1.0, Color.Black)
                ' fuenteChica (1.0) and fuenteMediana (1.5) are smaller than the 2.0 fonts, and
                ' fuenteMediana reuses ObtenColorA, the same colour as fuenteColor.
                fuenteMediana = New Root.Reports.FontPropMM(fuente, 1.5, ObtenColorA())
                brocha = New Root.Reports.BrushProp(reporte, ObtenColorC())
                pluma = New Root.Reports.PenProp(reporte, 0.2, ObtenColorD())
                indiceRenglon = 0
            End If
            ' indiceColumna is reset on both paths, whereas indiceRenglon is set only inside the
            ' skipped block.
            indiceColumna = 0
        End Sub

        ''' <summary>
        ''' Genera, CargaSerieFolio, CargaDatosTimbrado, CargaCamposAdicionales and Reinicia are
        ''' Public; every routine after them is Friend and callable only from within the assembly.
        ''' </summary>
        Public Sub Genera(ByVal ruta As String, ByVal nombre As String, ByVal ds As DataSet)
        End Sub

        Public Sub CargaSerieFolio()
        End Sub

        Public Sub CargaDatosTimbrado()
        End Sub

        Public Sub CargaCamposAdicionales()
        End Sub

        Public Sub Reinicia()
        End Sub

    Friend Sub Inicializa()
    End Sub
    Friend Function ObtenValorInicial()
        Return Nothing
    End Function
    ''' <summary>
    ''' ObtenColorA is declared As Color, a structure, so Return Nothing yields the structure's
    ''' default value rather than a null reference; ObtenColorB, C and D behave the same.
    ''' </summary>
    Friend Function ObtenColorA() As System.Drawing.Color
        Return Nothing
    End Function

    Friend Function ObtenColorB() As System.Drawing.Color
        Return Nothing
    End Function
    Friend Function ObtenColorC() As System.Drawing.Color
        Return Nothing
    End Function
    Friend Function ObtenColorD() As System.Drawing.Color
        Return Nothing
    End Function
    ''' <summary>
    ''' Verifica1 returns True, and Sub New stores that result in the local bandera.
    ''' </summary>
    Friend Function Verifica1() As Boolean
        Return True
    End Function
    Friend Function Verifica2() As Boolean
        Return True
    End Function
    ''' <summary>
    ''' Mensaje takes a MsgBoxStyle and returns a MsgBoxResult, so callers can compare its result
    ''' against the MsgBoxResult values; valor1 and valor3 have no As clause and are Object.
    ''' </summary>
    Friend Function Mensaje(ByVal valor1 As Object, ByVal valor2 As Microsoft.VisualBasic.MsgBoxStyle, ByVal valor3 As Object) As Microsoft.VisualBasic.MsgBoxResult
        Return (Nothing)
    End Function
    Friend Sub Rutina01()
    End Sub
    Friend Sub Rutina02()
    End Sub
    Friend Sub Rutina03(ByVal valor1)
    End Sub
    ''' <summary>
    ''' Parameters without an As clause, such as valor1 here and throughout the Funcion and Rutina
    ''' members, are typed Object, and a function without As returns Object, so callers get
    ''' late-bound values.
    ''' </summary>
    Friend Function Funcion01(ByVal valor1)
        Return Nothing
    End Function
    Friend Function Funcion02(ByVal valor1)
        Return Nothing
    End Function
    Friend Function Funcion03()
        Return Nothing
    End Function
    Friend Function Funcion04(ByVal valor1)
        Return Nothing
    End Function
    ''' <summary>
    ''' Funcion05 is one of the few members whose single parameter is typed, here Integer, so
    ''' callers passing other types rely on conversion.
    ''' </summary>
    Friend Function Funcion05(ByVal valor1 As Integer)
        Return Nothing
    End Function
    Friend Function Funcion06(ByVal valor1, ByVal valor2)
        Return Nothing
    End Function
    Friend Function Funcion07(ByVal valor1 As Object, ByVal valor2 As Integer, ByVal valor3 As Integer)
        Return Nothing
    End Function
    ''' <summary>
    ''' Funcion08 returns True for every input.
    ''' </summary>
    Friend Function Funcion08(ByVal valor1) As Boolean
        Return True
    End Function
    Friend Sub Rutina04(ByVal valor1, ByVal valor2)
    End Sub
    Friend Function Funcion09(ByVal valor1)
        Return Nothing
    End Function
    Friend Function Funcion10(ByVal valor1)
        Return Nothing
    End Function
    Friend Function Funcion11(ByVal valor1, ByVal valor2)
        Return Nothing
    End Function
    ''' <summary>
    ''' Funcion12 is declared As Integer, so Return Nothing gives the caller 0, not a null value.
    ''' </summary>
    Friend Function Funcion12(ByVal valor1) As Integer
        Return Nothing
    End Function
    Friend Sub Rutina05()
    End Sub
    Friend Function Funcion13(ByVal valor1)
        Return Nothing
    End Function
    Friend Function Funcion14(ByVal valor1) As Integer
        Return Nothing
    End Function
    Friend Function Funcion15(ByVal valor1 As Object, ByVal valor2 As Integer)
        Return Nothing
    End Function
    ''' <summary>
    ''' Funcion16 takes two Object values and a Boolean, and its Integer result is 0 as written.
    ''' </summary>
    Friend Function Funcion16(ByVal valor1 As Object, ByVal valor2 As Object, ByVal valor3 As Boolean) As Integer
        Return Nothing
    End Function
    Friend Function Funcion17(ByVal valor1)
        Return Nothing
    End Function
    Friend Function Funcion18(ByVal valor1 As Object, ByVal valor2 As Integer)
        Return Nothing
    End Function

    Friend Function Funcion19(ByVal valor1)
        Return Nothing
    End Function

    ''' <summary>
    ''' Rutina06, Rutina08 and Rutina09 share one shape: an Object, two Doubles, then another
    ''' Object.
    ''' </summary>
    Friend Sub Rutina06(ByVal valor1 As Object, ByVal valor2 As Double, ByVal valor3 As Double, ByVal valor4 As Object)
    End Sub

    ''' <summary>
    ''' Funcion20 takes a CompareMethod, which selects binary or text comparison, and returns
    ''' Integer, so its Return Nothing gives 0.
    ''' </summary>
    Friend Function Funcion20(ByVal valor1 As Object, ByVal valor2 As Object, ByVal valor3 As Integer, ByVal valor4 As Microsoft.VisualBasic.CompareMethod) As Integer
        Return Nothing
    End Function
    Friend Sub Rutina07(ByVal valor1, ByVal valor2)
    End Sub
    Friend Function Funcion21(ByVal valor1)
        Return Nothing
    End Function
    Friend Sub Rutina08(ByVal valor1 As Object, ByVal valor2 As Double, ByVal valor3 As Double, ByVal valor4 As Object)
    End Sub
    Friend Function Funcion22(ByVal valor1 As Object, ByVal valor2 As Integer)
        Return Nothing
    End Function
    Friend Function Funcion23(ByVal valor1, ByVal valor2)
        Return Nothing
    End Function
    Friend Function Funcion24(ByVal valor1)
        Return Nothing
    End Function
    Friend Function Funcion25(ByVal valor1, ByVal valor2)
        Return Nothing
    End Function
    ''' <summary>
    ''' Funcion26 and Funcion27 are declared As Decimal, so Nothing becomes 0D for the caller.
    ''' </summary>
    Friend Function Funcion26(ByVal valor1) As Decimal
        Return Nothing
    End Function
    Friend Function Funcion27(ByVal valor1) As Decimal
        Return Nothing
    End Function
    Friend Function Funcion28(ByVal valor1, ByVal valor2)
        Return Nothing
    End Function
    Friend Function Funcion29(ByVal valor1)
        Return Nothing
    End Function
    Friend Function Funcion30(ByVal valor1, ByVal valor2, ByVal valor3, ByVal valor4)
        Return Nothing
    End Function

    Friend Function Funcion31(ByVal valor1)
        Return Nothing
    End Function
    ''' <summary>
    ''' Funcion32 is fully typed: two Decimal inputs and a Decimal result, which is 0D as written.
    ''' </summary>
    Friend Function Funcion32(ByVal valor1 As Decimal, ByVal valor2 As Decimal) As Decimal
        Return Nothing
    End Function
    ''' <summary>
    ''' Funcion33 returns True whatever its two Object arguments and Boolean flag are.
    ''' </summary>
    Friend Function Funcion33(ByVal valor1 As Object, ByVal valor2 As Object, ByVal valor3 As Boolean) As Boolean
        Return True
    End Function
    Friend Function Funcion34(ByVal valor1)
        Return Nothing
    End Function
    Friend Function Funcion35(ByVal valor1)
        Return Nothing
    End Function
    ''' <summary>
    ''' Funcion36 returns a class type from cfdv22, so Nothing here is a null reference, unlike the
    ''' value-typed returns elsewhere that become zero.
    ''' </summary>
    Friend Function Funcion36(ByVal valor1) As XMLGenerador.cfdv22.ComprobanteImpuestosTrasladoImpuesto
        Return Nothing
    End Function
    Friend Function Funcion37(ByVal valor1)
        Return Nothing
    End Function
    Friend Function Funcion38(ByVal valor1 As Integer)
        Return Nothing
    End Function
    Friend Function Funcion39(ByVal valor1)
        Return Nothing
    End Function
    ''' <summary>
    ''' Funcion40 is declared As Double, so Return Nothing yields 0.0.
    ''' </summary>
    Friend Function Funcion40(ByVal valor1) As Double
        Return Nothing
    End Function
    Friend Function Funcion41(ByVal valor1)
        Return Nothing
    End Function
    Friend Function Funcion42(ByVal valor1)
        Return Nothing
    End Function
    Friend Function Funcion43(ByVal valor1)
        Return Nothing
    End Function
    Friend Function Funcion44(ByVal valor1)
        Return Nothing
    End Function
    Friend Function Funcion45(ByVal valor1, ByVal valor2)
        Return Nothing
    End Function
    Friend Function Funcion46(ByVal valor1)
        Return Nothing
    End Function
    Friend Function Funcion47(ByVal valor1, ByVal valor2, ByVal valor3)
        Return Nothing
    End Function
    Friend Function Funcion48(ByVal valor1)
        Return Nothing
    End Function
    Friend Function Funcion49(ByVal valor1)
        Return Nothing
    End Function
    Friend Function Funcion50(ByVal valor1)
        Return Nothing
    End Function
    Friend Function Funcion51(ByVal valor1)
        Return Nothing
    End Function
    Friend Function Funcion52(ByVal valor1)
        Return Nothing
    End Function
    Friend Function Funcion53(ByVal valor1)
        Return Nothing
    End Function
    Friend Function Funcion54(ByVal valor1)
        Return Nothing
    End Function
    Friend Function Funcion55(ByVal valor1)
        Return Nothing
    End Function
    Friend Function Funcion56(ByVal valor1)
        Return Nothing
    End Function
    Friend Function Funcion57(ByVal valor1)
        Return Nothing
    End Function
    Friend Function Funcion58(ByVal valor1)
        Return Nothing
    End Function
    Friend Function Funcion59(ByVal valor1)
        Return Nothing
    End Function
    Friend Function Funcion60(ByVal valor1)
        Return Nothing
    End Function
    Friend Function Funcion61(ByVal valor1)
        Return Nothing
    End Function
    Friend Function Funcion62(ByVal valor1)
        Return Nothing
    End Function
    Friend Sub Rutina09(ByVal valor1 As Object, ByVal valor2 As Double, ByVal valor3 As Double, ByVal valor4 As Object)
    End Sub
    Friend Function Funcion63(ByVal valor1)
        Return Nothing
    End Function
    Friend Function Funcion64(ByVal valor1)
        Return Nothing
    End Function
    Friend Function Funcion65(ByVal valor1)
        Return Nothing
    End Function
    Friend Function Funcion66(ByVal valor1)
        Return Nothing
    End Function
    Friend Function Funcion67(ByVal valor1)
        Return Nothing
    End Function
    Friend Function Funcion68(ByVal valor1)
        Return Nothing
    End Function
    ''' <summary>
    ''' Funcion69, like most members from Funcion41 on, takes one Object and returns Object; only
    ''' Funcion45 and Funcion47 take more arguments.
    ''' </summary>
    Friend Function Funcion69(ByVal valor1)
        Return Nothing
    End Function
End Module
End Namespace

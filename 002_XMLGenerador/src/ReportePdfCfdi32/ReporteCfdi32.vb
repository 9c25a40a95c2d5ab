Imports System.IO
Imports System.Drawing
Imports System.Text
Imports Root.Reports
Imports System.Data
Imports System.Xml.XPath
Imports System.Xml.Serialization
Imports ThoughtWorks.QRCode.Codec
Imports System.Web.Script.Serialization

Namespace ReportePdfCfdi32

Module ReporteCfdi32

    ''' <summary>
    ''' Read once, when the module is first used, from Environment.CommandLine, which holds the
    ''' whole command line including the executable path, so later changes to the process arguments
    ''' are not seen.
    ''' </summary>
    Private lineaComandos As String = Environment.CommandLine

    Friend lector As System.IO.StreamReader
    Private cadena As String
    Friend dY3sXLvL1j As String
    ''' <summary>
    ''' Starts with zero length, and because it is a module field it keeps its text between calls,
    ''' so anything appended stays until the builder is cleared.
    ''' </summary>
    Friend textoAcumulado As New System.Text.StringBuilder("")
    Friend QR4sHKYwye As String
    Friend S8asLLPHT6 As Integer
    Private convertidorLetras As New XMLGenerador.Letras            'Para convertir numeros a letras
    Private contador1 As Integer = 0
    Private contador2 As Integer = 0
    ''' <summary>
    ''' Created once when the module initializes and public, so every caller shares and changes the
    ''' same invoice object; filling it twice without assigning a new instance mixes the data of
    ''' both runs.
    ''' </summary>
    Public comprobante As New XMLGenerador.cfdv32.Comprobante
    ''' <summary>
    ''' Visual Basic declares arrays by upper bound, so this is an array of one slot at index 0,
    ''' which starts as Nothing; holding a second page needs ReDim Preserve.
    ''' </summary>
    Private paginas(0) As Root.Reports.Page
    ''' <summary>
    ''' Module fields initialize in declaration order, so reporte must stay above fuente,
    ''' brochaBlanca and pluma, which receive it in their constructors; moved below them, they would
    ''' be built with Nothing. The PdfFormatter makes the report render as PDF.
    ''' </summary>
    Private reporte As Root.Reports.Report = New Root.Reports.Report(New Root.Reports.PdfFormatter())
    ''' <summary>
    ''' Helvetica is one of the standard PDF fonts, so no font file needs embedding; every FontProp
    ''' below is built on this single definition.
    ''' </summary>
    Private fuente As Root.Reports.FontDef = New Root.Reports.FontDef(reporte, Root.Reports.FontDef.StandardFont.Helvetica)
    ''' <summary>
    ''' FontPropMM takes its size in millimetres, so 2 gives text 2 mm high. The colour is whatever
    ''' ColorContenido returns during module initialization and stays fixed from then on;
    ''' changing that function later does not recolour this font.
    ''' </summary>
    Private fuenteBase As Root.Reports.FontProp = New Root.Reports.FontPropMM(fuente, 2, ColorContenido())
    ''' <summary>
    ''' Same size and colour as fuenteBase but a separate object, so setting bold or another
    ''' property on one leaves the other unchanged.
    ''' </summary>
    Private fuenteContenido As Root.Reports.FontProp = New Root.Reports.FontPropMM(fuente, 2, ColorContenido()) 'contenido
    Private fuenteTitulos As Root.Reports.FontProp = New Root.Reports.FontPropMM(fuente, 2, ColorTitulos()) 'titulos
    Private fuenteDatos As Root.Reports.FontProp = New Root.Reports.FontPropMM(fuente, 2, ColorDatos()) 'datos
    ''' <summary>
    ''' The only font with a literal colour, so it does not depend on the colour functions below; at
    ''' 1.2 mm it is the smallest here, under fuenteMediana at 1.5 mm and the 2 mm of the rest.
    ''' </summary>
    Private fuenteMinima As Root.Reports.FontProp = New Root.Reports.FontPropMM(fuente, 1.2, Color.Black)
    Private fuenteMediana As Root.Reports.FontProp = New Root.Reports.FontPropMM(fuente, 1.5, ColorContenido())
    ''' <summary>
    ''' White fill tied to reporte; filling a shape with it covers whatever was drawn beneath it on
    ''' the page.
    ''' </summary>
    Private brochaBlanca As Root.Reports.BrushProp = New Root.Reports.BrushProp(reporte, Color.White)
    ''' <summary>
    ''' Line width 0.2, with its colour taken once from ColorPluma while the module
    ''' initializes.
    ''' </summary>
    Private pluma As Root.Reports.PenProp = New Root.Reports.PenProp(reporte, 0.2, ColorPluma())
    Private archivo As FileStream
    Private longitudFolio As Integer
    Private numeroHoja As Integer = 0
    Private contador3 As Integer = 0
    Private cerosFolio As Integer
    Private datos As DataSet
    Private bandera As Boolean
    Private timbre As XMLGenerador.TimbreFiscalDigital

    ''' <summary>
    ''' Receives the output folder and the file name separately, plus the data set and the digital
    ''' stamp; copia is optional and defaults to False, so callers that leave it out get False.
    ''' </summary>
    Public Sub GenerarPDF(ByVal ruta As String, ByVal nombreArchivo As String, ByVal datosReporte As Data.DataSet, ByVal timbreFiscal As XMLGenerador.TimbreFiscalDigital, Optional ByVal copia As Boolean = False)

    End Sub

    Public Sub NkUsTY8pKw()
    End Sub
    Public Sub HXCsEIy0Kn()
    End Sub
    ''' <summary>
    ''' A function that never assigns its result returns the type's default, so this gives 0 for any
    ''' texto, including Nothing or an empty string.
    ''' </summary>
    Private Function ObtenerValor(ByVal texto As String) As Integer
    End Function
    Public Sub I1nsQy7fkR()
    End Sub
    Public Sub maisGHS6FN()
    End Sub
    Public Sub ioAsadiCgj()
    End Sub
    Public Sub InksZKelJd(ByVal indice As Integer)
    End Sub
    Public Sub xFAs1GdcIR()
    End Sub
    ''' <summary>
    ''' Called by the initializers of fuenteBase, fuenteContenido and fuenteMediana while the module
    ''' initializes, before any other member runs, so it must not rely on fields declared after
    ''' those fonts, which are still Nothing or zero then. With no Return it yields the default
    ''' Color value, Color.Empty.
    ''' </summary>
    Friend Function ColorContenido() As Color
    End Function
    ''' <summary>
    ''' Supplies only the colour of fuenteTitulos, read a single time during module initialization.
    ''' </summary>
    Friend Function ColorTitulos() As Color
    End Function
    ''' <summary>
    ''' Supplies only the colour of fuenteDatos, read a single time during module initialization.
    ''' </summary>
    Friend Function ColorDatos() As Color
    End Function
    ''' <summary>
    ''' Supplies the colour of the pen pluma rather than of any font.
    ''' </summary>
    Friend Function ColorPluma() As Color
    End Function



#Region "Clon"

    ''' <summary>
    ''' Returns True on every call, so a caller that branches on it always takes the True path.
    ''' </summary>
    Friend Function orUHyNjI1pFrc9KByAX() As Boolean
        Return True
    End Function
    ''' <summary>
    ''' Also returns True on every call, with no input that could change it.
    ''' </summary>
    Friend Function mPhRXkjzfX7mZJmQOIb() As Boolean
        Return True
    End Function
    ''' <summary>
    ''' In this region, every function declared As Object that never assigns a result returns
    ''' Nothing, so callers must handle Nothing before using the value.
    ''' </summary>
    Friend Function E71j5L0HwUkJTktylGN(ByVal valor As Object, ByVal valor2 As Object) As Object
    End Function
    Friend Sub dYfNjD0NiCxoQYYqVYS(ByVal valor As Object)
    End Sub
    Friend Function nKLGJ30gIF8ivQaH2Yi(ByVal valor As Object) As Object
    End Function
    ''' <summary>
    ''' Takes a MsgBoxStyle and returns a MsgBoxResult, the types of a message-box call; since no
    ''' result is assigned it returns that enumeration's default value, 0, for every input.
    ''' </summary>
    Friend Function HHv8070ajBOWndkXlRo(ByVal valor As Object, ByVal estilo As Microsoft.VisualBasic.MsgBoxStyle, ByVal valor3 As Object) As Microsoft.VisualBasic.MsgBoxResult
    End Function
    Friend Sub WlrGJt0sAYbYc60CcP3()
    End Sub
    Friend Sub hJCVqx0K1FnJwXM9DCs()
    End Sub
    Friend Function imgjTJ0iGTjH1HlJnRF(ByVal valor As Object, ByVal valor2 As Object) As Object
    End Function
    Friend Function E895e50XSTUEBJBf1gF() As Object
    End Function
    Friend Function kKnlKi0b5YeIHB2G6pL(ByVal valor As Object) As Object
    End Function
    Friend Function y0x3xM0diNk7tStVomp(ByVal valor As Object) As Object
    End Function
    Friend Function MtWyhX025vfGTeieSKy(ByVal valor As Object) As Object
    End Function
    Friend Function fcBoS30RNl7PvvxmaLA(ByVal valor As Integer) As Object
    End Function
    Friend Function Qu2fTx07NXyK8BxEywx(ByVal valor As Object, ByVal valor2 As Object) As Object
    End Function
    ''' <summary>
    ''' comparacion chooses between CompareMethod.Binary, which compares exact character codes, and
    ''' CompareMethod.Text, which ignores case; the Integer result is 0 for any arguments.
    ''' </summary>
    Friend Function MaEAJg0kdXxNp5mfxUt(ByVal valor As Object, ByVal valor2 As Object, ByVal valor3 As Integer, ByVal comparacion As Microsoft.VisualBasic.CompareMethod) As Integer
    End Function
    ''' <summary>
    ''' Returns True for any valor, Nothing included, so it never rejects an input.
    ''' </summary>
    Friend Function XGjYAw0hoH6YjAW3eWb(ByVal valor As Object) As Boolean
        Return True
    End Function
    Friend Sub yIS0Zp01IhyKKeAYAwu(ByVal valor As Object, ByVal valor2 As Object)
    End Sub
    Friend Function eO59Lu0rMC24c7RWEfO(ByVal valor As Object) As Object
    End Function
    Friend Function KqQSZx0meAtYaDEblbF(ByVal valor As Object, ByVal valor2 As Object) As Object
    End Function
    Friend Function Su6PUI0JSKFPDFejqFo(ByVal valor As Object) As Object
    End Function
    ''' <summary>
    ''' Integer results that are never assigned come back as 0, so here and in the other Integer
    ''' functions of this region every valor gives 0.
    ''' </summary>
    Friend Function wjBrVX0Mpvnvoo0ecyl(ByVal valor As Object) As Integer
    End Function
    Friend Function IMjh0a0VZgAWonYbDx2(ByVal valor As Object) As Integer
    End Function
    Friend Sub en6B9Q0O36UIW0fjN82()
    End Sub
    Friend Sub M2rjtc0PbiFTuWZ5rPD()
    End Sub
    Friend Sub qoWvBV0pF1ivUIWtTTF()
    End Sub
    Friend Sub jxkGP70q43AXhMW6dhQ(ByVal valor As Object)
    End Sub
    Friend Sub a93x4h05aXwwE5vAk5L(ByVal valor As Object, ByVal valor2 As Object)
    End Sub
    Friend Function S4RAcj0tXZ4ZKciP6T4(ByVal valor As Object) As Object
    End Function
    Friend Sub pUxQAr0Tj8taGQ4WtEx(ByVal valor As Object, ByVal valor2 As Double, ByVal valor3 As Double, ByVal valor4 As Object)
    End Sub
    Friend Function vZ272x0eYuVWDMqSVqm(ByVal valor As Object, ByVal valor2 As Integer) As Object
    End Function
    Friend Function ACtbPb0yvg95jqR3OGn(ByVal valor As Object, ByVal valor2 As Object) As Object
    End Function
    Friend Function auQIqp0EHVtBlrsCFlP(ByVal valor As Object) As Object
    End Function
    ''' <summary>
    ''' True for any valor, as with XGjYAw0hoH6YjAW3eWb.
    ''' </summary>
    Friend Function b0wEb20f8ZO29luplQ5(ByVal valor As Object) As Boolean
        Return True
    End Function
    Friend Function sEwL7C0jo8CFHcXdlyQ(ByVal valor As Object) As Integer
    End Function
    Friend Function ShOPpZ00myJXa6tETO7(ByVal valor As Object, ByVal valor2 As Integer) As Object
    End Function
    Friend Function RlCM1l0QjEhWCaF0BmH(ByVal valor As Object, ByVal valor2 As Integer) As Object
    End Function
    Friend Function CE97hg06AtZ2lxyvpf6(ByVal valor As Object, ByVal valor2 As Object, ByVal valor3 As Boolean) As Integer
    End Function
    Friend Function VeqEqf03kFSoH0276l6(ByVal valor As Object) As Integer
    End Function
    Friend Function AHXfUv08sexOp3dL0rU(ByVal valor As Object) As Object
    End Function
    Friend Function dhvFq00SLNmgQ6mfwId(ByVal valor As Object) As Object
    End Function
    Friend Sub Iy0Ov70xG8dKQWgb3Hl(ByVal valor As Object, ByVal valor2 As Double, ByVal valor3 As Double, ByVal valor4 As Object)
    End Sub
    Friend Function oRpRBq0u04maHhUPBsS(ByVal valor As Object, ByVal valor2 As Integer, ByVal valor3 As Integer) As Object
    End Function
    Friend Function FBQQ2B0nUb8a6kZY03B(ByVal valor As Object, ByVal valor2 As Object) As Object
    End Function
    ''' <summary>
    ''' The Decimal result is 0 for any valor, the same as from vogVOm0zUhm2EiAmlqM.
    ''' </summary>
    Friend Function F4fqUe097m1Q5p5yxLt(ByVal valor As Object) As Decimal
    End Function
    Friend Function NQnF0A0W3n8Br51mEFd(ByVal valor As Integer, ByVal valor2 As Object, ByVal valor3 As Object, ByVal comparacion As Microsoft.VisualBasic.CompareMethod) As Integer
    End Function
    Friend Function mTB7Nn0BCenym66Pfpk(ByVal valor As Object) As Object
    End Function
    Friend Sub VPwXTv0Yubl76YZ6kLL(ByVal valor As Integer)
    End Sub
    Friend Sub kvZ7Xt0Cb3dlx0fimxo()
    End Sub
    Friend Function yQlrv50Gsr0xt4j9RRo(ByVal valor As Object) As Object
    End Function
    Friend Function jGtbok0lFmRiwUDMXN5(ByVal valor As Object) As Object
    End Function
    Friend Function i2qGEM0LQJXMZXLw2Sb(ByVal valor As Object) As Object
    End Function
    Friend Function JO7CQm0DSwvdaqbTnVd(ByVal valor As Object, ByVal valor2 As Object) As Object
    End Function
    Friend Function c89IUV0ZeIu9AO0mprW(ByVal valor As Object) As Object
    End Function
    ''' <summary>
    ''' True regardless of valor.
    ''' </summary>
    Friend Function zKxKgO0vZIRaAtfsiEA(ByVal valor As Object) As Boolean
        Return True
    End Function
    Friend Function gTQ0B80FWeYUHIJxNyO(ByVal valor As Object, ByVal tipo As Type, ByVal valor3 As Object, ByVal valor4 As Object, ByVal valor5 As Object, ByVal valor6 As Object, ByVal valor7 As Object) As Object
    End Function
    ''' <summary>
    ''' Returns True whatever valor, valor2 and the valor3 flag hold, so the flag has no effect on
    ''' the result.
    ''' </summary>
    Friend Function FJyutn0AxKiiD3L5fKG(ByVal valor As Object, ByVal valor2 As Object, ByVal valor3 As Boolean) As Boolean
        Return True
    End Function
    Friend Function bFPpEI0waPPD4r8gKZc(ByVal valor As Object, ByVal valor2 As Object) As Object
    End Function
    Friend Function t8BugA0IivUiS5xEwkF(ByVal valor As Object) As Integer
    End Function
    Friend Function vogVOm0zUhm2EiAmlqM(ByVal valor As Object) As Decimal
    End Function
    Friend Function oepHjnQcGMXj9qaScqS(ByVal valor As Object, ByVal valor2 As Object) As Object
    End Function
    Friend Function enSccjQ4A13aRbgPthE(ByVal valor As Object, ByVal valor2 As Object, ByVal valor3 As Object, ByVal valor4 As Object) As Object
    End Function
    Friend Function uJQLCtQoFcL6NVaYOoJ(ByVal valor As Object) As Object
    End Function
    ''' <summary>
    ''' Also True in every case, whatever the valor3 flag is.
    ''' </summary>
    Friend Function Cu74hDQUPvijVn7b2Gq(ByVal valor As Object, ByVal valor2 As Object, ByVal valor3 As Boolean) As Boolean
        Return True
    End Function
    Friend Function Gl9DUoQH6bSAaBxXv1J(ByVal valor As Object) As Object
    End Function
    Friend Function FF0BoHQNQ93gaYfDtw1(ByVal valor As Object) As Object
    End Function
    ''' <summary>
    ''' Declared to return the generated ComprobanteImpuestosTrasladoImpuesto type; with no
    ''' assignment it gives that type's default value for any valor.
    ''' </summary>
    Friend Function DLIMeVQgFTnWjGqZ5iE(ByVal valor As Object) As XMLGenerador.cfdv32.ComprobanteImpuestosTrasladoImpuesto
    End Function
    Friend Function jBxnxcQaqvlyRj3JO9R(ByVal valor As Object) As Object
    End Function
    Friend Function j2f7g2QssAA1OnJEpmE(ByVal valor As Object) As Object
    End Function
    Friend Function qrIH6iQKUJ5swGmXpvV(ByVal valor As Object) As Object
    End Function
    Friend Function cu9L4YQilIeiPjblvaJ(ByVal valor As Object) As Object
    End Function
    ''' <summary>
    ''' The Double result is 0.0 for any valor.
    ''' </summary>
    Friend Function dhPTpQQXCwtpe2a4gvR(ByVal valor As Object) As Double
    End Function
    Friend Function No1Jb7Qb4v225ofJZyu(ByVal valor As Object) As Object
    End Function
    Friend Function pUxIesQdwxuuCBPrRy1(ByVal valor As Object) As Object
    End Function
    Friend Function AGO6FfQ2ZaTiuNJ1Emh(ByVal valor As Object) As Object
    End Function
    Friend Function hje7o1QRVHg1J6fdcgQ(ByVal valor As Object) As Object
    End Function
    Friend Function pg3DNEQ70JjAD2CEUuA(ByVal valor As Object) As Object
    End Function
    Friend Function LqlNgVQk9l1HrH89Fd2(ByVal valor As Object) As Object
    End Function
    Friend Function AWOPbWQhFPdsC8aHDO4(ByVal valor As Object) As Object
    End Function
    Friend Function mSY49hQ1mBYHfeHy9BR(ByVal valor As Object) As Object
    End Function
    Friend Function qamaKdQriYMJlhTarNA(ByVal valor As Object, ByVal valor2 As Object, ByVal valor3 As Object) As Object
    End Function
    Friend Function zGiOnmQmWsWrnTs7vJR(ByVal valor As Object) As Object
    End Function
    Friend Function RX25UlQJTTsALfQAnH4(ByVal valor As Object) As Object
    End Function
    Friend Function xAnUYRQMHV7mqejVdFe(ByVal valor As Object) As Object
    End Function
    Friend Function RMQIwwQV7NXXIdOGTbI(ByVal valor As Object) As Object
    End Function
    Friend Function EZgHt2QOLJ1TPUCtM4n(ByVal valor As Object) As Object
    End Function
    Friend Function AVPxb1QPPtRJjby7n0r(ByVal valor As Object) As Object
    End Function
    Friend Function ue61cMQpuFFkBjvc0LB(ByVal valor As Object) As Object
    End Function
    Friend Function I0GXSxQqtYRZejlMWml(ByVal valor As Object) As Object
    End Function
    Friend Function M2rlpTQ5JDo7qSXgIcW(ByVal valor As Object) As Object
    End Function
    Friend Function R7cRRKQtEBRGOAJspsw(ByVal valor As Object) As Object
    End Function
    Friend Function hd619UQTiHBpNUpXwZH(ByVal valor As Object) As Object
    End Function
    Friend Function a23laqQeIVtMKI0d2aC(ByVal valor As Object) As Object
    End Function
    Friend Function Lut0ZsQyIF57p8Y0UAj(ByVal valor As Object) As Object
    End Function
    Friend Function xYVuwTQEwyFmkdXRX6A(ByVal valor As Object) As Object
    End Function
    Friend Function vk11GmQfZQivHxqhqy6(ByVal valor As Object) As Object
    End Function
    Friend Function Lek4uiQjLCYfm2Rqlna(ByVal valor As Object) As Object
    End Function
    Friend Function Q2QeFTQ0PacNad7qJ7u(ByVal valor As Object) As Object
    End Function
    Friend Sub PWvQ9kQQo6YhXEP3gZ4(ByVal valor As Object, ByVal valor2 As Double, ByVal valor3 As Double, ByVal valor4 As Object)
    End Sub
    ''' <summary>
    ''' With no assignment the result is the default Date, Date.MinValue, for any valor.
    ''' </summary>
    Friend Function JStmckQ63rWDEOHAhf7(ByVal valor As Object) As Date
    End Function
    Friend Function DSYemtQ3uCFjv6bQYtO(ByVal valor As Object) As Object
    End Function
    ''' <summary>
    ''' True for any arguments, the valor3 flag included.
    ''' </summary>
    Friend Function DRvS95Q87ax30w7tPkM(ByVal valor As Object, ByVal valor2 As Object, ByVal valor3 As Boolean) As Boolean
        Return True
    End Function
    Friend Function IZLhtxQSrnKMZ9GmQ4E(ByVal valor As Object) As Object
    End Function
    Friend Function UvUxcbQxE5svnlH28KW(ByVal valor As Object) As Object
    End Function
    ''' <summary>
    ''' Like the other Object functions in this region, it returns Nothing for any valor.
    ''' </summary>
    Friend Function GSoUdmQuLKGLr9CltQN(ByVal valor As Object) As Object
    End Function
#End Region

End Module

End Namespace

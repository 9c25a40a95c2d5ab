Imports System.IO
Imports System.Text
Imports Root.Reports
Imports System.Reflection
Imports XMLGenerador.cfdv32
Namespace ImpresionCfdi32
Friend Module ImpresionCFDI

    Dim selectorTexto As String = CStr("aEmUTR1Et1")

    Friend leectortexto As StreamReader
    Dim StringSel As String

    Friend texto_carateristica As String
    ''' <summary>
    ''' Starts empty and is shared across the module, so text appended by one routine stays visible
    ''' to the others until it is cleared.
    ''' </summary>
    Friend resultNeto As New StringBuilder("")
    Friend errorcodigo As String

    Friend ConProce As Integer
    Dim Letras As New XMLGenerador.Letras()
    Dim cfdiLines As Integer = 0
    Dim counter As Integer = 0
    Public sComprobante As New Comprobante()

    ''' <summary>
    ''' Declared with an upper bound of 0, so it holds exactly one Page slot until it is resized.
    ''' </summary>
    Dim Paginas(0) As Page
    ''' <summary>
    ''' The font, brushes and pens below are all bound to this report, so they must be declared
    ''' after it. PdfFormatter makes its output PDF.
    ''' </summary>
    Dim reporte As New Report(New PdfFormatter())

    Dim Fuente As New FontDef(reporte, FontDef.StandardFont.Helvetica)
    ''' <summary>
    ''' FontPropMM sizes are in millimetres, so these fonts are 2, 1 or 1.5 mm high and most differ
    ''' only by colour.
    ''' </summary>
    Dim fnt_CabeceraTitulo As FontProp = New FontPropMM(Fuente, 2, Color.Black)
    Dim fnt_CabeceraTitulo2 As FontProp = New FontPropMM(Fuente, 2, Color.Black)
    Dim fnt_tabla_titulo As FontProp = New FontPropMM(Fuente, 2, Color.DarkBlue)
    Dim fnt_RegEmi As FontProp = New FontPropMM(Fuente, 2, Color.White)
    Dim fnt_RegRec As FontProp = New FontPropMM(Fuente, 1, Color.Black)
    Dim fnt_Conceptos As FontProp = New FontPropMM(Fuente, 1.5, Color.Black)

    Dim brGray As New BrushProp(reporte, Color.LightGray)
    Dim pnGray As New PenProp(reporte, 0.2, Color.Gray)

    Dim File1 As FileStream
    Dim numPages As Integer
    Dim jumpPageMark As Integer = 0
    Dim jumpPage As Integer = 0
    Dim xmljmp As Integer

    Dim ms As DataSet
    Dim Resolucion_Stretch As Boolean
    Dim Timbre As XMLGenerador.TimbreFiscalDigital



    ''' <summary>
    ''' Strech_Density is optional and is False when the caller omits it.
    ''' </summary>
    Public Sub importPrint(ByVal archivo As String, ByVal NombreDefault As String, ByVal TextoCadOrigComplem As DataSet, ByVal datostimbre As XMLGenerador.TimbreFiscalDigital, Optional ByVal Strech_Density As Boolean = False)

    End Sub
    Public Sub Iniciar()

    End Sub
    Public Sub GenerarReporte()

    End Sub
    ''' <summary>
    ''' Returns 0 for every input, including Nothing.
    ''' </summary>
    Private Function buscar(ByVal texto As String) As Integer
        Return 0
    End Function

    ''' <summary>
    ''' Like buscar, it yields 0 whatever text is passed.
    ''' </summary>
    Private Function buscarPart(ByVal texto As String) As Integer
        Return 0
    End Function

    Public Sub Erase_Part()


    End Sub

    Public Sub Erase_Full()
    End Sub

    Public Sub Erase_Page()
    End Sub


    Public Sub jumpLine(ByVal lines As Integer)

    End Sub

    Public Sub checkLastCabeceraLine()

    End Sub
End Module
End Namespace

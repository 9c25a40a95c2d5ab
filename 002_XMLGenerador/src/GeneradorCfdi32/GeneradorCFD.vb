Imports System.Data.SqlClient
Imports System.Xml.Serialization
Imports System.IO
Imports System.Math
Imports System.Net.Mail
Imports Root.Reports
Imports XMLGenerador

Namespace GeneradorCfdi32
''' <summary>
''' Keeps one process-wide set of state for building a CFDI invoice and printing it with Report.NET:
''' the comprobante object, working counters, and one PDF report with the fonts, brush and pen bound
''' to it. Field initializers run in declaration order before Sub New, so the report exists before
''' the fonts, brush and pen that take it. The color functions are read only once, at that time.
''' Every caller shares these fields, so values left by one invoice stay until something resets
''' them.
''' </summary>
Module GeneradorCFD

    Private rutaTemporal As String = CStr(ObtenerRutaTemporal())
    Friend fileReader As StreamReader
    Private rutaTrabajo As String

#Region "GenerarCFDI"

    ''' <summary>
    ''' A module's Sub New is its shared constructor: it runs once, on first use of any member and
    ''' after all field initializers, so InicializarRutas sees rutaTemporal already set.
    ''' </summary>
    Sub New()
        InicializarRutas()
    End Sub

    Friend cadena As String
    Friend sbCadena As New Text.StringBuilder("")

    Friend textoResultado As String
    Friend contador As Integer
    Private conversorLetras As New Letras
    Private indice As Integer = 0


    Private contadorLineas As Integer = 0

    Public comprobanteCfdi As New cfdv32.Comprobante

#End Region

    ''' <summary>
    ''' The upper bound is 0, so the array holds one slot, which starts as Nothing.
    ''' </summary>
    Private paginas() As Page = New Page(0) {}
    Private reporte As Report = New Report(New PdfFormatter)
    ''' <summary>
    ''' Needs reporte declared above it, because moving this line earlier would pass Nothing to the
    ''' constructor.
    ''' </summary>
    Private fuenteBase As New FontDef(reporte, FontDef.StandardFont.Helvetica)
    Private fuenteTexto As FontProp = New Root.Reports.FontPropMM(fuenteBase, 2, ColorTexto())
    Private fuenteEncabezado As FontProp = New Root.Reports.FontPropMM(fuenteBase, 2, ColorTexto())
    Private fuenteAzul As FontProp = New Root.Reports.FontPropMM(fuenteBase, 2, System.Drawing.Color.DarkBlue)
    Private fuenteDetalle As FontProp = New Root.Reports.FontPropMM(fuenteBase, 2, ColorDetalle())
    ''' <summary>
    ''' FontPropMM takes the size in millimetres, so this font prints at 1 mm against 2 mm for the
    ''' fonts above.
    ''' </summary>
    Private fuenteChica As FontProp = New Root.Reports.FontPropMM(fuenteBase, 1, System.Drawing.Color.Black)
    Private fuenteMediana As FontProp = New Root.Reports.FontPropMM(fuenteBase, 1.5, System.Drawing.Color.Black)
    Private brochaRelleno As Root.Reports.BrushProp = New Root.Reports.BrushProp(reporte, ColorRelleno())
    Private plumaLinea As Root.Reports.PenProp = New Root.Reports.PenProp(reporte, 0.2, ColorLinea())

    Private archivoPdf As System.IO.FileStream
    Private posicionActual As Integer
    Private renglonActual As Integer = 0
    Private paginaActual As Integer = 0
    Private totalRenglones As Integer
    Private datos As DataSet
    Private generarPdf As Boolean
    Private timbre As TimbreFiscalDigital

    Sub GenerarCFD(cliente As String, rutaXml As String, dsDatos As DataSet, timbreFiscal As TimbreFiscalDigital, Optional crearArchivoPdf As Boolean = False)

    End Sub


    Sub CrearPdf()
        'Crear archivo PDF

    End Sub

    Sub CargarFolios()

    End Sub

#Region "GenerarCFDI"




#End Region

    Private Function ObtenerNumero(texto As String) As Integer

    End Function

    Sub Procesar()

    End Sub

    Sub Limpiar()

    End Sub

#Region "LetrasNumero"
    Sub ConvertirLetras()
    End Sub
#End Region

    Sub EstablecerPagina(numero As Integer)

    End Sub

#Region "GenerarArchivos"


    Sub CrearArchivo()
        'Crear archivo PDF

    End Sub

#End Region

#Region "MergeConPlantilla"


#End Region

#Region "FuncionesReportesProteus3"
    Friend Sub InicializarRutas()
    End Sub

    Friend Function ObtenerRutaTemporal() As Object
        Return Nothing
    End Function
    ''' <summary>
    ''' Read only while the font fields initialize, so a change here takes effect only at module
    ''' initialization.
    ''' </summary>
    Friend Function ColorTexto() As System.Drawing.Color
        Return System.Drawing.Color.Black
    End Function
    Friend Function ColorDetalle() As System.Drawing.Color
        Return System.Drawing.Color.Black
    End Function
    Friend Function ColorRelleno() As System.Drawing.Color
        Return System.Drawing.Color.LightGray
    End Function
    Friend Function ColorLinea() As System.Drawing.Color
        Return System.Drawing.Color.Black
    End Function

#End Region

End Module
End Namespace

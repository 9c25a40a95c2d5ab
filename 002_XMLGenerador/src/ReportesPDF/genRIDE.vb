Imports Root.Reports
Imports System.IO
Imports System.Text
Imports XMLGenerador


Namespace ReportesPDF
''' <summary>
''' Shared state for a single PDF printout, kept in module-level fields that the report-drawing code
''' reads and changes. The PDF document is created when the module loads. The font definition, text
''' styles, brush and pen are all bound to that document, so they belong to it alone. Several fields
''' are flags that drawing steps set to avoid repeating work, such as printing the recipient data or
''' adding the CBB image twice.
''' </summary>
Friend Module GenRIDE
    Dim reporte As Report = New Report(New PdfFormatter) 'Variable que va a manejar el PDF
    Dim pagina As Page 'Página en la que se van a dibujar los elementos
    Dim paginasCalculadas As Boolean = False 'Indica si ya se calcularon las páginas del PDF
    Dim imprimiendoHijos As Boolean = False 'Controla la impresión de conceptos del documento con hijos
    Dim interlineado1 As Integer = 75 '%
    Dim interlineado2 As Integer = 75 '%
    Friend lectorCadena As StreamReader 'Variable que va a leer en los datos en el stream de salida del XSLT
    Dim cadenaTexto As String '  Para almacenar el string
    Friend cadenaOriginal As StringBuilder = New StringBuilder("") 'Variable que va a almacenar todos los valores de la cadena
    Dim datos As DataSet 'DataSet en el que se van depositar los datos de la cadena para dibujarlos en el reporte
    Dim receptorImpreso As Boolean 'Controla si ya están impresos los datos del receptor
    Dim timbre As TFDv11.TimbreFiscalDigital 'Objeto que va a contener a los datos del timbre
    Dim letras As Letras = New Letras 'Objeto que va a convertir los montos numéricos a letras
    Public comprobante As cfdv33.Comprobante = New cfdv33.Comprobante 'Objeto que va a contener a la cadena original
    Dim imagenCBB As FileStream 'Variable que va a contener la imagen del CBB
    Dim imagenCBBAgregada As Boolean 'Valida si ya ha sido agregada la imagen del CBB
    ''' <summary>
    ''' Module fields initialize in the order they are declared, so reporte must stay above this
    ''' line. Every text style below comes from this one Courier definition.
    ''' </summary>
    Dim fuente As FontDef = New FontDef(reporte, FontDef.StandardFont.Courier)
    Dim fuenteNegra As FontProp = New FontPropMM(fuente, 1.5, Color.Black) 'Estilo para los textos
    ''' <summary>
    ''' This style has the same settings as fuenteNegra but is a separate object, so either can be
    ''' restyled without affecting the other.
    ''' </summary>
    Dim fuenteNegra2 As FontProp = New FontPropMM(fuente, 1.5, Color.Black) 'Estilo para los textos
    Dim fuenteAzul As FontProp = New FontPropMM(fuente, 1.5, Color.DarkBlue) 'Estilo para los textos
    Dim fuenteRoja As FontProp = New FontPropMM(fuente, 1.5, Color.Red) 'Estilo para los textos
    ''' <summary>
    ''' FontPropMM sizes are in millimetres, so this small style is half the 1.5 mm height of the
    ''' main text styles.
    ''' </summary>
    Dim fuenteChica As FontProp = New FontPropMM(fuente, 0.75, Color.Black) 'Estilo para los textos
    Dim fuenteMediana As FontProp = New FontPropMM(fuente, 1.0, Color.Black) 'Estilo para los textos
    Dim brochaBlanca As BrushProp = New BrushProp(reporte, Color.White)
    Dim plumaBorde As PenProp = New PenProp(reporte, 0.2, Color.Black)
End Module
End Namespace

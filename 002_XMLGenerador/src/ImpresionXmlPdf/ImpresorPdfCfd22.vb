Option Explicit On
Option Strict Off

Imports Root.Reports
Imports <xmlns:ns="http://www.sat.gob.mx/cfd/3">
Imports <xmlns:cfdi="http://www.sat.gob.mx/cfd/3">
Imports System.IO
Imports System.Text
Imports Microsoft.VisualBasic.ControlChars
Imports System.Drawing.Printing
Namespace ImpresionXmlPdf
''' <summary>
''' Module members are implicitly Shared, so the report, fonts, buffers and counters below exist
''' once for the whole application and keep their values from one call to the next. Because Option
''' Strict is Off, the helpers that take Object parameters bind their member calls at run time: a
''' missing member raises MissingMemberException instead of a compile error.
''' </summary>
Module ImpresorPdfCfd22

    ' Archivo XML...
    Private archivoXml As String = CStr(ObtenerArchivoXml())

    ' Buffer...
    Friend lectorBuffer As StreamReader
    Private lineaBuffer As String
    Friend OpeHDM0IBQ As String
    ''' <summary>
    ''' Starts as an empty builder. Being module-level, it keeps whatever text was appended earlier
    ''' unless the caller clears it.
    ''' </summary>
    Friend textoAcumulado As StringBuilder = New StringBuilder("")
    Friend V5YLf1912U As String
    Friend TFFLeh1Z6u As Integer

    ''' <summary>
    ''' Created once when the module loads and reused for every conversion, rather than being
    ''' rebuilt per call.
    ''' </summary>
    Private numeroLetras As XMLGenerador.Letras = New XMLGenerador.Letras()
    Private indiceDetalle As Integer = 0
    Private indicePagina As Integer = 0
    ''' <summary>
    ''' Created eagerly, so code that reads it before any invoice is loaded gets an empty
    ''' Comprobante, not Nothing.
    ''' </summary>
    Public comprobanteCfd As XMLGenerador.cfdv22.Comprobante = New XMLGenerador.cfdv22.Comprobante()
    '-----------------------------------------------------------------------------


    '------------------------------------------------
    ' Definición del documento y páginas...
    '------------------------------------------------
    Private paginas(0) As Page
    ''' <summary>
    ''' Must stay declared above the font, brush and pen fields. Module fields initialize in textual
    ''' order, and those constructors receive reporte, so moving this line below them would pass
    ''' them Nothing. The single PdfFormatter-backed report is shared by every page the module
    ''' produces.
    ''' </summary>
    Private reporte As Report = New Report(New PdfFormatter())
    '------------------------------------------------------------------------------------------------------------------------------


    '-----------------------------------------------------------------
    ' Definición de Objetos de Impresión...
    '-----------------------------------------------------------------
    Private fuente As FontDef = New FontDef(reporte, FontDef.StandardFont.Helvetica)
    ''' <summary>
    ''' Helvetica at 2 mm height. The color comes from ColorTexto, which is evaluated once
    ''' at initialization.
    ''' </summary>
    Private fuenteTexto As FontProp = New FontPropMM(fuente, 2, ColorTexto())
    ''' <summary>
    ''' Same definition, height and color source as fuenteTexto, but a separate FontProp instance,
    ''' so changing one does not affect the other.
    ''' </summary>
    Private fuenteTexto2 As FontProp = New FontPropMM(fuente, 2, ColorTexto())
    ''' <summary>
    ''' Unlike the other fonts, this color is fixed in place rather than taken from a helper.
    ''' </summary>
    Private fuenteTitulo As FontProp = New FontPropMM(fuente, 2, Color.DarkBlue)
    Private fuenteResaltada As FontProp = New FontPropMM(fuente, 2, ColorResaltado())
    ''' <summary>
    ''' A 1.5 mm variant for small print; the color source is the same as fuenteTexto.
    ''' </summary>
    Private fuenteChica As FontProp = New FontPropMM(fuente, 1.5, ColorTexto())
    Private fuenteChica2 As FontProp = New FontPropMM(fuente, 1.5, ColorTexto())
    ''' <summary>
    ''' Fill brush bound to the shared report; its color comes from ColorFondo.
    ''' </summary>
    Private brochaFondo As BrushProp = New BrushProp(reporte, ColorFondo())
    ''' <summary>
    ''' Pen of width 0.2. ColorLapiz returns Color.DarkBlue, so lines are drawn in the same
    ''' dark blue as fuenteTitulo.
    ''' </summary>
    Private lapiz As PenProp = New PenProp(reporte, 0.2, ColorLapiz())
    '--------------------------------------------------------------------------------------------------------------------------


    Private archivoPdf As FileStream
    Private totalLineas As Integer
    ''' <summary>
    ''' Both counters start at zero when the module loads. Nothing here resets them, so they carry
    ''' over between documents.
    ''' </summary>
    Private lineaActual As Integer = 0
    Private paginaActual As Integer = 0
    Private totalPaginas As Integer
    Private datos As DataSet

    Public Sub PrepararImpresion(ByVal rutaXml As String, ByVal rutaPdf As String, ByVal datosReporte As DataSet)

    End Sub

    Public Sub he0HrNVVLF()

    End Sub

    Public Sub RUCHvsc4Rq()

    End Sub

    Private Function ObtenerValor(ByVal texto As String) As Integer
        Return 0
    End Function

    Public Sub rEMHO7G1Ax()

    End Sub

    Public Sub KoJHPCHrDM()
    End Sub

    Public Sub pFkHg3ZnL5()

    End Sub

    Public Sub NsMH9PiJ5L(ByVal indice As Integer)

    End Sub

    Public Sub W5lHWbukkP()

    End Sub

    Friend Function ObtenerArchivoXml()
        Return Nothing
    End Function
    Friend Function ColorTexto() As Color
        Return Nothing
    End Function
    Friend Function ColorResaltado() As Color
        Return Nothing
    End Function
    Friend Function ColorFondo() As Color
        Return Nothing
    End Function
    Friend Function ColorLapiz() As Color
        Return Color.DarkBlue
    End Function
    Friend Function rKd5SGCcAqpcMaLirG0() As Boolean
        Return True
    End Function
    Friend Function HXFrGMC4KO5XhJLYHxp() As Boolean
        Return True
    End Function

    ''' <summary>
    ''' Late-bound indexer lookup. clave may be an index or a key, depending on which Item overload
    ''' the collection exposes at run time.
    ''' </summary>
    Friend Function ObtenerElemento(ByVal coleccion As Object, ByVal clave As Object)
        Return coleccion.Item(clave)
    End Function

    ''' <summary>
    ''' Positions a recordset-style object on its first row by calling MoveFirst late-bound. Any
    ''' error from that call propagates to the caller.
    ''' </summary>
    Friend Sub MoverAlPrimero(ByVal registros As Object)
        registros.MoveFirst()
        Return
    End Sub
    ''' <summary>
    ''' Calls a parameterless Fill on the adaptador through late binding and returns whatever that
    ''' call yields.
    ''' </summary>
    Friend Function LlenarAdaptador(ByVal adaptador As Object)
        Return adaptador.Fill()
    End Function

    ''' <summary>
    ''' Shows a modal message box and returns the button the user pressed, for example
    ''' MsgBoxResult.Yes when estilo includes YesNo.
    ''' </summary>
    Friend Function MostrarMensaje(ByVal mensaje As Object, ByVal estilo As MsgBoxStyle, ByVal titulo As Object) As MsgBoxResult
        Return CType(MsgBox(mensaje, estilo, titulo), MsgBoxResult)
    End Function

    Friend Sub BxIj7RCXoX73AqOUNLX()
    End Sub

    Friend Sub hia3xlCboxfguUt669k()
    End Sub

    ''' <summary>
    ''' Returns the field object, not its value, from the record's Fields collection, looked up by
    ''' name or position.
    ''' </summary>
    Friend Function ObtenerCampo(ByVal registro As Object, ByVal campo As Object)
        Return registro.Fields.Item(campo)
    End Function

    Friend Function YNQq92C2TquwNXpJsGn()
        Return Nothing
    End Function

    Friend Function DWavGtCRhvwg49SlY4B(ByVal ruta As Object)
        Return Nothing
    End Function

    Friend Function BBvk9GC7514rcmhuPo5(ByVal valor As Object)
        Return Nothing
    End Function
    Friend Function xW0vjHCkWZlU26U7U9X(ByVal ruta As Object)
        Return Nothing
    End Function

    ''' <summary>
    ''' A negative capacidad makes the StringBuilder constructor throw ArgumentOutOfRangeException.
    ''' Zero is accepted, and the builder grows as text is appended.
    ''' </summary>
    Friend Function CrearStringBuilder(ByVal capacidad As Integer)
        Return New StringBuilder(capacidad)
    End Function
    ''' <summary>
    ''' tipo must hold a System.Type at run time. The conversion follows CType rules, including
    ''' user-defined operators, and fails with InvalidCastException when no conversion exists.
    ''' </summary>
    Friend Function ConvertirATipo(ByVal valor As Object, ByVal tipo As Object)
        Return CTypeDynamic(valor, tipo)
    End Function
    ''' <summary>
    ''' Text such as "True" or "false" converts directly, and numbers map 0 to False and any other
    ''' value to True. Text such as "abc" throws InvalidCastException.
    ''' </summary>
    Friend Function ConvertirABooleano(ByVal valor As Object) As Boolean
        Return CTypeDynamic(Of Boolean)(valor)
    End Function
    ''' <summary>
    ''' For example, ("ABCDEF", 2, 3) gives "CDE". If inicio plus longitud passes the end of texto,
    ''' Substring throws ArgumentOutOfRangeException.
    ''' </summary>
    Friend Function ExtraerSubcadena(ByVal texto As Object, ByVal inicio As Integer, ByVal longitud As Integer)
        Return texto.Substring(inicio, longitud)
    End Function
    ''' <summary>
    ''' Whatever Add returns is discarded; AgregarElementoConResultado makes the same call but hands the
    ''' result back.
    ''' </summary>
    Friend Sub AgregarElemento(ByVal coleccion As Object, ByVal elemento As Object)
        coleccion.Add(elemento)
        Return
    End Sub
    Friend Function oL8TRCCMEr3ZPswZi5M(ByVal valor As Object)
        Return Nothing
    End Function
    ''' <summary>
    ''' Removes leading and trailing white space. A Nothing texto fails at the late-bound call with
    ''' NullReferenceException.
    ''' </summary>
    Friend Function Recortar(ByVal texto As Object)
        Return texto.Trim()
    End Function

    ''' <summary>
    ''' CInt rounds halves to the even integer, so 2.5 becomes 2 and 3.5 becomes 4. Values outside
    ''' the Int32 range throw OverflowException.
    ''' </summary>
    Friend Function ConvertirAEntero(ByVal valor As Object)
        Return CInt(valor)
    End Function

    ''' <summary>
    ''' Walks catalogos.Catalogo.Asentamiento and indexes it by clave. A Nothing link anywhere along
    ''' that chain raises NullReferenceException.
    ''' </summary>
    Friend Function ObtenerAsentamiento(ByVal catalogos As Object, ByVal clave As Object)
        Return catalogos.Catalogo.Asentamiento.Item(clave)
    End Function

    ''' <summary>
    ''' Count is resolved at run time, so any object exposing a Count member works here, whether it
    ''' is a property or a method.
    ''' </summary>
    Friend Function ContarElementos(ByVal coleccion As Object) As Integer
        Return coleccion.Count()
    End Function

    Friend Function ConvertirAEntero2(ByVal valor As Object) As Integer
        Return CInt(valor)
    End Function

    Friend Sub jmLoU0C5JxYZQoRhUdQ()
    End Sub

    Friend Sub EsWQAdCtxXhHiNfrm71()
    End Sub

    Friend Function Lg9Yl2CTdptWJSEU3A2(ByVal ruta As Object)
        Return Nothing
    End Function

    Friend Function BuscarTexto(ByVal texto As Object, ByVal buscado As Object, ByVal inicio As Integer, ByVal comparacion As CompareMethod) As Integer
        Return InStr(inicio, texto, buscado, comparacion)
    End Function
    Friend Sub HHfjr9CyhiIhY4epI90(ByVal objeto As Object)
    End Sub
    ''' <summary>
    ''' Forwards to the page object's DrawCircle, passing the coordinates and trazo unchanged.
    ''' </summary>
    Friend Sub DibujarCirculo(ByVal pagina As Object, ByVal x As Double, ByVal y As Double, ByVal trazo As Object)
        pagina.DrawCircle(x, y, trazo)
        Return
    End Sub

    Friend Function s63CRICfJZyfLO6fQph(ByVal lista As Object, ByVal indice As Integer)
        Return Nothing
    End Function

    ''' <summary>
    ''' Reads one entry of the object's PropertyValues collection, using clave as the key.
    ''' </summary>
    Friend Function ObtenerValorPropiedad(ByVal objeto As Object, ByVal clave As Object)
        Return objeto.PropertyValues.Item(clave)
    End Function
    Friend Function ConvertirABooleano2(ByVal valor As Object) As Boolean
        Return CTypeDynamic(Of Boolean)(valor)
    End Function

    ''' <summary>
    ''' The enumerator starts before the first element, so MoveNext must return True before Current
    ''' is read.
    ''' </summary>
    Friend Function ObtenerEnumerador(ByVal coleccion As Object)
        Return coleccion.GetEnumerator()
    End Function

    Friend Function C9DQ98C6FJl7Jexeswx(ByVal lista As Object, ByVal indice As Integer)
        Return Nothing
    End Function

    ''' <summary>
    ''' Indexes the MedidaTasa collection of the given object.
    ''' </summary>
    Friend Function ObtenerMedidaTasa(ByVal objeto As Object, ByVal indice As Integer)
        Return objeto.MedidaTasa.Item(indice)
    End Function

    Friend Function yPEhj1C8ij3i2e1Y37A(ByVal texto As Object, ByVal buscado As Object, ByVal bandera As Boolean) As Integer
        Return 0
    End Function
    ''' <summary>
    ''' Forwards the rotation and offset to the target's RotateAndTranslate. angulo is passed
    ''' through exactly as received.
    ''' </summary>
    Friend Sub RotarYTrasladar(ByVal objeto As Object, ByVal x As Double, ByVal y As Double, ByVal angulo As Object)
        objeto.RotateAndTranslate(x, y, angulo)
        Return
    End Sub

    Friend Function VXXgnuCxiL1KvqGqHX0(ByVal valor As Object)
        Return Nothing
    End Function

    ''' <summary>
    ''' Same chain pattern as ObtenerAsentamiento, but it reads the TipoImpuesto catalog.
    ''' </summary>
    Friend Function ObtenerTipoImpuesto(ByVal catalogos As Object, ByVal clave As Object)
        Return catalogos.Catalogo.TipoImpuesto.Item(clave)
    End Function
    Friend Function ConvertirAEnteroComoDecimal(ByVal valor As Object) As Decimal
        Return CInt(valor)
    End Function

    ''' <summary>
    ''' InStr is 1-based and returns 0 when buscado is absent. For example, InStr(3, "ABCABC", "A",
    ''' ...) gives 4, and an inicio below 1 throws ArgumentException.
    ''' </summary>
    Friend Function BuscarTextoDesde(ByVal inicio As Integer, ByVal texto As Object, ByVal buscado As Object, ByVal comparacion As CompareMethod) As Integer
        Return InStr(inicio, texto, buscado, comparacion)
    End Function
    Friend Function ConvertirAEntero3(ByVal valor As Object) As Integer
        Return CInt(valor)
    End Function

    Friend Sub ToDUa0CBO7M5t2ajWhu()

    End Sub

    Friend Function dB6R3BCYtG9sPMYd3BX(ByVal valor As Object)
        Return Nothing
    End Function
    Friend Sub SKqckbCCHWYWOyXH6mE(ByVal valor As Integer)
        Return
    End Sub
    Friend Sub YXvL7XCGCwZ3oGGwp1J()

        Return
    End Sub

    Friend Function qA3XHqClp9yJgDnUHqM(ByVal valor As Object)
        Return Nothing
    End Function
    Friend Function RRD603CLmOdykdFfqMu(ByVal texto As Object, ByVal inicio As Object, ByVal bandera As Boolean)
        Return Nothing
    End Function

    ''' <summary>
    ''' Returns what the collection's Add returns; for an IList, that is the index of the new
    ''' element.
    ''' </summary>
    Friend Function AgregarElementoConResultado(ByVal coleccion As Object, ByVal elemento As Object)
        Return coleccion.Add(elemento)
    End Function

    Friend Function ConvertirABooleano3(ByVal valor As Object) As Boolean
        Return CTypeDynamic(Of Boolean)(valor)
    End Function

    Friend Function R885aJCvZY2fNkA5XSE(ByVal objeto As Object, ByVal tipo As System.Type, ByVal argumento1 As Object, ByVal argumento2 As Object, ByVal argumento3 As Object, ByVal argumento4 As Object, ByVal argumento5 As Object)
        Return Nothing
    End Function

    Friend Function NnW0aCCFEOYTVUCPdCS(ByVal texto1 As Object, ByVal texto2 As Object, ByVal bandera As Boolean) As Boolean
        Return True
    End Function

    ''' <summary>
    ''' Picks one entry from the emisor's RegimenFiscal collection. ObtenerRegimenesFiscales returns the
    ''' whole collection instead.
    ''' </summary>
    Friend Function ObtenerRegimenFiscal(ByVal emisor As Object, ByVal indice As Object)
        Return emisor.RegimenFiscal.Item(indice)
    End Function

    Friend Function ConvertirAEntero4(ByVal valor As Object) As Integer
        Return CInt(valor)
    End Function

    ''' <summary>
    ''' Goes through Receptor before indexing CuentaPredial, so a comprobante without a Receptor
    ''' fails with NullReferenceException.
    ''' </summary>
    Friend Function ObtenerCuentaPredialReceptor(ByVal comprobante As Object, ByVal indice As Object)
        Return comprobante.Receptor.CuentaPredial.Item(indice)
    End Function

    ''' <summary>
    ''' Returns the concept's CuentaPredial as a whole. The accessors that follow read one concept
    ''' property each through late binding.
    ''' </summary>
    Friend Function ObtenerCuentaPredialConcepto(ByVal concepto As Object)
        Return concepto.CuentaPredial
    End Function

    Friend Function xdwxUrGc4V101XpsXrX(ByVal texto1 As Object, ByVal texto2 As Object, ByVal bandera As Boolean) As Boolean
        Return True
    End Function

    Friend Function ObtenerInfo(ByVal objeto As Object)
        Return objeto.Info
    End Function

    Friend Function ObtenerClaveProdServ(ByVal concepto As Object)
        Return concepto.ClaveProdServ
    End Function
    Friend Function ObtenerCantidad(ByVal concepto As Object)
        Return concepto.Cantidad
    End Function
    ''' <summary>
    ''' Text is parsed using the current culture, so "12.50" reads as 12.5 only where the period is
    ''' the decimal separator.
    ''' </summary>
    Friend Function ConvertirADecimal(ByVal valor As Object) As Decimal
        Return CType(valor, Decimal)
    End Function
    Friend Function GqtuspGNDut7ljfw2v6(ByVal texto1 As Object, ByVal texto2 As Object, ByVal bandera As Boolean) As Boolean
        Return True
    End Function

    Friend Function ObtenerUnidadMedida(ByVal concepto As Object)
        Return concepto.UnidadMedida
    End Function
    ''' <summary>
    ''' CDbl follows the same culture rules as the Decimal conversion above. Non-numeric text throws
    ''' InvalidCastException.
    ''' </summary>
    Friend Function ConvertirADoble(ByVal valor As Object) As Double
        Return CDbl(valor)
    End Function

    Friend Function ObtenerDescripcionConcepto(ByVal concepto As Object)
        Return concepto.Descripcion
    End Function

    ''' <summary>
    ''' Converts a late-bound value into the typed transfer-tax member of Comprobante. A value that
    ''' cannot convert throws InvalidCastException.
    ''' </summary>
    Friend Function ConvertirATrasladoImpuesto(ByVal valor As Object) As XMLGenerador.cfdv22.ComprobanteImpuestosTrasladoImpuesto
        Return CType(valor, XMLGenerador.cfdv22.ComprobanteImpuestosTrasladoImpuesto)
    End Function

    Friend Function ObtenerClaveUnidad(ByVal concepto As Object)
        Return concepto.ClaveUnidad
    End Function

    Friend Function ObtenerNombre(ByVal objeto As Object)
        Return objeto.Name
    End Function
    Friend Function ObtenerLongitud(ByVal texto As Object)
        Return texto.Length
    End Function
    Friend Function Recortar2(ByVal texto As Object)
        Return texto.Trim
    End Function
    Friend Function ObtenerDocumento(ByVal objeto As Object)
        Return objeto.Documento
    End Function
    ''' <summary>
    ''' Replaces every occurrence, for example Replace("A-B-C", "-", "") gives "ABC". The comparison
    ''' is binary, so it is case-sensitive.
    ''' </summary>
    Friend Function Reemplazar(ByVal texto As Object, ByVal buscado As Object, ByVal reemplazo As Object)
        Return Replace(texto, buscado, reemplazo)
    End Function
    Friend Function ObtenerDescripcion(ByVal objeto As Object)
        Return objeto.Descripcion
    End Function
    ''' <summary>
    ''' Reads the amount paid. ObtenerImportePagado2 reads the same property.
    ''' </summary>
    Friend Function ObtenerImportePagado(ByVal pago As Object)
        Return pago.ImpPagado
    End Function
    Friend Function ObtenerImpuestoTraslado(ByVal traslado As Object)
        Return traslado.Impuesto
    End Function
    Friend Function ObtenerRegimen(ByVal regimen As Object)
        Return regimen.Regimen
    End Function
    Friend Function ObtenerRazonSocial(ByVal empresa As Object)
        Return empresa.Razon_Social
    End Function
    Friend Function ObtenerImportePagado2(ByVal pago As Object)
        Return pago.ImpPagado
    End Function
    ''' <summary>
    ''' Returns the Moneda attribute as stored on the comprobante, without any conversion.
    ''' </summary>
    Friend Function ObtenerMoneda(ByVal comprobante As Object)
        Return comprobante.Moneda
    End Function
    Friend Function ObtenerSerie(ByVal comprobante As Object)
        Return comprobante.Serie
    End Function
    ''' <summary>
    ''' Reads Folio; ObtenerFolio2 reads the same property.
    ''' </summary>
    Friend Function ObtenerFolio(ByVal comprobante As Object)
        Return comprobante.Folio
    End Function

    Friend Function ObtenerRegimenesFiscales(ByVal emisor As Object)
        Return emisor.RegimenFiscal
    End Function
    Friend Function ObtenerTasaOCuota(ByVal traslado As Object)
        ' Returns the traslado's rate or fixed amount exactly as stored, with no conversion to a
        ' number.
        Return traslado.TasaOCuota
    End Function
    Friend Function ObtenerTotalImpuestosTrasladados(ByVal impuestos As Object)
        ' Returns the total of transferred taxes from the impuestos node passed in.
        Return impuestos.TotalImpuestosTrasladados
    End Function

    Friend Function ObtenerImporte(ByVal objeto As Object)
        Return objeto.Importe
    End Function
    ''' <summary>
    ''' Late-bound read of Numero; any object exposing that member can be passed.
    ''' </summary>
    Friend Function ObtenerNumero(ByVal objeto As Object)
        Return objeto.Numero
    End Function

    Friend Function ObtenerFolio2(ByVal comprobante As Object)
        Return comprobante.Folio
    End Function

    Friend Sub maRqHkGTc7nEKlM05KH(ByVal objeto As Object, ByVal x As Double, ByVal y As Double, ByVal valor As Object)
    End Sub

    Friend Function QXASwwGea7y3IShwAPj(ByVal valor As Object)
        Return Nothing
    End Function
    Friend Function b91dM9Gy3X2oBOxSaPG(ByVal valor As Object)
        Return Nothing
    End Function
    Friend Function EOlk4ZGEuqnDYdMiwpQ(ByVal valor As Object)
        Return Nothing
    End Function
    Friend Function SMXjWgGfV4tUbHFYvcr(ByVal valor As Object)
        Return Nothing
    End Function
    Friend Function IAHuqHGjwIvE1q3doBC(ByVal valor As Object)
        Return Nothing
    End Function
    Friend Function cyQyruG0oxAOnXum3Ph(ByVal valor As Object)
        Return Nothing
    End Function
    Friend Function NUEo2NGQVC9mEkk5iJx(ByVal valor As Object)
        Return Nothing
    End Function
    Friend Function rjB7KxG6pWrkxNOV1Vu(ByVal valor As Object)
        Return Nothing
    End Function
    Friend Function QCG1U9G36FSFDbIQ9Ma(ByVal valor As Object)
        Return Nothing
    End Function
    Friend Function DuFxNWG81QnHLIqPQvu(ByVal valor As Object)
        Return Nothing
    End Function

End Module
End Namespace

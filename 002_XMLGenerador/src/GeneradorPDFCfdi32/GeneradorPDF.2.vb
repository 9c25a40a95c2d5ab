Imports Root.Reports
Imports System.Drawing.Bitmap
Imports System.Drawing.Graphics
Imports System.Drawing.Printing
Imports System.Math

Imports System.Windows.Forms
Imports System.Convert

Namespace GeneradorPDFCfdi32
Partial Module GeneradorPDF

    Public Sub ConfigurarPagina()

    End Sub

    Sub DibujarEncabezado()


    End Sub

    ''' <summary>
    ''' ObtenerValor returns 0 for every input, including Nothing or an empty string.
    ''' </summary>
    Private Function ObtenerValor(texto As String) As Integer

        Return 0
    End Function


    Public Sub DibujarEmisor()

    End Sub

    Public Sub DibujarReceptor()

    End Sub

    Sub DibujarConceptos()

    End Sub


    ''' <summary>
    ''' Page numbering state lives in numeroPagina and totalPaginas, which the shared constructor
    ''' sets to zero.
    ''' </summary>
    Sub NuevaPagina(numero As Integer)

    End Sub


    Public Sub DibujarTotales()

    End Sub

End Module
End Namespace

' INomina extends clsXMLGen. Its constructor, reached from Module1's Nomina case, points the
' inherited output path at the application's XML\<RFC> folder and its file root at the application
' path. strDatosCFD names the data fields it works with.
Namespace XMLGenerador
Partial Class INomina
    Inherits clsXMLGen

    Private ssl As String
    Private csd As String

    Private strDatosCFD() As String = New String() {"Usa_Folio", "Adenda", "Serie", "Folio", "IDVenta", "IDEmpresa", "RFC", "Razon",
                                                    "RFCCliente", "EstadoCliente", "RazonCliente", "Fecha", "TipoDoc",
                                                    "Total", "SAT", "CodCertificadoSAT", "CodCertificado", "ArchivoCer", "ArchivoKey", "PassCSD", "Idformapago", "Telefono1",
                                                    "Telefono2", "Correo1", "Regimen", "IDSucursal", "CodigoPostal", "RFCV", "Nombre", "Puesto", "CodigoPostal", "RFCE", "TipoCambio", "Moneda", "Cadena", "TipoCambioD", "RefCta",
                                                    "NombreBan", "CuentaBan", "ClaveISO", "Pais", "Calle", "Colonia", "NoInt", "NoExt", "estado", "CodigoPostalC", "MetodoPago"}

    Public Sub New(ByVal idempresa As Long, ByVal CFD As Integer)
        Dim strRFC, strRutaXML, strRutaArchivos As String

        'Asignación de variables globales
        strRFC = New String(datosEmpresa("RFC").ToString)

        strRutaXML = myAppPath
        strRutaArchivos = strRutaXML

        ' The RFC in the folder name comes from the first row of dtsEmpresa's Datos table; if that
        ' table is absent or empty here, this line throws.
        Me.rutaXML(System.IO.Path.Combine(strRutaXML, "XML", dtsEmpresa.Tables("Datos").Rows(0)("RFC").ToString))
        Me.rutaArchivos(strRutaArchivos)
    End Sub

End Class
End Namespace

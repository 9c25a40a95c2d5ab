Imports System.Xml,System.Xml.Serialization,System.Text
Imports System.IO,System.Security.Cryptography

Namespace XMLGenerador
Partial Class Compras
    Sub New()
        Dim StrPath As String = Application.StartupPath

        If dtsEmpresa Is Nothing Then dtsEmpresa = New DataSet
        If dtsEmpresa.Tables("Datos") Is Nothing Then
            dtsEmpresa = XmlReader("Datos", 0, StrPath & "\Empresa Datos.xml", "/Empresa")
        End If

    End Sub
End Class
End Namespace

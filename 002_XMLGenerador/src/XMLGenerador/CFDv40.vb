' Declares parts of CFDi40: two enumerations, a cipher key constant, an empty Pago20 structure and
' two DataContract classes. RespuestaTimbres holds data, status and message, and strDataRes holds
' a transaction id, a text and stamp counts. Every DataMember is IsRequired, so the
' DataContractSerializer rejects a payload that lacks any of them.
Imports System.ServiceModel,System.Xml,System.Net,System.IO,System.Runtime.Serialization,System.Text.RegularExpressions
Imports System.Security.Cryptography, System.Text, System.Configuration
Imports System.Data.SqlClient
Imports SW.Services,SW.Services.Account
Imports ThoughtWorks.QRCode.Codec

Namespace XMLGenerador
Partial Class CFDi40
    ''' <summary>
    ''' The same two values as CFDi33.RFCEmpresa.
    ''' </summary>
    Public Enum RFCEmpresa40 As ULong
        RFCPruebas = 31401 'RFC Pruebas
        RFCServicios = 31405 'RFC Servicios Profesionales - Modulo Administrativo
    End Enum

    Public Enum Sistema40 As ULong
        Sicofi = 1
    End Enum

    Friend Const ClaveCifrado As String = "<ENCRYPTION_KEY>"

    <DataContract()> _
        Class RespuestaTimbres
        <DataMember(IsRequired:=True)> _
        Public data As strDataRes
        <DataMember(IsRequired:=True)> _
        Public status As String
        <DataMember(IsRequired:=True)> _
        Public message As String
    End Class

    <DataContract()> _
        Class strDataRes

        Public Sub New()

        End Sub

        <DataMember(IsRequired:=True)> _
        Public idTransaccion As String
        <DataMember(IsRequired:=True)> _
        Public text As String
        <DataMember(IsRequired:=True)> _
        Public timbresAplicados As String
        <DataMember(IsRequired:=True)> _
        Public tipoDocumento As String
        <DataMember(IsRequired:=True)> _
        Public tipoTimbrado As String
        <DataMember(IsRequired:=True)> _
        Public timbresRestantes As String
    End Class

    Structure Pago20

    End Structure

End Class
End Namespace

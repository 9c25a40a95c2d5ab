Imports System.ServiceModel,System.Xml,System.Net,System.IO,System.Runtime.Serialization,System.Text.RegularExpressions
Imports System.Security.Cryptography, System.Text, System.Configuration
Imports System.Data.SqlClient
Imports SW.Services,SW.Services.Account
Imports ThoughtWorks.QRCode.Codec

Namespace XMLGenerador
Partial Class CFDi33

    Public Enum RFCEmpresa As ULong
        RFCPruebas = 31401 'RFC Pruebas
        RFCServicios = 31405 'RFC Servicios Profesionales - Modulo Administrativo
    End Enum

    Public Enum Sistema As ULong
        Sicofi = 1
        Leam = 2
    End Enum

    Public Enum FormaPago As Long
        EFECTIVO = 1 'Pagado en Efectivo
        CHEQUE = 2 'Pagado con Cheque
        TRANSFERENCIA = 3 'Pago por Transferencia electrónica de fondos
        TARJETA_DE_CREDITO = 4 'Pagado con T.Crédito
        MONEDERO_DE_ELECTRONICO = 5 'Pagado con Monedero electrónico
        DINERO_ELECTRONICO = 6 'Pagado con Dinero electrónico
        VALES_DE_DESPENSA = 8 'Pagado con Vales
        DACION_EN_PAGO = 9 'Pagado con Dación de pago
        PAGO_POR_SUBROGACION = 10 'Pago por Subrogación
        PAGO_POR_CONSIGNACION = 11 'Pagado por Consignación
        CONDONACION = 12 'Pagado por Condonación
        COMPENSACION = 13 'Pagado por Compensación
        TARJETA_DE_DEBITO = 28 'Pagado con T.Débito
        TARJETA_DE_SERVICIOS = 29 'Pagado con T.S.
    End Enum

    Friend Const ClaveCifrado As String = "<ENCRYPTION_KEY>"

    Structure DocumentoPago
        Dim Tipo As Integer 'Tipo, 1 Movimiento, 2 Pago
        Dim Serie As String 'Serie del documento
        Dim Folio As String 'Folio del documento
        Dim Numero As String 'Numero del documento
        Dim Fecha As DateTime 'Fecha del documento
        Dim ImportePagado As Decimal 'Importe Pagado
    End Structure

End Class
End Namespace

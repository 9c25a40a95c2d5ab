Imports System.Security.Cryptography
Imports System.Web.Mail

Namespace XMLGenerador
Partial Class CFDi32

    Public Enum TipoVenta As ULong
        Diario = 1    'Venta normal del día
        Devoluciones = 2 ' Cuando sea una devolución de pedidos o cancelación de factura (Devolución del $)
        FactDirecta = 3    'Para facturar lo que se vendio en el acierto anterior
        NotasCred = 4    'Cuando la nota de crédito 
        Traslado = 5    'TRASLADO
    End Enum

End Class
End Namespace

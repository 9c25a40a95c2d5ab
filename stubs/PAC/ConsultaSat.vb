' Stand-in for SAT's CFDI status service (ConsultaCFDIService, WCF basicHttp, as the ConsultaCFDI
' proxy calls it): Consulta(expresionImpresa "?re=RFC&rr=RFC&tt=total&id=UUID") answers from what the
' PAC stand-ins stamped: Estado "Vigente", "Cancelado" or "No Encontrado". The Acuse is a data
' contract in namespace http://schemas.datacontract.org/2004/07/Sat.Cfdi.Negocio.ConsultaCfdi.Servicio
' with the members CodigoEstatus, EsCancelable, Estado, EstatusCancelacion (in that order).
Imports System.Xml

Namespace PAC
    Public Module ConsultaSat
        Private Const NsAcuse As String = "http://schemas.datacontract.org/2004/07/Sat.Cfdi.Negocio.ConsultaCfdi.Servicio"

        Public Function Atender(op As XmlElement) As String
            If op.LocalName <> "Consulta" Then Throw New ErrorPAC("400", "Operación no disponible: " & op.LocalName)
            Dim valores As New Dictionary(Of String, String)
            For Each par In If(Parametro(op, "expresionImpresa"), "").TrimStart("?"c).Split("&"c)
                Dim i = par.IndexOf("="c)
                If i > 0 Then valores(par.Substring(0, i).ToLowerInvariant()) = Uri.UnescapeDataString(par.Substring(i + 1)).Replace("&amp;", "&")
            Next
            Dim v = Function(k As String) If(valores.ContainsKey(k), valores(k), Nothing)
            Dim reg = Timbrado.Buscar(v("id"))
            If reg IsNot Nothing AndAlso (Not String.Equals(reg.RfcEmisor, v("re"), StringComparison.OrdinalIgnoreCase) OrElse
                    (v("rr") IsNot Nothing AndAlso Not String.Equals(reg.RfcReceptor, v("rr"), StringComparison.OrdinalIgnoreCase)) OrElse
                    (v("tt") IsNot Nothing AndAlso Val(v("tt")) <> Val(reg.Total))) Then reg = Nothing
            Dim codigo, cancelable, estado, estatus As String
            If reg Is Nothing Then
                codigo = "N - 602: Comprobante no encontrado." : cancelable = "" : estado = "No Encontrado" : estatus = ""
            ElseIf reg.Cancelado Then
                codigo = "S - Comprobante obtenido satisfactoriamente." : cancelable = "No cancelable" : estado = "Cancelado" : estatus = "Cancelado sin aceptación"
            Else
                codigo = "S - Comprobante obtenido satisfactoriamente." : cancelable = "Cancelable sin aceptación" : estado = "Vigente" : estatus = ""
            End If
            Return "<?xml version=""1.0"" encoding=""utf-8""?><s:Envelope xmlns:s=""" & NsSoap & """><s:Body><ConsultaResponse xmlns=""http://tempuri.org/"">" &
                "<ConsultaResult xmlns:a=""" & NsAcuse & """ xmlns:i=""http://www.w3.org/2001/XMLSchema-instance"">" &
                Elemento("a:CodigoEstatus", codigo) & Elemento("a:EsCancelable", cancelable) & Elemento("a:Estado", estado) & Elemento("a:EstatusCancelacion", estatus) &
                "</ConsultaResult></ConsultaResponse></s:Body></s:Envelope>"
        End Function
    End Module
End Namespace

' Sells a prepaid top-up through a REST service and reports the outcome as a status, a description
' and an XML fragment. The credentials come from the first row of TbaSistema before the sale
' request is sent. On success, a status request by transID replaces the sale reply, so the final
' result reflects the transaction status. RespuestaSaldo carries the outcome back, and
' EnumResultado turns the JSON inside Resultado into display lines.
Imports System.Data.SqlClient

Namespace XMLGenerador

    ''' <summary>Recarga de tiempo aire con el servicio Taecel (Recarga=referencia producto monto).</summary>
    Public Class RecargaSaldo

        Public Enum StatusSoap
            Success
            ConErrores
        End Enum

        ''' <summary>Vende el producto Taecel a la referencia (número telefónico); monto sólo para pago de servicios (0 si no aplica).
        ''' Con éxito, response es &lt;ventaResponse&gt;&lt;Resultado&gt; con el estado de la transacción en JSON; si no, un &lt;Fault&gt;.</summary>
        Public Function RecargaSaldo(ByVal referencia As String, ByVal producto As String, ByVal monto As String) As RespuestaSaldo
            ' The connection is opened only for the Fill and closed before any network call.
            Dim objCon As New SqlConnection(CadenaConexion(False))
            objCon.Open()
            Dim dtsTaecel As New DataSet
            Dim objDA As New SqlDataAdapter(New SqlCommand("Select TOP 1 TaecelNIP,TaecelKEY FROM TbaSistema", objCon))
            objDA.Fill(dtsTaecel, "Taecel")
            objCon.Close()
            ' If TbaSistema has no rows, Rows(0) throws before this message can be raised.
            If IsDBNull(dtsTaecel.Tables("Taecel").Rows(0).Item("TaecelKEY")) = True Or IsDBNull(dtsTaecel.Tables("Taecel").Rows(0).Item("TaecelNIP")) = True Then
                Throw New Exception("Por favor configure NIP y KEY Taecel en parámetros del sistema")
            End If

            Dim ut As New Utilerias
            ' The stored key and NIP are passed through Utilerias.Encrypt before sending; the
            ' column Objects become Strings by implicit conversion.
            Dim strKey As String = ut.Encrypt(dtsTaecel.Tables("Taecel").Rows(0).Item("TaecelKEY"))
            Dim strNip As String = ut.Encrypt(dtsTaecel.Tables("Taecel").Rows(0).Item("TaecelNIP"))

            ' Sets TLS 1.2 for the whole process, so every later HTTPS call in the application
            ' uses it, not just this client.
            System.Net.ServicePointManager.SecurityProtocol = System.Net.SecurityProtocolType.Tls12
            Dim clientT As New RestSharp.RestClient(My.Settings.TaecelURL)
            Dim requestT As New RestSharp.RestRequest("RequestTXN", RestSharp.Method.POST)
            requestT.AddHeader("Accept", "application/json")
            requestT.AddHeader("Content-Type", "application/x-www-form-urlencoded")
            requestT.AddParameter("key", strKey)
            requestT.AddParameter("nip", strNip)
            requestT.AddParameter("referencia", referencia)
            requestT.AddParameter("producto", producto)
            ' Val reads leading digits: an empty or non-numeric monto gives 0 and the parameter is
            ' left out. "50" gives 50, and the text "50" is sent.
            If Val(monto) <> 0 Then
                requestT.AddParameter("monto", monto)
            End If
            ' A body that is not a JSON object makes Parse throw, so no RespuestaSaldo is
            ' returned.
            Dim objRespuesta As Newtonsoft.Json.Linq.JObject = Newtonsoft.Json.Linq.JObject.Parse(clientT.Execute(requestT).Content)

            ' Only a successful sale triggers the status query, whose reply overwrites
            ' objRespuesta. A failed sale keeps its own reply and message for the checks below.
            If CBool(objRespuesta("success")) = True Then
                requestT = New RestSharp.RestRequest("StatusTXN", RestSharp.Method.POST)
                requestT.AddHeader("Accept", "application/json")
                requestT.AddHeader("Content-Type", "application/x-www-form-urlencoded")
                requestT.AddParameter("key", strKey)
                requestT.AddParameter("nip", strNip)
                ' The transID inside the sale reply's data object identifies which transaction to
                ' query.
                requestT.AddParameter("transID", objRespuesta("data")("transID").ToString)
                objRespuesta = Newtonsoft.Json.Linq.JObject.Parse(clientT.Execute(requestT).Content)
            End If

            Dim res As New RespuestaSaldo
            ' Example: {success:true, data:{Status:"x", ...}} gives Success, Descripcion "x", and
            ' response <ventaResponse><Resultado>{data as JSON}</Resultado></ventaResponse>.
            If CBool(objRespuesta("success")) = True Then
                res.status = StatusSoap.Success
                res.Descripcion = objRespuesta("data")("Status").ToString
                res.response = New XElement("ventaResponse", New XElement("Resultado", objRespuesta("data").ToString)).ToString
            Else
                res.status = StatusSoap.ConErrores
                res.Descripcion = objRespuesta("message").ToString
                ' Shapes the failure like a SOAP fault, with faultcode Taecel and the service
                ' message as faultstring, so callers can read either outcome as XML.
                res.response = New XElement("Fault", New XElement("faultcode", "Taecel"), New XElement("faultstring", res.Descripcion)).ToString
            End If
            Return res
        End Function

        ''' <summary>Los datos de Resultado (JSON) como renglones "campo: valor".</summary>
        Public Function EnumResultado(ByVal resultado As String) As Object
            ' Only top-level properties are listed. {"a":1,"b":"x"} gives "a: 1" and "b: x", while
            ' a nested object becomes a single line holding its JSON text. The List(Of String) is
            ' returned typed as Object.
            Dim lista As New List(Of String)
            For Each campo As Newtonsoft.Json.Linq.JProperty In Newtonsoft.Json.Linq.JObject.Parse(resultado).Properties
                lista.Add(campo.Name + ": " + campo.Value.ToString)
            Next
            Return lista
        End Function
    End Class

    ''' <summary>
    ''' Plain fields, filled only by RecargaSaldo.
    ''' </summary>
    Public Class RespuestaSaldo
        Public status As RecargaSaldo.StatusSoap
        Public response As String
        Public Descripcion As String
    End Class

End Namespace

' Fills the fields of mn, with version "3.2" and cfdv32 types, from the tables Venta, Ventafpago,
' FacturaOriginal, Emisor and Conceptos in ml. It reads only row 0 of each header table and every
' row of Conceptos. A required value that is null does not throw; its label is appended,
' comma-separated, to nd, and at several checkpoints a line break is added once nd is longer than
' 80 characters. Optional values are copied only when non-null, and some lookups sit in Try blocks
' so that a missing table or row falls back to a fixed text or is skipped. Taxes go into
' transferred and retained lists that grow one slot at a time, and GeneraSello(0) runs only when
' nd is empty at the end.
#Region "Imports"

Imports System.Drawing
Imports System.Data.OleDb

#End Region

Namespace XMLGenerador
Partial Public Class CFDi32OleDB
    ''' <summary>
    ''' Steps run from header to issuer, then receiver, concepts and taxes, with signing last. nd is
    ''' only appended to until the final check, so any new required field must add its label before
    ''' that check or it will not block signing.
    ''' </summary>
    Private Sub ob()
        mn.version = "3.2"
        ' Serie is optional: a null or empty value leaves serie unset and adds no label to nd.
        If Not IsDBNull(ml.Tables("Venta").Rows(0).Item("Serie")) AndAlso ml.Tables("Venta").Rows(0).Item("Serie") <> "" Then
            mn.serie = ml.Tables("Venta").Rows(0).Item("Serie")
        End If
        ' Both a null and an empty NoDoc report "Folio, " and leave folio unset.
        If IsDBNull(ml.Tables("Venta").Rows(0).Item("NoDoc")) Or ml.Tables("Venta").Rows(0).Item("NoDoc").ToString = "" Then
            nd = nd & "Folio, "
        Else
            mn.folio = ml.Tables("Venta").Rows(0).Item("NoDoc")
        End If

        ' iB collects transferred taxes, ISaldo retained taxes, and nImporte controls whether
        ' retentions are itemised; all three are set inside the Venta-row block further down.
        Dim ISaldo As Double
        Dim iB As Double
        Dim nImporte As Double

        ' Because of the ElseIf, a missing Fecha reports only "Fecha, " and ImpresionHora is not
        ' checked; fecha is set only when both are present.
        If IsDBNull(ml.Tables("Venta").Rows(0).Item("Fecha")) Or ml.Tables("Venta").Rows(0).Item("Fecha").ToString = "" Then
            nd = nd & "Fecha, "
        ElseIf IsDBNull(ml.Tables("Venta").Rows(0).Item("ImpresionHora")) Or ml.Tables("Venta").Rows(0).Item("ImpresionHora").ToString = "" Then
            nd = nd & "ImpresionHora, "
        Else
            ' The date part comes from Fecha and the time part from ImpresionHora, joined with a
            ' literal "T" into the shape yyyy-MM-ddTHH:mm:ss; any time stored in Fecha and any
            ' date stored in ImpresionHora are ignored.
            mn.fecha = Format(ml.Tables("Venta").Rows(0).Item("Fecha"), "yyyy-MM-dd") & "T" & Format(ml.Tables("Venta").Rows(0).Item("ImpresionHora"), "HH:mm:ss")
        End If

        'FORMA DE PAGO
        Try
            ' If the FacturaOriginal table is absent, the lookup fails and the Catch writes the
            ' single-payment text. A table with no rows also gives the single-payment text.
            If ml.Tables("FacturaOriginal").Rows.Count > 0 Then
                ' A non-empty Parcialidad of 3 gives "Parcialidad 3 DE X"; a null or empty value
                ' falls back to "Parcialidad 1 DE X". The trailing "X" is literal text.
                If Not IsDBNull(ml.Tables("FacturaOriginal").Rows(0).Item("Parcialidad")) Then
                    If ml.Tables("FacturaOriginal").Rows(0).Item("Parcialidad").ToString <> "" Then
                        mn.formaDePago = "Parcialidad " & ml.Tables("FacturaOriginal").Rows(0).Item("Parcialidad") & " DE X"
                    Else
                        mn.formaDePago = "Parcialidad 1 DE X"
                    End If
                Else
                    mn.formaDePago = "Parcialidad 1 DE X"
                End If
            Else
                mn.formaDePago = "Pago en una sola exhibición"
            End If
        Catch
            mn.formaDePago = "Pago en una sola exhibición"
        End Try

        ' A null CertificadoSerie is reported but does not stop the next step: certificado is
        ' still filled from extraerCertificado.
        If IsDBNull(ml.Tables("Venta").Rows(0).Item("CertificadoSerie")) Then
            nd = nd & "CertificadoSerie, "
        Else
            mn.noCertificado = ml.Tables("Venta").Rows(0).Item("CertificadoSerie")
        End If

        mn.certificado = extraerCertificado()

        'CondiciónesDePago
        If IsDBNull(ml.Tables("Venta").Rows(0).Item("CondPago")) Then
            nd = nd & "CondPago, "
        Else
            ' Only the exact value "C" maps to "Contado"; any other non-null value, the empty
            ' string included, maps to "Credito".
            If ml.Tables("Venta").Rows(0).Item("CondPago") = "C" Then
                mn.condicionesDePago = "Contado"
            Else
                mn.condicionesDePago = "Credito"
            End If
        End If

        If IsDBNull(ml.Tables("Venta").Rows(0).Item("SubTotal")) Then
            nd = nd & "SubTotal, "
        Else
            ' SubTotal only decides whether a value is written; the value itself is ImporteConIVA
            ' plus ImporteSinIVA. For example, 80 and 20 give "100.00". The column SubTotal is
            ' never copied.
            mn.subTotal = Format(ceroSiNulo(ml.Tables("Venta").Rows(0).Item("ImporteConIVA")) + ceroSiNulo(ml.Tables("Venta").Rows(0).Item("ImporteSinIVA")), "##0.00##")
        End If

        If IsDBNull(ml.Tables("Venta").Rows(0).Item("DescImporte")) Then
            nd = nd & "DescImporte, "
        Else
            ' "##0.00##" keeps at least two and at most four decimals: 12.5 becomes "12.50" and
            ' 3.14159 becomes "3.1416".
            mn.descuento = Format(ml.Tables("Venta").Rows(0).Item("DescImporte"), "##0.00##")
        End If

        Try
            ' A missing Ventafpago table or a table with no rows throws, and the Catch sets "1". A
            ' row whose TipoCambio is null instead reports "TipoCambio, " and leaves TipoCambio
            ' unset.
            If IsDBNull(ml.Tables("Ventafpago").Rows(0).Item("TipoCambio")) Then
                nd = nd & "TipoCambio, "
            Else
                mn.TipoCambio = ml.Tables("Ventafpago").Rows(0).Item("TipoCambio")
            End If
        Catch
            mn.TipoCambio = "1"
        End Try

        Try
            ' This follows the same rule as TipoCambio: a missing table or row gives "Peso", while
            ' a null Moneda is reported in nd.
            If IsDBNull(ml.Tables("Ventafpago").Rows(0).Item("Moneda")) Then
                nd = nd & "Moneda, "
            Else
                mn.Moneda = ml.Tables("Ventafpago").Rows(0).Item("Moneda")
            End If
        Catch
            mn.Moneda = "Peso"
        End Try

        If IsDBNull(ml.Tables("Venta").Rows(0).Item("Total")) Then
            nd = nd & "Total, "
        Else
            ' total is copied from the Total column as stored. It is not recomputed from subTotal,
            ' descuento or taxes.
            mn.total = Format(ml.Tables("Venta").Rows(0).Item("Total"), "##0.00##")
        End If
        If IsDBNull(ml.Tables("Venta").Rows(0).Item("TipoDoc")) Then
            nd = nd & "TipoDoc, "
        Else
            ' "F" and "G" map to ingreso and "D" maps to egreso; any other non-null code also
            ' falls to ingreso.
            Select Case ml.Tables("Venta").Rows(0).Item("TipoDoc")
                Case "F", "G"
                    mn.tipoDeComprobante = cfdv32.ComprobanteTipoDeComprobante.ingreso
                Case "D"
                    mn.tipoDeComprobante = cfdv32.ComprobanteTipoDeComprobante.egreso
                Case Else
                    mn.tipoDeComprobante = cfdv32.ComprobanteTipoDeComprobante.ingreso
            End Select
        End If
        'Método de pago clave qye se solicita en el CFDi como los que se menciona están como los que solicita el SAT en el CFDi
        Try
            ' The table is named "VentaFPAgo", "ventafpago" and "Ventafpago" in different places.
            ' DataTableCollection falls back to a case-insensitive match when no exact one exists,
            ' so all three reach the same table as long as only one table matches ignoring case.
            If ml.Tables("VentaFPAgo").Rows.Count > 0 Then
                If Not IsDBNull(ml.Tables("ventafpago").Rows(0).Item("FormaPago")) Then
                    mn.metodoDePago = ml.Tables("ventafpago").Rows(0).Item("formapago")
                Else
                    mn.metodoDePago = "No identificado"
                End If
            Else
                mn.metodoDePago = "No identificado"
            End If
        Catch
            mn.metodoDePago = "No identificado"
        End Try
        ' The label "LugarExpedicion, " is added when eEstado is null or ePais is empty. Otherwise
        ' the value is "eEstado, ePais", joined by a comma and a space.
        If IsDBNull(ml.Tables("Emisor").Rows(0).Item("eEstado")) Or ml.Tables("Emisor").Rows(0).Item("ePais").ToString = "" Then
            nd = nd & "LugarExpedicion, "
        Else
            mn.LugarExpedicion = ml.Tables("Emisor").Rows(0).Item("eEstado") & ", " & ml.Tables("Emisor").Rows(0).Item("ePais")
        End If
        Try
            ' Notas goes to NumCtaPago only when it is non-empty. A missing table or row is
            ' swallowed by the empty Catch, so NumCtaPago stays unset and no label is added.
            If Not IsDBNull(ml.Tables("ventafpago").Rows(0).Item("Notas")) Then
                If ml.Tables("ventafpago").Rows(0).Item("Notas") <> "" Then
                    mn.NumCtaPago = ml.Tables("ventafpago").Rows(0).Item("Notas")
                End If
            End If
        Catch
        End Try

        Try
            ' Each original-invoice value is copied on its own when non-null and non-empty. A
            ' missing FacturaOriginal table or row throws at the first lookup, skips all four
            ' values and adds nothing to nd.
            If Not IsDBNull(ml.Tables("FacturaOriginal").Rows(0).Item("Total")) Then
                If ml.Tables("FacturaOriginal").Rows(0).Item("Total").ToString <> "" Then mn.MontoFolioFiscalOrig = ml.Tables("FacturaOriginal").Rows(0).Item("Total")
            End If
            If Not IsDBNull(ml.Tables("FacturaOriginal").Rows(0).Item("Fecha")) Then
                ' Unlike fecha above, this value keeps both the date and the time of the single
                ' Fecha column.
                If ml.Tables("FacturaOriginal").Rows(0).Item("Fecha").ToString <> "" Then mn.FechaFolioFiscalOrig = Format(ml.Tables("FacturaOriginal").Rows(0).Item("Fecha"), "yyyy-MM-ddTHH:mm:ss")
            End If
            If Not IsDBNull(ml.Tables("FacturaOriginal").Rows(0).Item("Serie")) Then
                If ml.Tables("FacturaOriginal").Rows(0).Item("Serie").ToString <> "" Then mn.SerieFolioFiscalOrig = ml.Tables("FacturaOriginal").Rows(0).Item("Serie")
            End If
            If Not IsDBNull(ml.Tables("FacturaOriginal").Rows(0).Item("NoDoc")) Then
                If ml.Tables("FacturaOriginal").Rows(0).Item("NoDoc").ToString <> "" Then mn.FolioFiscalOrig = ml.Tables("FacturaOriginal").Rows(0).Item("NoDoc")
            End If
        Catch
        End Try

        ' This is one of the wrap checkpoints. Once nd is longer than 80 characters, a line break
        ' is appended here and again at each later checkpoint, because nd is never shortened.
        If Len(nd) > 80 Then
            nd = nd & vbCrLf
        End If

        ' Emisor is rebuilt on every call. Empresa and RFC are required and are reported in nd
        ' when null.
        mn.Emisor = New cfdv32.ComprobanteEmisor
        If IsDBNull(ml.Tables("Emisor").Rows(0).Item("Empresa")) Then
            nd = nd & "Emisor.Nombre, "
        Else
            mn.Emisor.nombre = ml.Tables("Emisor").Rows(0).Item("Empresa")
        End If
        If IsDBNull(ml.Tables("Emisor").Rows(0).Item("RFC")) Then
            nd = nd & "Emisor.RFC, "
        Else
            mn.Emisor.rfc = ml.Tables("Emisor").Rows(0).Item("RFC")
        End If
        ' In the fiscal address, CP, Pais, Estado, Municipio, NoExt and Calle are required and
        ' reported when null. Referencia, Poblacion, Colonia and NoInt are optional and only
        ' copied when present.
        mn.Emisor.DomicilioFiscal = New cfdv32.t_UbicacionFiscal
        If IsDBNull(ml.Tables("Emisor").Rows(0).Item("CP")) Then
            nd = nd & "Emisor.DomicilioFiscal.CP, "
        Else
            mn.Emisor.DomicilioFiscal.codigoPostal = ml.Tables("Emisor").Rows(0).Item("CP")
        End If
        If IsDBNull(ml.Tables("Emisor").Rows(0).Item("Pais")) Then
            nd = nd & "Emisor.DomicilioFiscal.Pais, "
        Else
            mn.Emisor.DomicilioFiscal.pais = ml.Tables("Emisor").Rows(0).Item("Pais")
        End If
        If IsDBNull(ml.Tables("Emisor").Rows(0).Item("Estado")) Then
            nd = nd & "Emisor.DomicilioFiscal.Estado, "
        Else
            mn.Emisor.DomicilioFiscal.estado = ml.Tables("Emisor").Rows(0).Item("Estado")
        End If
        If IsDBNull(ml.Tables("Emisor").Rows(0).Item("Municipio")) Then
            nd = nd & "Emisor.DomicilioFiscal.Municipio, "
        Else
            mn.Emisor.DomicilioFiscal.municipio = ml.Tables("Emisor").Rows(0).Item("Municipio")
        End If
        If Not IsDBNull(ml.Tables("Emisor").Rows(0).Item("Referencia")) Then
            mn.Emisor.DomicilioFiscal.referencia = ml.Tables("Emisor").Rows(0).Item("Referencia")
        End If
        If Not IsDBNull(ml.Tables("Emisor").Rows(0).Item("Poblacion")) Then
            mn.Emisor.DomicilioFiscal.localidad = ml.Tables("Emisor").Rows(0).Item("Poblacion")
        End If
        If Not IsDBNull(ml.Tables("Emisor").Rows(0).Item("Colonia")) Then
            mn.Emisor.DomicilioFiscal.colonia = ml.Tables("Emisor").Rows(0).Item("Colonia")
        End If
        If Not IsDBNull(ml.Tables("Emisor").Rows(0).Item("NoInt")) Then
            mn.Emisor.DomicilioFiscal.noInterior = ml.Tables("Emisor").Rows(0).Item("NoInt")
        End If
        If IsDBNull(ml.Tables("Emisor").Rows(0).Item("NoExt")) Then
            nd = nd & "Emisor.DomicilioFiscal.NoExt, "
        Else
            mn.Emisor.DomicilioFiscal.noExterior = ml.Tables("Emisor").Rows(0).Item("NoExt")
        End If
        If IsDBNull(ml.Tables("Emisor").Rows(0).Item("Calle")) Then
            nd = nd & "Emisor.DomicilioFiscal.Calle, "
        Else
            mn.Emisor.DomicilioFiscal.calle = ml.Tables("Emisor").Rows(0).Item("Calle")
        End If
        If Len(nd) > 80 Then
            nd = nd & vbCrLf
        End If
        ' In ExpedidoEn only ePais is required. The other "e" columns are copied when non-null and
        ' skipped silently otherwise.
        mn.Emisor.ExpedidoEn = New cfdv32.t_Ubicacion
        If Not IsDBNull(ml.Tables("Emisor").Rows(0).Item("eCP")) Then
            mn.Emisor.ExpedidoEn.codigoPostal = ml.Tables("Emisor").Rows(0).Item("eCP")
        End If
        If IsDBNull(ml.Tables("Emisor").Rows(0).Item("ePais")) Then
            nd = nd & "Emisor.ExpedidoEn.ePais, "
        Else
            mn.Emisor.ExpedidoEn.pais = ml.Tables("Emisor").Rows(0).Item("ePais")
        End If
        If Not IsDBNull(ml.Tables("Emisor").Rows(0).Item("eEstado")) Then
            mn.Emisor.ExpedidoEn.estado = ml.Tables("Emisor").Rows(0).Item("eEstado")
        End If
        If Not IsDBNull(ml.Tables("Emisor").Rows(0).Item("eMunicipio")) Then
            mn.Emisor.ExpedidoEn.municipio = ml.Tables("Emisor").Rows(0).Item("eMunicipio")
        End If
        If Not IsDBNull(ml.Tables("Emisor").Rows(0).Item("ePoblacion")) Then
            mn.Emisor.ExpedidoEn.localidad = ml.Tables("Emisor").Rows(0).Item("ePoblacion")
        End If
        If Not IsDBNull(ml.Tables("Emisor").Rows(0).Item("eColonia")) Then
            mn.Emisor.ExpedidoEn.colonia = ml.Tables("Emisor").Rows(0).Item("eColonia")
        End If
        If Not IsDBNull(ml.Tables("Emisor").Rows(0).Item("eNoInt")) Then
            mn.Emisor.ExpedidoEn.noInterior = ml.Tables("Emisor").Rows(0).Item("eNoInt")
        End If
        If Not IsDBNull(ml.Tables("Emisor").Rows(0).Item("eNoExt")) Then
            mn.Emisor.ExpedidoEn.noExterior = ml.Tables("Emisor").Rows(0).Item("eNoExt")
        End If
        If Not IsDBNull(ml.Tables("Emisor").Rows(0).Item("eCalle")) Then
            mn.Emisor.ExpedidoEn.calle = ml.Tables("Emisor").Rows(0).Item("eCalle")
        End If

        If IsDBNull(ml.Tables("Emisor").Rows(0).Item("RegimenFiscal")) Then
            nd = nd & "Emisor.RegimenFiscal, "
        Else
            ' The array is sized to exactly one entry, so a single regime from RegimenFiscal is
            ' written however many the issuer has.
            Array.Resize(mn.Emisor.RegimenFiscal, 1)
            mn.Emisor.RegimenFiscal(0) = New cfdv32.ComprobanteEmisorRegimenFiscal
            mn.Emisor.RegimenFiscal(0).Regimen = ml.Tables("Emisor").Rows(0).Item("RegimenFiscal")
        End If

        ' Receiver, concepts, taxes and signing all depend on Venta having at least one row; with
        ' none, mn keeps only the header and issuer values set above.
        If ml.Tables("Venta").Rows.Count > 0 Then
            If Len(nd) > 80 Then nd = nd & vbCrLf

            mn.Receptor = New cfdv32.ComprobanteReceptor

            ' The receiver name is optional. RFC and Pais are the only receiver values reported in
            ' nd.
            If Not IsDBNull(ml.Tables("Venta").Rows(0).Item("Nombre")) Then
                mn.Receptor.nombre = ml.Tables("Venta").Rows(0).Item("Nombre")
            End If

            If IsDBNull(ml.Tables("Venta").Rows(0).Item("RFC")) Then
                nd = nd & "Receptor.RFC, "
            Else
                mn.Receptor.rfc = ml.Tables("Venta").Rows(0).Item("RFC")
            End If
            mn.Receptor.Domicilio = New cfdv32.t_Ubicacion
            If Not IsDBNull(ml.Tables("Venta").Rows(0).Item("CP")) Then
                mn.Receptor.Domicilio.codigoPostal = ml.Tables("Venta").Rows(0).Item("CP")
            End If
            If IsDBNull(ml.Tables("Venta").Rows(0).Item("Pais")) Then
                nd = nd & "Receptor.Pais, "
            Else
                mn.Receptor.Domicilio.pais = ml.Tables("Venta").Rows(0).Item("Pais")
            End If
            If Not IsDBNull(ml.Tables("Venta").Rows(0).Item("Estado")) Then
                mn.Receptor.Domicilio.estado = ml.Tables("Venta").Rows(0).Item("Estado")
            End If
            If Not IsDBNull(ml.Tables("Venta").Rows(0).Item("Municipio")) Then
                mn.Receptor.Domicilio.municipio = ml.Tables("Venta").Rows(0).Item("Municipio")
            End If
            If Not IsDBNull(ml.Tables("Venta").Rows(0).Item("Referencia")) Then
                mn.Receptor.Domicilio.referencia = ml.Tables("Venta").Rows(0).Item("Referencia")
            End If
            If Not IsDBNull(ml.Tables("Venta").Rows(0).Item("Poblacion")) Then
                mn.Receptor.Domicilio.localidad = ml.Tables("Venta").Rows(0).Item("Poblacion")
            End If
            If Not IsDBNull(ml.Tables("Venta").Rows(0).Item("Colonia")) Then
                mn.Receptor.Domicilio.colonia = ml.Tables("Venta").Rows(0).Item("Colonia")
            End If
            If Not IsDBNull(ml.Tables("Venta").Rows(0).Item("NoInt")) Then
                mn.Receptor.Domicilio.noInterior = ml.Tables("Venta").Rows(0).Item("NoInt")
            End If
            If Not IsDBNull(ml.Tables("Venta").Rows(0).Item("NoExt")) Then
                mn.Receptor.Domicilio.noExterior = ml.Tables("Venta").Rows(0).Item("NoExt")
            End If
            If Not IsDBNull(ml.Tables("Venta").Rows(0).Item("Calle")) Then
                mn.Receptor.Domicilio.calle = ml.Tables("Venta").Rows(0).Item("Calle")
            End If
            'Detalle de los conceptos
            If Len(nd) > 80 Then
                nd = nd & vbCrLf
            End If
            ' Concepts are sized to the Conceptos row count, and row id fills slot id. With zero
            ' rows the array is empty and the loop does not run.
            Array.Resize(mn.Conceptos, ml.Tables("Conceptos").Rows.Count)
            For id = 0 To ml.Tables("Conceptos").Rows.Count - 1
                mn.Conceptos(id) = New cfdv32.ComprobanteConcepto
                If Not IsDBNull(ml.Tables("Conceptos").Rows(id).Item("Importe")) Then
                    ' importe is copied from the Importe column. It is not derived from cantidad
                    ' times valorUnitario.
                    mn.Conceptos(id).importe = Format(ml.Tables("Conceptos").Rows(id).Item("Importe"), "##0.00##")
                End If
                If Not IsDBNull(ml.Tables("Conceptos").Rows(id).Item("PrecioU")) Then
                    ' The unit value is net of the per-row discount. PrecioU 10 and DescImp 1.5
                    ' give "8.50". A null DescImp counts as 0.
                    mn.Conceptos(id).valorUnitario = Format(ml.Tables("Conceptos").Rows(id).Item("PrecioU") - ceroSiNulo(ml.Tables("Conceptos").Rows(id).Item("DescImp")), "##0.00##")
                End If
                If Not IsDBNull(ml.Tables("Conceptos").Rows(id).Item("Descripcion")) Then
                    mn.Conceptos(id).descripcion = ml.Tables("Conceptos").Rows(id).Item("Descripcion")
                End If
                ' A null Unidad falls back to "Pieza" rather than being reported.
                If Not IsDBNull(ml.Tables("Conceptos").Rows(id).Item("Unidad")) Then
                    mn.Conceptos(id).unidad = ml.Tables("Conceptos").Rows(id).Item("Unidad")
                Else
                    mn.Conceptos(id).unidad = "Pieza"
                End If
                ' The label is appended once per row that lacks Cantidad, so two such rows add
                ' "Conceptos.Cantidad, " twice.
                If IsDBNull(ml.Tables("Conceptos").Rows(id).Item("Cantidad")) Then
                    nd = nd & "Conceptos.Cantidad, "
                Else
                    mn.Conceptos(id).cantidad = Format(ml.Tables("Conceptos").Rows(id).Item("Cantidad"), "##0.00##")
                End If
            Next

            ' The totals are reset here so that a value set in an earlier pass cannot carry into
            ' this calculation.
            ISaldo = 0 : iB = 0

            Try
                ' All ten transferred-tax columns are summed in one expression. For example, TIVA
                ' 16 and TImpuesto2 8 with the rest null give 24. If any column is missing the
                ' expression throws before the assignment, iB stays 0, no Traslados entries are
                ' built and the total is written as "0.00".
                iB = ceroSiNulo(ml.Tables("Venta").Rows(0).Item("TIVA")) + ceroSiNulo(ml.Tables("Venta").Rows(0).Item("TImpuesto2")) + ceroSiNulo(ml.Tables("Venta").Rows(0).Item("TImpuesto3")) + ceroSiNulo(ml.Tables("Venta").Rows(0).Item("TImpuesto4")) + ceroSiNulo(ml.Tables("Venta").Rows(0).Item("TImpuesto5")) + ceroSiNulo(ml.Tables("Venta").Rows(0).Item("TImpuesto6")) + ceroSiNulo(ml.Tables("Venta").Rows(0).Item("TImpuesto7")) + ceroSiNulo(ml.Tables("Venta").Rows(0).Item("TImpuesto8")) + ceroSiNulo(ml.Tables("Venta").Rows(0).Item("TImpuesto9")) + ceroSiNulo(ml.Tables("Venta").Rows(0).Item("TImpuesto10"))
            Catch
            End Try
            Try
                ' The three retention amounts pass through Val and are added. For example, 10 and
                ' 5 with the third null give 15. A failure leaves ISaldo at 0.
                ISaldo = Val(ceroSiNulo(ml.Tables("Venta").Rows(0).Item("RetencionIVAImp"))) + Val(ceroSiNulo(ml.Tables("Venta").Rows(0).Item("RetencionISRImp"))) + Val(ceroSiNulo(ml.Tables("Venta").Rows(0).Item("RetencionOtrasImp")))
            Catch
            End Try

            nImporte = 0
            Try
                ' When ng is set, the retained amount can be recalculated. For example,
                ' ImporteConIVA 100, ImporteSinIVA 0 and iB 16 give nImporte 116. If Total reads
                ' "104.00" the two differ, so ISaldo becomes 116 − 104 = 12 and nImporte is
                ' zeroed, which blocks the per-tax breakdown below. If Total matches, ISaldo keeps
                ' the summed retentions.
                If ng Then
                    nImporte = Format(Format(ml.Tables("Venta").Rows(0).Item("ImporteConIVA") + ml.Tables("Venta").Rows(0).Item("ImporteSinIVA"), "##0.00##") + iB, "##0.00##")
                    If Format(ml.Tables("Venta").Rows(0).Item("Total"), "##0.00##") <> nImporte Then
                        ISaldo = nImporte - Format(ml.Tables("Venta").Rows(0).Item("Total"), "##0.00##")
                        nImporte = 0
                    End If
                Else
                    ' With ng off, nImporte is 1, so only ISaldo decides whether the retentions
                    ' are listed.
                    nImporte = 1
                End If
            Catch ex As Exception
                ' After the message, ISaldo and nImporte keep whatever values they held when the
                ' error was thrown, and processing continues.
                MsgBox("Error en impuestos retenidos " & ex.Message)
            End Try

            'Impuestos Totales
            mn.Impuestos = New cfdv32.ComprobanteImpuestos
            ' The retained total is written only when positive. The transferred total is always
            ' written, as "0.00" when iB is 0.
            If ISaldo > 0 Then mn.Impuestos.totalImpuestosRetenidos = Format(ISaldo, "##0.00##")
            mn.Impuestos.totalImpuestosTrasladados = Format(iB, "##0.00##")
            ' Individual retentions are listed only when the retained total is positive and the ng
            ' check did not zero nImporte. In the mismatch case the total is written without any
            ' Retenciones entries.
            If ISaldo > 0 And nImporte > 0 Then
                If Not IsDBNull(ml.Tables("Venta").Rows(0).Item("RetencionIVAImp")) Then
                    If ml.Tables("Venta").Rows(0).Item("RetencionIVAImp") > 0 Then
                        ' Each entry grows the array by one slot (from Nothing to 1, otherwise
                        ' Length + 1) and fills the last slot, so the order is IVA, then ISR, then
                        ' RetencionOtrasImp.
                        Array.Resize(mn.Impuestos.Retenciones, If(mn.Impuestos.Retenciones Is Nothing, 1, mn.Impuestos.Retenciones.Length + 1))
                        mn.Impuestos.Retenciones(mn.Impuestos.Retenciones.Length - 1) = New cfdv32.ComprobanteImpuestosRetencion
                        mn.Impuestos.Retenciones(mn.Impuestos.Retenciones.Length - 1).impuesto = cfdv32.ComprobanteImpuestosRetencionImpuesto.IVA
                        mn.Impuestos.Retenciones(mn.Impuestos.Retenciones.Length - 1).importe = Format(ml.Tables("Venta").Rows(0).Item("RetencionIVAImp"), "##0.00##")
                    End If
                End If
                If Not IsDBNull(ml.Tables("Venta").Rows(0).Item("RetencionISRImp")) Then
                    If ml.Tables("Venta").Rows(0).Item("RetencionISRImp") > 0 Then
                        Array.Resize(mn.Impuestos.Retenciones, If(mn.Impuestos.Retenciones Is Nothing, 1, mn.Impuestos.Retenciones.Length + 1))
                        mn.Impuestos.Retenciones(mn.Impuestos.Retenciones.Length - 1) = New cfdv32.ComprobanteImpuestosRetencion
                        mn.Impuestos.Retenciones(mn.Impuestos.Retenciones.Length - 1).impuesto = cfdv32.ComprobanteImpuestosRetencionImpuesto.ISR
                        mn.Impuestos.Retenciones(mn.Impuestos.Retenciones.Length - 1).importe = Format(ml.Tables("Venta").Rows(0).Item("RetencionISRImp"), "##0.00##")
                    End If
                End If
                ' The amount in RetencionOtrasImp becomes a separate Retenciones entry of its own
                ' and uses the ISR impuesto value.
                If Not IsDBNull(ml.Tables("Venta").Rows(0).Item("RetencionOtrasImp")) Then
                    If ml.Tables("Venta").Rows(0).Item("RetencionOtrasImp") > 0 Then
                        Array.Resize(mn.Impuestos.Retenciones, If(mn.Impuestos.Retenciones Is Nothing, 1, mn.Impuestos.Retenciones.Length + 1))
                        mn.Impuestos.Retenciones(mn.Impuestos.Retenciones.Length - 1) = New cfdv32.ComprobanteImpuestosRetencion
                        mn.Impuestos.Retenciones(mn.Impuestos.Retenciones.Length - 1).impuesto = cfdv32.ComprobanteImpuestosRetencionImpuesto.ISR
                        mn.Impuestos.Retenciones(mn.Impuestos.Retenciones.Length - 1).importe = Format(ml.Tables("Venta").Rows(0).Item("RetencionOtrasImp"), "##0.00##")
                    End If
                End If
            End If

            ' Transferred entries are built only when the summed iB is positive. Within that, each
            ' column is added only when it is non-null and greater than 0.
            If iB > 0 Then
                If Not IsDBNull(ml.Tables("Venta").Rows(0).Item("TIVA")) Then
                    If ml.Tables("Venta").Rows(0).Item("TIVA") > 0 Then
                        Array.Resize(mn.Impuestos.Traslados, If(mn.Impuestos.Traslados Is Nothing, 1, mn.Impuestos.Traslados.Length + 1))
                        mn.Impuestos.Traslados(mn.Impuestos.Traslados.Length - 1) = New cfdv32.ComprobanteImpuestosTraslado
                        mn.Impuestos.Traslados(mn.Impuestos.Traslados.Length - 1).impuesto = cfdv32.ComprobanteImpuestosTrasladoImpuesto.IVA
                        ' The rate comes from the issuer's IVAXDefecto scaled by 100, so a stored
                        ' 0.16 is written as "16.00". The amount comes from the sale's TIVA.
                        mn.Impuestos.Traslados(mn.Impuestos.Traslados.Length - 1).tasa = Format(Val(ml.Tables("Emisor").Rows(0).Item("IVAXDefecto")) * 100, "##0.00##")
                        mn.Impuestos.Traslados(mn.Impuestos.Traslados.Length - 1).importe = Format(ml.Tables("Venta").Rows(0).Item("TIVA"), "##0.00##")
                    End If
                End If
                ' TImpuesto2 to TImpuesto10 each add an IEPS entry whose rate is the matching
                ' ImpNPorc column of Emisor scaled by 100. Entries follow column order after the
                ' IVA entry.
                If Not IsDBNull(ml.Tables("Venta").Rows(0).Item("TImpuesto2")) Then
                    If ml.Tables("Venta").Rows(0).Item("TImpuesto2") > 0 Then
                        Array.Resize(mn.Impuestos.Traslados, If(mn.Impuestos.Traslados Is Nothing, 1, mn.Impuestos.Traslados.Length + 1))
                        mn.Impuestos.Traslados(mn.Impuestos.Traslados.Length - 1) = New cfdv32.ComprobanteImpuestosTraslado
                        mn.Impuestos.Traslados(mn.Impuestos.Traslados.Length - 1).impuesto = cfdv32.ComprobanteImpuestosTrasladoImpuesto.IEPS
                        mn.Impuestos.Traslados(mn.Impuestos.Traslados.Length - 1).tasa = Format(Val(ml.Tables("Emisor").Rows(0).Item("Imp2Porc")) * 100, "##0.00##")
                        mn.Impuestos.Traslados(mn.Impuestos.Traslados.Length - 1).importe = Format(ml.Tables("Venta").Rows(0).Item("TImpuesto2"), "##0.00##")
                    End If
                End If
                If Not IsDBNull(ml.Tables("Venta").Rows(0).Item("TImpuesto3")) Then
                    If ml.Tables("Venta").Rows(0).Item("TImpuesto3") > 0 Then
                        Array.Resize(mn.Impuestos.Traslados, If(mn.Impuestos.Traslados Is Nothing, 1, mn.Impuestos.Traslados.Length + 1))
                        mn.Impuestos.Traslados(mn.Impuestos.Traslados.Length - 1) = New cfdv32.ComprobanteImpuestosTraslado
                        mn.Impuestos.Traslados(mn.Impuestos.Traslados.Length - 1).impuesto = cfdv32.ComprobanteImpuestosTrasladoImpuesto.IEPS
                        mn.Impuestos.Traslados(mn.Impuestos.Traslados.Length - 1).tasa = Format(Val(ml.Tables("Emisor").Rows(0).Item("Imp3Porc")) * 100, "##0.00##")
                        mn.Impuestos.Traslados(mn.Impuestos.Traslados.Length - 1).importe = Format(ml.Tables("Venta").Rows(0).Item("TImpuesto3"), "##0.00##")
                    End If
                End If
                If Not IsDBNull(ml.Tables("Venta").Rows(0).Item("TImpuesto4")) Then
                    If ml.Tables("Venta").Rows(0).Item("TImpuesto4") > 0 Then
                        Array.Resize(mn.Impuestos.Traslados, If(mn.Impuestos.Traslados Is Nothing, 1, mn.Impuestos.Traslados.Length + 1))
                        mn.Impuestos.Traslados(mn.Impuestos.Traslados.Length - 1) = New cfdv32.ComprobanteImpuestosTraslado
                        mn.Impuestos.Traslados(mn.Impuestos.Traslados.Length - 1).impuesto = cfdv32.ComprobanteImpuestosTrasladoImpuesto.IEPS
                        mn.Impuestos.Traslados(mn.Impuestos.Traslados.Length - 1).tasa = Format(Val(ml.Tables("Emisor").Rows(0).Item("Imp4Porc")) * 100, "##0.00##")
                        mn.Impuestos.Traslados(mn.Impuestos.Traslados.Length - 1).importe = Format(ml.Tables("Venta").Rows(0).Item("TImpuesto4"), "##0.00##")
                    End If
                End If
                If Not IsDBNull(ml.Tables("Venta").Rows(0).Item("TImpuesto5")) Then
                    If ml.Tables("Venta").Rows(0).Item("TImpuesto5") > 0 Then
                        Array.Resize(mn.Impuestos.Traslados, If(mn.Impuestos.Traslados Is Nothing, 1, mn.Impuestos.Traslados.Length + 1))
                        mn.Impuestos.Traslados(mn.Impuestos.Traslados.Length - 1) = New cfdv32.ComprobanteImpuestosTraslado
                        mn.Impuestos.Traslados(mn.Impuestos.Traslados.Length - 1).impuesto = cfdv32.ComprobanteImpuestosTrasladoImpuesto.IEPS
                        mn.Impuestos.Traslados(mn.Impuestos.Traslados.Length - 1).tasa = Format(Val(ml.Tables("Emisor").Rows(0).Item("Imp5Porc")) * 100, "##0.00##")
                        mn.Impuestos.Traslados(mn.Impuestos.Traslados.Length - 1).importe = Format(ml.Tables("Venta").Rows(0).Item("TImpuesto5"), "##0.00##")
                    End If
                End If
                If Not IsDBNull(ml.Tables("Venta").Rows(0).Item("TImpuesto6")) Then
                    If ml.Tables("Venta").Rows(0).Item("TImpuesto6") > 0 Then
                        Array.Resize(mn.Impuestos.Traslados, If(mn.Impuestos.Traslados Is Nothing, 1, mn.Impuestos.Traslados.Length + 1))
                        mn.Impuestos.Traslados(mn.Impuestos.Traslados.Length - 1) = New cfdv32.ComprobanteImpuestosTraslado
                        mn.Impuestos.Traslados(mn.Impuestos.Traslados.Length - 1).impuesto = cfdv32.ComprobanteImpuestosTrasladoImpuesto.IEPS
                        mn.Impuestos.Traslados(mn.Impuestos.Traslados.Length - 1).tasa = Format(Val(ml.Tables("Emisor").Rows(0).Item("Imp6Porc")) * 100, "##0.00##")
                        mn.Impuestos.Traslados(mn.Impuestos.Traslados.Length - 1).importe = Format(ml.Tables("Venta").Rows(0).Item("TImpuesto6"), "##0.00##")
                    End If
                End If
                If Not IsDBNull(ml.Tables("Venta").Rows(0).Item("TImpuesto7")) Then
                    If ml.Tables("Venta").Rows(0).Item("TImpuesto7") > 0 Then
                        Array.Resize(mn.Impuestos.Traslados, If(mn.Impuestos.Traslados Is Nothing, 1, mn.Impuestos.Traslados.Length + 1))
                        mn.Impuestos.Traslados(mn.Impuestos.Traslados.Length - 1) = New cfdv32.ComprobanteImpuestosTraslado
                        mn.Impuestos.Traslados(mn.Impuestos.Traslados.Length - 1).impuesto = cfdv32.ComprobanteImpuestosTrasladoImpuesto.IEPS
                        mn.Impuestos.Traslados(mn.Impuestos.Traslados.Length - 1).tasa = Format(Val(ml.Tables("Emisor").Rows(0).Item("Imp7Porc")) * 100, "##0.00##")
                        mn.Impuestos.Traslados(mn.Impuestos.Traslados.Length - 1).importe = Format(ml.Tables("Venta").Rows(0).Item("TImpuesto7"), "##0.00##")
                    End If
                End If
                If Not IsDBNull(ml.Tables("Venta").Rows(0).Item("TImpuesto8")) Then
                    If ml.Tables("Venta").Rows(0).Item("TImpuesto8") > 0 Then
                        Array.Resize(mn.Impuestos.Traslados, If(mn.Impuestos.Traslados Is Nothing, 1, mn.Impuestos.Traslados.Length + 1))
                        mn.Impuestos.Traslados(mn.Impuestos.Traslados.Length - 1) = New cfdv32.ComprobanteImpuestosTraslado
                        mn.Impuestos.Traslados(mn.Impuestos.Traslados.Length - 1).impuesto = cfdv32.ComprobanteImpuestosTrasladoImpuesto.IEPS
                        mn.Impuestos.Traslados(mn.Impuestos.Traslados.Length - 1).tasa = Format(Val(ml.Tables("Emisor").Rows(0).Item("Imp8Porc")) * 100, "##0.00##")
                        mn.Impuestos.Traslados(mn.Impuestos.Traslados.Length - 1).importe = Format(ml.Tables("Venta").Rows(0).Item("TImpuesto8"), "##0.00##")
                    End If
                End If
                If Not IsDBNull(ml.Tables("Venta").Rows(0).Item("TImpuesto9")) Then
                    If ml.Tables("Venta").Rows(0).Item("TImpuesto9") > 0 Then
                        Array.Resize(mn.Impuestos.Traslados, If(mn.Impuestos.Traslados Is Nothing, 1, mn.Impuestos.Traslados.Length + 1))
                        mn.Impuestos.Traslados(mn.Impuestos.Traslados.Length - 1) = New cfdv32.ComprobanteImpuestosTraslado
                        mn.Impuestos.Traslados(mn.Impuestos.Traslados.Length - 1).impuesto = cfdv32.ComprobanteImpuestosTrasladoImpuesto.IEPS
                        mn.Impuestos.Traslados(mn.Impuestos.Traslados.Length - 1).tasa = Format(Val(ml.Tables("Emisor").Rows(0).Item("Imp9Porc")) * 100, "##0.00##")
                        mn.Impuestos.Traslados(mn.Impuestos.Traslados.Length - 1).importe = Format(ml.Tables("Venta").Rows(0).Item("TImpuesto9"), "##0.00##")
                    End If
                End If
                If Not IsDBNull(ml.Tables("Venta").Rows(0).Item("TImpuesto10")) Then
                    If ml.Tables("Venta").Rows(0).Item("TImpuesto10") > 0 Then
                        Array.Resize(mn.Impuestos.Traslados, If(mn.Impuestos.Traslados Is Nothing, 1, mn.Impuestos.Traslados.Length + 1))
                        mn.Impuestos.Traslados(mn.Impuestos.Traslados.Length - 1) = New cfdv32.ComprobanteImpuestosTraslado
                        mn.Impuestos.Traslados(mn.Impuestos.Traslados.Length - 1).impuesto = cfdv32.ComprobanteImpuestosTrasladoImpuesto.IEPS
                        mn.Impuestos.Traslados(mn.Impuestos.Traslados.Length - 1).tasa = Format(Val(ml.Tables("Emisor").Rows(0).Item("Imp10Porc")) * 100, "##0.00##")
                        mn.Impuestos.Traslados(mn.Impuestos.Traslados.Length - 1).importe = Format(ml.Tables("Venta").Rows(0).Item("TImpuesto10"), "##0.00##")
                    End If
                End If
            End If

            ' Signing happens only when no field was reported missing. ne is read into sello after
            ' GeneraSello(0) returns.
            If nd = "" Then
                GeneraSello(0)
                mn.sello = ne
            End If
        End If
    End Sub
End Class
End Namespace

' Fills cu from the first rows of the tables in cs, in this order: header attributes, emitter,
' receiver, line items, retained and transferred taxes, and, when dp is true and the totals
' disagree, an XmlSerializer-built local-taxes complement taken from cw. A required value that is
' DBNull, or for some fields empty, appends its field name and a comma to dl instead of being set.
' Optional values are skipped, and a missing Ventafpago or FacturaOriginal table falls back to a
' default inside a Try. Venta and Emisor each need a first row, since Rows(0) is read outside any
' guard. The closing ek(0) call and the sello assignment run only if dl is empty at the end.
Imports System.Xml.Serialization

Namespace XMLGenerador
Partial Public Class CFDi32
    ''' <summary>
    ''' Reads only row 0 of Venta, Emisor, Ventafpago and FacturaOriginal, and every row of
    ''' Conceptos. Most values are written to cu as-is, as Format strings, or after passing through
    ''' eo.
    ''' </summary>
    Private Sub ej()

        ' Set unconditionally, so the version is present even when every later field is missing.
        cu.version = "3.2"

        ' AndAlso stops the string comparison from running on a DBNull value; an empty or null
        ' Serie leaves cu.serie unset without touching dl.
        If Not IsDBNull(cs.Tables("Venta").Rows(0).Item("Serie")) AndAlso cs.Tables("Venta").Rows(0).Item("Serie") <> "" Then
            cu.serie = cs.Tables("Venta").Rows(0).Item("Serie")
        End If
        ' Or evaluates both sides, which is harmless here because DBNull.ToString returns an empty
        ' string, so a null NoDoc and an empty one are treated alike.
        If IsDBNull(cs.Tables("Venta").Rows(0).Item("NoDoc")) Or cs.Tables("Venta").Rows(0).Item("NoDoc").ToString = "" Then
            dl &= "Folio, "
        Else
            cu.folio = cs.Tables("Venta").Rows(0).Item("NoDoc")
        End If

        ' Fecha is checked before ImpresionHora, so when both are missing only "Fecha, " is
        ' appended.
        If IsDBNull(cs.Tables("Venta").Rows(0).Item("Fecha")) Or cs.Tables("Venta").Rows(0).Item("Fecha").ToString = "" Then
            dl &= "Fecha, "
        ElseIf IsDBNull(cs.Tables("Venta").Rows(0).Item("ImpresionHora")) Or cs.Tables("Venta").Rows(0).Item("ImpresionHora").ToString = "" Then
            dl &= "ImpresionHora, "
        Else
            ' The date part comes from Fecha and the time part from ImpresionHora, joined by a
            ' literal T into the yyyy-MM-ddTHH:mm:ss shape; any time part of Fecha is dropped.
            cu.fecha = Format(cs.Tables("Venta").Rows(0).Item("Fecha"), "yyyy-MM-dd") & "T" & Format(cs.Tables("Venta").Rows(0).Item("ImpresionHora"), "HH:mm:ss")
        End If
        ' A missing FacturaOriginal table throws inside the Try and falls back to a single
        ' payment, as does a present but empty table. A row with a null or empty Parcialidad
        ' becomes installment 1.
        Try
            If cs.Tables("FacturaOriginal").Rows.Count > 0 Then
                If Not IsDBNull(cs.Tables("FacturaOriginal").Rows(0).Item("Parcialidad")) Then
                    If cs.Tables("FacturaOriginal").Rows(0).Item("Parcialidad").ToString <> "" Then
                        ' The installment number is copied as stored, so a Parcialidad of 3 gives
                        ' "Parcialidad 3 DE X"; the total count is always the literal X.
                        cu.formaDePago = "Parcialidad " & cs.Tables("FacturaOriginal").Rows(0).Item("Parcialidad") & " DE X"
                    Else
                        cu.formaDePago = "Parcialidad 1 DE X"
                    End If
                Else
                    cu.formaDePago = "Parcialidad 1 DE X"
                End If
            Else
                cu.formaDePago = "Pago en una sola exhibición"
            End If
        Catch
            cu.formaDePago = "Pago en una sola exhibición"
        End Try
        ' Unlike Folio, only DBNull is caught here; an empty CertificadoSerie string is copied
        ' as-is.
        If IsDBNull(cs.Tables("emisor").Rows(0).Item("CertificadoSerie")) Then
            dl &= "CertificadoSerie, "
        Else
            cu.noCertificado = cs.Tables("emisor").Rows(0).Item("CertificadoSerie")
        End If
        ' Assigned whatever ea returns, with no null check and no entry in dl.
        cu.certificado = ea()
        If IsDBNull(cs.Tables("Venta").Rows(0).Item("CondPago")) Then
            dl &= "CondPa, "
        Else
            ' Only the exact value "C" maps to Contado; any other non-null value, including an
            ' empty string, becomes Credito.
            If cs.Tables("Venta").Rows(0).Item("CondPago") = "C" Then
                cu.condicionesDePago = "Contado"
            Else
                cu.condicionesDePago = "Credito"
            End If
        End If
        ' The null check is on SubTotal, but the value assigned is ImporteConIVA plus
        ' ImporteSinIVA, each passed through ceroSiNulo. For example, 1000 and 250 give 1250.
        If IsDBNull(cs.Tables("Venta").Rows(0).Item("SubTotal")) Then
            dl &= "SubTotal, "
        Else
            cu.subTotal = ceroSiNulo(cs.Tables("Venta").Rows(0).Item("ImporteConIVA")) + ceroSiNulo(cs.Tables("Venta").Rows(0).Item("ImporteSinIVA"))
        End If
        If IsDBNull(cs.Tables("Venta").Rows(0).Item("DescImporte")) Then
            dl &= "DescImporte, "
        Else
            ' The "##0.00##" pattern keeps at least two and at most four decimals: 0 becomes
            ' "0.00", 12.5 becomes "12.50", and 3.14159 becomes "3.1416".
            cu.descuento = Format(cs.Tables("Venta").Rows(0).Item("DescImporte"), "##0.00##")
        End If
        Try
            ' The two outcomes differ. A missing table or row throws and sets TipoCambio to "1",
            ' while a present row with a null TipoCambio leaves it unset and appends "TipoCambio,
            ' " to dl.
            If IsDBNull(cs.Tables("Ventafpago").Rows(0).Item("TipoCambio")) Then
                dl &= "TipoCambio, "
            Else
                cu.TipoCambio = cs.Tables("Ventafpago").Rows(0).Item("TipoCambio")
            End If
        Catch
            cu.TipoCambio = "1"
        End Try
        Try
            ' Same split as TipoCambio: a missing table or row gives "Peso", and a null Moneda
            ' adds "Moneda, " to dl.
            If IsDBNull(cs.Tables("Ventafpago").Rows(0).Item("Moneda")) Then
                dl &= "Moneda, "
            Else
                cu.Moneda = cs.Tables("Ventafpago").Rows(0).Item("Moneda")
            End If
        Catch
            cu.Moneda = "Peso"
        End Try
        If IsDBNull(cs.Tables("Venta").Rows(0).Item("Total")) Then
            dl &= "Total, "
        Else
            cu.total = Format(cs.Tables("Venta").Rows(0).Item("Total"), "##0.00##")
        End If
        If IsDBNull(cs.Tables("Venta").Rows(0).Item("TipoDoc")) Then
            dl &= "TipoDoc, "
        Else
            ' F and G map to ingreso and D maps to egreso; every other code also falls through to
            ' ingreso, so an unknown TipoDoc never reaches dl.
            Select Case cs.Tables("Venta").Rows(0).Item("TipoDoc")
                Case "F", "G"
                    cu.tipoDeComprobante = cfdv32E.ComprobanteTipoDeComprobante.ingreso
                Case "D"
                    cu.tipoDeComprobante = cfdv32E.ComprobanteTipoDeComprobante.egreso
                Case Else
                    cu.tipoDeComprobante = cfdv32E.ComprobanteTipoDeComprobante.ingreso
            End Select
        End If
        Try
            ' The differing casings of the table name reach the same table, because
            ' DataTableCollection lookup falls back to case-insensitive matching.
            If cs.Tables("VentaFPAgo").Rows.Count > 0 Then
                ' A missing table, an empty table and a null Codigo all end in "99"; only a
                ' non-null Codigo is copied.
                If Not IsDBNull(cs.Tables("ventafpago").Rows(0).Item("Codigo")) Then
                    cu.metodoDePago = cs.Tables("ventafpago").Rows(0).Item("Codigo")
                Else
                    cu.metodoDePago = "99"
                End If
            Else
                cu.metodoDePago = "99"
            End If
        Catch
            cu.metodoDePago = "99"
        End Try
        ' The null test is on eEstado and the empty test on ePais. When both pass, the value is
        ' eEstado, a comma and a space, then ePais.
        If IsDBNull(cs.Tables("Emisor").Rows(0).Item("eEstado")) Or cs.Tables("Emisor").Rows(0).Item("ePais").ToString = "" Then
            dl &= "LugarExpedicion, "
        Else
            cu.LugarExpedicion = cs.Tables("Emisor").Rows(0).Item("eEstado") & ", " & cs.Tables("Emisor").Rows(0).Item("ePais")
        End If

        ' NumCtaPago is set only from a non-null, non-empty Notas. A missing table or row throws
        ' and the empty Catch leaves it unset.
        Try
            If Not IsDBNull(cs.Tables("ventafpago").Rows(0).Item("Notas")) Then
                If cs.Tables("ventafpago").Rows(0).Item("Notas") <> "" Then
                    cu.NumCtaPago = cs.Tables("ventafpago").Rows(0).Item("Notas")
                End If
            End If
        Catch
        End Try
        Try
            ' The four original-invoice fields are set one at a time inside a single Try. If
            ' FacturaOriginal is missing or empty, the first access throws and none is set. If a
            ' later access throws, the fields already assigned keep their values.
            If Not IsDBNull(cs.Tables("FacturaOriginal").Rows(0).Item("Total")) Then
                If cs.Tables("FacturaOriginal").Rows(0).Item("Total").ToString <> "" Then cu.MontoFolioFiscalOrig = cs.Tables("FacturaOriginal").Rows(0).Item("Total")
            End If
            If Not IsDBNull(cs.Tables("FacturaOriginal").Rows(0).Item("Fecha")) Then
                ' T is not a .NET format specifier, so it passes through as a literal and gives a
                ' yyyy-MM-ddTHH:mm:ss timestamp that includes the time of day.
                If cs.Tables("FacturaOriginal").Rows(0).Item("Fecha").ToString <> "" Then cu.FechaFolioFiscalOrig = Format(cs.Tables("FacturaOriginal").Rows(0).Item("Fecha"), "yyyy-MM-ddTHH:mm:ss")
            End If
            If Not IsDBNull(cs.Tables("FacturaOriginal").Rows(0).Item("Serie")) Then
                If cs.Tables("FacturaOriginal").Rows(0).Item("Serie").ToString <> "" Then cu.SerieFolioFiscalOrig = cs.Tables("FacturaOriginal").Rows(0).Item("Serie")
            End If
            If Not IsDBNull(cs.Tables("FacturaOriginal").Rows(0).Item("NoDoc")) Then
                If cs.Tables("FacturaOriginal").Rows(0).Item("NoDoc").ToString <> "" Then cu.FolioFiscalOrig = cs.Tables("FacturaOriginal").Rows(0).Item("NoDoc")
            End If

        Catch
        End Try
        ' The test is on the whole length of dl, not on what was added since the last break. Once
        ' dl passes 80 characters, this check and each later one append another line break, even
        ' if nothing new was added in between.
        If Len(dl) > 80 Then dl &= vbNewLine
        ' A new emitter object is created on each call, so emitter fields from any earlier run do
        ' not carry over.
        cu.Emisor = New cfdv32E.ComprobanteEmisor
        If IsDBNull(cs.Tables("Emisor").Rows(0).Item("Empresa")) Then
            dl &= "Emisor.Nombre, "
        Else
            cu.Emisor.nombre = eo(cs.Tables("Emisor").Rows(0).Item("Empresa"))
        End If

        If IsDBNull(cs.Tables("Emisor").Rows(0).Item("RFC")) Then
            dl &= "Emisor.RFC, "
        Else
            cu.Emisor.rfc = eo(cs.Tables("Emisor").Rows(0).Item("RFC"))
        End If

        ' In the fiscal address, CP, Pais, Estado, Municipio, NoExt and Calle add to dl when null.
        ' Referencia, Poblacion, Colonia and NoInt are only skipped.
        cu.Emisor.DomicilioFiscal = New cfdv32E.t_UbicacionFiscal

        If IsDBNull(cs.Tables("Emisor").Rows(0).Item("CP")) Then
            dl &= "Emisor.DomicilioFiscal.CP, "
        Else
            cu.Emisor.DomicilioFiscal.codigoPostal = eo(cs.Tables("Emisor").Rows(0).Item("CP"))
        End If
        If IsDBNull(cs.Tables("Emisor").Rows(0).Item("Pais")) Then
            dl &= "Emisor.DomicilioFiscal.Pais, "
        Else
            cu.Emisor.DomicilioFiscal.pais = eo(cs.Tables("Emisor").Rows(0).Item("Pais"))
        End If
        If IsDBNull(cs.Tables("Emisor").Rows(0).Item("Estado")) Then
            dl &= "Emisor.DomicilioFiscal.Estado, "
        Else
            cu.Emisor.DomicilioFiscal.estado = eo(cs.Tables("Emisor").Rows(0).Item("Estado"))
        End If
        If IsDBNull(cs.Tables("Emisor").Rows(0).Item("Municipio")) Then
            dl &= "Emisor.DomicilioFiscal.Municipio, "
        Else
            cu.Emisor.DomicilioFiscal.municipio = eo(cs.Tables("Emisor").Rows(0).Item("Municipio"))
        End If
        If Not IsDBNull(cs.Tables("Emisor").Rows(0).Item("Referencia")) Then
            cu.Emisor.DomicilioFiscal.referencia = eo(cs.Tables("Emisor").Rows(0).Item("Referencia"))
        End If
        If Not IsDBNull(cs.Tables("Emisor").Rows(0).Item("Poblacion")) Then
            cu.Emisor.DomicilioFiscal.localidad = eo(cs.Tables("Emisor").Rows(0).Item("Poblacion"))
        End If
        If Not IsDBNull(cs.Tables("Emisor").Rows(0).Item("Colonia")) Then
            cu.Emisor.DomicilioFiscal.colonia = eo(cs.Tables("Emisor").Rows(0).Item("Colonia"))
        End If
        If Not IsDBNull(cs.Tables("Emisor").Rows(0).Item("NoInt")) Then
            cu.Emisor.DomicilioFiscal.noInterior = eo(cs.Tables("Emisor").Rows(0).Item("NoInt"))
        End If
        If IsDBNull(cs.Tables("Emisor").Rows(0).Item("NoExt")) Then
            dl &= "Emisor.DomicilioFiscal.NoExt, "
        Else
            cu.Emisor.DomicilioFiscal.noExterior = eo(cs.Tables("Emisor").Rows(0).Item("NoExt"))
        End If
        If IsDBNull(cs.Tables("Emisor").Rows(0).Item("Calle")) Then
            dl &= "Emisor.DomicilioFiscal.Calle, "
        Else
            cu.Emisor.DomicilioFiscal.calle = eo(cs.Tables("Emisor").Rows(0).Item("Calle"))
        End If
        If Len(dl) > 80 Then dl &= vbNewLine
        ' In the issue-place address, only ePais adds to dl when null; every other e-prefixed
        ' column is optional.
        cu.Emisor.ExpedidoEn = New cfdv32E.t_Ubicacion
        If Not IsDBNull(cs.Tables("Emisor").Rows(0).Item("eCP")) Then
            cu.Emisor.ExpedidoEn.codigoPostal = eo(cs.Tables("Emisor").Rows(0).Item("eCP"))
        End If
        If IsDBNull(cs.Tables("Emisor").Rows(0).Item("ePais")) Then
            dl &= "Emisor.ExpedidoEn.ePais, "
        Else
            cu.Emisor.ExpedidoEn.pais = eo(cs.Tables("Emisor").Rows(0).Item("ePais"))
        End If
        If Not IsDBNull(cs.Tables("Emisor").Rows(0).Item("eEstado")) Then
            cu.Emisor.ExpedidoEn.estado = eo(cs.Tables("Emisor").Rows(0).Item("eEstado"))
        End If
        If Not IsDBNull(cs.Tables("Emisor").Rows(0).Item("eMunicipio")) Then
            cu.Emisor.ExpedidoEn.municipio = eo(cs.Tables("Emisor").Rows(0).Item("eMunicipio"))
        End If
        If Not IsDBNull(cs.Tables("Emisor").Rows(0).Item("ePoblacion")) Then
            cu.Emisor.ExpedidoEn.localidad = eo(cs.Tables("Emisor").Rows(0).Item("ePoblacion"))
        End If
        If Not IsDBNull(cs.Tables("Emisor").Rows(0).Item("eColonia")) Then
            cu.Emisor.ExpedidoEn.colonia = eo(cs.Tables("Emisor").Rows(0).Item("eColonia"))
        End If
        If Not IsDBNull(cs.Tables("Emisor").Rows(0).Item("eNoInt")) Then
            cu.Emisor.ExpedidoEn.noInterior = eo(cs.Tables("Emisor").Rows(0).Item("eNoInt"))
        End If
        If Not IsDBNull(cs.Tables("Emisor").Rows(0).Item("eNoExt")) Then
            cu.Emisor.ExpedidoEn.noExterior = eo(cs.Tables("Emisor").Rows(0).Item("eNoExt"))
        End If
        If Not IsDBNull(cs.Tables("Emisor").Rows(0).Item("eCalle")) Then
            cu.Emisor.ExpedidoEn.calle = eo(cs.Tables("Emisor").Rows(0).Item("eCalle"))
        End If
        If IsDBNull(cs.Tables("Emisor").Rows(0).Item("RegimenFiscal")) Then
            dl &= "Emisor.RegimenFiscal, "
        Else
            ' ReDim Preserve with upper bound 0 leaves a one-element array, creating it if it was
            ' Nothing, so at most one regime is written.
            ReDim Preserve cu.Emisor.RegimenFiscal(0)
            cu.Emisor.RegimenFiscal(0) = New cfdv32E.ComprobanteEmisorRegimenFiscal
            cu.Emisor.RegimenFiscal(0).Regimen = eo(cs.Tables("Emisor").Rows(0).Item("RegimenFiscal"))
        End If

        ' Row 0 of Venta has already been read unguarded above, so an empty Venta table throws
        ' before reaching this test.
        If cs.Tables("Venta").Rows.Count > 0 Then

            If Len(dl) > 80 Then dl &= vbNewLine

            ' Only RFC and Pais are required for the receiver. The name and every other address
            ' part are skipped when null.
            cu.Receptor = New cfdv32E.ComprobanteReceptor
            If Not IsDBNull(cs.Tables("Venta").Rows(0).Item("Nombre")) Then
                cu.Receptor.nombre = eo(cs.Tables("Venta").Rows(0).Item("Nombre"))
            End If
            If IsDBNull(cs.Tables("Venta").Rows(0).Item("RFC")) Then
                dl &= "Receptor.RFC, "
            Else
                cu.Receptor.rfc = eo(cs.Tables("Venta").Rows(0).Item("RFC"))
            End If
            cu.Receptor.Domicilio = New cfdv32E.t_Ubicacion
            If Not IsDBNull(cs.Tables("Venta").Rows(0).Item("CP")) Then
                cu.Receptor.Domicilio.codigoPostal = eo(cs.Tables("Venta").Rows(0).Item("CP"))
            End If
            If IsDBNull(cs.Tables("Venta").Rows(0).Item("Pais")) Then
                dl &= "Receptor.Pais, "
            Else
                cu.Receptor.Domicilio.pais = eo(cs.Tables("Venta").Rows(0).Item("Pais"))
            End If
            If Not IsDBNull(cs.Tables("Venta").Rows(0).Item("Estado")) Then
                cu.Receptor.Domicilio.estado = eo(cs.Tables("Venta").Rows(0).Item("Estado"))
            End If
            If Not IsDBNull(cs.Tables("Venta").Rows(0).Item("Municipio")) Then
                cu.Receptor.Domicilio.municipio = eo(cs.Tables("Venta").Rows(0).Item("Municipio"))
            End If
            If Not IsDBNull(cs.Tables("Venta").Rows(0).Item("Referencia")) Then
                cu.Receptor.Domicilio.referencia = eo(cs.Tables("Venta").Rows(0).Item("Referencia"))
            End If
            If Not IsDBNull(cs.Tables("Venta").Rows(0).Item("Poblacion")) Then
                cu.Receptor.Domicilio.localidad = eo(cs.Tables("Venta").Rows(0).Item("Poblacion"))
            End If
            If Not IsDBNull(cs.Tables("Venta").Rows(0).Item("Colonia")) Then
                cu.Receptor.Domicilio.colonia = eo(cs.Tables("Venta").Rows(0).Item("Colonia"))
            End If
            If Not IsDBNull(cs.Tables("Venta").Rows(0).Item("NoInt")) Then
                cu.Receptor.Domicilio.noInterior = eo(cs.Tables("Venta").Rows(0).Item("NoInt"))
            End If
            If Not IsDBNull(cs.Tables("Venta").Rows(0).Item("NoExt")) Then
                cu.Receptor.Domicilio.noExterior = eo(cs.Tables("Venta").Rows(0).Item("NoExt"))
            End If
            If Not IsDBNull(cs.Tables("Venta").Rows(0).Item("Calle")) Then
                cu.Receptor.Domicilio.calle = eo(cs.Tables("Venta").Rows(0).Item("Calle"))
            End If

            If Len(dl) > 80 Then dl &= vbNewLine

            ' Sizes the array to one entry per Conceptos row. With zero rows the upper bound is
            ' -1, which gives an empty array, and the loop below does not run.
            ReDim Preserve cu.Conceptos(cs.Tables("Conceptos").Rows.Count - 1)

            For renglon As Integer = 0 To cs.Tables("Conceptos").Rows.Count - 1
                cu.Conceptos(renglon) = New cfdv32E.ComprobanteConcepto
                If Not IsDBNull(cs.Tables("Conceptos").Rows(renglon).Item("Importe")) Then
                    ' The line amount is copied as stored, not recomputed from quantity and unit
                    ' price.
                    cu.Conceptos(renglon).importe = cs.Tables("Conceptos").Rows(renglon).Item("Importe")
                End If
                If Not IsDBNull(cs.Tables("Conceptos").Rows(renglon).Item("PrecioU")) Then
                    ' The unit value is the price net of the per-unit discount. PrecioU 100 with
                    ' DescImp 12.5 gives "87.50", and a null DescImp is passed through ceroSiNulo.
                    cu.Conceptos(renglon).valorUnitario = Format(cs.Tables("Conceptos").Rows(renglon).Item("PrecioU") - ceroSiNulo(cs.Tables("Conceptos").Rows(renglon).Item("DescImp")), "##0.00##")
                End If
                If Not IsDBNull(cs.Tables("Conceptos").Rows(renglon).Item("Descripcion")) Then
                    cu.Conceptos(renglon).descripcion = eo(cs.Tables("Conceptos").Rows(renglon).Item("Descripcion"))
                End If
                If Not IsDBNull(cs.Tables("Conceptos").Rows(renglon).Item("Unidad")) Then
                    cu.Conceptos(renglon).unidad = cs.Tables("Conceptos").Rows(renglon).Item("Unidad")
                Else
                    ' A null Unidad falls back to the literal "Pieza" instead of being reported in
                    ' dl.
                    cu.Conceptos(renglon).unidad = "Pieza"
                End If
                If IsDBNull(cs.Tables("Conceptos").Rows(renglon).Item("Cantidad")) Then
                    ' This appends once per offending row, so two items without Cantidad add the
                    ' text twice.
                    dl &= "Conceptos.Cantidad, "
                Else
                    ' Quantities use the same two-to-four-decimal pattern, so 3 becomes "3.00".
                    cu.Conceptos(renglon).cantidad = Format(cs.Tables("Conceptos").Rows(renglon).Item("Cantidad"), "##0.00##")
                End If
            Next
            ' Both totals start at 0, so any failure while summing leaves them at 0 and the
            ' retained and transferred blocks below are skipped.
            Dim TotalImpuestos As Double = 0
            Dim DepDblIVARetenido As Double = 0

            ' A DBNull among TIVA through TImpuesto10 counts as 0. If the sum still throws,
            ' TotalImpuestos stays 0. No Traslados are then written, and the whole transferred-tax
            ' and local-tax block below is skipped.
            Try
                TotalImpuestos = ceroSiNulo(cs.Tables("Venta").Rows(0).Item("TIVA")) + ceroSiNulo(cs.Tables("Venta").Rows(0).Item("TImpuesto2")) +
                                    ceroSiNulo(cs.Tables("Venta").Rows(0).Item("TImpuesto3")) + ceroSiNulo(cs.Tables("Venta").Rows(0).Item("TImpuesto4")) +
                                    ceroSiNulo(cs.Tables("Venta").Rows(0).Item("TImpuesto5")) + ceroSiNulo(cs.Tables("Venta").Rows(0).Item("TImpuesto6")) +
                                    ceroSiNulo(cs.Tables("Venta").Rows(0).Item("TImpuesto7")) + ceroSiNulo(cs.Tables("Venta").Rows(0).Item("TImpuesto8")) +
                                    ceroSiNulo(cs.Tables("Venta").Rows(0).Item("TImpuesto9")) + ceroSiNulo(cs.Tables("Venta").Rows(0).Item("TImpuesto10"))

            Catch
            End Try

            Try
                ' Val reads the leading numeric text of each value. For example, retained IVA 16,
                ' ISR 10 and a null other amount give 26. An exception leaves the sum at 0 and
                ' skips every Retenciones entry.
                DepDblIVARetenido = Val(ceroSiNulo(cs.Tables("Venta").Rows(0).Item("RetencionIVAImp"))) + Val(ceroSiNulo(cs.Tables("Venta").Rows(0).Item("RetencionISRImp"))) + Val(ceroSiNulo(cs.Tables("Venta").Rows(0).Item("RetencionOtrasImp")))
            Catch
            End Try

            ' A new Impuestos object is created each time, so Retenciones and Traslados start as
            ' Nothing before the growth steps below.
            cu.Impuestos = New cfdv32E.ComprobanteImpuestos

            If DepDblIVARetenido > 0 Then
                ' The retained total is written only when it is positive; otherwise the attribute
                ' stays unset.
                cu.Impuestos.totalImpuestosRetenidos = (Format(DepDblIVARetenido, "##0.00##"))
            End If

            ' The transferred total is always written, as 0 when nothing was summed. Rounding
            ' keeps two decimals, so 15.678 becomes 15.68.
            cu.Impuestos.totalImpuestosTrasladados = Math.Round(TotalImpuestos, 2)

            ' The per-tax entries are tested one by one, so a positive sum from ISR alone yields a
            ' single Retenciones element.
            If DepDblIVARetenido > 0 Then
                If Not IsDBNull(cs.Tables("Venta").Rows(0).Item("RetencionIVAImp")) Then
                    If cs.Tables("Venta").Rows(0).Item("RetencionIVAImp") > 0 Then
                        ' Grows the array by one: Nothing gives length 1 and the new entry at
                        ' index 0, then length 1 becomes 2 with the entry at index 1. This keeps
                        ' the IVA, ISR and other entries in that order.
                        ReDim Preserve cu.Impuestos.Retenciones(If(cu.Impuestos.Retenciones Is Nothing, 0, cu.Impuestos.Retenciones.Length))
                        cu.Impuestos.Retenciones(cu.Impuestos.Retenciones.Length - 1) = New cfdv32E.ComprobanteImpuestosRetencion
                        cu.Impuestos.Retenciones(cu.Impuestos.Retenciones.Length - 1).impuesto = cfdv32E.ComprobanteImpuestosRetencionImpuesto.IVA
                        cu.Impuestos.Retenciones(cu.Impuestos.Retenciones.Length - 1).importe = Format(cs.Tables("Venta").Rows(0).Item("RetencionIVAImp"), "##0.00##")
                    End If
                End If
                If Not IsDBNull(cs.Tables("Venta").Rows(0).Item("RetencionISRImp")) Then
                    If cs.Tables("Venta").Rows(0).Item("RetencionISRImp") > 0 Then
                        ReDim Preserve cu.Impuestos.Retenciones(If(cu.Impuestos.Retenciones Is Nothing, 0, cu.Impuestos.Retenciones.Length))
                        cu.Impuestos.Retenciones(cu.Impuestos.Retenciones.Length - 1) = New cfdv32E.ComprobanteImpuestosRetencion
                        cu.Impuestos.Retenciones(cu.Impuestos.Retenciones.Length - 1).impuesto = cfdv32E.ComprobanteImpuestosRetencionImpuesto.ISR
                        cu.Impuestos.Retenciones(cu.Impuestos.Retenciones.Length - 1).importe = Format(cs.Tables("Venta").Rows(0).Item("RetencionISRImp"), "##0.00##")
                    End If
                End If
                If Not IsDBNull(cs.Tables("Venta").Rows(0).Item("RetencionOtrasImp")) Then
                    If cs.Tables("Venta").Rows(0).Item("RetencionOtrasImp") > 0 Then
                        ReDim Preserve cu.Impuestos.Retenciones(If(cu.Impuestos.Retenciones Is Nothing, 0, cu.Impuestos.Retenciones.Length))
                        cu.Impuestos.Retenciones(cu.Impuestos.Retenciones.Length - 1) = New cfdv32E.ComprobanteImpuestosRetencion
                        ' RetencionOtrasImp is written with the ISR enumeration value, as is
                        ' RetencionISRImp above.
                        cu.Impuestos.Retenciones(cu.Impuestos.Retenciones.Length - 1).impuesto = cfdv32E.ComprobanteImpuestosRetencionImpuesto.ISR
                        cu.Impuestos.Retenciones(cu.Impuestos.Retenciones.Length - 1).importe = Format(cs.Tables("Venta").Rows(0).Item("RetencionOtrasImp"), "##0.00##")
                    End If
                End If
            End If

            ' Each transferred tax gets its own entry only when its own column is positive, using
            ' the same grow-by-one step as Retenciones. TIVA always comes first, followed by
            ' TImpuesto2 through TImpuesto10 in order.
            If TotalImpuestos > 0 Then

                If Not IsDBNull(cs.Tables("Venta").Rows(0).Item("TIVA")) Then
                    If CObj(cs.Tables("Venta").Rows(0).Item("TIVA")) > 0 Then
                        ReDim Preserve cu.Impuestos.Traslados(If(cu.Impuestos.Traslados Is Nothing, 0, cu.Impuestos.Traslados.Length))
                        cu.Impuestos.Traslados(cu.Impuestos.Traslados.Length - 1) = New cfdv32E.ComprobanteImpuestosTraslado
                        cu.Impuestos.Traslados(cu.Impuestos.Traslados.Length - 1).impuesto = cfdv32E.ComprobanteImpuestosTrasladoImpuesto.IVA
                        ' The rate comes from the emitter's IVAXDefecto times 100, so 0.16 becomes
                        ' "16.00". Unlike the other taxes, the amount below is a rounded number,
                        ' not a formatted string.
                        cu.Impuestos.Traslados(cu.Impuestos.Traslados.Length - 1).tasa = Format(Val(cs.Tables("Emisor").Rows(0).Item("IVAXDefecto")) * 100, "##0.00##")
                        cu.Impuestos.Traslados(cu.Impuestos.Traslados.Length - 1).importe = Math.Round(cs.Tables("Venta").Rows(0).Item("TIVA"), 2)
                    End If

                End If
                If Not IsDBNull(cs.Tables("Venta").Rows(0).Item("TImpuesto2")) Then
                    If cs.Tables("Venta").Rows(0).Item("TImpuesto2") > 0 Then
                        ReDim Preserve cu.Impuestos.Traslados(If(cu.Impuestos.Traslados Is Nothing, 0, cu.Impuestos.Traslados.Length))
                        cu.Impuestos.Traslados(cu.Impuestos.Traslados.Length - 1) = New cfdv32E.ComprobanteImpuestosTraslado
                        ' TImpuesto2 through TImpuesto10 are each tagged IEPS. Each takes its rate
                        ' from the matching ImpNPorc column of the emitter row, scaled by 100 in
                        ' the same way.
                        cu.Impuestos.Traslados(cu.Impuestos.Traslados.Length - 1).impuesto = cfdv32E.ComprobanteImpuestosTrasladoImpuesto.IEPS
                        cu.Impuestos.Traslados(cu.Impuestos.Traslados.Length - 1).tasa = Format(Val(cs.Tables("Emisor").Rows(0).Item("Imp2Porc")) * 100, "##0.00##")
                        cu.Impuestos.Traslados(cu.Impuestos.Traslados.Length - 1).importe = Format(cs.Tables("Venta").Rows(0).Item("TImpuesto2"), "##0.00##")
                    End If
                End If
                If Not IsDBNull(cs.Tables("Venta").Rows(0).Item("TImpuesto3")) Then
                    If cs.Tables("Venta").Rows(0).Item("TImpuesto3") > 0 Then
                        ReDim Preserve cu.Impuestos.Traslados(If(cu.Impuestos.Traslados Is Nothing, 0, cu.Impuestos.Traslados.Length))
                        cu.Impuestos.Traslados(cu.Impuestos.Traslados.Length - 1) = New cfdv32E.ComprobanteImpuestosTraslado
                        cu.Impuestos.Traslados(cu.Impuestos.Traslados.Length - 1).impuesto = cfdv32E.ComprobanteImpuestosTrasladoImpuesto.IEPS
                        cu.Impuestos.Traslados(cu.Impuestos.Traslados.Length - 1).tasa = Format(Val(cs.Tables("Emisor").Rows(0).Item("Imp3Porc")) * 100, "##0.00##")
                        cu.Impuestos.Traslados(cu.Impuestos.Traslados.Length - 1).importe = Format(cs.Tables("Venta").Rows(0).Item("TImpuesto3"), "##0.00##")
                    End If
                End If
                If Not IsDBNull(cs.Tables("Venta").Rows(0).Item("TImpuesto4")) Then
                    If cs.Tables("Venta").Rows(0).Item("TImpuesto4") > 0 Then
                        ReDim Preserve cu.Impuestos.Traslados(If(cu.Impuestos.Traslados Is Nothing, 0, cu.Impuestos.Traslados.Length))
                        cu.Impuestos.Traslados(cu.Impuestos.Traslados.Length - 1) = New cfdv32E.ComprobanteImpuestosTraslado
                        cu.Impuestos.Traslados(cu.Impuestos.Traslados.Length - 1).impuesto = cfdv32E.ComprobanteImpuestosTrasladoImpuesto.IEPS
                        cu.Impuestos.Traslados(cu.Impuestos.Traslados.Length - 1).tasa = Format(Val(cs.Tables("Emisor").Rows(0).Item("Imp4Porc")) * 100, "##0.00##")
                        cu.Impuestos.Traslados(cu.Impuestos.Traslados.Length - 1).importe = Format(cs.Tables("Venta").Rows(0).Item("TImpuesto4"), "##0.00##")
                    End If
                End If
                If Not IsDBNull(cs.Tables("Venta").Rows(0).Item("TImpuesto5")) Then
                    If cs.Tables("Venta").Rows(0).Item("TImpuesto5") > 0 Then
                        ReDim Preserve cu.Impuestos.Traslados(If(cu.Impuestos.Traslados Is Nothing, 0, cu.Impuestos.Traslados.Length))
                        cu.Impuestos.Traslados(cu.Impuestos.Traslados.Length - 1) = New cfdv32E.ComprobanteImpuestosTraslado
                        cu.Impuestos.Traslados(cu.Impuestos.Traslados.Length - 1).impuesto = cfdv32E.ComprobanteImpuestosTrasladoImpuesto.IEPS
                        cu.Impuestos.Traslados(cu.Impuestos.Traslados.Length - 1).tasa = Format(Val(cs.Tables("Emisor").Rows(0).Item("Imp5Porc")) * 100, "##0.00##")
                        cu.Impuestos.Traslados(cu.Impuestos.Traslados.Length - 1).importe = Format(cs.Tables("Venta").Rows(0).Item("TImpuesto5"), "##0.00##")
                    End If
                End If
                If Not IsDBNull(cs.Tables("Venta").Rows(0).Item("TImpuesto6")) Then
                    If cs.Tables("Venta").Rows(0).Item("TImpuesto6") > 0 Then
                        ReDim Preserve cu.Impuestos.Traslados(If(cu.Impuestos.Traslados Is Nothing, 0, cu.Impuestos.Traslados.Length))
                        cu.Impuestos.Traslados(cu.Impuestos.Traslados.Length - 1) = New cfdv32E.ComprobanteImpuestosTraslado
                        cu.Impuestos.Traslados(cu.Impuestos.Traslados.Length - 1).impuesto = cfdv32E.ComprobanteImpuestosTrasladoImpuesto.IEPS
                        cu.Impuestos.Traslados(cu.Impuestos.Traslados.Length - 1).tasa = Format(Val(cs.Tables("Emisor").Rows(0).Item("Imp6Porc")) * 100, "##0.00##")
                        cu.Impuestos.Traslados(cu.Impuestos.Traslados.Length - 1).importe = Format(cs.Tables("Venta").Rows(0).Item("TImpuesto6"), "##0.00##")
                    End If
                End If
                If Not IsDBNull(cs.Tables("Venta").Rows(0).Item("TImpuesto7")) Then
                    If cs.Tables("Venta").Rows(0).Item("TImpuesto7") > 0 Then
                        ReDim Preserve cu.Impuestos.Traslados(If(cu.Impuestos.Traslados Is Nothing, 0, cu.Impuestos.Traslados.Length))
                        cu.Impuestos.Traslados(cu.Impuestos.Traslados.Length - 1) = New cfdv32E.ComprobanteImpuestosTraslado
                        cu.Impuestos.Traslados(cu.Impuestos.Traslados.Length - 1).impuesto = cfdv32E.ComprobanteImpuestosTrasladoImpuesto.IEPS
                        cu.Impuestos.Traslados(cu.Impuestos.Traslados.Length - 1).tasa = Format(Val(cs.Tables("Emisor").Rows(0).Item("Imp7Porc")) * 100, "##0.00##")
                        cu.Impuestos.Traslados(cu.Impuestos.Traslados.Length - 1).importe = Format(cs.Tables("Venta").Rows(0).Item("TImpuesto7"), "##0.00##")
                    End If
                End If
                If Not IsDBNull(cs.Tables("Venta").Rows(0).Item("TImpuesto8")) Then
                    If cs.Tables("Venta").Rows(0).Item("TImpuesto8") > 0 Then
                        ReDim Preserve cu.Impuestos.Traslados(If(cu.Impuestos.Traslados Is Nothing, 0, cu.Impuestos.Traslados.Length))
                        cu.Impuestos.Traslados(cu.Impuestos.Traslados.Length - 1) = New cfdv32E.ComprobanteImpuestosTraslado
                        cu.Impuestos.Traslados(cu.Impuestos.Traslados.Length - 1).impuesto = cfdv32E.ComprobanteImpuestosTrasladoImpuesto.IEPS
                        cu.Impuestos.Traslados(cu.Impuestos.Traslados.Length - 1).tasa = Format(Val(cs.Tables("Emisor").Rows(0).Item("Imp8Porc")) * 100, "##0.00##")
                        cu.Impuestos.Traslados(cu.Impuestos.Traslados.Length - 1).importe = Format(cs.Tables("Venta").Rows(0).Item("TImpuesto8"), "##0.00##")
                    End If
                End If
                If Not IsDBNull(cs.Tables("Venta").Rows(0).Item("TImpuesto9")) Then
                    If cs.Tables("Venta").Rows(0).Item("TImpuesto9") > 0 Then
                        ReDim Preserve cu.Impuestos.Traslados(If(cu.Impuestos.Traslados Is Nothing, 0, cu.Impuestos.Traslados.Length))
                        cu.Impuestos.Traslados(cu.Impuestos.Traslados.Length - 1) = New cfdv32E.ComprobanteImpuestosTraslado
                        cu.Impuestos.Traslados(cu.Impuestos.Traslados.Length - 1).impuesto = cfdv32E.ComprobanteImpuestosTrasladoImpuesto.IEPS
                        cu.Impuestos.Traslados(cu.Impuestos.Traslados.Length - 1).tasa = Format(Val(cs.Tables("Emisor").Rows(0).Item("Imp9Porc")) * 100, "##0.00##")
                        cu.Impuestos.Traslados(cu.Impuestos.Traslados.Length - 1).importe = Format(cs.Tables("Venta").Rows(0).Item("TImpuesto9"), "##0.00##")
                    End If
                End If
                If Not IsDBNull(cs.Tables("Venta").Rows(0).Item("TImpuesto10")) Then
                    If cs.Tables("Venta").Rows(0).Item("TImpuesto10") > 0 Then
                        ReDim Preserve cu.Impuestos.Traslados(If(cu.Impuestos.Traslados Is Nothing, 0, cu.Impuestos.Traslados.Length))
                        cu.Impuestos.Traslados(cu.Impuestos.Traslados.Length - 1) = New cfdv32E.ComprobanteImpuestosTraslado
                        cu.Impuestos.Traslados(cu.Impuestos.Traslados.Length - 1).impuesto = cfdv32E.ComprobanteImpuestosTrasladoImpuesto.IEPS
                        cu.Impuestos.Traslados(cu.Impuestos.Traslados.Length - 1).tasa = Format(Val(cs.Tables("Emisor").Rows(0).Item("Imp10Porc")) * 100, "##0.00##")
                        cu.Impuestos.Traslados(cu.Impuestos.Traslados.Length - 1).importe = Format(cs.Tables("Venta").Rows(0).Item("TImpuesto10"), "##0.00##")
                    End If
                End If

                ' This block runs only when there are transferred taxes and dp is true.
                Dim DepDblTotalDeVenta As Double = 0
                Try
                    If dp Then
                        ' Rebuilds the expected total as the formatted subtotal plus
                        ' TotalImpuestos. With ImporteConIVA 1000, ImporteSinIVA 0 and taxes 160,
                        ' the string "1000.00" converts back to a number and the result is 1160.
                        DepDblTotalDeVenta = Format(Format(cs.Tables("Venta").Rows(0).Item("ImporteConIVA") + cs.Tables("Venta").Rows(0).Item("ImporteSinIVA"), "##0.00##") + TotalImpuestos, "##0.00##")
                        ' The formatted recorded Total is compared numerically with the rebuilt
                        ' value. Any difference is taken as local retentions: with a Total of 1140
                        ' the gap is 20.
                        If Format(cs.Tables("Venta").Rows(0).Item("Total"), "##0.00##") <> DepDblTotalDeVenta Then

                            ' This reuses DepDblIVARetenido after the retained-tax entries above
                            ' have been written, so the new value only feeds cw.
                            DepDblIVARetenido = CDbl(DepDblTotalDeVenta - Format(cs.Tables("Venta").Rows(0).Item("Total"), "##0.00##"))

                            ' The gap, rounded to two decimals, is written into cw before
                            ' serialization, so the complement carries it.
                            cw.TotaldeRetenciones = Math.Round(DepDblIVARetenido, 2)
                            Try

                                ' Complemento is assigned before serialization. If the inner Try
                                ' fails, the new object stays attached with its Any array
                                ' untouched, and no message is shown.
                                cu.Complemento = New cfdv32E.ComprobanteComplemento()
                                Dim serializer As New XmlSerializer(GetType(ImpuestosLocales))
                                Dim builder As New Text.StringBuilder
                                Dim namespaces As New XmlSerializerNamespaces()
                                ' Binds the implocal prefix so the serialized element carries that
                                ' prefix instead of a generated one.
                                namespaces.Add("implocal", "http://www.sat.gob.mx/implocal")

                                Using writer As New IO.StringWriter(builder)
                                    serializer.Serialize(writer, cw, namespaces)
                                    writer.Close()
                                End Using

                                ' The serialized text is parsed back into an XmlDocument so its
                                ' root element can be stored in the Any array.
                                Dim tfd_document As New Xml.XmlDocument()
                                tfd_document.LoadXml(builder.ToString())

                                ' ReDim without Preserve creates a fresh two-element array; only
                                ' index 0 is filled, with the serialized root.
                                ReDim cu.Complemento.Any(1)
                                cu.Complemento.Any(0) = tfd_document.DocumentElement

                            Catch ex As Exception

                            End Try
                        End If
                    End If
                Catch ex As Exception
                    ' Only errors raised outside the inner Try, such as while rebuilding or
                    ' comparing the totals, reach this message box. Processing then continues.
                    MsgBox("Error en impuestos retenidos " & ex.Message)
                End Try

            End If
            ' dl is checked only here, so a single missing required field anywhere above prevents
            ' both ek(0) and the sello assignment. cu.sello is then left without a value.
            If dl = "" Then
                ek(0)
                ' Read right after ek(0) returns, so whatever dm holds at that point is what goes
                ' into sello.
                cu.sello = dm
            End If
        End If
    End Sub
End Class
End Namespace

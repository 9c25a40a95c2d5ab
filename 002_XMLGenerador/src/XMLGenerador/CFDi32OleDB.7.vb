' Fills the fields of mn, using the cfdv32 types, from tables reached through ml. Row 0 of Venta
' and Emisor gives the header, issuer, receiver and tax totals, the first rows of FacturaOriginal
' and Ventafpago give the payment details, and every Conceptos row becomes one concept. A required
' value found null is left unset, and its name followed by ", " is appended to nd; a line break is
' added at several checkpoints once nd passes 80 characters. Lookups on the optional tables sit in
' Try blocks that fall back to fixed texts or skip the value. The placeholder sello is written
' only when nd is still empty at the end, and od never clears nd itself.
Namespace XMLGenerador
Partial Public Class CFDi32OleDB
    ''' <summary>
    ''' The Venta and Emisor lookups are not wrapped in Try, so an exception from one of them leaves
    ''' od early, with mn partly filled and the later names never checked.
    ''' </summary>
    Private Sub od()
        mn.version = "3.2"

        'serie
        If Not IsDBNull(ml.Tables("Venta").Rows(0).Item("Serie")) AndAlso ml.Tables("Venta").Rows(0).Item("Serie") <> "" Then
            ' Serie is optional: a null or empty value just leaves mn.serie unset and adds nothing
            ' to nd. AndAlso keeps the comparison with "" from running on a null value.
            mn.serie = ml.Tables("Venta").Rows(0).Item("Serie")
        End If
        'folio
        If IsDBNull(ml.Tables("Venta").Rows(0).Item("NoDoc")) Or ml.Tables("Venta").Rows(0).Item("NoDoc").ToString = "" Then
            ' ToString of a database null is empty text, so the second test alone would also catch
            ' nulls. Either way, a null or blank NoDoc is reported as "Folio, ".
            nd &= "Folio, "
        Else
            mn.folio = ml.Tables("Venta").Rows(0).Item("NoDoc")
        End If
        'fecha
        If IsDBNull(ml.Tables("Venta").Rows(0).Item("Fecha")) Or ml.Tables("Venta").Rows(0).Item("Fecha").ToString = "" Then
            nd &= "Fecha, "
        ElseIf IsDBNull(ml.Tables("Venta").Rows(0).Item("ImpresionHora")) Or ml.Tables("Venta").Rows(0).Item("ImpresionHora").ToString = "" Then
            nd &= "ImpresionHora, "
        Else
            ' The date part of Fecha and the time part of ImpresionHora are joined with a literal
            ' "T", giving text of the form yyyy-MM-ddTHH:mm:ss.
            mn.fecha = Format(ml.Tables("Venta").Rows(0).Item("Fecha"), "yyyy-MM-dd") & "T" & Format(ml.Tables("Venta").Rows(0).Item("ImpresionHora"), "HH:mm:ss")
        End If

        ' If FacturaOriginal has rows, the text reads like "Parcialidad 2 DE X", with 1 when the
        ' value is null or empty. If the table is absent, the lookup returns Nothing and the
        ' exception selects the single-payment text. A table with no rows also gives the
        ' single-payment text.
        Try
            If ml.Tables("FacturaOriginal").Rows.Count > 0 Then
                If Not IsDBNull(ml.Tables("FacturaOriginal").Rows(0).Item("Parcialidad")) Then
                    If ml.Tables("FacturaOriginal").Rows(0).Item("Parcialidad").ToString <> "" Then
                        mn.formaDePago = "Parcialidad " & ml.Tables("FacturaOriginal").Rows(0).Item("Parcialidad") & " DE X"
                    Else
                        mn.formaDePago = "Parcialidad " & 1 & " DE X"
                    End If
                Else
                    mn.formaDePago = "Parcialidad " & 1 & " DE X"
                End If
            Else
                mn.formaDePago = "Pago en una sola exhibición"
            End If
        Catch
            mn.formaDePago = "Pago en una sola exhibición"
        End Try

        ' Only a null is reported here; an empty CertificadoSerie is copied as it is.
        If IsDBNull(ml.Tables("Venta").Rows(0).Item("CertificadoSerie")) Then
            nd &= "CertificadoSerie, "
        Else
            mn.noCertificado = ml.Tables("Venta").Rows(0).Item("CertificadoSerie")
        End If

        ' certificado always gets this literal text, whatever the tables hold.
        mn.certificado = "certificado"

        'Modo de pago CondPago
        If IsDBNull(ml.Tables("Venta").Rows(0).Item("CondPago")) Then
            nd &= "CondPago, "
        Else
            ' A non-null CondPago of exactly "C" yields "Contado"; any other value, an empty one
            ' included, yields "Credito".
            If ml.Tables("Venta").Rows(0).Item("CondPago") = "C" Then
                mn.condicionesDePago = "Contado"
            Else
                mn.condicionesDePago = "Credito"
            End If
        End If

        ' The null test is on SubTotal, but the value written is ImporteConIVA plus ImporteSinIVA,
        ' each null counted as zero. For example, 100 and 50.5 give "150.50", because "##0.00##"
        ' shows at least two and at most four decimals.
        If IsDBNull(ml.Tables("Venta").Rows(0).Item("SubTotal")) Then
            nd &= "SubTotal, "
        Else
            mn.subTotal = Format(ceroSiNulo(ml.Tables("Venta").Rows(0).Item("ImporteConIVA")) + ceroSiNulo(ml.Tables("Venta").Rows(0).Item("ImporteSinIVA")), "##0.00##")
        End If

        If IsDBNull(ml.Tables("Venta").Rows(0).Item("DescImporte")) Then
            nd &= "DescImporte, "
        Else
            mn.descuento = Format(ml.Tables("Venta").Rows(0).Item("DescImporte"), "##0.00##")
        End If


        ' When the lookup throws, as with an absent table, TipoCambio becomes "1" and nothing is
        ' reported. A row whose TipoCambio is null adds "TipoCambio, " to nd instead.
        Try
            If IsDBNull(ml.Tables("Ventafpago").Rows(0).Item("TipoCambio")) Then
                nd &= "TipoCambio, "
            Else
                mn.TipoCambio = ml.Tables("Ventafpago").Rows(0).Item("TipoCambio")
            End If
        Catch
            mn.TipoCambio = "1"
        End Try

        ' Same pattern as TipoCambio: a throwing lookup gives "Peso", while a null Moneda is
        ' reported as missing.
        Try
            If IsDBNull(ml.Tables("Ventafpago").Rows(0).Item("Moneda")) Then
                nd &= "Moneda, "
            Else
                mn.Moneda = ml.Tables("Ventafpago").Rows(0).Item("Moneda")
            End If
        Catch
            mn.Moneda = "Peso"
        End Try

        If IsDBNull(ml.Tables("Venta").Rows(0).Item("Total")) Then
            nd &= "Total, "
        Else
            mn.total = Format(ml.Tables("Venta").Rows(0).Item("Total"), "##0.00##")
        End If

        ' Codes "F" and "G", and any code not listed, give ingreso; only "D" gives egreso.
        If IsDBNull(ml.Tables("Venta").Rows(0).Item("TipoDoc")) Then
            nd &= "TipoDoc, "
        Else
            Select Case ml.Tables("Venta").Rows(0).Item("TipoDoc")
                Case "F", "G"
                    mn.tipoDeComprobante = cfdv32.ComprobanteTipoDeComprobante.ingreso
                Case "D"
                    mn.tipoDeComprobante = cfdv32.ComprobanteTipoDeComprobante.egreso
                Case Else
                    mn.tipoDeComprobante = cfdv32.ComprobanteTipoDeComprobante.ingreso
            End Select
        End If

        ' Every failure path here ends in "No identificado": no rows, a null FormaPago, or an
        ' exception such as from an absent table. So metodoDePago is never reported in nd.
        Try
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

        ' The null test is on eEstado, while the empty test is on ePais. When both pass, the text
        ' is eEstado, a comma and a space, then ePais.
        If IsDBNull(ml.Tables("Emisor").Rows(0).Item("eEstado")) Or ml.Tables("Emisor").Rows(0).Item("ePais").ToString = "" Then
            nd &= "LugarExpedicion, "
        Else
            mn.LugarExpedicion = ml.Tables("Emisor").Rows(0).Item("eEstado") & ", " & ml.Tables("Emisor").Rows(0).Item("ePais")
        End If

        ' NumCtaPago is optional. A null or empty Notas, or any exception, leaves it unset and
        ' adds nothing to nd.
        Try
            If Not IsDBNull(ml.Tables("ventafpago").Rows(0).Item("Notas")) AndAlso ml.Tables("ventafpago").Rows(0).Item("Notas") <> "" Then
                mn.NumCtaPago = ml.Tables("ventafpago").Rows(0).Item("Notas")
            End If
        Catch

        End Try

        'FolioFiscalOrig
        Try
            ' The four original-document values are set independently but share one Try. An
            ' exception on any of them skips that value and all those after it. A null or empty
            ' value is just skipped and never reported.
            If Not IsDBNull(ml.Tables("FacturaOriginal").Rows(0).Item("Total")) AndAlso ml.Tables("FacturaOriginal").Rows(0).Item("Total").ToString <> "" Then
                mn.MontoFolioFiscalOrig = ml.Tables("FacturaOriginal").Rows(0).Item("Total")
            End If
            If Not IsDBNull(ml.Tables("FacturaOriginal").Rows(0).Item("Fecha")) AndAlso ml.Tables("FacturaOriginal").Rows(0).Item("Fecha").ToString <> "" Then
                ' Format copies the T between date and time literally, so this has the same shape
                ' as the main fecha.
                mn.FechaFolioFiscalOrig = Format(ml.Tables("FacturaOriginal").Rows(0).Item("Fecha"), "yyyy-MM-ddTHH:mm:ss")
            End If
            If Not IsDBNull(ml.Tables("FacturaOriginal").Rows(0).Item("Serie")) AndAlso ml.Tables("FacturaOriginal").Rows(0).Item("Serie").ToString <> "" Then
                mn.SerieFolioFiscalOrig = ml.Tables("FacturaOriginal").Rows(0).Item("Serie")
            End If
            If Not IsDBNull(ml.Tables("FacturaOriginal").Rows(0).Item("NoDoc")) AndAlso ml.Tables("FacturaOriginal").Rows(0).Item("NoDoc").ToString <> "" Then
                mn.FolioFiscalOrig = ml.Tables("FacturaOriginal").Rows(0).Item("NoDoc")
            End If
        Catch
        End Try

        ' The length test counts all of nd, earlier breaks included. Once nd passes 80 characters,
        ' each later checkpoint appends another CrLf even if no name was added in between.
        If Len(nd) > 80 Then nd &= vbCrLf

        ' Names reported from here on carry a section prefix, such as "Emisor.RFC, ", so the list
        ' shows which part of the document lacks a value.
        mn.Emisor = New cfdv32.ComprobanteEmisor

        If IsDBNull(ml.Tables("Emisor").Rows(0).Item("Empresa")) Then
            nd &= "Emisor.Nombre, "
        Else
            mn.Emisor.nombre = ml.Tables("Emisor").Rows(0).Item("Empresa")
        End If

        If IsDBNull(ml.Tables("Emisor").Rows(0).Item("RFC")) Then
            nd &= "Emisor.RFC, "
        Else
            mn.Emisor.rfc = ml.Tables("Emisor").Rows(0).Item("RFC")
        End If

        ' Postal code, country, state, municipality, exterior number and street are reported when
        ' null. Reference, locality, colonia and interior number are copied only when present and
        ' never reported.
        mn.Emisor.DomicilioFiscal = New cfdv32.t_UbicacionFiscal
        If IsDBNull(ml.Tables("Emisor").Rows(0).Item("CP")) Then
            nd &= "Emisor.DomicilioFiscal.CP, "
        Else
            mn.Emisor.DomicilioFiscal.codigoPostal = ml.Tables("Emisor").Rows(0).Item("CP")
        End If

        If IsDBNull(ml.Tables("Emisor").Rows(0).Item("Pais")) Then
            nd &= "Emisor.DomicilioFiscal.Pais, "
        Else
            mn.Emisor.DomicilioFiscal.pais = ml.Tables("Emisor").Rows(0).Item("Pais")
        End If

        If IsDBNull(ml.Tables("Emisor").Rows(0).Item("Estado")) Then
            nd &= "Emisor.DomicilioFiscal.Estado, "
        Else
            mn.Emisor.DomicilioFiscal.estado = ml.Tables("Emisor").Rows(0).Item("Estado")
        End If

        If IsDBNull(ml.Tables("Emisor").Rows(0).Item("Municipio")) Then
            nd &= "Emisor.DomicilioFiscal.Municipio, "
        Else
            mn.Emisor.DomicilioFiscal.municipio = ml.Tables("Emisor").Rows(0).Item("Municipio")
        End If
        ' These tests reject only nulls, so an empty text is still copied into the address.
        If Not IsDBNull(ml.Tables("Emisor").Rows(0).Item("Referencia")) Then mn.Emisor.DomicilioFiscal.referencia = ml.Tables("Emisor").Rows(0).Item("Referencia")
        If Not IsDBNull(ml.Tables("Emisor").Rows(0).Item("Poblacion")) Then mn.Emisor.DomicilioFiscal.localidad = ml.Tables("Emisor").Rows(0).Item("Poblacion")
        If Not IsDBNull(ml.Tables("Emisor").Rows(0).Item("Colonia")) Then mn.Emisor.DomicilioFiscal.colonia = ml.Tables("Emisor").Rows(0).Item("Colonia")
        If Not IsDBNull(ml.Tables("Emisor").Rows(0).Item("NoInt")) Then mn.Emisor.DomicilioFiscal.noInterior = ml.Tables("Emisor").Rows(0).Item("NoInt")

        If IsDBNull(ml.Tables("Emisor").Rows(0).Item("NoExt")) Then
            nd &= "Emisor.DomicilioFiscal.NoExt, "
        Else
            mn.Emisor.DomicilioFiscal.noExterior = ml.Tables("Emisor").Rows(0).Item("NoExt")
        End If

        If IsDBNull(ml.Tables("Emisor").Rows(0).Item("Calle")) Then
            nd &= "Emisor.DomicilioFiscal.Calle, "
        Else
            mn.Emisor.DomicilioFiscal.calle = ml.Tables("Emisor").Rows(0).Item("Calle")
        End If

        If Len(nd) > 80 Then nd &= vbCrLf

        ' In the expedition address only the country is required; every other part is copied when
        ' not null and otherwise left unset.
        mn.Emisor.ExpedidoEn = New cfdv32.t_Ubicacion
        If Not IsDBNull(ml.Tables("Emisor").Rows(0).Item("eCP")) Then mn.Emisor.ExpedidoEn.codigoPostal = ml.Tables("Emisor").Rows(0).Item("eCP")

        If IsDBNull(ml.Tables("Emisor").Rows(0).Item("ePais")) Then
            nd &= "Emisor.ExpedidoEn.ePais, "
        Else
            mn.Emisor.ExpedidoEn.pais = ml.Tables("Emisor").Rows(0).Item("ePais")
        End If

        If Not IsDBNull(ml.Tables("Emisor").Rows(0).Item("eEstado")) Then mn.Emisor.ExpedidoEn.estado = ml.Tables("Emisor").Rows(0).Item("eEstado")
        If Not IsDBNull(ml.Tables("Emisor").Rows(0).Item("eMunicipio")) Then mn.Emisor.ExpedidoEn.municipio = ml.Tables("Emisor").Rows(0).Item("eMunicipio")
        If Not IsDBNull(ml.Tables("Emisor").Rows(0).Item("ePoblacion")) Then mn.Emisor.ExpedidoEn.localidad = ml.Tables("Emisor").Rows(0).Item("ePoblacion")
        If Not IsDBNull(ml.Tables("Emisor").Rows(0).Item("eColonia")) Then mn.Emisor.ExpedidoEn.colonia = ml.Tables("Emisor").Rows(0).Item("eColonia")
        If Not IsDBNull(ml.Tables("Emisor").Rows(0).Item("eNoInt")) Then mn.Emisor.ExpedidoEn.noInterior = ml.Tables("Emisor").Rows(0).Item("eNoInt")
        If Not IsDBNull(ml.Tables("Emisor").Rows(0).Item("eNoExt")) Then mn.Emisor.ExpedidoEn.noExterior = ml.Tables("Emisor").Rows(0).Item("eNoExt")
        If Not IsDBNull(ml.Tables("Emisor").Rows(0).Item("eCalle")) Then mn.Emisor.ExpedidoEn.calle = ml.Tables("Emisor").Rows(0).Item("eCalle")

        ' The issuer gets exactly one tax regime: ReDim Preserve sizes the array to a single slot,
        ' which then receives a new element built from the RegimenFiscal text.
        If IsDBNull(ml.Tables("Emisor").Rows(0).Item("RegimenFiscal")) Then
            nd &= "Emisor.RegimenFiscal, "
        Else
            ReDim Preserve mn.Emisor.RegimenFiscal(0)
            mn.Emisor.RegimenFiscal(0) = New cfdv32.ComprobanteEmisorRegimenFiscal
            mn.Emisor.RegimenFiscal(0).Regimen = ml.Tables("Emisor").Rows(0).Item("RegimenFiscal")

        End If

        ' The receiver, the concepts, the taxes and the sello placeholder are all set only inside
        ' this branch.
        If ml.Tables("Venta").Rows.Count > 0 Then
            If Len(nd) > 80 Then nd &= vbCrLf
            mn.Receptor = New cfdv32.ComprobanteReceptor

            ' The receiver name is optional, while the RFC below is required.
            If Not IsDBNull(ml.Tables("Venta").Rows(0).Item("Nombre")) Then
                mn.Receptor.nombre = ml.Tables("Venta").Rows(0).Item("Nombre")
            End If

            If IsDBNull(ml.Tables("Venta").Rows(0).Item("RFC")) Then
                nd &= "Receptor.RFC, "
            Else
                mn.Receptor.rfc = ml.Tables("Venta").Rows(0).Item("RFC")
            End If

            ' The receiver address requires only the country; every other part is copied when not
            ' null.
            mn.Receptor.Domicilio = New cfdv32.t_Ubicacion
            If Not IsDBNull(ml.Tables("Venta").Rows(0).Item("CP")) Then
                mn.Receptor.Domicilio.codigoPostal = ml.Tables("Venta").Rows(0).Item("CP")
            End If

            If IsDBNull(ml.Tables("Venta").Rows(0).Item("Pais")) Then
                nd &= "Receptor.Pais, "
            Else
                mn.Receptor.Domicilio.pais = ml.Tables("Venta").Rows(0).Item("Pais")
            End If

            If Not IsDBNull(ml.Tables("Venta").Rows(0).Item("Estado")) Then
                mn.Receptor.Domicilio.estado = ml.Tables("Venta").Rows(0).Item("Estado")
            End If

            If Not IsDBNull(ml.Tables("Venta").Rows(0).Item("Municipio")) Then
                mn.Receptor.Domicilio.municipio = ml.Tables("Venta").Rows(0).Item("Municipio")
            End If


            If Not IsDBNull(ml.Tables("Venta").Rows(0).Item("Referencia")) Then mn.Receptor.Domicilio.referencia = ml.Tables("Venta").Rows(0).Item("Referencia")
            If Not IsDBNull(ml.Tables("Venta").Rows(0).Item("Poblacion")) Then mn.Receptor.Domicilio.localidad = ml.Tables("Venta").Rows(0).Item("Poblacion")
            If Not IsDBNull(ml.Tables("Venta").Rows(0).Item("Colonia")) Then mn.Receptor.Domicilio.colonia = ml.Tables("Venta").Rows(0).Item("Colonia")
            If Not IsDBNull(ml.Tables("Venta").Rows(0).Item("NoInt")) Then mn.Receptor.Domicilio.noInterior = ml.Tables("Venta").Rows(0).Item("NoInt")
            If Not IsDBNull(ml.Tables("Venta").Rows(0).Item("NoExt")) Then mn.Receptor.Domicilio.noExterior = ml.Tables("Venta").Rows(0).Item("NoExt")
            If Not IsDBNull(ml.Tables("Venta").Rows(0).Item("Calle")) Then mn.Receptor.Domicilio.calle = ml.Tables("Venta").Rows(0).Item("Calle")

            If Len(nd) > 80 Then nd &= vbCrLf

            ' The array is sized to match Conceptos row for row. With zero rows the upper bound is
            ' -1, which gives an empty array, and the loop does not run.
            ReDim Preserve mn.Conceptos(ml.Tables("Conceptos").Rows.Count - 1)
            For a As Integer = 0 To ml.Tables("Conceptos").Rows.Count - 1
                mn.Conceptos(a) = New cfdv32.ComprobanteConcepto

                ' importe is taken from the Importe column as stored, not recomputed from cantidad
                ' and valorUnitario.
                If Not IsDBNull(ml.Tables("Conceptos").Rows(a).Item("Importe")) Then
                    mn.Conceptos(a).importe = Format(ml.Tables("Conceptos").Rows(a).Item("Importe"), "##0.00##")
                End If
                If Not IsDBNull(ml.Tables("Conceptos").Rows(a).Item("PrecioU")) Then
                    ' The unit value is PrecioU less DescImp, with a null DescImp counting as
                    ' zero; for example, 120 and 20 give "100.00". A null PrecioU leaves
                    ' valorUnitario unset without a report.
                    mn.Conceptos(a).valorUnitario = Format(ml.Tables("Conceptos").Rows(a).Item("PrecioU") - ceroSiNulo(ml.Tables("Conceptos").Rows(a).Item("DescImp")), "##0.00##")
                End If

                If Not IsDBNull(ml.Tables("Conceptos").Rows(a).Item("Descripcion")) Then
                    mn.Conceptos(a).descripcion = ml.Tables("Conceptos").Rows(a).Item("Descripcion")
                End If
                If Not IsDBNull(ml.Tables("Conceptos").Rows(a).Item("Unidad")) Then
                    mn.Conceptos(a).unidad = ml.Tables("Conceptos").Rows(a).Item("Unidad")
                Else
                    ' A missing unit falls back to "Pieza" and is never reported.
                    mn.Conceptos(a).unidad = "Pieza"
                End If
                ' The name is appended once for each row with a null Cantidad, so two such rows
                ' add "Conceptos.Cantidad, " twice.
                If IsDBNull(ml.Tables("Conceptos").Rows(a).Item("Cantidad")) Then
                    nd &= "Conceptos.Cantidad, "
                Else
                    mn.Conceptos(a).cantidad = Format(ml.Tables("Conceptos").Rows(a).Item("Cantidad"), "##0.00##")
                End If
            Next

            Dim RetencionesImportes As Double = 0
            Dim TrasladosImporte As Double = 0

            ' The assignment runs only after the whole sum is computed. Any exception, such as
            ' from a missing column, therefore leaves TrasladosImporte at 0, and no transfer
            ' entries are built further down.
            Try
                TrasladosImporte = ceroSiNulo(ml.Tables("Venta").Rows(0).Item("TIVA")) + ceroSiNulo(ml.Tables("Venta").Rows(0).Item("TImpuesto2")) + _
                ceroSiNulo(ml.Tables("Venta").Rows(0).Item("TImpuesto3")) + ceroSiNulo(ml.Tables("Venta").Rows(0).Item("TImpuesto4")) + ceroSiNulo(ml.Tables("Venta").Rows(0).Item("TImpuesto5")) + _
                ceroSiNulo(ml.Tables("Venta").Rows(0).Item("TImpuesto6")) + ceroSiNulo(ml.Tables("Venta").Rows(0).Item("TImpuesto7")) + ceroSiNulo(ml.Tables("Venta").Rows(0).Item("TImpuesto8")) + _
                ceroSiNulo(ml.Tables("Venta").Rows(0).Item("TImpuesto9")) + ceroSiNulo(ml.Tables("Venta").Rows(0).Item("TImpuesto10"))
            Catch

            End Try

            Try
                ' Each of the three retention amounts passes through ceroSiNulo and then Val. An
                ' exception leaves the total at 0.
                RetencionesImportes = Val(ceroSiNulo(ml.Tables("Venta").Rows(0).Item("RetencionIVAImp"))) + _
                Val(ceroSiNulo(ml.Tables("Venta").Rows(0).Item("RetencionISRImp"))) + Val(ceroSiNulo(ml.Tables("Venta").Rows(0).Item("RetencionOtrasImp")))
            Catch

            End Try

            ' sumT is set to 1 when ng is False, to the computed sum when it matches Total, and to
            ' 0 when it does not. The per-tax retention entries below are written only while it is
            ' above 0.
            Dim sumT As Double = 0
            Try
                If ng Then
                    ' Format runs first, so the subtotal is rounded to at most four decimals
                    ' before the transferred taxes are added, and the sum is rounded the same way
                    ' before it is compared with the total.
                    sumT = Format(Format(ml.Tables("Venta").Rows(0).Item("ImporteConIVA") + ml.Tables("Venta").Rows(0).Item("ImporteSinIVA"), "##0.00##") + TrasladosImporte, "##0.00##")
                    ' Worked example: ImporteConIVA 100, ImporteSinIVA 0 and TrasladosImporte 16
                    ' give sumT 116. With a Total of 106 the two differ, so the retention total
                    ' becomes 116 - 106 = 10 and sumT drops to 0. A Total above the sum gives a
                    ' negative difference, which the > 0 tests below treat as no retention.
                    If Format(ml.Tables("Venta").Rows(0).Item("Total"), "##0.00##") <> sumT Then
                        RetencionesImportes = sumT - Format(ml.Tables("Venta").Rows(0).Item("Total"), "##0.00##")
                        sumT = 0
                    End If
                Else
                    sumT = 1
                End If
            Catch ex As Exception
                ' Any exception in this check is shown in a message box. od then carries on with
                ' RetencionesImportes and sumT as they stood when the exception was raised.
                MsgBox("Error en impuestos retenidos " & ex.Message)
            End Try

            ' totalImpuestosTrasladados is always written, as "0.00" when no transfer amount was
            ' found. totalImpuestosRetenidos is written only for a positive retention total.
            mn.Impuestos = New cfdv32.ComprobanteImpuestos
            If RetencionesImportes > 0 Then mn.Impuestos.totalImpuestosRetenidos = Format(RetencionesImportes, "##0.00##")
            mn.Impuestos.totalImpuestosTrasladados = Format(TrasladosImporte, "##0.00##")

            ' The per-tax entries use the stored column amounts, not a difference derived above,
            ' so they are skipped whenever sumT was set to 0. Otherwise each positive retention
            ' column adds one entry, in column order.
            If RetencionesImportes > 0 And sumT > 0 Then
                If Not IsDBNull(ml.Tables("Venta").Rows(0).Item("RetencionIVAImp")) AndAlso ml.Tables("Venta").Rows(0).Item("RetencionIVAImp") > 0 Then
                    ' The If gives an upper bound of 0 for the first entry and the current length
                    ' for later ones. ReDim Preserve therefore grows the array by one slot and
                    ' keeps the earlier entries, and the new element goes in the last index.
                    ReDim Preserve mn.Impuestos.Retenciones(If(mn.Impuestos.Retenciones Is Nothing, 1 - 1, mn.Impuestos.Retenciones.Length + 1 - 1))
                    mn.Impuestos.Retenciones(mn.Impuestos.Retenciones.Length - 1) = New cfdv32.ComprobanteImpuestosRetencion
                    mn.Impuestos.Retenciones(mn.Impuestos.Retenciones.Length - 1).impuesto = cfdv32.ComprobanteImpuestosRetencionImpuesto.IVA
                    mn.Impuestos.Retenciones(mn.Impuestos.Retenciones.Length - 1).importe = Format(ml.Tables("Venta").Rows(0).Item("RetencionIVAImp"), "##0.00##")
                End If

                If Not IsDBNull(ml.Tables("Venta").Rows(0).Item("RetencionISRImp")) AndAlso ml.Tables("Venta").Rows(0).Item("RetencionISRImp") > 0 Then
                    ReDim Preserve mn.Impuestos.Retenciones(If(mn.Impuestos.Retenciones Is Nothing, 1 - 1, mn.Impuestos.Retenciones.Length + 1 - 1))
                    mn.Impuestos.Retenciones(mn.Impuestos.Retenciones.Length - 1) = New cfdv32.ComprobanteImpuestosRetencion
                    mn.Impuestos.Retenciones(mn.Impuestos.Retenciones.Length - 1).impuesto = cfdv32.ComprobanteImpuestosRetencionImpuesto.ISR
                    mn.Impuestos.Retenciones(mn.Impuestos.Retenciones.Length - 1).importe = Format(ml.Tables("Venta").Rows(0).Item("RetencionISRImp"), "##0.00##")
                End If

                If Not IsDBNull(ml.Tables("Venta").Rows(0).Item("RetencionOtrasImp")) AndAlso ml.Tables("Venta").Rows(0).Item("RetencionOtrasImp") > 0 Then
                    ReDim Preserve mn.Impuestos.Retenciones(If(mn.Impuestos.Retenciones Is Nothing, 1 - 1, mn.Impuestos.Retenciones.Length + 1 - 1))
                    mn.Impuestos.Retenciones(mn.Impuestos.Retenciones.Length - 1) = New cfdv32.ComprobanteImpuestosRetencion
                    mn.Impuestos.Retenciones(mn.Impuestos.Retenciones.Length - 1).impuesto = cfdv32.ComprobanteImpuestosRetencionImpuesto.ISR
                    mn.Impuestos.Retenciones(mn.Impuestos.Retenciones.Length - 1).importe = Format(ml.Tables("Venta").Rows(0).Item("RetencionOtrasImp"), "##0.00##")
                End If
            End If

            ' Each of the ten transfer columns with a positive value adds one entry, in column
            ' order. So with only TIVA 16 and TImpuesto3 8, Traslados(0) is IVA and Traslados(1)
            ' is IEPS with the Imp3Porc rate.
            If TrasladosImporte > 0 Then

                'IVA
                If Not IsDBNull(ml.Tables("Venta").Rows(0).Item("TIVA")) AndAlso ml.Tables("Venta").Rows(0).Item("TIVA") > 0 Then
                    ReDim Preserve mn.Impuestos.Traslados(If(mn.Impuestos.Traslados Is Nothing, 1 - 1, mn.Impuestos.Traslados.Length + 1 - 1))
                    mn.Impuestos.Traslados(mn.Impuestos.Traslados.Length - 1) = New cfdv32.ComprobanteImpuestosTraslado
                    mn.Impuestos.Traslados(mn.Impuestos.Traslados.Length - 1).impuesto = cfdv32.ComprobanteImpuestosTrasladoImpuesto.IVA
                    ' The rate is the issuer's stored fraction times 100, so an IVAXDefecto of
                    ' 0.16 is written as "16.00".
                    mn.Impuestos.Traslados(mn.Impuestos.Traslados.Length - 1).tasa = Format(Val(ml.Tables("Emisor").Rows(0).Item("IVAXDefecto")) * 100, "##0.00##")
                    mn.Impuestos.Traslados(mn.Impuestos.Traslados.Length - 1).importe = Format(ml.Tables("Venta").Rows(0).Item("TIVA"), "##0.00##")
                End If

                'IEPS 2
                If Not IsDBNull(ml.Tables("Venta").Rows(0).Item("TImpuesto2")) AndAlso ml.Tables("Venta").Rows(0).Item("TImpuesto2") > 0 Then
                    ' TImpuesto2 through TImpuesto10 all use the IEPS code. Each is paired with
                    ' the Emisor rate column of the same number, Imp2Porc through Imp10Porc.
                    ReDim Preserve mn.Impuestos.Traslados(If(mn.Impuestos.Traslados Is Nothing, 1 - 1, mn.Impuestos.Traslados.Length + 1 - 1))
                    mn.Impuestos.Traslados(mn.Impuestos.Traslados.Length - 1) = New cfdv32.ComprobanteImpuestosTraslado
                    mn.Impuestos.Traslados(mn.Impuestos.Traslados.Length - 1).impuesto = cfdv32.ComprobanteImpuestosTrasladoImpuesto.IEPS
                    mn.Impuestos.Traslados(mn.Impuestos.Traslados.Length - 1).tasa = Format(Val(ml.Tables("Emisor").Rows(0).Item("Imp2Porc")) * 100, "##0.00##")
                    mn.Impuestos.Traslados(mn.Impuestos.Traslados.Length - 1).importe = Format(ml.Tables("Venta").Rows(0).Item("TImpuesto2"), "##0.00##")
                End If

                'IEPS 3
                If Not IsDBNull(ml.Tables("Venta").Rows(0).Item("TImpuesto3")) AndAlso ml.Tables("Venta").Rows(0).Item("TImpuesto3") > 0 Then
                    ReDim Preserve mn.Impuestos.Traslados(If(mn.Impuestos.Traslados Is Nothing, 1 - 1, mn.Impuestos.Traslados.Length + 1 - 1))
                    mn.Impuestos.Traslados(mn.Impuestos.Traslados.Length - 1) = New cfdv32.ComprobanteImpuestosTraslado
                    mn.Impuestos.Traslados(mn.Impuestos.Traslados.Length - 1).impuesto = cfdv32.ComprobanteImpuestosTrasladoImpuesto.IEPS
                    mn.Impuestos.Traslados(mn.Impuestos.Traslados.Length - 1).tasa = Format(Val(ml.Tables("Emisor").Rows(0).Item("Imp3Porc")) * 100, "##0.00##")
                    mn.Impuestos.Traslados(mn.Impuestos.Traslados.Length - 1).importe = Format(ml.Tables("Venta").Rows(0).Item("TImpuesto3"), "##0.00##")
                End If

                'IEPS 4
                If Not IsDBNull(ml.Tables("Venta").Rows(0).Item("TImpuesto4")) AndAlso ml.Tables("Venta").Rows(0).Item("TImpuesto4") > 0 Then
                    ReDim Preserve mn.Impuestos.Traslados(If(mn.Impuestos.Traslados Is Nothing, 1 - 1, mn.Impuestos.Traslados.Length + 1 - 1))
                    mn.Impuestos.Traslados(mn.Impuestos.Traslados.Length - 1) = New cfdv32.ComprobanteImpuestosTraslado
                    mn.Impuestos.Traslados(mn.Impuestos.Traslados.Length - 1).impuesto = cfdv32.ComprobanteImpuestosTrasladoImpuesto.IEPS
                    mn.Impuestos.Traslados(mn.Impuestos.Traslados.Length - 1).tasa = Format(Val(ml.Tables("Emisor").Rows(0).Item("Imp4Porc")) * 100, "##0.00##")
                    mn.Impuestos.Traslados(mn.Impuestos.Traslados.Length - 1).importe = Format(ml.Tables("Venta").Rows(0).Item("TImpuesto4"), "##0.00##")
                End If

                'IEPS 5
                If Not IsDBNull(ml.Tables("Venta").Rows(0).Item("TImpuesto5")) AndAlso ml.Tables("Venta").Rows(0).Item("TImpuesto5") > 0 Then
                    ReDim Preserve mn.Impuestos.Traslados(If(mn.Impuestos.Traslados Is Nothing, 1 - 1, mn.Impuestos.Traslados.Length + 1 - 1))
                    mn.Impuestos.Traslados(mn.Impuestos.Traslados.Length - 1) = New cfdv32.ComprobanteImpuestosTraslado
                    mn.Impuestos.Traslados(mn.Impuestos.Traslados.Length - 1).impuesto = cfdv32.ComprobanteImpuestosTrasladoImpuesto.IEPS
                    mn.Impuestos.Traslados(mn.Impuestos.Traslados.Length - 1).tasa = Format(Val(ml.Tables("Emisor").Rows(0).Item("Imp5Porc")) * 100, "##0.00##")
                    mn.Impuestos.Traslados(mn.Impuestos.Traslados.Length - 1).importe = Format(ml.Tables("Venta").Rows(0).Item("TImpuesto5"), "##0.00##")
                End If

                'IEPS 6
                If Not IsDBNull(ml.Tables("Venta").Rows(0).Item("TImpuesto6")) AndAlso ml.Tables("Venta").Rows(0).Item("TImpuesto6") > 0 Then
                    ReDim Preserve mn.Impuestos.Traslados(If(mn.Impuestos.Traslados Is Nothing, 1 - 1, mn.Impuestos.Traslados.Length + 1 - 1))
                    mn.Impuestos.Traslados(mn.Impuestos.Traslados.Length - 1) = New cfdv32.ComprobanteImpuestosTraslado
                    mn.Impuestos.Traslados(mn.Impuestos.Traslados.Length - 1).impuesto = cfdv32.ComprobanteImpuestosTrasladoImpuesto.IEPS
                    mn.Impuestos.Traslados(mn.Impuestos.Traslados.Length - 1).tasa = Format(Val(ml.Tables("Emisor").Rows(0).Item("Imp6Porc")) * 100, "##0.00##")
                    mn.Impuestos.Traslados(mn.Impuestos.Traslados.Length - 1).importe = Format(ml.Tables("Venta").Rows(0).Item("TImpuesto6"), "##0.00##")
                End If

                'IEPS 7
                If Not IsDBNull(ml.Tables("Venta").Rows(0).Item("TImpuesto7")) AndAlso ml.Tables("Venta").Rows(0).Item("TImpuesto7") > 0 Then
                    ReDim Preserve mn.Impuestos.Traslados(If(mn.Impuestos.Traslados Is Nothing, 1 - 1, mn.Impuestos.Traslados.Length + 1 - 1))
                    mn.Impuestos.Traslados(mn.Impuestos.Traslados.Length - 1) = New cfdv32.ComprobanteImpuestosTraslado
                    mn.Impuestos.Traslados(mn.Impuestos.Traslados.Length - 1).impuesto = cfdv32.ComprobanteImpuestosTrasladoImpuesto.IEPS
                    mn.Impuestos.Traslados(mn.Impuestos.Traslados.Length - 1).tasa = Format(Val(ml.Tables("Emisor").Rows(0).Item("Imp7Porc")) * 100, "##0.00##")
                    mn.Impuestos.Traslados(mn.Impuestos.Traslados.Length - 1).importe = Format(ml.Tables("Venta").Rows(0).Item("TImpuesto7"), "##0.00##")
                End If

                'IEPS 8
                If Not IsDBNull(ml.Tables("Venta").Rows(0).Item("TImpuesto8")) AndAlso ml.Tables("Venta").Rows(0).Item("TImpuesto8") > 0 Then
                    ReDim Preserve mn.Impuestos.Traslados(If(mn.Impuestos.Traslados Is Nothing, 1 - 1, mn.Impuestos.Traslados.Length + 1 - 1))
                    mn.Impuestos.Traslados(mn.Impuestos.Traslados.Length - 1) = New cfdv32.ComprobanteImpuestosTraslado
                    mn.Impuestos.Traslados(mn.Impuestos.Traslados.Length - 1).impuesto = cfdv32.ComprobanteImpuestosTrasladoImpuesto.IEPS
                    mn.Impuestos.Traslados(mn.Impuestos.Traslados.Length - 1).tasa = Format(Val(ml.Tables("Emisor").Rows(0).Item("Imp8Porc")) * 100, "##0.00##")
                    mn.Impuestos.Traslados(mn.Impuestos.Traslados.Length - 1).importe = Format(ml.Tables("Venta").Rows(0).Item("TImpuesto8"), "##0.00##")
                End If

                'IEPS 9
                If Not IsDBNull(ml.Tables("Venta").Rows(0).Item("TImpuesto9")) AndAlso ml.Tables("Venta").Rows(0).Item("TImpuesto9") > 0 Then
                    ReDim Preserve mn.Impuestos.Traslados(If(mn.Impuestos.Traslados Is Nothing, 1 - 1, mn.Impuestos.Traslados.Length + 1 - 1))
                    mn.Impuestos.Traslados(mn.Impuestos.Traslados.Length - 1) = New cfdv32.ComprobanteImpuestosTraslado
                    mn.Impuestos.Traslados(mn.Impuestos.Traslados.Length - 1).impuesto = cfdv32.ComprobanteImpuestosTrasladoImpuesto.IEPS
                    mn.Impuestos.Traslados(mn.Impuestos.Traslados.Length - 1).tasa = Format(Val(ml.Tables("Emisor").Rows(0).Item("Imp9Porc")) * 100, "##0.00##")
                    mn.Impuestos.Traslados(mn.Impuestos.Traslados.Length - 1).importe = Format(ml.Tables("Venta").Rows(0).Item("TImpuesto9"), "##0.00##")
                End If

                'IEPS 10
                If Not IsDBNull(ml.Tables("Venta").Rows(0).Item("TImpuesto10")) AndAlso ml.Tables("Venta").Rows(0).Item("TImpuesto10") > 0 Then
                    ReDim Preserve mn.Impuestos.Traslados(If(mn.Impuestos.Traslados Is Nothing, 1 - 1, mn.Impuestos.Traslados.Length + 1 - 1))
                    mn.Impuestos.Traslados(mn.Impuestos.Traslados.Length - 1) = New cfdv32.ComprobanteImpuestosTraslado
                    mn.Impuestos.Traslados(mn.Impuestos.Traslados.Length - 1).impuesto = cfdv32.ComprobanteImpuestosTrasladoImpuesto.IEPS
                    mn.Impuestos.Traslados(mn.Impuestos.Traslados.Length - 1).tasa = Format(Val(ml.Tables("Emisor").Rows(0).Item("Imp10Porc")) * 100, "##0.00##")
                    mn.Impuestos.Traslados(mn.Impuestos.Traslados.Length - 1).importe = Format(ml.Tables("Venta").Rows(0).Item("TImpuesto10"), "##0.00##")
                End If
            End If

            ' od only appends to nd, so a name left there by earlier code also keeps sello unset.
            If nd = "" Then
                mn.sello = "sello"
            End If
        End If
    End Sub

    ' A null tax amount counts as zero.
    Private Function ceroSiNulo(ByVal v As Object) As Object
        ' Besides tax amounts, it feeds the subtotal and the concept discount. Non-null values
        ' come back unchanged as Object, so the callers' arithmetic on them is late-bound.
        If IsDBNull(v) Then Return 0
        Return v
    End Function
End Class
End Namespace

' Fills the version 3.2 comprobante held in cu, reading one sale through cs: row 0 of Venta,
' Emisor, Ventafpago and FacturaOriginal, and every row of Conceptos. Each required value found
' null is left unset and its name is appended to dl with a trailing comma and space, with a line
' break added at a few checkpoints once dl passes 80 characters. Optional values that are null are
' simply skipped, and several reads sit in Try blocks that fall back to fixed defaults when a
' table or row is absent. Amounts, rates and quantities are written as text with the pattern
' ##0.00##, and ceroSiNulo turns null columns into 0 so sums can still be taken. The sello field
' is set last and only when dl is empty, so the missing-field list decides whether it appears.
Imports System.Security.Cryptography.X509Certificates
Imports System.Security.Cryptography
Imports System.Xml.Serialization

Namespace XMLGenerador
Partial Public Class CFDi32

    ''' <summary>
    ''' Outside the guarded blocks, every read goes straight to row 0, so the Venta and Emisor
    ''' tables must hold a row before the call; otherwise an exception leaves en, which does not
    ''' catch it.
    ''' </summary>
    Private Sub en()
        cu.version = "3.2"
        ' Serie is optional: a null or empty value leaves serie unset without adding to dl.
        ' AndAlso keeps the string comparison from running on a null value.
        If (Not IsDBNull(cs.Tables("Venta").Rows(0).Item("Serie"))) AndAlso cs.Tables("Venta").Rows(0).Item("Serie") <> "" Then
            cu.serie = CType(cs.Tables("Venta").Rows(0).Item("Serie"), String)
        End If
        ' Or evaluates both sides, which does no harm here because ToString of a null column gives
        ' an empty string; either case reports Folio as missing.
        If IsDBNull(cs.Tables("Venta").Rows(0).Item("NoDoc")) Or cs.Tables("Venta").Rows(0).Item("NoDoc").ToString = "" Then
            dl = dl & "Folio, "
        Else
            cu.folio = CType(cs.Tables("Venta").Rows(0).Item("NoDoc"), String)
        End If
        ' Fecha is checked first, so when it is missing it is the only one reported, even if
        ' ImpresionHora is also missing. Otherwise fecha joins the date part of Fecha and the time
        ' part of ImpresionHora with a T, in the form yyyy-MM-ddTHH:mm:ss.
        If IsDBNull(cs.Tables("Venta").Rows(0).Item("Fecha")) Or cs.Tables("Venta").Rows(0).Item("Fecha").ToString = "" Then
            dl = dl & "Fecha, "
        ElseIf IsDBNull(cs.Tables("Venta").Rows(0).Item("ImpresionHora")) Or cs.Tables("Venta").Rows(0).Item("ImpresionHora").ToString = "" Then
            dl = dl & "ImpresionHora, "
        Else
            cu.fecha = Format(cs.Tables("Venta").Rows(0).Item("Fecha"), "yyyy-MM-dd") & "T" & Format(cs.Tables("Venta").Rows(0).Item("ImpresionHora"), "HH:mm:ss")
        End If
        ' Any exception here, for example no FacturaOriginal table, gives a single payment. If the
        ' table exists with zero rows, it is also a single payment.
        Try
            If cs.Tables("FacturaOriginal").Rows.Count > 0 Then
                If Not IsDBNull(cs.Tables("FacturaOriginal").Rows(0).Item("Parcialidad")) Then
                    If cs.Tables("FacturaOriginal").Rows(0).Item("Parcialidad").ToString <> "" Then
                        ' A Parcialidad value of 3 gives "Parcialidad 3 DE X"; a null or empty
                        ' value falls back to "Parcialidad 1 DE X".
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

        ' Only the certificate serial number is reported here; the table name is written in lower
        ' case, while the reads below use Emisor.
        If IsDBNull(cs.Tables("emisor").Rows(0).Item("CertificadoSerie")) Then
            dl = dl & "CertificadoSerie, "
        Else
            cu.noCertificado = CType(cs.Tables("emisor").Rows(0).Item("CertificadoSerie"), String)
        End If
        ' certificado always receives this same literal text, whatever the tables hold.
        cu.certificado = "certificado"
        ' CondPago "C" gives Contado; any other non-null value, an empty string included, gives
        ' Credito.
        If IsDBNull(cs.Tables("Venta").Rows(0).Item("CondPago")) Then
            dl = dl & "CondPago, "
        Else
            If cs.Tables("Venta").Rows(0).Item("CondPago") = "C" Then
                cu.condicionesDePago = "Contado"
            Else
                cu.condicionesDePago = "Credito"
            End If
        End If

        ' The SubTotal column only decides whether SubTotal is reported. The value written is
        ' ImporteConIVA plus ImporteSinIVA, with nulls as 0: 800 and 200 give "1000.00", and
        ' 1000.125 keeps its third decimal because the pattern allows two to four.
        If IsDBNull(cs.Tables("Venta").Rows(0).Item("SubTotal")) Then
            dl = dl & "SubTotal, "
        Else
            cu.subTotal = Format((ceroSiNulo(cs.Tables("Venta").Rows(0).Item("ImporteConIVA")) + ceroSiNulo(cs.Tables("Venta").Rows(0).Item("ImporteSinIVA"))), "##0.00##")
        End If
        ' DescImporte is written as stored, so 12.5 becomes "12.50"; it plays no part in the
        ' subtotal above.
        If IsDBNull(cs.Tables("Venta").Rows(0).Item("DescImporte")) Then
            dl = dl & "DescImporte, "
        Else
            cu.descuento = Format(cs.Tables("Venta").Rows(0).Item("DescImporte"), "##0.00##")
        End If
        ' A missing Ventafpago table or row throws, and the Catch sets TipoCambio to "1". A row
        ' whose TipoCambio is null instead reports the field and leaves it unset.
        Try
            If IsDBNull(cs.Tables("Ventafpago").Rows(0).Item("TipoCambio")) Then
                dl = dl & "TipoCambio, "
            Else
                cu.TipoCambio = cs.Tables("Ventafpago").Rows(0).Item("TipoCambio")
            End If
        Catch
            cu.TipoCambio = "1"
        End Try
        ' Moneda follows the same rule, with "Peso" as the fallback when the table or its row is
        ' missing.
        Try
            If IsDBNull(cs.Tables("Ventafpago").Rows(0).Item("Moneda")) Then
                dl = dl & "Moneda, "
            Else
                cu.Moneda = cs.Tables("Ventafpago").Rows(0).Item("Moneda")
            End If
        Catch
            cu.Moneda = "Peso"
        End Try

        If IsDBNull(cs.Tables("Venta").Rows(0).Item("Total")) Then
            dl = dl & "Total, "
        Else
            ' Total is copied from the stored column, not recomputed from subtotal and taxes; the
            ' dp branch further down compares the two.
            cu.total = Format(cs.Tables("Venta").Rows(0).Item("Total"), "##0.00##")
        End If
        ' TipoDoc "D" gives egreso, while "F", "G" and any other value give ingreso, so an
        ' unexpected code is never reported.
        If IsDBNull(cs.Tables("Venta").Rows(0).Item("TipoDoc")) Then
            dl = dl & "TipoDoc, "
        Else
            Select Case cs.Tables("Venta").Rows(0).Item("TipoDoc")
                Case "F", "G"
                    cu.tipoDeComprobante = cfdv32E.ComprobanteTipoDeComprobante.ingreso
                Case "D"
                    cu.tipoDeComprobante = cfdv32E.ComprobanteTipoDeComprobante.egreso
                Case Else
                    cu.tipoDeComprobante = cfdv32E.ComprobanteTipoDeComprobante.ingreso
            End Select
        End If

        ' metodoDePago takes codigo from the first payment row and falls back to "99" when there
        ' are no rows, codigo is null or the table is missing; it never adds to dl.
        Try
            If cs.Tables("VentaFPAgo").Rows.Count > 0 Then
                If Not IsDBNull(cs.Tables("ventafpago").Rows(0).Item("codigo")) Then
                    cu.metodoDePago = cs.Tables("ventafpago").Rows(0).Item("codigo")
                Else
                    cu.metodoDePago = "99"
                End If
            Else
                cu.metodoDePago = "99"
            End If
        Catch
            cu.metodoDePago = "99"
        End Try

        ' The test checks two columns: LugarExpedicion is reported when eEstado is null or ePais
        ' is null or empty. Otherwise it is written as the state and country joined by a comma and
        ' a space.
        If IsDBNull(cs.Tables("Emisor").Rows(0).Item("eEstado")) Or cs.Tables("Emisor").Rows(0).Item("ePais").ToString = "" Then
            dl = dl & "LugarExpedicion, "
        Else
            cu.LugarExpedicion = cs.Tables("Emisor").Rows(0).Item("eEstado") & ", " & cs.Tables("Emisor").Rows(0).Item("ePais")
        End If

        ' NumCtaPago is set from Notas only when Notas is non-empty; any failure, such as no
        ' payment row, is swallowed and leaves it unset.
        Try
            If Not IsDBNull(cs.Tables("ventafpago").Rows(0).Item("Notas")) Then
                If cs.Tables("ventafpago").Rows(0).Item("Notas") <> "" Then
                    cu.NumCtaPago = CType(cs.Tables("ventafpago").Rows(0).Item("Notas"), String)
                End If
            End If
        Catch
        End Try

        ' The four reads share one Try, so the first failure, for example an empty FacturaOriginal
        ' table, skips the rest but keeps those already written. None of these fields is ever
        ' reported in dl.
        Try
            If Not IsDBNull(cs.Tables("FacturaOriginal").Rows(0).Item("Total")) Then
                If cs.Tables("FacturaOriginal").Rows(0).Item("Total").ToString <> "" Then
                    ' MontoFolioFiscalOrig takes the original Total as plain text, without the
                    ' ##0.00## pattern the other amounts get.
                    cu.MontoFolioFiscalOrig = CType(cs.Tables("FacturaOriginal").Rows(0).Item("Total"), String)
                End If
            End If
            If Not IsDBNull(cs.Tables("FacturaOriginal").Rows(0).Item("Fecha")) Then
                If cs.Tables("FacturaOriginal").Rows(0).Item("Fecha").ToString <> "" Then
                    ' The T in the pattern is copied literally, so both the date and the time of
                    ' the FacturaOriginal Fecha are kept.
                    cu.FechaFolioFiscalOrig = Format(cs.Tables("FacturaOriginal").Rows(0).Item("Fecha"), "yyyy-MM-ddTHH:mm:ss")
                End If
            End If
            If Not IsDBNull(cs.Tables("FacturaOriginal").Rows(0).Item("Serie")) Then
                If cs.Tables("FacturaOriginal").Rows(0).Item("Serie").ToString <> "" Then
                    cu.SerieFolioFiscalOrig = CType(cs.Tables("FacturaOriginal").Rows(0).Item("Serie"), String)
                End If
            End If
            If Not IsDBNull(cs.Tables("FacturaOriginal").Rows(0).Item("NoDoc")) Then
                If cs.Tables("FacturaOriginal").Rows(0).Item("NoDoc").ToString <> "" Then
                    cu.FolioFiscalOrig = CType(cs.Tables("FacturaOriginal").Rows(0).Item("NoDoc"), String)
                End If
            End If
        Catch

        End Try
        ' Wrapping checkpoint for dl: once the text exceeds 80 characters a line break is appended
        ' here. The length only grows, so each later checkpoint appends another break.
        If Len(dl) > 80 Then dl = dl & vbCrLf
        ' Emisor is created anew on each call, so its address and regime objects below start
        ' empty.
        cu.Emisor = New cfdv32E.ComprobanteEmisor
        If IsDBNull(cs.Tables("Emisor").Rows(0).Item("Empresa")) Then
            dl = dl + "Emisor.Nombre, "
        Else
            cu.Emisor.nombre = CType(cs.Tables("Emisor").Rows(0).Item("Empresa"), String)
        End If
        If IsDBNull(cs.Tables("Emisor").Rows(0).Item("RFC")) Then
            dl = dl + "Emisor.RFC, "
        Else
            ' The stored RFC text is first passed through eo.
            cu.Emisor.rfc = eo(CType(cs.Tables("Emisor").Rows(0).Item("RFC"), String))
        End If

        ' In DomicilioFiscal, CP, Pais, Estado, Municipio, NoExt and Calle are reported when null,
        ' while Referencia, Poblacion, Colonia and NoInt are optional and left unset.
        cu.Emisor.DomicilioFiscal = New cfdv32E.t_UbicacionFiscal
        If IsDBNull(cs.Tables("Emisor").Rows(0).Item("CP")) Then
            dl = dl + "Emisor.DomicilioFiscal.CP, "
        Else
            cu.Emisor.DomicilioFiscal.codigoPostal = CType(cs.Tables("Emisor").Rows(0).Item("CP"), String)
        End If
        If IsDBNull(cs.Tables("Emisor").Rows(0).Item("Pais")) Then
            dl = dl + "Emisor.DomicilioFiscal.Pais, "
        Else
            cu.Emisor.DomicilioFiscal.pais = CType(cs.Tables("Emisor").Rows(0).Item("Pais"), String)
        End If
        If IsDBNull(cs.Tables("Emisor").Rows(0).Item("Estado")) Then
            dl = dl + "Emisor.DomicilioFiscal.Estado, "
        Else
            cu.Emisor.DomicilioFiscal.estado = CType(cs.Tables("Emisor").Rows(0).Item("Estado"), String)
        End If
        If IsDBNull(cs.Tables("Emisor").Rows(0).Item("Municipio")) Then
            dl = dl + "Emisor.DomicilioFiscal.Municipio, "
        Else
            cu.Emisor.DomicilioFiscal.municipio = CType(cs.Tables("Emisor").Rows(0).Item("Municipio"), String)
        End If
        If Not IsDBNull(cs.Tables("Emisor").Rows(0).Item("Referencia")) Then
            cu.Emisor.DomicilioFiscal.referencia = CType(cs.Tables("Emisor").Rows(0).Item("Referencia"), String)
        End If
        If Not IsDBNull(cs.Tables("Emisor").Rows(0).Item("Poblacion")) Then
            cu.Emisor.DomicilioFiscal.localidad = CType(cs.Tables("Emisor").Rows(0).Item("Poblacion"), String)
        End If
        If Not IsDBNull(cs.Tables("Emisor").Rows(0).Item("Colonia")) Then
            cu.Emisor.DomicilioFiscal.colonia = CType(cs.Tables("Emisor").Rows(0).Item("Colonia"), String)
        End If
        If Not IsDBNull(cs.Tables("Emisor").Rows(0).Item("NoInt")) Then
            cu.Emisor.DomicilioFiscal.noInterior = CType(cs.Tables("Emisor").Rows(0).Item("NoInt"), String)
        End If
        If IsDBNull(cs.Tables("Emisor").Rows(0).Item("NoExt")) Then
            dl = dl + "Emisor.DomicilioFiscal.NoExt, "
        Else
            cu.Emisor.DomicilioFiscal.noExterior = CType(cs.Tables("Emisor").Rows(0).Item("NoExt"), String)
        End If
        If IsDBNull(cs.Tables("Emisor").Rows(0).Item("Calle")) Then
            dl = dl + "Emisor.DomicilioFiscal.Calle, "
        Else
            cu.Emisor.DomicilioFiscal.calle = CType(cs.Tables("Emisor").Rows(0).Item("Calle"), String)
        End If
        If Len(dl) > 80 Then dl = dl & vbCrLf
        ' In ExpedidoEn only ePais is reported when null; every other e-prefixed column is
        ' optional.
        cu.Emisor.ExpedidoEn = New cfdv32E.t_Ubicacion
        If (Not IsDBNull(cs.Tables("Emisor").Rows(0).Item("eCP"))) Then
            cu.Emisor.ExpedidoEn.codigoPostal = CType(cs.Tables("Emisor").Rows(0).Item("eCP"), String)
        End If
        If IsDBNull(cs.Tables("Emisor").Rows(0).Item("ePais")) Then
            dl = dl + "Emisor.ExpedidoEn.ePais, "
        Else
            cu.Emisor.ExpedidoEn.pais = CType(cs.Tables("Emisor").Rows(0).Item("ePais"), String)
        End If
        If (Not IsDBNull(cs.Tables("Emisor").Rows(0).Item("eEstado"))) Then
            cu.Emisor.ExpedidoEn.estado = CType(cs.Tables("Emisor").Rows(0).Item("eEstado"), String)
        End If
        If (Not IsDBNull(cs.Tables("Emisor").Rows(0).Item("eMunicipio"))) Then
            cu.Emisor.ExpedidoEn.municipio = CType(cs.Tables("Emisor").Rows(0).Item("eMunicipio"), String)
        End If
        If (Not IsDBNull(cs.Tables("Emisor").Rows(0).Item("ePoblacion"))) Then
            cu.Emisor.ExpedidoEn.localidad = CType(cs.Tables("Emisor").Rows(0).Item("ePoblacion"), String)
        End If
        If (Not IsDBNull(cs.Tables("Emisor").Rows(0).Item("eColonia"))) Then
            cu.Emisor.ExpedidoEn.colonia = CType(cs.Tables("Emisor").Rows(0).Item("eColonia"), String)
        End If
        If (Not IsDBNull(cs.Tables("Emisor").Rows(0).Item("eNoInt"))) Then
            cu.Emisor.ExpedidoEn.noInterior = CType(cs.Tables("Emisor").Rows(0).Item("eNoInt"), String)
        End If
        If (Not IsDBNull(cs.Tables("Emisor").Rows(0).Item("eNoExt"))) Then
            cu.Emisor.ExpedidoEn.noExterior = CType(cs.Tables("Emisor").Rows(0).Item("eNoExt"), String)
        End If
        If (Not IsDBNull(cs.Tables("Emisor").Rows(0).Item("eCalle"))) Then
            cu.Emisor.ExpedidoEn.calle = CType(cs.Tables("Emisor").Rows(0).Item("eCalle"), String)
        End If

        If IsDBNull(cs.Tables("Emisor").Rows(0).Item("RegimenFiscal")) Then
            dl = dl + "Emisor.RegimenFiscal, "
        Else
            ' RegimenFiscal starts as Nothing on the new Emisor, so Array.Resize creates a
            ' one-element array and a single regime is written.
            Array.Resize(cu.Emisor.RegimenFiscal, 1)
            cu.Emisor.RegimenFiscal(0) = New cfdv32E.ComprobanteEmisorRegimenFiscal
            cu.Emisor.RegimenFiscal(0).Regimen = cs.Tables("Emisor").Rows(0).Item("RegimenFiscal")
        End If
        ' Receptor, Conceptos and Impuestos are built only inside this block, which runs when
        ' Venta has at least one row; sello is also set only here.
        If cs.Tables("Venta").Rows.Count > 0 Then
            If Len(dl) > 80 Then dl = dl & vbCrLf
            cu.Receptor = New cfdv32E.ComprobanteReceptor
            If Not IsDBNull(cs.Tables("Venta").Rows(0).Item("Nombre")) Then
                cu.Receptor.nombre = CType(cs.Tables("Venta").Rows(0).Item("Nombre"), String)
            End If
            If IsDBNull(cs.Tables("Venta").Rows(0).Item("RFC")) Then
                dl = dl + "Receptor.RFC, "
            Else
                ' The receiver's RFC is required and goes through eo as the issuer's does; the
                ' receiver's name is optional.
                cu.Receptor.rfc = eo(CType(cs.Tables("Venta").Rows(0).Item("RFC"), String))
            End If

            ' For the receiver's address only Pais is reported when null; all the other columns
            ' are optional.
            cu.Receptor.Domicilio = New cfdv32E.t_Ubicacion
            If Not IsDBNull(cs.Tables("Venta").Rows(0).Item("CP")) Then
                cu.Receptor.Domicilio.codigoPostal = CType(cs.Tables("Venta").Rows(0).Item("CP"), String)
            End If
            If IsDBNull(cs.Tables("Venta").Rows(0).Item("Pais")) Then
                dl = dl + "Receptor.Pais, "
            Else
                cu.Receptor.Domicilio.pais = CType(cs.Tables("Venta").Rows(0).Item("Pais"), String)
            End If
            If Not IsDBNull(cs.Tables("Venta").Rows(0).Item("Estado")) Then
                cu.Receptor.Domicilio.estado = CType(cs.Tables("Venta").Rows(0).Item("Estado"), String)
            End If
            If Not IsDBNull(cs.Tables("Venta").Rows(0).Item("Municipio")) Then
                cu.Receptor.Domicilio.municipio = CType(cs.Tables("Venta").Rows(0).Item("Municipio"), String)
            End If
            If Not IsDBNull(cs.Tables("Venta").Rows(0).Item("Referencia")) Then
                cu.Receptor.Domicilio.referencia = CType(cs.Tables("Venta").Rows(0).Item("Referencia"), String)
            End If
            If Not IsDBNull(cs.Tables("Venta").Rows(0).Item("Poblacion")) Then
                cu.Receptor.Domicilio.localidad = CType(cs.Tables("Venta").Rows(0).Item("Poblacion"), String)
            End If
            If Not IsDBNull(cs.Tables("Venta").Rows(0).Item("Colonia")) Then
                cu.Receptor.Domicilio.colonia = CType(cs.Tables("Venta").Rows(0).Item("Colonia"), String)
            End If
            If Not IsDBNull(cs.Tables("Venta").Rows(0).Item("NoInt")) Then
                cu.Receptor.Domicilio.noInterior = CType(cs.Tables("Venta").Rows(0).Item("NoInt"), String)
            End If
            If Not IsDBNull(cs.Tables("Venta").Rows(0).Item("NoExt")) Then
                cu.Receptor.Domicilio.noExterior = CType(cs.Tables("Venta").Rows(0).Item("NoExt"), String)
            End If
            If Not IsDBNull(cs.Tables("Venta").Rows(0).Item("Calle")) Then
                cu.Receptor.Domicilio.calle = CType(cs.Tables("Venta").Rows(0).Item("Calle"), String)
            End If
            If Len(dl) > 80 Then dl = dl & vbCrLf
            ' Conceptos is sized to the row count, so row j of the table fills element j; with
            ' zero rows the array is empty and the loop does not run.
            Array.Resize(cu.Conceptos, cs.Tables("Conceptos").Rows.Count)
            For j As Integer = 0 To cs.Tables("Conceptos").Rows.Count - 1
                cu.Conceptos(j) = New cfdv32E.ComprobanteConcepto
                If Not IsDBNull(cs.Tables("Conceptos").Rows(j).Item("Importe")) Then
                    cu.Conceptos(j).importe = Format(cs.Tables("Conceptos").Rows(j).Item("Importe"), "##0.00##")
                End If
                If Not IsDBNull(cs.Tables("Conceptos").Rows(j).Item("PrecioU")) Then
                    ' valorUnitario is PrecioU minus the row's DescImp, with a null DescImp
                    ' counted as 0: a price of 100 with a discount of 10 gives "90.00". A null
                    ' PrecioU leaves it unset without a report.
                    cu.Conceptos(j).valorUnitario = Format(cs.Tables("Conceptos").Rows(j).Item("PrecioU") - ceroSiNulo(cs.Tables("Conceptos").Rows(j).Item("DescImp")), "##0.00##")
                End If
                If Not IsDBNull(cs.Tables("Conceptos").Rows(j).Item("Descripcion")) Then
                    cu.Conceptos(j).descripcion = CType(cs.Tables("Conceptos").Rows(j).Item("Descripcion"), String)
                End If
                ' A null Unidad defaults to "Pieza" rather than being reported.
                If Not IsDBNull(cs.Tables("Conceptos").Rows(j).Item("Unidad")) Then
                    cu.Conceptos(j).unidad = CType(cs.Tables("Conceptos").Rows(j).Item("Unidad"), String)
                Else
                    cu.Conceptos(j).unidad = "Pieza"
                End If
                ' Cantidad is the only Conceptos column that is reported, and the entry has no row
                ' number, so several rows with a null quantity add the same text more than once.
                If IsDBNull(cs.Tables("Conceptos").Rows(j).Item("Cantidad")) Then
                    dl = dl + "Conceptos.Cantidad, "
                Else
                    cu.Conceptos(j).cantidad = Format(cs.Tables("Conceptos").Rows(j).Item("Cantidad"), "##0.00##")
                End If
            Next
            Dim TotalRetenciones As Double = 0
            Dim TotTras As Double = 0
            ' The ten columns are added in one expression, with a null column counted as 0.
            ' When TotTras stays 0, totalImpuestosTrasladados becomes "0.00" and no
            ' Traslados are written.
            Try
                TotTras = ceroSiNulo(cs.Tables("Venta").Rows(0).Item("TIVA")) + ceroSiNulo(cs.Tables("Venta").Rows(0).Item("TImpuesto2")) + ceroSiNulo(cs.Tables("Venta").Rows(0).Item("TImpuesto3")) + ceroSiNulo(cs.Tables("Venta").Rows(0).Item("TImpuesto4")) + ceroSiNulo(cs.Tables("Venta").Rows(0).Item("TImpuesto5")) + ceroSiNulo(cs.Tables("Venta").Rows(0).Item("TImpuesto6")) + ceroSiNulo(cs.Tables("Venta").Rows(0).Item("TImpuesto7")) + ceroSiNulo(cs.Tables("Venta").Rows(0).Item("TImpuesto8")) + ceroSiNulo(cs.Tables("Venta").Rows(0).Item("TImpuesto9")) + ceroSiNulo(cs.Tables("Venta").Rows(0).Item("TImpuesto10"))
            Catch
            End Try
            Try
                ' Each column has its null already turned into 0, is converted with Val, and the
                ' three are summed; an exception leaves TotalRetenciones at 0.
                TotalRetenciones = Val(ceroSiNulo(cs.Tables("Venta").Rows(0).Item("RetencionIVAImp"))) + Val(ceroSiNulo(cs.Tables("Venta").Rows(0).Item("RetencionISRImp"))) + Val(ceroSiNulo(cs.Tables("Venta").Rows(0).Item("RetencionOtrasImp")))
            Catch
            End Try
            ' If the sum on the lines below throws before sT is assigned, sT stays 0 and the
            ' per-tax withholding entries are suppressed.
            Dim sT As Double = 0
            Try
                ' With dp set, the expected total is the subtotal plus the transferred
                ' taxes. If the stored Total differs, the gap becomes TotalRetenciones and sT
                ' drops to 0, so no per-tax withholding entries are written. Example: 1000.00 +
                ' 160.00 = 1160.00 against a Total of 1053.33 gives 106.67. When the two agree, or
                ' dp is off (sT = 1), the column sum stays and the breakdown is written.
                If dp Then
                    ' The subtotal is formatted before the taxes are added, and the sum is
                    ' formatted again and converted to Double, so both sides of the comparison are
                    ' at most four decimals. These two columns do not go through ceroSiNulo here,
                    ' so a null makes this line throw into the Catch.
                    sT = Format(Format(cs.Tables("Venta").Rows(0).Item("ImporteConIVA") + cs.Tables("Venta").Rows(0).Item("ImporteSinIVA"), "##0.00##") + TotTras, "##0.00##")
                    If CType(Format(cs.Tables("Venta").Rows(0).Item("Total"), "##0.00##"), Double) <> sT Then
                        TotalRetenciones = sT - CType(Format(cs.Tables("Venta").Rows(0).Item("Total"), "##0.00##"), Double)
                        sT = 0
                    End If
                Else
                    sT = 1
                End If
            Catch ex As Exception
                ' A failure is shown in a message box, and the method carries on with whatever
                ' TotalRetenciones and sT hold at that point.
                MsgBox("Error en impuestos retenidos " & ex.Message)
            End Try

            cu.Impuestos = New cfdv32E.ComprobanteImpuestos
            ' totalImpuestosRetenidos is written only when positive. When the stored Total is
            ' above the computed one, the difference is negative and the field stays unset.
            If TotalRetenciones > 0 Then
                cu.Impuestos.totalImpuestosRetenidos = Format(TotalRetenciones, "##0.00##")
            End If
            cu.Impuestos.totalImpuestosTrasladados = Format(TotTras, "##0.00##")
            ' Per-tax withholding entries need both a positive total and sT above 0, so they
            ' appear only when dp is off or the stored Total matches. Each positive column appends
            ' one entry to an array that starts from Nothing, in the order IVA, ISR, then the
            ' RetencionOtrasImp amount, which is also entered as ISR.
            If TotalRetenciones > 0 And sT > 0 Then
                If Not IsDBNull(cs.Tables("Venta").Rows(0).Item("RetencionIVAImp")) Then
                    If cs.Tables("Venta").Rows(0).Item("RetencionIVAImp") > 0 Then
                        Array.Resize(cu.Impuestos.Retenciones, If(cu.Impuestos.Retenciones Is Nothing, 1, cu.Impuestos.Retenciones.Length + 1))
                        cu.Impuestos.Retenciones(cu.Impuestos.Retenciones.Length - 1) = New cfdv32E.ComprobanteImpuestosRetencion
                        cu.Impuestos.Retenciones(cu.Impuestos.Retenciones.Length - 1).impuesto = cfdv32E.ComprobanteImpuestosRetencionImpuesto.IVA
                        cu.Impuestos.Retenciones(cu.Impuestos.Retenciones.Length - 1).importe = Format(cs.Tables("Venta").Rows(0).Item("RetencionIVAImp"), "##0.00##")
                    End If
                End If
                If Not IsDBNull(cs.Tables("Venta").Rows(0).Item("RetencionISRImp")) Then
                    If cs.Tables("Venta").Rows(0).Item("RetencionISRImp") > 0 Then
                        Array.Resize(cu.Impuestos.Retenciones, If(cu.Impuestos.Retenciones Is Nothing, 1, cu.Impuestos.Retenciones.Length + 1))
                        cu.Impuestos.Retenciones(cu.Impuestos.Retenciones.Length - 1) = New cfdv32E.ComprobanteImpuestosRetencion
                        cu.Impuestos.Retenciones(cu.Impuestos.Retenciones.Length - 1).impuesto = cfdv32E.ComprobanteImpuestosRetencionImpuesto.ISR
                        cu.Impuestos.Retenciones(cu.Impuestos.Retenciones.Length - 1).importe = Format(cs.Tables("Venta").Rows(0).Item("RetencionISRImp"), "##0.00##")
                    End If
                End If
                If Not IsDBNull(cs.Tables("Venta").Rows(0).Item("RetencionOtrasImp")) Then
                    If cs.Tables("Venta").Rows(0).Item("RetencionOtrasImp") > 0 Then
                        Array.Resize(cu.Impuestos.Retenciones, If(cu.Impuestos.Retenciones Is Nothing, 1, cu.Impuestos.Retenciones.Length + 1))
                        cu.Impuestos.Retenciones(cu.Impuestos.Retenciones.Length - 1) = New cfdv32E.ComprobanteImpuestosRetencion
                        cu.Impuestos.Retenciones(cu.Impuestos.Retenciones.Length - 1).impuesto = cfdv32E.ComprobanteImpuestosRetencionImpuesto.ISR
                        cu.Impuestos.Retenciones(cu.Impuestos.Retenciones.Length - 1).importe = Format(cs.Tables("Venta").Rows(0).Item("RetencionOtrasImp"), "##0.00##")
                    End If
                End If
            End If
            ' Each of the ten transfer columns that holds a positive value appends one Traslado,
            ' in column order. TIVA is written as IVA and TImpuesto2 to TImpuesto10 as IEPS, each
            ' with its rate taken from the matching Emisor column.
            If TotTras > 0 Then
                If Not IsDBNull(cs.Tables("Venta").Rows(0).Item("TIVA")) Then
                    If cs.Tables("Venta").Rows(0).Item("TIVA") > 0 Then
                        Array.Resize(cu.Impuestos.Traslados, If(cu.Impuestos.Traslados Is Nothing, 1, cu.Impuestos.Traslados.Length + 1))
                        cu.Impuestos.Traslados(cu.Impuestos.Traslados.Length - 1) = New cfdv32E.ComprobanteImpuestosTraslado
                        cu.Impuestos.Traslados(cu.Impuestos.Traslados.Length - 1).impuesto = cfdv32E.ComprobanteImpuestosTrasladoImpuesto.IVA
                        ' The Emisor rate column is multiplied by 100, so an IVAXDefecto of 0.16
                        ' gives a tasa of "16.00".
                        cu.Impuestos.Traslados(cu.Impuestos.Traslados.Length - 1).tasa = Format(Val(cs.Tables("Emisor").Rows(0).Item("IVAXDefecto")) * 100, "##0.00##")
                        cu.Impuestos.Traslados(cu.Impuestos.Traslados.Length - 1).importe = Format(cs.Tables("Venta").Rows(0).Item("TIVA"), "##0.00##")
                    End If
                End If
                If Not IsDBNull(cs.Tables("Venta").Rows(0).Item("TImpuesto2")) Then
                    If cs.Tables("Venta").Rows(0).Item("TImpuesto2") > 0 Then
                        Array.Resize(cu.Impuestos.Traslados, If(cu.Impuestos.Traslados Is Nothing, 1, cu.Impuestos.Traslados.Length + 1))
                        cu.Impuestos.Traslados(cu.Impuestos.Traslados.Length - 1) = New cfdv32E.ComprobanteImpuestosTraslado
                        cu.Impuestos.Traslados(cu.Impuestos.Traslados.Length - 1).impuesto = cfdv32E.ComprobanteImpuestosTrasladoImpuesto.IEPS
                        ' Same pattern as the IVA entry, with the rate taken from Imp2Porc; a
                        ' value of 0.08 gives "8.00".
                        cu.Impuestos.Traslados(cu.Impuestos.Traslados.Length - 1).tasa = Format(Val(cs.Tables("Emisor").Rows(0).Item("Imp2Porc")) * 100, "##0.00##")
                        cu.Impuestos.Traslados(cu.Impuestos.Traslados.Length - 1).importe = Format(cs.Tables("Venta").Rows(0).Item("TImpuesto2"), "##0.00##")
                    End If
                End If
                If Not IsDBNull(cs.Tables("Venta").Rows(0).Item("TImpuesto3")) Then
                    If cs.Tables("Venta").Rows(0).Item("TImpuesto3") > 0 Then
                        Array.Resize(cu.Impuestos.Traslados, If(cu.Impuestos.Traslados Is Nothing, 1, cu.Impuestos.Traslados.Length + 1))
                        cu.Impuestos.Traslados(cu.Impuestos.Traslados.Length - 1) = New cfdv32E.ComprobanteImpuestosTraslado
                        cu.Impuestos.Traslados(cu.Impuestos.Traslados.Length - 1).impuesto = cfdv32E.ComprobanteImpuestosTrasladoImpuesto.IEPS
                        cu.Impuestos.Traslados(cu.Impuestos.Traslados.Length - 1).tasa = Format(Val(cs.Tables("Emisor").Rows(0).Item("Imp3Porc")) * 100, "##0.00##")
                        cu.Impuestos.Traslados(cu.Impuestos.Traslados.Length - 1).importe = Format(cs.Tables("Venta").Rows(0).Item("TImpuesto3"), "##0.00##")
                    End If
                End If
                If Not IsDBNull(cs.Tables("Venta").Rows(0).Item("TImpuesto4")) Then
                    If cs.Tables("Venta").Rows(0).Item("TImpuesto4") > 0 Then
                        Array.Resize(cu.Impuestos.Traslados, If(cu.Impuestos.Traslados Is Nothing, 1, cu.Impuestos.Traslados.Length + 1))
                        cu.Impuestos.Traslados(cu.Impuestos.Traslados.Length - 1) = New cfdv32E.ComprobanteImpuestosTraslado
                        cu.Impuestos.Traslados(cu.Impuestos.Traslados.Length - 1).impuesto = cfdv32E.ComprobanteImpuestosTrasladoImpuesto.IEPS
                        cu.Impuestos.Traslados(cu.Impuestos.Traslados.Length - 1).tasa = Format(Val(cs.Tables("Emisor").Rows(0).Item("Imp4Porc")) * 100, "##0.00##")
                        cu.Impuestos.Traslados(cu.Impuestos.Traslados.Length - 1).importe = Format(cs.Tables("Venta").Rows(0).Item("TImpuesto4"), "##0.00##")
                    End If
                End If
                If Not IsDBNull(cs.Tables("Venta").Rows(0).Item("TImpuesto5")) Then
                    If cs.Tables("Venta").Rows(0).Item("TImpuesto5") > 0 Then
                        Array.Resize(cu.Impuestos.Traslados, If(cu.Impuestos.Traslados Is Nothing, 1, cu.Impuestos.Traslados.Length + 1))
                        cu.Impuestos.Traslados(cu.Impuestos.Traslados.Length - 1) = New cfdv32E.ComprobanteImpuestosTraslado
                        cu.Impuestos.Traslados(cu.Impuestos.Traslados.Length - 1).impuesto = cfdv32E.ComprobanteImpuestosTrasladoImpuesto.IEPS
                        cu.Impuestos.Traslados(cu.Impuestos.Traslados.Length - 1).tasa = Format(Val(cs.Tables("Emisor").Rows(0).Item("Imp5Porc")) * 100, "##0.00##")
                        cu.Impuestos.Traslados(cu.Impuestos.Traslados.Length - 1).importe = Format(cs.Tables("Venta").Rows(0).Item("TImpuesto5"), "##0.00##")
                    End If
                End If
                If Not IsDBNull(cs.Tables("Venta").Rows(0).Item("TImpuesto6")) Then
                    If cs.Tables("Venta").Rows(0).Item("TImpuesto6") > 0 Then
                        Array.Resize(cu.Impuestos.Traslados, If(cu.Impuestos.Traslados Is Nothing, 1, cu.Impuestos.Traslados.Length + 1))
                        cu.Impuestos.Traslados(cu.Impuestos.Traslados.Length - 1) = New cfdv32E.ComprobanteImpuestosTraslado
                        cu.Impuestos.Traslados(cu.Impuestos.Traslados.Length - 1).impuesto = cfdv32E.ComprobanteImpuestosTrasladoImpuesto.IEPS
                        cu.Impuestos.Traslados(cu.Impuestos.Traslados.Length - 1).tasa = Format(Val(cs.Tables("Emisor").Rows(0).Item("Imp6Porc")) * 100, "##0.00##")
                        cu.Impuestos.Traslados(cu.Impuestos.Traslados.Length - 1).importe = Format(cs.Tables("Venta").Rows(0).Item("TImpuesto6"), "##0.00##")
                    End If
                End If
                If Not IsDBNull(cs.Tables("Venta").Rows(0).Item("TImpuesto7")) Then
                    If cs.Tables("Venta").Rows(0).Item("TImpuesto7") > 0 Then
                        Array.Resize(cu.Impuestos.Traslados, If(cu.Impuestos.Traslados Is Nothing, 1, cu.Impuestos.Traslados.Length + 1))
                        cu.Impuestos.Traslados(cu.Impuestos.Traslados.Length - 1) = New cfdv32E.ComprobanteImpuestosTraslado
                        cu.Impuestos.Traslados(cu.Impuestos.Traslados.Length - 1).impuesto = cfdv32E.ComprobanteImpuestosTrasladoImpuesto.IEPS
                        cu.Impuestos.Traslados(cu.Impuestos.Traslados.Length - 1).tasa = Format(Val(cs.Tables("Emisor").Rows(0).Item("Imp7Porc")) * 100, "##0.00##")
                        cu.Impuestos.Traslados(cu.Impuestos.Traslados.Length - 1).importe = Format(cs.Tables("Venta").Rows(0).Item("TImpuesto7"), "##0.00##")
                    End If
                End If
                If Not IsDBNull(cs.Tables("Venta").Rows(0).Item("TImpuesto8")) Then
                    If cs.Tables("Venta").Rows(0).Item("TImpuesto8") > 0 Then
                        Array.Resize(cu.Impuestos.Traslados, If(cu.Impuestos.Traslados Is Nothing, 1, cu.Impuestos.Traslados.Length + 1))
                        cu.Impuestos.Traslados(cu.Impuestos.Traslados.Length - 1) = New cfdv32E.ComprobanteImpuestosTraslado
                        cu.Impuestos.Traslados(cu.Impuestos.Traslados.Length - 1).impuesto = cfdv32E.ComprobanteImpuestosTrasladoImpuesto.IEPS
                        cu.Impuestos.Traslados(cu.Impuestos.Traslados.Length - 1).tasa = Format(Val(cs.Tables("Emisor").Rows(0).Item("Imp8Porc")) * 100, "##0.00##")
                        cu.Impuestos.Traslados(cu.Impuestos.Traslados.Length - 1).importe = Format(cs.Tables("Venta").Rows(0).Item("TImpuesto8"), "##0.00##")
                    End If
                End If
                If Not IsDBNull(cs.Tables("Venta").Rows(0).Item("TImpuesto9")) Then
                    If cs.Tables("Venta").Rows(0).Item("TImpuesto9") > 0 Then
                        Array.Resize(cu.Impuestos.Traslados, If(cu.Impuestos.Traslados Is Nothing, 1, cu.Impuestos.Traslados.Length + 1))
                        cu.Impuestos.Traslados(cu.Impuestos.Traslados.Length - 1) = New cfdv32E.ComprobanteImpuestosTraslado
                        cu.Impuestos.Traslados(cu.Impuestos.Traslados.Length - 1).impuesto = cfdv32E.ComprobanteImpuestosTrasladoImpuesto.IEPS
                        cu.Impuestos.Traslados(cu.Impuestos.Traslados.Length - 1).tasa = Format(Val(cs.Tables("Emisor").Rows(0).Item("Imp9Porc")) * 100, "##0.00##")
                        cu.Impuestos.Traslados(cu.Impuestos.Traslados.Length - 1).importe = Format(cs.Tables("Venta").Rows(0).Item("TImpuesto9"), "##0.00##")
                    End If
                End If
                If Not IsDBNull(cs.Tables("Venta").Rows(0).Item("TImpuesto10")) Then
                    If cs.Tables("Venta").Rows(0).Item("TImpuesto10") > 0 Then
                        Array.Resize(cu.Impuestos.Traslados, If(cu.Impuestos.Traslados Is Nothing, 1, cu.Impuestos.Traslados.Length + 1))
                        cu.Impuestos.Traslados(cu.Impuestos.Traslados.Length - 1) = New cfdv32E.ComprobanteImpuestosTraslado
                        cu.Impuestos.Traslados(cu.Impuestos.Traslados.Length - 1).impuesto = cfdv32E.ComprobanteImpuestosTrasladoImpuesto.IEPS
                        cu.Impuestos.Traslados(cu.Impuestos.Traslados.Length - 1).tasa = Format(Val(cs.Tables("Emisor").Rows(0).Item("Imp10Porc")) * 100, "##0.00##")
                        cu.Impuestos.Traslados(cu.Impuestos.Traslados.Length - 1).importe = Format(cs.Tables("Venta").Rows(0).Item("TImpuesto10"), "##0.00##")
                    End If
                End If
            End If
            ' sello is written only when dl is empty at this point, which means no required value
            ' was found null in any of the steps above. Otherwise sello keeps whatever value it
            ' had.
            If dl = "" Then cu.sello = "sello"

        End If

    End Sub

    ''' <summary>
    ''' Returns 0 for a DBNull value and the value itself otherwise, typed as Object so the callers'
    ''' sums stay late-bound; Nothing is not DBNull and comes back unchanged.
    ''' </summary>
    Private Function ceroSiNulo(ByVal v As Object) As Object
        If IsDBNull(v) Then Return 0
        Return v
    End Function

End Class
End Namespace

' Command-line entry point: the first argument's text before "=" names a task, and the text after
' it carries the record id. Tasks generate, seal, cancel or verify sale and IDCobranza XML through
' CFDi32, CFDi33, CFDi40 and CFDi32OleDB, build a purchase withholding through Compras, send mail
' through EnvioCorreo, print, query stamp balances, or call the service at My.Settings.TaecelURL
' and sync its catalogues into SQL Server. Any run with arguments first unpacks embedded XSLT
' stylesheets beside the executable, while a run without arguments prompts for a sale. Most tasks
' call End right after success, which keeps their fallback generators from running, and errors
' appear as message boxes.
Imports System.IO,System.Xml,System.Net,System.Data.SqlClient,System.Security.Cryptography,System.Text
Imports System.ServiceModel
Imports System.Net.Mail
Imports System.Drawing.Printing
Imports Ionic.Zip
Imports SW.Services
Imports XMLGenerador

Module Module1
    ''' <summary>
    ''' Main works in three steps. The first Try either prepares the XSLT files (with arguments) or
    ''' handles the interactive sale lookup (without). The block after it reads options from the
    ''' second argument. The Select Case then runs the task named by the first argument. A run
    ''' without arguments whose sale is not found reaches the Select with strParam empty, matches no
    ''' case and ends without a message.
    ''' </summary>
    <STAThread()>
    Sub Main()
        Dim strParam As String = ""
        Dim strTipoDoc As String = "F"
        ' strRegenXml is the flag handed as first argument to most generator calls below. It stays
        ' "0" unless the second argument contains NoPDF. The interactive path runs before that
        ' check, so its error message always shows "0".
        Dim strRegenXml As String = "0"

        Try
            ' Only a run with arguments unpacks the stylesheets. They go under the executable's
            ' folder, taken from My.Application.Info.DirectoryPath, whatever the working directory
            ' is.
            If My.Application.CommandLineArgs.Count > 0 Then
                strParam = My.Application.CommandLineArgs.Item(0)
                Dim strRuta As String = My.Application.Info.DirectoryPath

                ' The XSLT subfolder receives the per-complement stylesheets written in the loop
                ' below. CreateDirectory also succeeds on an existing folder, so the Exists test
                ' only saves a call.
                If Directory.Exists(strRuta + "\XSLT") = False Then
                    My.Computer.FileSystem.CreateDirectory(strRuta + "\XSLT")
                End If

                ' The With block on CObj(ResourceManager) makes each .GetObject a late-bound call
                ' on the resource manager. GetObject gives Nothing for a name that is not
                ' embedded, which is what the IsNothing tests guard against.
                With CObj(My.Resources.ResourceManager)
                    ' The main stylesheet is written only when the file is missing, so a copy
                    ' already on disk is never touched. It is written, read back and written again
                    ' with every occurrence of the text "ruta" replaced by the XSLT folder path.
                    ' The replacement happens only on creation, so after the program folder moves,
                    ' the existing file keeps the old path until it is deleted.
                    If File.Exists(strRuta + "\cadenaoriginal_4_0.xslt") = False And IsNothing(.GetObject("cadenaoriginal_4_0")) = False Then
                        System.IO.File.WriteAllText(strRuta + "\cadenaoriginal_4_0.xslt", .GetObject("cadenaoriginal_4_0"))
                        System.IO.File.WriteAllText(strRuta + "\cadenaoriginal_4_0.xslt", File.ReadAllText(strRuta + "\cadenaoriginal_4_0.xslt").Replace("ruta", strRuta + "\XSLT"))
                    End If

                    ' Each listed complement stylesheet is unpacked to XSLT\<name>.xslt only when
                    ' that file does not exist yet and a resource of exactly that name is
                    ' embedded. Names with no resource are skipped without a message. A new
                    ' stylesheet needs both an embedded resource and its name added to this list.
                    For Each myXslt In New String() {"AcreditamientoIEPS10", "aerolineas", "certificadodedestruccion", "cfdiregistrofiscal", "ComercioExterior11", "consumodecombustibles", "consumodeCombustibles11", "detallista",
                            "divisas", "donat11", "ecb", "ecc11", "ecc12", "iedu", "implocal", "ine11", "leyendasFisc", "nomina12", "notariospublicos", "obrasarteantiguedades", "pagoenespecie", "Pagos10",
                            "pfic", "renovacionysustitucionvehiculos", "servicioparcialconstruccion", "spei", "terceros11", "TuristaPasajeroExtranjero", "utilerias", "valesdedespensa", "vehiculousado", "ventavehiculos11", "CartaPorte20", "Pagos20"}
                        If File.Exists(strRuta + "\XSLT\" + myXslt + ".xslt") = False Then
                            If IsNothing(.GetObject(myXslt)) = False Then System.IO.File.WriteAllText(strRuta + "\XSLT\" + myXslt + ".xslt", .GetObject(myXslt))
                        End If
                    Next
                End With
            Else
                ' Without arguments the program asks for series, folio and type by InputBox. An
                ' empty folio ends the program at once, while the series is passed to the query as
                ' typed.
                Dim serie As String = ""
                Dim doc As String = ""
                Dim tipo As String = ""
                serie = InputBox("Introduce la serie del documento, deja vacio sino lleva serie")
                doc = InputBox("Introduce el folio del documento")
                If doc = "" Then MsgBox("El folio no puede estar en blanco") : End
                ' The check upper-cases the answer, so "f" or "i" pass, but the query below
                ' receives the text as typed. InputBox returns an empty string on Cancel, which
                ' fails the check and ends the program.
                tipo = InputBox("Introduce el tipo documento, I para Imprimir factura, F para factura", , "F")
                If tipo.ToUpper <> "F" And tipo.ToUpper <> "I" Then
                    MsgBox("El Tipo de documento solo puede ser I o F") : End
                End If

                Try
                    ' CadenaConexion(False) supplies the connection string for every SQL Server
                    ' case in this file. The sale is found by the three typed values through
                    ' parameters, and only the first returned idventa is used.
                    Dim strConexion As String = CadenaConexion(False)
                    Dim idVenta As Int64
                    Dim conSQL = New SqlConnection(strConexion)
                    conSQL.Open()
                    Dim da As New SqlDataAdapter
                    Dim sqlstr As String = "Select idventa from tbaventa where serie=@serie and nodoc=@nodoc and tipodoc=@tipodoc"
                    Dim cmd As New SqlCommand(sqlstr, conSQL)
                    cmd.CommandType = CommandType.Text
                    cmd.Parameters.AddWithValue("serie", serie)
                    cmd.Parameters.AddWithValue("nodoc", doc)
                    cmd.Parameters.AddWithValue("tipodoc", tipo)
                    da.SelectCommand = cmd
                    Dim sets As New DataSet
                    da.Fill(sets, "Venta")
                    ' If no sale matches, this If does nothing; control reaches the Select with
                    ' strParam empty, and the program ends silently. A match verifies stamping
                    ' through CFDi32 with 1 as its second argument, and End follows success.
                    If Not sets.Tables("Venta") Is Nothing AndAlso sets.Tables("Venta").Rows.Count > 0 Then
                        idVenta = Convert.ToInt64(sets.Tables("Venta").Rows(0).Item("idventa").ToString)
                        Try
                            Dim generaXML = New CFDi32(idVenta, 1)
                            generaXML.VerificarTimbrado()
                            End
                        Catch ex As Exception
                            MsgBox("Error al llamar generar xml " & strRegenXml & vbNewLine & ex.Message, MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "XMLGen") : End
                        End Try
                    End If
                Catch ex As Exception
                    MsgBox("Error " & ex.Message) : End
                End Try
            End If
        Catch ex As Exception
            ' A failure anywhere above, including writing the XSLT files, shows its message and
            ' ends the program here, so no task runs.
            MsgBox("Error " & ex.Message) : End
        End Try

        ' The optional second argument is read once for every case. If it contains NoPDF anywhere,
        ' strRegenXml becomes "1"; otherwise the text is kept in strTipoDoc. Any error in this
        ' block is swallowed. The XML, Correo, CorreoPagoCliente and BarcodeConsignacion cases
        ' read the second argument again with their own meaning.
        If My.Application.CommandLineArgs.Count > 1 Then
            Try
                Dim inx As Long

                inx = InStr(My.Application.CommandLineArgs.Item(1), "NoPDF")
                If inx > 0 Then
                    strRegenXml = "1"
                Else
                    strTipoDoc = My.Application.CommandLineArgs.Item(1)
                    If strTipoDoc <> "F" And strTipoDoc <> "D" Then
                        strRegenXml = "0"
                    End If
                End If
            Catch
            End Try
        End If

        ' Cuts strParam at its first "=". For example, "IDVenta3.3SW=1234" becomes "IDVenta3.3SW":
        ' the "=" is at position 13, and Left keeps 12 characters. An argument without "=" is used
        ' whole. Each case reads its id again from the full first argument.
        If InStr(strParam, "=") > 0 Then strParam = Left(strParam, InStr(strParam, "=") - 1)

        ' The task name must equal a case label. A name that matches none does nothing and falls
        ' through to the final End.
        Select Case strParam
            ' XML has two forms. With at least four arguments it is XML start end type and
            ' regenerates every sale dated in that range with that tipodoc and afecto = -1,
            ' passing 1 as CFDi33's second argument. With fewer arguments, the second argument is
            ' one IDVenta, and 0 is passed instead.
            Case "XML"

                Try
                    If My.Application.CommandLineArgs.Count > 3 Then
                        Dim FechaInicio As String = My.Application.CommandLineArgs.Item(1)
                        Dim FechaFin As String = My.Application.CommandLineArgs.Item(2)
                        Dim tipoDoc As String = My.Application.CommandLineArgs.Item(3)

                        Try
                            Dim strConexion As String = CadenaConexion(False)
                            Dim idVenta As Int64
                            Dim conSQL = New SqlConnection(strConexion)
                            conSQL.Open()
                            Dim da As New SqlDataAdapter
                            ' The dates arrive as text parameters and SQL Server converts them
                            ' when comparing with fecha, so they must be in a form the server
                            ' reads. BETWEEN includes both ends of the range.
                            Dim sqlstr As String = "Select idventa from tbaventa where (fecha between @fechaInicio and @fechaFin) and (tipodoc=@tipoDoc) and (afecto=-1)"
                            Dim cmd As New SqlCommand(sqlstr, conSQL)
                            cmd.CommandType = CommandType.Text
                            cmd.Parameters.AddWithValue("fechaInicio", FechaInicio)
                            cmd.Parameters.AddWithValue("fechaFin", FechaFin)
                            cmd.Parameters.AddWithValue("tipoDoc", tipoDoc)
                            da.SelectCommand = cmd
                            Dim sets As New DataSet
                            da.Fill(sets, "Venta")
                            If Not sets.Tables("Venta") Is Nothing AndAlso sets.Tables("Venta").Rows.Count > 0 Then
                                ' Sales are regenerated one at a time. A failure shows a message
                                ' and the loop goes on with the next sale, and End runs only after
                                ' the whole list. An empty result skips that End and falls through
                                ' to the final one.
                                For i = 0 To sets.Tables("Venta").Rows.Count - 1 Step 1
                                    idVenta = 0
                                    ' The id passes through CDbl into an Int64. Text that is not
                                    ' numeric throws outside the per-sale Try and lands in the
                                    ' Catch below, which ends the whole batch with a single
                                    ' message.
                                    idVenta = CDbl(sets.Tables("Venta").Rows(i).Item("idventa").ToString)
                                    If idVenta <> 0 Then
                                        Try
                                            Dim generaXML = New CFDi33(idVenta, 1, False)
                                            generaXML.generarXML()
                                        Catch ex As Exception
                                            MsgBox("Error al llamar regenerar xml " & strRegenXml & vbNewLine & ex.Message, MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "XMLGen")
                                        End Try
                                    Else
                                        MsgBox("No se especificó IDVenta a generar XML", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "Cancelado...")
                                    End If
                                Next
                                End
                            End If
                        Catch ex As Exception
                            MsgBox("Error " & ex.Message)
                        End Try
                    Else
                        ' In the single form the second argument is the id: CDbl reads text such
                        ' as "1500" and the result is stored in a Long. Non-numeric text throws,
                        ' is rethrown by the inner Catch and shown by the outer one. Fewer than
                        ' two arguments also throws, at Item(1), and ends in the same message.
                        Dim strIDVenta As String = My.Application.CommandLineArgs.Item(1)

                        Try
                            Dim idVenta As Long = CDbl(strIDVenta)
                            If idVenta <> 0 Then
                                Try
                                    Dim generaXML = New CFDi33(idVenta, 0, False)
                                    generaXML.generarXML()
                                    End
                                Catch ex As Exception
                                    MsgBox("Error al llamar regenerar xml " & strRegenXml & vbNewLine & ex.Message, MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "XMLGen")
                                End Try
                            Else
                                MsgBox("No se especificó IDVenta a generar XML", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "Cancelado...")
                            End If
                        Catch ex As Exception
                            Throw
                        End Try
                    End If
                Catch ex As Exception
                    MsgBox("Error al regenerar xml" & vbNewLine & ex.Message, MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "XMLGen")
                End Try


            ' These two tasks take no id. Because strParam was cut at "=", anything after it in
            ' the argument is ignored.
            Case "Certificado"
                MostrarCertificado()

            Case "addpath"
                addCert()

            ' The argument is Correo=<IDVenta>, followed by a second argument IDSis=<n>. Because
            ' strParam is the text before the first "=", InStr finds "Correo=" at position 1
            ' whenever it is present. The else branch therefore runs only for a bare Correo with
            ' no "=".
            Case "Correo"

                Dim inx As Long

                inx = InStr(My.Application.CommandLineArgs.Item(0), "Correo=")
                If inx > 0 Then
                    Dim IDVenta As Long = 0
                    Dim IDSis As Int64

                    ' For "Correo=542", Right keeps 10 - 1 - 6 = 3 characters, "542", and Val
                    ' gives 542. Val reads the leading number and yields 0 when there is none, and
                    ' a 0 id means nothing is sent.
                    IDVenta = Val(Right(My.Application.CommandLineArgs.Item(0), Len(My.Application.CommandLineArgs.Item(0)) - inx - 6))
                    ' Without a second argument, a warning is shown and IDSis stays 0, so the If
                    ' below sends nothing. A second argument without IDSis= also leaves 0, with no
                    ' message.
                    If My.Application.CommandLineArgs.Count > 1 Then
                        inx = InStr(My.Application.CommandLineArgs.Item(1), "IDSis=")
                        If inx > 0 Then
                            IDSis = Val(Right(My.Application.CommandLineArgs.Item(1), Len(My.Application.CommandLineArgs.Item(1)) - inx - 5))
                        End If
                    Else
                        MsgBox("No se especificó el parámetro IDSis=", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "Cancelado...")
                    End If

                    If IDVenta <> 0 And IDSis <> 0 Then
                        EnvioCorreo(IDVenta, IDSis, TipoEnvio.EnvioCorreo)
                    End If
                Else
                    MsgBox("Parámetro incorrecto: [" + My.Application.CommandLineArgs.Item(0) + "]", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "Cancelado...")
                End If

            ' Same shape as Correo, but for an IDCobranza. The prefix "CorreoPagoCliente=" is 18
            ' characters, hence inx - 17: "CorreoPagoCliente=77" keeps 20 - 1 - 17 = 2 characters.
            ' EnvioCorreo receives TipoEnvio.EnvioCorreoPagoCliente.
            Case "CorreoPagoCliente"

                Dim inx As Long

                inx = InStr(My.Application.CommandLineArgs.Item(0), "CorreoPagoCliente=")
                If inx > 0 Then
                    Dim IDCobranza As Long = 0
                    Dim IDSis As Int64

                    IDCobranza = Val(Right(My.Application.CommandLineArgs.Item(0), Len(My.Application.CommandLineArgs.Item(0)) - inx - 17))
                    If My.Application.CommandLineArgs.Count > 1 Then
                        inx = InStr(My.Application.CommandLineArgs.Item(1), "IDSis=")
                        If inx > 0 Then
                            IDSis = Val(Right(My.Application.CommandLineArgs.Item(1), Len(My.Application.CommandLineArgs.Item(1)) - inx - 5))
                        End If
                    Else
                        MsgBox("No se especificó el parámetro IDSis=", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "Cancelado...")
                    End If

                    If IDCobranza <> 0 And IDSis <> 0 Then
                        EnvioCorreo(IDCobranza, IDSis, TipoEnvio.EnvioCorreoPagoCliente)
                    End If
                Else
                    MsgBox("Parámetro incorrecto: [" + My.Application.CommandLineArgs.Item(0) + "]", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "Cancelado...")
                End If

            ' Because strParam is the text before the first "=", reaching a case means the
            ' argument starts with the case's prefix. Subtracting the prefix's fixed length, 9 for
            ' "IDVenta3=", therefore leaves exactly the id; the same holds in the cases below.
            ' CFDi33 generation runs first. Since End follows its success, the CFDi32OleDB block
            ' runs only after CFDi33 has thrown, as a second attempt with its own message.
            Case "IDVenta3"

                Try
                    Dim inx As Long
                    inx = InStr(My.Application.CommandLineArgs.Item(0), "IDVenta3=")
                    If inx > 0 Then
                        Dim IDVenta As Long = 0
                        IDVenta = Val(Right(My.Application.CommandLineArgs.Item(0), Len(My.Application.CommandLineArgs.Item(0)) - 9))
                        If IDVenta <> 0 Then
                            Try
                                Dim generaXML = New CFDi33(IDVenta, 0, False)
                                generaXML.generarxml(strRegenXml, False, False)
                                End
                            Catch ex As Exception
                                MsgBox("Error al llamar generarxml " & strRegenXml & vbNewLine & ex.Message, MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "XMLGen")
                            End Try
                            Try
                                Dim generaXML = New CFDi32OleDB(IDVenta, 1)
                                generaXML.generarxml(strRegenXml)
                                End
                            Catch ex As Exception
                                MsgBox("Error al llamar generarxml " & strRegenXml & vbNewLine & ex.Message, MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "XMLGen")
                            End Try
                        Else
                            MsgBox("No se especificó IDVenta a generar XML", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "Cancelado...")
                        End If
                    End If
                Catch ex As Exception
                    MsgBox("Error al generar el sello digital version 3" + vbNewLine + ex.Message, MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "XMLGen")
                End Try

            ' The FD, SW and SF names make the same CFDi33 call here. The fixed 13 works because
            ' each prefix, such as "IDVenta3.3SW=", is 13 characters long, and a label of another
            ' length needs its own number. IDCobranza40P takes the length from strParam instead.
            Case "IDVenta3.3FD", "IDVenta3.3SW", "IDVenta3.3SF"

                Try
                    Dim inx As Long

                    inx = InStr(My.Application.CommandLineArgs.Item(0), strParam + "=")
                    If inx > 0 Then
                        Dim IDVenta As Long = 0
                        IDVenta = Val(Right(My.Application.CommandLineArgs.Item(0), Len(My.Application.CommandLineArgs.Item(0)) - 13))
                        If IDVenta <> 0 Then
                            Try
                                Dim generaXML = New CFDi33(IDVenta, 0, False)
                                generaXML.generarxml(strRegenXml, False, False)
                                End
                            Catch ex As Exception
                                MsgBox("Error al llamar generarxml " & strRegenXml & vbNewLine & ex.Message, MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "XMLGen")
                            End Try
                        Else
                            MsgBox("No se especificó IDVenta a generar XML", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "Cancelado...")
                        End If
                    End If
                Catch ex As Exception
                    MsgBox("Error al generar el sello digital version 3.3" + vbNewLine + ex.Message, MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "XMLGen")
                End Try
            ' The P names are one character longer, so 14 is subtracted. They call
            ' generarxmlpenles instead of generarxml, with the same arguments as the FD case.
            Case "IDVenta3.3FDP", "IDVenta3.3SWP", "IDVenta3.3SFP"

                Try
                    Dim inx As Long

                    inx = InStr(My.Application.CommandLineArgs.Item(0), strParam + "=")
                    If inx > 0 Then
                        Dim IDVenta As Long = 0
                        IDVenta = Val(Right(My.Application.CommandLineArgs.Item(0), Len(My.Application.CommandLineArgs.Item(0)) - 14))
                        If IDVenta <> 0 Then
                            Try
                                Dim generaXML = New CFDi33(IDVenta, 0, False)
                                generaXML.generarxmlpenles(strRegenXml, False, False)
                                End
                            Catch ex As Exception
                                MsgBox("Error al llamar generarxml " & strRegenXml & vbNewLine & ex.Message, MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "XMLGen")
                            End Try
                        Else
                            MsgBox("No se especificó IDVenta a generar XML", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "Cancelado...")
                        End If
                    End If
                Catch ex As Exception
                    MsgBox("Error al generar el sello digital version 3.3" + vbNewLine + ex.Message, MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "XMLGen")
                End Try
            ' The CP names pass True both as the CFDi33 constructor's third argument and as
            ' generarxml's third. Their prefixes are 15 characters.
            Case "IDVenta3.3FDCP", "IDVenta3.3SWCP", "IDVenta3.3SFCP"

                Try
                    Dim inx As Long

                    inx = InStr(My.Application.CommandLineArgs.Item(0), strParam + "=")
                    If inx > 0 Then
                        Dim IDVenta As Long = 0
                        IDVenta = Val(Right(My.Application.CommandLineArgs.Item(0), Len(My.Application.CommandLineArgs.Item(0)) - 15))
                        If IDVenta <> 0 Then
                            Try
                                Dim generaXML = New CFDi33(IDVenta, 0, True)
                                generaXML.generarxml(strRegenXml, False, True)
                                End
                            Catch ex As Exception
                                MsgBox("Error al llamar generarxml " & strRegenXml & vbNewLine & ex.Message, MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "XMLGen")
                            End Try
                        Else
                            MsgBox("No se especificó IDVenta a generar XML", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "Cancelado...")
                        End If
                    End If
                Catch ex As Exception
                    MsgBox("Error al generar el sello digital version 3.3" + vbNewLine + ex.Message, MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "XMLGen")
                End Try
            ' CPP combines the two: generarxmlpenles with True in both third positions. The prefix
            ' is 16 characters.
            Case "IDVenta3.3FDCPP", "IDVenta3.3SWCPP", "IDVenta3.3SFCPP"

                Try
                    Dim inx As Long

                    inx = InStr(My.Application.CommandLineArgs.Item(0), strParam + "=")
                    If inx > 0 Then
                        Dim IDVenta As Long = 0
                        IDVenta = Val(Right(My.Application.CommandLineArgs.Item(0), Len(My.Application.CommandLineArgs.Item(0)) - 16))
                        If IDVenta <> 0 Then
                            Try
                                Dim generaXML = New CFDi33(IDVenta, 0, True)
                                generaXML.generarxmlpenles(strRegenXml, False, True)
                                End
                            Catch ex As Exception
                                MsgBox("Error al llamar generarxml " & strRegenXml & vbNewLine & ex.Message, MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "XMLGen")
                            End Try
                        Else
                            MsgBox("No se especificó IDVenta a generar XML", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "Cancelado...")
                        End If
                    End If
                Catch ex As Exception
                    MsgBox("Error al generar el sello digital version 3.3" + vbNewLine + ex.Message, MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "XMLGen")
                End Try
            ' IDVenta3.3CP makes the same calls as IDVenta3.3FD, with False in both third
            ' positions, unlike the CP names above. "IDVenta3.3CP=" is 13 characters.
            Case "IDVenta3.3CP"

                Try
                    Dim inx As Long

                    inx = InStr(My.Application.CommandLineArgs.Item(0), "IDVenta3.3CP" + "=")
                    If inx > 0 Then
                        Dim IDVenta As Long = 0
                        IDVenta = Val(Right(My.Application.CommandLineArgs.Item(0), Len(My.Application.CommandLineArgs.Item(0)) - 13))
                        If IDVenta <> 0 Then
                            Try
                                Dim generaXML = New CFDi33(IDVenta, 0, False)
                                generaXML.generarxml(strRegenXml, False, False)
                                End
                            Catch ex As Exception
                                MsgBox("Error al llamar generarxml " & strRegenXml & vbNewLine & ex.Message, MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "XMLGen")
                            End Try
                        Else
                            MsgBox("No se especificó IDVenta a generar XML", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "Cancelado...")
                        End If
                    End If
                Catch ex As Exception
                    MsgBox("Error al generar el sello digital version 3.3" + vbNewLine + ex.Message, MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "XMLGen")
                End Try
            ' Same as the 3.3 P names, but through CFDi40; the prefixes, such as "IDVenta4.0SWP=",
            ' are 14 characters.
            Case "IDVenta4.0FDP", "IDVenta4.0SWP", "IDVenta4.0SFP"

                Try
                    Dim inx As Long

                    inx = InStr(My.Application.CommandLineArgs.Item(0), strParam + "=")
                    If inx > 0 Then
                        Dim IDVenta As Long = 0
                        IDVenta = Val(Right(My.Application.CommandLineArgs.Item(0), Len(My.Application.CommandLineArgs.Item(0)) - 14))
                        If IDVenta <> 0 Then
                            Try
                                Dim generaXML = New CFDi40(IDVenta, 0, False)
                                generaXML.generarxmlpenles(strRegenXml, False, False)
                                End
                            Catch ex As Exception
                                MsgBox("Error al llamar generarxml " & strRegenXml & vbNewLine & ex.Message, MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "XMLGen")
                            End Try
                        Else
                            MsgBox("No se especificó IDVenta a generar XML", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "Cancelado...")
                        End If
                    End If
                Catch ex As Exception
                    MsgBox("Error al generar el sello digital version 4.0" + vbNewLine + ex.Message, MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "XMLGen")
                End Try
            ' Same as the 3.3 FD names, but through CFDi40; the prefixes are 13 characters.
            Case "IDVenta4.0FD", "IDVenta4.0SW", "IDVenta4.0SF"

                Try
                    Dim inx As Long

                    inx = InStr(My.Application.CommandLineArgs.Item(0), strParam + "=")
                    If inx > 0 Then
                        Dim IDVenta As Long = 0
                        IDVenta = Val(Right(My.Application.CommandLineArgs.Item(0), Len(My.Application.CommandLineArgs.Item(0)) - 13))
                        If IDVenta <> 0 Then
                            Try
                                Dim generaXML = New CFDi40(IDVenta, 0, False)
                                generaXML.generarxml(strRegenXml, False, False)
                                End
                            Catch ex As Exception
                                MsgBox("Error al llamar generarxml " & strRegenXml & vbNewLine & ex.Message, MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "XMLGen")
                            End Try
                        Else
                            MsgBox("No se especificó IDVenta a generar XML", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "Cancelado...")
                        End If
                    End If
                Catch ex As Exception
                    MsgBox("Error al generar el sello digital version 4.0" + vbNewLine + ex.Message, MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "XMLGen")
                End Try
            ' The CFDi40 counterpart of the 3.3 CP names, with True in both third positions; the
            ' prefixes are 15 characters.
            Case "IDVenta4.0FDCP", "IDVenta4.0SWCP", "IDVenta4.0SFCP"

                Try
                    Dim inx As Long

                    inx = InStr(My.Application.CommandLineArgs.Item(0), strParam + "=")
                    If inx > 0 Then
                        Dim IDVenta As Long = 0
                        IDVenta = Val(Right(My.Application.CommandLineArgs.Item(0), Len(My.Application.CommandLineArgs.Item(0)) - 15))
                        If IDVenta <> 0 Then
                            Try
                                Dim generaXML = New CFDi40(IDVenta, 0, True)
                                generaXML.generarxml(strRegenXml, False, True)
                                End
                            Catch ex As Exception
                                MsgBox("Error al llamar generarxml " & strRegenXml & vbNewLine & ex.Message, MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "XMLGen")
                            End Try
                        Else
                            MsgBox("No se especificó IDVenta a generar XML", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "Cancelado...")
                        End If
                    End If
                Catch ex As Exception
                    MsgBox("Error al generar el sello digital version 4.0" + vbNewLine + ex.Message, MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "XMLGen")
                End Try
            ' The CFDi40 counterpart of the 3.3 CPP names; the prefixes are 16 characters.
            Case "IDVenta4.0FDCPP", "IDVenta4.0SWCPP", "IDVenta4.0SFCPP"

                Try
                    Dim inx As Long

                    inx = InStr(My.Application.CommandLineArgs.Item(0), strParam + "=")
                    If inx > 0 Then
                        Dim IDVenta As Long = 0
                        IDVenta = Val(Right(My.Application.CommandLineArgs.Item(0), Len(My.Application.CommandLineArgs.Item(0)) - 16))
                        If IDVenta <> 0 Then
                            Try
                                Dim generaXML = New CFDi40(IDVenta, 0, True)
                                generaXML.generarxmlpenles(strRegenXml, False, True)
                                End
                            Catch ex As Exception
                                MsgBox("Error al llamar generarxml " & strRegenXml & vbNewLine & ex.Message, MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "XMLGen")
                            End Try
                        Else
                            MsgBox("No se especificó IDVenta a generar XML", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "Cancelado...")
                        End If
                    End If
                Catch ex As Exception
                    MsgBox("Error al generar el sello digital version 4.0" + vbNewLine + ex.Message, MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "XMLGen")
                End Try
            ' IDVenta4.0CP is the only IDVenta case that passes True as generarxml's second
            ' argument; every other IDVenta case passes False. Its prefix is 13 characters.
            Case "IDVenta4.0CP"

                Try
                    Dim inx As Long

                    inx = InStr(My.Application.CommandLineArgs.Item(0), "IDVenta4.0CP" + "=")
                    If inx > 0 Then
                        Dim IDVenta As Long = 0
                        IDVenta = Val(Right(My.Application.CommandLineArgs.Item(0), Len(My.Application.CommandLineArgs.Item(0)) - 13))
                        If IDVenta <> 0 Then
                            Try
                                Dim generaXML = New CFDi40(IDVenta, 0, False)
                                generaXML.generarxml(strRegenXml, True, False)
                                End
                            Catch ex As Exception
                                MsgBox("Error al llamar generarxml " & strRegenXml & vbNewLine & ex.Message, MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "XMLGen")
                            End Try
                        Else
                            MsgBox("No se especificó IDVenta a generar XML", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "Cancelado...")
                        End If
                    End If
                Catch ex As Exception
                    MsgBox("Error al generar el sello digital version 4.0" + vbNewLine + ex.Message, MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "XMLGen")
                End Try
            ' The printer name is the argument without "AbrirCajon=". No PrintPage handler is
            ' attached to the PrintDocument, so the job it sends has nothing drawn. An unknown
            ' printer name throws, and no Try surrounds this case.
            Case "AbrirCajon"
                Dim PrinterName As String = My.Application.CommandLineArgs.Item(0).Replace("AbrirCajon=", "")

                Dim d As New PrintDocument
                d.PrinterSettings.PrinterName = PrinterName
                d.Print()
            Case "PrintServer"

                Dim o As New XMLGenerador.PrintServer.Service1Client
                Dim _Server, _Type, _URL, _Printer As String
                _Server = My.Application.CommandLineArgs.Item(0).Split(",")(0).Replace("PrintServer=", "")
                _Type = My.Application.CommandLineArgs.Item(0).Split(",")(1).Replace("Tipo=", "")
                _URL = My.Application.CommandLineArgs.Item(0).Split(",")(2).Replace("Archivo=", "")
                _Printer = My.Application.CommandLineArgs.Item(0).Split(",")(3).Replace("Impresora=", "")

                ' The service endpoint is built from the host value plus Service1.svc, replacing
                ' the address from configuration for this call.
                o.Endpoint.Address = New System.ServiceModel.EndpointAddress("http://" + _Server + "/Service1.svc")

                ' With Tipo T, the Archivo text itself goes as GetData's second argument, with no
                ' bytes. Any other type reads the file and sends its bytes and name instead.
                If _Type = "T" Then
                    o.GetData(_Printer, _URL, Nothing, Nothing, _Type)
                Else
                    System.IO.Directory.GetCurrentDirectory()

                    ' The path is relative to the parent of the current working directory, not the
                    ' executable's folder. With working directory C:\POS\bin and Archivo
                    ' ticket.pdf, the file read is C:\POS\ticket.pdf.
                    Dim file As Byte() = System.IO.File.ReadAllBytes(System.IO.Directory.GetParent(System.IO.Directory.GetCurrentDirectory()).FullName + "\" + _URL)
                    ' File bytes can exceed the default 64 KB message limit of BasicHttpBinding,
                    ' so the limits are raised here. MaxBufferSize and MaxReceivedMessageSize are
                    ' kept equal because buffered transfer requires it. The one-minute SendTimeout
                    ' bounds the upload. Only this path replaces the configured binding.
                    Dim binding As New System.ServiceModel.BasicHttpBinding()
                    binding.MaxBufferSize = 2000000000
                    binding.MaxReceivedMessageSize = 2000000000
                    binding.MaxBufferPoolSize = 200000000
                    binding.ReaderQuotas.MaxArrayLength = 200000000
                    binding.SendTimeout = New TimeSpan(0, 1, 0)
                    o.Endpoint.Binding = binding

                    o.GetData(_Printer, Nothing, file, _URL, _Type)
                End If
            ' The id after "IDCobranza=" (11 characters) goes in CFDi33's second constructor
            ' position, with 0 as the sale id. generarxml receives the fixed "-1" instead of
            ' strRegenXml, so NoPDF does not affect this call.
            Case "IDCobranza"

                Try
                    Dim inx As Long

                    inx = InStr(My.Application.CommandLineArgs.Item(0), "IDCobranza=")
                    If inx > 0 Then
                        Dim IDCobranza As Long = 0
                        IDCobranza = Val(Right(My.Application.CommandLineArgs.Item(0), Len(My.Application.CommandLineArgs.Item(0)) - 11))
                        If IDCobranza <> 0 Then
                            Try
                                Dim generaXML = New CFDi33(0, IDCobranza, False)
                                generaXML.generarxml("-1", True, False)
                                End
                            Catch ex As Exception
                                MsgBox("Error al llamar generarxml " & strRegenXml & vbNewLine & ex.Message, MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "XMLGen")
                            End Try
                        Else
                            MsgBox("No se especificó IDVenta a generar XML", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "Cancelado...")
                        End If
                    End If
                Catch ex As Exception
                    MsgBox("Error al generar el sello digital version 3.3" + vbNewLine + ex.Message, MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "XMLGen")
                End Try

            ' Both spellings are accepted. "IDCobranza40=" is 13 characters and "IDCobranza4.0="
            ' is 14, so the length subtracted follows whichever prefix was found. If neither is
            ' present, inx stays 0 and nothing runs, with no message.
            Case "IDCobranza40", "IDCobranza4.0"

                Try
                    Dim inx As Long = 0, IDCobranza As Long = 0

                    inx = InStr(My.Application.CommandLineArgs.Item(0), "IDCobranza40=")
                    If inx = 0 Then
                        inx = InStr(My.Application.CommandLineArgs.Item(0), "IDCobranza4.0=")
                        IDCobranza = Val(Right(My.Application.CommandLineArgs.Item(0), Len(My.Application.CommandLineArgs.Item(0)) - 14))
                    Else
                        IDCobranza = Val(Right(My.Application.CommandLineArgs.Item(0), Len(My.Application.CommandLineArgs.Item(0)) - 13))
                    End If
                    If inx > 0 Then
                        If IDCobranza <> 0 Then
                            Try
                                Dim generaXML = New CFDi40(0, IDCobranza, False)
                                generaXML.generarxml("-1", True, False)
                                End
                            Catch ex As Exception
                                MsgBox("Error al llamar generarxml " & strRegenXml & vbNewLine & ex.Message, MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "XMLGen")
                            End Try
                        Else
                            MsgBox("No se especificó IDVenta a generar XML", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "Cancelado...")
                        End If
                    End If
                Catch ex As Exception
                    MsgBox("Error al generar el sello digital version 4.0" + vbNewLine + ex.Message, MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "XMLGen")
                End Try
            Case "IDCobranza40P", "IDCobranza4.0P"

                Try
                    Dim inx As Long

                    inx = InStr(My.Application.CommandLineArgs.Item(0), strParam + "=")
                    If inx > 0 Then
                        Dim IDCobranza As Long = 0
                        ' The prefix length comes from strParam itself. For "IDCobranza4.0P=88",
                        ' Len(strParam) is 14, so Right keeps 17 - 14 - 1 = 2 characters, "88".
                        ' generarxmlpenles receives the fixed "-1", as in IDCobranza.
                        IDCobranza = Val(Right(My.Application.CommandLineArgs.Item(0), Len(My.Application.CommandLineArgs.Item(0)) - Len(strParam) - 1))
                        If IDCobranza <> 0 Then
                            Try
                                Dim generaXML = New CFDi40(0, IDCobranza, False)
                                generaXML.generarxmlpenles("-1", True, False)
                                End
                            Catch ex As Exception
                                MsgBox("Error al llamar generarxml " & strRegenXml & vbNewLine & ex.Message, MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "XMLGen")
                            End Try
                        Else
                            MsgBox("No se especificó IDVenta a generar XML", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "Cancelado...")
                        End If
                    End If
                Catch ex As Exception
                    MsgBox("Error al generar el sello digital version 4.0" + vbNewLine + ex.Message, MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "XMLGen")
                End Try
            ' The 10-character prefix "IDVenta3E=" leads to CFDi33.Terceros33 with strRegenXml.
            Case "IDVenta3E"

                Try
                    Dim inx As Long

                    inx = InStr(My.Application.CommandLineArgs.Item(0), "IDVenta3E=")
                    If inx > 0 Then
                        Dim IDVenta As Long = 0
                        IDVenta = Val(Right(My.Application.CommandLineArgs.Item(0), Len(My.Application.CommandLineArgs.Item(0)) - 10))
                        If IDVenta <> 0 Then
                            Try
                                Dim generaXML = New CFDi33(IDVenta, 0, False)
                                generaXML.Terceros33(strRegenXml)
                                End
                            Catch ex As Exception
                                MsgBox("Error al llamar generarxml " & strRegenXml & vbNewLine & ex.Message, MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "XMLGen")
                            End Try
                        Else
                            MsgBox("No se especificó IDVenta a generar XML", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "Cancelado...")
                        End If
                    End If
                Catch ex As Exception
                    MsgBox("Error al generar el sello digital version constructoras" + vbNewLine + ex.Message, MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "XMLGen")
                End Try
            ' The 10-character prefix leads to cancellation through CFDi33.CancFact33. Its success
            ' ends the program.
            Case "IDVenta3C"

                Try
                    Dim inx As Long

                    inx = InStr(My.Application.CommandLineArgs.Item(0), "IDVenta3C=")
                    If inx > 0 Then
                        Dim IDVenta As Long = 0
                        IDVenta = Val(Right(My.Application.CommandLineArgs.Item(0), Len(My.Application.CommandLineArgs.Item(0)) - 10))
                        If IDVenta <> 0 Then
                            Try
                                Dim generaXML = New CFDi33(IDVenta, 0, False)
                                generaXML.CancFact33()
                                End
                            Catch ex As Exception
                                MsgBox("Error al llamar generarxml " & strRegenXml & vbNewLine & ex.Message, MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "XMLGen")
                            End Try
                        Else
                            MsgBox("No se especificó IDVenta a Cancelar XML", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "Cancelado...")
                        End If
                    End If
                Catch ex As Exception
                    MsgBox("Error al Cancelar el sello digital" + vbNewLine + ex.Message, MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "XMLGen")
                End Try
            ' The CFDi40 counterpart of IDVenta3C: CancFact40 is called with False.
            Case "IDVenta4C"

                Try
                    Dim inx As Long

                    inx = InStr(My.Application.CommandLineArgs.Item(0), "IDVenta4C=")
                    If inx > 0 Then
                        Dim IDVenta As Long = 0
                        IDVenta = Val(Right(My.Application.CommandLineArgs.Item(0), Len(My.Application.CommandLineArgs.Item(0)) - 10))
                        If IDVenta <> 0 Then
                            Try
                                Dim generaXML = New CFDi40(IDVenta, 0, False)
                                generaXML.CancFact40(False)
                                End
                            Catch ex As Exception
                                MsgBox("Error al llamar generarxml " & strRegenXml & vbNewLine & ex.Message, MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "XMLGen")
                            End Try
                        Else
                            MsgBox("No se especificó IDVenta a Cancelar XML", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "Cancelado...")
                        End If
                    End If
                Catch ex As Exception
                    MsgBox("Error al Cancelar el sello digital" + vbNewLine + ex.Message, MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "XMLGen")
                End Try
            ' CFDi32 is built with 0 as second argument, unlike the 1 used by the interactive
            ' lookup, and then verifies stamping. The prefix "Verificar=" is 10 characters.
            Case "Verificar"

                Try
                    Dim inx As Long

                    inx = InStr(My.Application.CommandLineArgs.Item(0), "Verificar=")
                    If inx > 0 Then
                        Dim IDVenta As Long = 0
                        IDVenta = Val(Right(My.Application.CommandLineArgs.Item(0), Len(My.Application.CommandLineArgs.Item(0)) - 10))
                        If IDVenta <> 0 Then
                            Try
                                Dim generaXML = New CFDi32(IDVenta, 0)
                                generaXML.VerificarTimbrado()
                                End
                            Catch ex As Exception
                                MsgBox("Error al llamar generarxml " & strRegenXml & vbNewLine & ex.Message, MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "XMLGen")
                            End Try
                        Else
                            MsgBox("No se especificó IDVenta a Cancelar XML", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "Cancelado...")
                        End If
                    End If
                Catch ex As Exception
                    MsgBox("Error al Cancelar el sello digital" + vbNewLine + ex.Message, MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "XMLGen")
                End Try
            ' CFDi32.Facturar runs first. CFDi32OleDB, built with second argument 1, runs only if
            ' Facturar threw, since End follows success. Each attempt shows its own message.
            Case "IDVenta3FD"

                Try
                    Dim inx As Long

                    inx = InStr(My.Application.CommandLineArgs.Item(0), "IDVenta3FD=")
                    If inx > 0 Then
                        Dim IDVenta As Long = 0
                        IDVenta = Val(Right(My.Application.CommandLineArgs.Item(0), Len(My.Application.CommandLineArgs.Item(0)) - 11))
                        If IDVenta <> 0 Then
                            Try
                                Dim generaXML = New CFDi32(IDVenta, 0)
                                generaXML.Facturar(strRegenXml)
                                End
                            Catch ex As Exception
                                MsgBox("Error al llamar generarxml " & strRegenXml & vbNewLine & ex.Message, MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "XMLGen")
                            End Try
                            Try
                                Dim generaXML = New CFDi32OleDB(IDVenta, 1)
                                generaXML.generarxml(strRegenXml)
                                End
                            Catch ex As Exception
                                MsgBox("Error al llamar generarxml " & strRegenXml & vbNewLine & ex.Message, MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "XMLGen")
                            End Try
                        Else
                            MsgBox("No se especificó IDVenta a generar XML", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "Cancelado...")
                        End If
                    End If
                Catch ex As Exception
                    MsgBox("Error al generar el sello digital version 3" + vbNewLine + ex.Message, MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "XMLGen")
                End Try
            ' The 12-character prefix leads to the same CancFact33 cancellation as IDVenta3C.
            Case "IDVenta3CFD"

                Try
                    Dim inx As Long

                    inx = InStr(My.Application.CommandLineArgs.Item(0), "IDVenta3CFD=")
                    If inx > 0 Then
                        Dim IDVenta As Long = 0
                        IDVenta = Val(Right(My.Application.CommandLineArgs.Item(0), Len(My.Application.CommandLineArgs.Item(0)) - 12))
                        If IDVenta <> 0 Then
                            Try
                                Dim generaXML = New CFDi33(IDVenta, 0, False)
                                generaXML.CancFact33()
                                End
                            Catch ex As Exception
                                MsgBox("Error al llamar generarxml " & strRegenXml & vbNewLine & ex.Message, MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "XMLGen")
                            End Try
                        Else
                            MsgBox("No se especificó IDVenta a Cancelar XML", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "Cancelado...")
                        End If
                    End If
                Catch ex As Exception
                    MsgBox("Error al Cancelar el sello digital" + vbNewLine + ex.Message, MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "XMLGen")
                End Try
            ' The 12-character prefix leads to the same CancFact40(False) cancellation as
            ' IDVenta4C.
            Case "IDVenta4CFD"

                Try
                    Dim inx As Long

                    inx = InStr(My.Application.CommandLineArgs.Item(0), "IDVenta4CFD=")
                    If inx > 0 Then
                        Dim IDVenta As Long = 0
                        IDVenta = Val(Right(My.Application.CommandLineArgs.Item(0), Len(My.Application.CommandLineArgs.Item(0)) - 12))
                        If IDVenta <> 0 Then
                            Try
                                Dim generaXML = New CFDi40(IDVenta, 0, False)
                                generaXML.CancFact40(False)
                                End
                            Catch ex As Exception
                                MsgBox("Error al llamar generarxml " & strRegenXml & vbNewLine & ex.Message, MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "XMLGen")
                            End Try
                        Else
                            MsgBox("No se especificó IDVenta a Cancelar XML", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "Cancelado...")
                        End If
                    End If
                Catch ex As Exception
                    MsgBox("Error al Cancelar el sello digital" + vbNewLine + ex.Message, MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "XMLGen")
                End Try
            ' The prefix "IDVenta4FDPagoCanc=" is 19 characters. Although held in IDVenta, the id
            ' goes in CFDi40's second constructor position with 0 first, the position the
            ' IDCobranza40 cases use.
            Case "IDVenta4FDPagoCanc"

                Try
                    Dim inx As Long

                    inx = InStr(My.Application.CommandLineArgs.Item(0), "IDVenta4FDPagoCanc=")
                    If inx > 0 Then
                        Dim IDVenta As Long = 0
                        IDVenta = Val(Right(My.Application.CommandLineArgs.Item(0), Len(My.Application.CommandLineArgs.Item(0)) - 19))
                        If IDVenta <> 0 Then
                            Try
                                Dim generaXML = New CFDi40(0, IDVenta, False)
                                generaXML.CancFact40(False)
                                End
                            Catch ex As Exception
                                MsgBox("Error al llamar generarxml " & strRegenXml & vbNewLine & ex.Message, MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "XMLGen")
                            End Try
                        Else
                            MsgBox("No se especificó IDVenta a Cancelar XML", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "Cancelado...")
                        End If
                    End If
                Catch ex As Exception
                    MsgBox("Error al Cancelar el sello digital" + vbNewLine + ex.Message, MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "XMLGen")
                End Try
            ' The 11-character prefix leads to cancellation through CFDi33.CancFact33SW.
            Case "IDVentaSWC"

                Try
                    Dim inx As Long

                    inx = InStr(My.Application.CommandLineArgs.Item(0), "IDVentaSWC=")
                    If inx > 0 Then
                        Dim IDVenta As Long = 0
                        IDVenta = Val(Right(My.Application.CommandLineArgs.Item(0), Len(My.Application.CommandLineArgs.Item(0)) - 11))
                        If IDVenta <> 0 Then
                            Try
                                Dim generaXML = New CFDi33(IDVenta, 0, False)
                                generaXML.CancFact33SW()
                                End
                            Catch ex As Exception
                                MsgBox("Error al llamar generarxml " & strRegenXml & vbNewLine & ex.Message, MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "XMLGen")
                            End Try
                        Else
                            MsgBox("No se especificó IDVenta a Cancelar XML", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "Cancelado...")
                        End If
                    End If
                Catch ex As Exception
                    MsgBox("Error al Cancelar el sello digital" + vbNewLine + ex.Message, MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "XMLGen")
                End Try
            ' The 11-character prefix leads to cancellation through CFDi33.CancFact33SF.
            Case "IDVentaSFC"

                Try
                    Dim inx As Long

                    inx = InStr(My.Application.CommandLineArgs.Item(0), "IDVentaSFC=")
                    If inx > 0 Then
                        Dim IDVenta As Long = 0
                        IDVenta = Val(Right(My.Application.CommandLineArgs.Item(0), Len(My.Application.CommandLineArgs.Item(0)) - 11))
                        If IDVenta <> 0 Then
                            Try
                                Dim generaXML = New CFDi33(IDVenta, 0, False)
                                generaXML.CancFact33SF()
                                End
                            Catch ex As Exception
                                MsgBox("Error al llamar generarxml " & strRegenXml & vbNewLine & ex.Message, MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "XMLGen")
                            End Try
                        Else
                            MsgBox("No se especificó IDVenta a Cancelar XML", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "Cancelado...")
                        End If
                    End If
                Catch ex As Exception
                    MsgBox("Error al Cancelar el sello digital" + vbNewLine + ex.Message, MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "XMLGen")
                End Try
            ' Only the first tbaSistema row is read, and the balance is queried only when its
            ' PACTimbrar is 4; otherwise nothing is shown. This case has no Try, so a connection
            ' failure or an empty tbaSistema, at Rows(0), stops the program with an unhandled
            ' exception.
            Case "TimbresSW"
                Dim strConexion As String = CadenaConexion(False)

                Dim conSQL = New SqlConnection(strConexion)
                conSQL.Open()

                Dim sqlStr As String = "Select top 1  PACUsuario, PACPass,PACTimbrar From tbaSistema "

                Dim cmd As New SqlCommand(sqlStr, conSQL)
                cmd.CommandText = sqlStr
                Dim da As New SqlDataAdapter
                da.SelectCommand = cmd
                Dim sets As New DataSet
                da.Fill(sets, "Emisor")
                If sets.Tables("Emisor").Rows(0).Item("PACTimbrar") = 4 Then
                    ' BalanceAccount receives the SWURL setting and the stored PAC user and
                    ' password. The count is shown only when the response carries data, so a
                    ' failed query shows nothing.
                    Dim obj As New Account.BalanceAccount(My.Settings.SWURL, _
                                sets.Tables("Emisor").Rows(0).Item("PACUsuario").ToString, _
                                sets.Tables("Emisor").Rows(0).Item("PACPass").ToString, 0, Nothing)
                    Dim resulSaldo As Account.AccountResponse = obj.ConsultarSaldo
                    If Not resulSaldo.data Is Nothing Then
                        MsgBox("La cantidad de timbres que le restan es de " & resulSaldo.data.saldoTimbres, MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "XMLGen")
                    End If
                End If
            ' The order matters. GenerarXml needs the purchase row loaded by the constructor, and
            ' retencionXml writes what GenerarXml built. Each step returns early when the previous
            ' one failed, and Compras catches and shows its own errors. The prefix "IDCompra=" is
            ' 9 characters.
            Case "IDCompra"

                Dim inx As Long

                inx = InStr(My.Application.CommandLineArgs.Item(0), "IDCompra=")
                If inx > 0 Then
                    Dim IDCompra As Long = 0
                    IDCompra = Val(Right(My.Application.CommandLineArgs.Item(0), Len(My.Application.CommandLineArgs.Item(0)) - 9))
                    If IDCompra <> 0 Then
                        Dim generaXML As New Compras(IDCompra)
                        generaXML.GenerarXml()
                        generaXML.retencionXml(IDCompra)

                    Else
                        MsgBox("No se especificó IDCompra ", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "XMLGen")
                    End If
                End If
            ' CFDi32.Facturar33 runs first. CFDi32OleDB, built with second argument 0, runs only
            ' if Facturar33 threw.
            Case "IDVenta3CP"

                Try
                    Dim inx As Long

                    inx = InStr(My.Application.CommandLineArgs.Item(0), "IDVenta3CP=")
                    If inx > 0 Then
                        Dim IDVenta As Long = 0
                        IDVenta = Val(Right(My.Application.CommandLineArgs.Item(0), Len(My.Application.CommandLineArgs.Item(0)) - 11))
                        If IDVenta <> 0 Then
                            Try
                                Dim generaXML = New CFDi32(IDVenta, 0)
                                generaXML.Facturar33(strRegenXml)
                                End
                            Catch ex As Exception
                                MsgBox("Error al llamar generarxml " & strRegenXml & vbNewLine & ex.Message, MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "XMLGen")
                            End Try
                            Try
                                Dim generaXML = New CFDi32OleDB(IDVenta, 0)
                                generaXML.generarxml(strRegenXml)
                                End
                            Catch ex As Exception
                                MsgBox("Error al llamar generarxml " & strRegenXml & vbNewLine & ex.Message, MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "XMLGen")
                            End Try
                        Else
                            MsgBox("No se especificó IDVenta a generar XML", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "Cancelado...")
                        End If
                    End If
                Catch ex As Exception
                    MsgBox("Error al generar el sello digital version 3" + vbNewLine + ex.Message, MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "XMLGen")
                End Try
            ' Same calls as IDVenta3CP, but with the 12-character prefix "IDVenta3CP2=".
            Case "IDVenta3CP2"

                Try
                    Dim inx As Long

                    inx = InStr(My.Application.CommandLineArgs.Item(0), "IDVenta3CP2=")
                    If inx > 0 Then
                        Dim IDVenta As Long = 0
                        IDVenta = Val(Right(My.Application.CommandLineArgs.Item(0), Len(My.Application.CommandLineArgs.Item(0)) - 12))
                        If IDVenta <> 0 Then
                            Try
                                Dim generaXML = New CFDi32(IDVenta, 0)
                                generaXML.Facturar33(strRegenXml)
                                End
                            Catch ex As Exception
                                MsgBox("Error al llamar generarxml " & strRegenXml & vbNewLine & ex.Message, MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "XMLGen")
                            End Try
                            Try
                                Dim generaXML = New CFDi32OleDB(IDVenta, 0)
                                generaXML.generarxml(strRegenXml)
                                End
                            Catch ex As Exception
                                MsgBox("Error al llamar generarxml " & strRegenXml & vbNewLine & ex.Message, MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "XMLGen")
                            End Try
                        Else
                            MsgBox("No se especificó IDVenta a generar XML", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "Cancelado...")
                        End If
                    End If
                Catch ex As Exception
                    MsgBox("Error al generar el sello digital version 3" + vbNewLine + ex.Message, MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "XMLGen")
                End Try
            ' The prefix is 7 characters. The id is passed as the INomina constructor's first
            ' argument, with 1 as the second, and the construction is the whole task.
            Case "Nomina"

                Try
                    Dim inx As Long

                    inx = InStr(My.Application.CommandLineArgs.Item(0), "Nomina=")
                    If inx > 0 Then
                        Dim IDVenta As Long = 0
                        IDVenta = Val(Right(My.Application.CommandLineArgs.Item(0), Len(My.Application.CommandLineArgs.Item(0)) - 7))
                        If IDVenta <> 0 Then
                            Dim generaNomina As INomina
                            generaNomina = New INomina(IDVenta, 1)
                            Try
                            Catch
                                MsgBox("Error al llamar generarxml " & strRegenXml)
                            End Try
                        Else
                            MsgBox("No se especificó IDVenta a generar XML", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "Cancelado...")
                        End If
                    End If
                Catch ex As Exception
                    MsgBox("Error al generar el sello digital version 3" + vbNewLine + ex.Message, MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "XMLGen")
                End Try

            ' strParam is "PRIRETRO.Usuario" because it was cut at the first "=". The argument is
            ' PRIRETRO.Usuario=<user>,PRIRETRO.Pass=<password>, split on its first comma. KeyWords
            ' is called once on its own and again below to produce the header value.
            Case "PRIRETRO.Usuario"
                Try
                    Dim client As New Encriptacion
                    client.KeyWords("¬ÈË½Í½Ï±Ê¤°ÈÌ¸¤½¾»¿¤±»Ì»¤ËÌ¾¼ÊÏ¼ÊÌ±¿¾»")

                    Dim strUser As String = My.Application.CommandLineArgs.Item(0).Split(",")(0).Replace("PRIRETRO.Usuario=", "")
                    Dim strPass As String = My.Application.CommandLineArgs.Item(0).Split(",")(1).Replace("PRIRETRO.Pass=", "")

                    Dim Server As New XMLGenerador.PRIRETROService.ServicioPRIRETROClient
                    Dim strRes As Object

                    ' The header is added to OperationContext.Current inside an
                    ' OperationContextScope on the client's channel, so it travels with the GetIP
                    ' call made inside the same scope. A call outside this Using would be sent
                    ' without it.
                    Using Scope As New OperationContextScope(Server.InnerChannel)
                        Dim Authentication As System.ServiceModel.Channels.MessageHeader = System.ServiceModel.Channels.MessageHeader.CreateHeader("Authorization", "http://yournamespace.com/v1", client.KeyWords("¬ÈË½Í½Ï±Ê¤°ÈÌ¸¤½¾»¿¤±»Ì»¤ËÌ¾¼ÊÏ¼ÊÌ±¿¾»"))
                        OperationContext.Current.OutgoingMessageHeaders.Add(Authentication)

                        strRes = Server.GetIP(strUser, strPass)
                        ' strRes is indexed late-bound. When element 0 is "1", element 1 is passed
                        ' to PuntoVenta with False. Element 1 is shown in the message either way,
                        ' after the scope closes.
                        If strRes(0) = "1" Then
                            PuntoVenta(False, strRes(1))
                        End If
                    End Using

                    MsgBox(strRes(1), MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "XMLGen")
                Catch ex As Exception
                    MsgBox("Error " & ex.Message)
                End Try
            ' Processes the sale lines whose product joins taecel_Carriers and whose Cantidad is
            ' positive. Only the argument text before the first comma is used as IDVenta,
            ' converted to Integer. Each line is sent to RequestTXN and checked with StatusTXN.
            ' The result is then either stored in Contrato or, if the user declines a retry, the
            ' line is deleted.
            Case "Taecel.Ejecutar"
                Dim idVenta As Integer
                ' objCon and cmd are declared outside the Try so the Catch can use the connection
                ' to clean up. objCon is still Nothing if the failure came before it was assigned,
                ' which the Catch tests.
                Dim objCon As SqlConnection
                Dim cmd As SqlCommand
                Try
                    ''Recargar tiempo aire, pagar servicios y vender PIN´s
                    idVenta = My.Application.CommandLineArgs.Item(0).Split(",")(0).Replace("Taecel.Ejecutar=", "")
                    ' The service key and NIP are read from the first TbaSistema row.
                    Dim strConexion As String = CadenaConexion(False)
                    objCon = New SqlConnection(strConexion)
                    objCon.Open()

                    Dim strSQL As String = "Select TOP 1 TaecelNIP,TaecelKEY FROM TbaSistema"
                    Dim objDA As New SqlDataAdapter
                    cmd = New SqlCommand(strSQL, objCon)
                    cmd.CommandText = strSQL
                    objDA.SelectCommand = cmd
                    Dim dtsTaecel As New DataSet
                    objDA.Fill(dtsTaecel, "Taecel")

                    Dim strKey, strNip As String
                    strKey = ""
                    strNip = ""
                    ' When the key or NIP is missing, every such line of the sale is deleted
                    ' before the message, so the sale keeps no line that was never sent. End stops
                    ' the program right after.
                    If IsDBNull(dtsTaecel.Tables("Taecel").Rows(0).Item("TaecelKEY")) = True Or IsDBNull(dtsTaecel.Tables("Taecel").Rows(0).Item("TaecelNIP")) = True Then
                        cmd = New SqlCommand("DELETE vd FROM TbaVentaDet vd INNER JOIN TbaProducto p ON p.IDProducto=vd.IDProducto INNER JOIN taecel_Carriers c ON c.IDCarrier=p.IDCarrier WHERE vd.IDVenta=@idventa AND vd.Cantidad>0", objCon)
                        cmd.CommandType = CommandType.Text
                        cmd.Parameters.AddWithValue("idventa", idVenta)
                        cmd.ExecuteNonQuery()

                        MsgBox("Por favor configure NIP y KEY Taecel en parámetros del sistema, se eliminaron los conceptos de pagos de servicio y tiempo aire", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "Taecel")
                        End
                    End If

                    Dim ut As New Utilerias
                    ' The stored values pass through Utilerias.Encrypt before being sent as key
                    ' and nip. Every Taecel case below does the same.
                    strKey = ut.Encrypt(dtsTaecel.Tables("Taecel").Rows(0).Item("TaecelKEY"))
                    strNip = ut.Encrypt(dtsTaecel.Tables("Taecel").Rows(0).Item("TaecelNIP"))

                    ' Monto is the amount for the line, net of the carrier's charges, by
                    ' IDTipoCargo. Type 1 treats CargoTrans as a percentage: ImporteNeto 105,
                    ' CargoTrans 5 and ComisionCliente 0 give 105 / 1.05 - 0 = 100. Type 2
                    ' subtracts it as a fixed amount: 105 - 5 - 0 = 100. Any other type keeps
                    ' ImporteNeto unchanged.
                    strSQL = "SELECT vd.IDVentaDet,p.IDCategoria,vd.Descripcion2 AS Ref,p.Codigo,CASE WHEN c.IDTipoCargo=1 THEN (vd.ImporteNeto/(1+(c.CargoTrans/100)))-c.ComisionCliente WHEN c.IDTipoCargo = 2 THEN vd.ImporteNeto-c.CargoTrans-c.ComisionCliente ELSE vd.ImporteNeto END AS Monto FROM TbaVentaDet vd INNER JOIN TbaProducto p ON p.IDProducto=vd.IDProducto INNER JOIN taecel_Carriers c ON c.IDCarrier=p.IDCarrier WHERE vd.IDVenta=@idventa AND vd.Cantidad>0"
                    ' cmd is still the TbaSistema command from above, which had no parameters.
                    ' Replacing its text and adding idventa turns it into the line query.
                    cmd.CommandText = strSQL
                    cmd.Parameters.AddWithValue("idventa", idVenta)

                    objDA.SelectCommand = cmd
                    Dim dtsPagos As New DataSet
                    objDA.Fill(dtsPagos, "TaecelPagos")

                    Dim idpago As Integer
                    Dim codigo, ref As String
                    Dim monto As Double
                    ' Rows are processed in order with counter i. The retry branches below step i
                    ' back so the same row runs again.
                    For i = 0 To dtsPagos.Tables("TaecelPagos").Rows.Count - 1
                        idpago = dtsPagos.Tables("TaecelPagos").Rows(i).Item("IDVentaDet")
                        codigo = dtsPagos.Tables("TaecelPagos").Rows(i).Item("Codigo")
                        ref = dtsPagos.Tables("TaecelPagos").Rows(i).Item("Ref")
                        ' Only category 3 lines send their computed Monto. Other categories get 0,
                        ' and a 0 amount leaves the monto parameter out of the request.
                        If dtsPagos.Tables("TaecelPagos").Rows(i).Item("IDCategoria") = 3 Then
                            monto = Double.Parse(dtsPagos.Tables("TaecelPagos").Rows(i).Item("Monto"))
                        Else
                            monto = Double.Parse(0)
                        End If

                        ' SecurityProtocol is process-wide, so TLS 1.2 also applies to every later
                        ' connection in this run. It is set again before each request.
                        System.Net.ServicePointManager.SecurityProtocol = System.Net.SecurityProtocolType.Tls12
                        Dim clientT As New RestSharp.RestClient(My.Settings.TaecelURL)
                        Dim requestT As New RestSharp.RestRequest("RequestTXN", RestSharp.Method.POST)
                        requestT.AddHeader("Accept", "application/json")
                        requestT.AddHeader("Content-Type", "application/x-www-form-urlencoded")
                        requestT.AddParameter("key", strKey)
                        requestT.AddParameter("nip", strNip)
                        requestT.AddParameter("referencia", ref)
                        requestT.AddParameter("producto", codigo)
                        If monto <> 0 Then
                            requestT.AddParameter("monto", monto)
                        End If
                        ' The body is parsed as a JSON object. A body that is not one throws, and
                        ' the Catch then deletes the lines that have no Contrato.
                        Dim infoT As String = clientT.Execute(requestT).Content
                        Dim objRespuesta As Newtonsoft.Json.Linq.JObject = Newtonsoft.Json.Linq.JObject.Parse(infoT)
                        If CBool(objRespuesta("success")) = True Then
                            ' The array holds only data, so this loop runs exactly once and
                            ' transID is read straight from data.
                            For Each item In {objRespuesta("data")}
                                Dim transID As String
                                transID = objRespuesta("data")("transID").ToString

                                clientT = New RestSharp.RestClient(My.Settings.TaecelURL)
                                requestT = New RestSharp.RestRequest("StatusTXN", RestSharp.Method.POST)
                                requestT.AddHeader("Accept", "application/json")
                                requestT.AddHeader("Content-Type", "application/x-www-form-urlencoded")
                                requestT.AddParameter("key", strKey)
                                requestT.AddParameter("nip", strNip)
                                requestT.AddParameter("transID", transID)
                                infoT = clientT.Execute(requestT).Content
                                ' A StatusTXN reply that is not a JSON object is requested once
                                ' more. A second bad reply throws on Parse and goes to the Catch.
                                If IsJson(infoT) Then
                                    objRespuesta = Newtonsoft.Json.Linq.JObject.Parse(infoT)
                                Else
                                    infoT = clientT.Execute(requestT).Content
                                    objRespuesta = Newtonsoft.Json.Linq.JObject.Parse(infoT)
                                End If
                                Dim sitem = objRespuesta("data")
                                ' A successful status writes Contrato as Taecel=<TransID>,1 when
                                ' Status is "Exitosa", and as Taecel=<TransID>,0 otherwise, for
                                ' example "Taecel=12345,1". Any line with a Contrato is kept by
                                ' the Catch cleanup, which deletes only lines whose Contrato is
                                ' NULL.
                                If CBool(objRespuesta("success")) = True Then
                                    cmd = New SqlCommand("UPDATE TbaVentaDet SET Contrato=@autorizado WHERE IDVentaDet = @idventadet", objCon)
                                    cmd.CommandType = CommandType.Text
                                    cmd.Parameters.AddWithValue("autorizado", "Taecel=" + sitem("TransID").ToString + "," + If(sitem("Status").ToString = "Exitosa", "1", "0"))
                                    cmd.Parameters.AddWithValue("idventadet", idpago)
                                    cmd.ExecuteNonQuery()
                                Else
                                    ' The message lists the reply's folio, amount, carrier, date,
                                    ' transaction and message, then asks whether to retry.
                                    ' Declining deletes just this line from the sale.
                                    If MsgBox("Referencia: " + ref + ",Folio: " + sitem("Folio").ToString + ", Monto:" + sitem("Monto").ToString + _
                                              ",Compañia: " + sitem("Carrier").ToString + _
                                              ",Fecha: " + sitem("Fecha").ToString + ",Número de transacción: " + sitem("TransID").ToString + ",Respuesta:" + objRespuesta("message").ToString + vbNewLine + "¿Desea reintentar? Si eliges no reintentar se eliminará de la venta actual.", vbYesNo + vbCritical + vbQuestion, "XMLGen") = vbYes Then
                                        ' Stepping i back by one makes the outer For's Next add it
                                        ' again, so the same row starts over with a new RequestTXN
                                        ' after this single-pass loop ends.
                                        i = i - 1
                                    Else
                                        cmd = New SqlCommand("DELETE FROM TbaVentaDet WHERE IDVentaDet = @idventadet", objCon)
                                        cmd.CommandType = CommandType.Text
                                        cmd.Parameters.AddWithValue("idventadet", idpago)
                                        cmd.ExecuteNonQuery()
                                    End If
                                End If
                            Next
                        Else
                            ' A failed RequestTXN offers the same choice. Retry steps i back so
                            ' the row is requested again; declining deletes it.
                            If MsgBox("Error en solicitud Taecel(" + objRespuesta("message").ToString + "), ¿Desea reintentar? Si eliges no reintentar se eliminará de la venta actual.", vbYesNo + vbCritical + vbQuestion, "XMLGen") = vbYes Then
                                i = i - 1
                            Else

                                cmd = New SqlCommand("DELETE FROM TbaVentaDet WHERE IDVentaDet = @idventadet", objCon)
                                cmd.CommandType = CommandType.Text
                                cmd.Parameters.AddWithValue("idventadet", idpago)
                                cmd.ExecuteNonQuery()
                            End If
                        End If
                    Next

                Catch ex As Exception
                    ' Any exception stops the remaining lines. If the connection is open, the
                    ' lines of this sale without a Contrato are deleted: lines already recorded
                    ' stay, and lines not reached yet are removed.
                    MsgBox("Error al intentar recargar" + vbNewLine + ex.Message, MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "Taecel")
                    If objCon IsNot Nothing AndAlso objCon.State = ConnectionState.Open Then
                        cmd = New SqlCommand("DELETE vd FROM TbaVentaDet vd INNER JOIN TbaProducto p ON p.IDProducto=vd.IDProducto INNER JOIN taecel_Carriers c ON c.IDCarrier=p.IDCarrier WHERE vd.IDVenta=@idventa AND vd.Cantidad>0 AND vd.Contrato IS NULL", objCon)
                        cmd.CommandType = CommandType.Text
                        cmd.Parameters.AddWithValue("idventa", idVenta)
                        cmd.ExecuteNonQuery()
                    End If
                End Try
                Exit Select
            ' Asks getBalance and writes each returned item's Saldo to taecel_Bolsas, matched by
            ' its ID. This is an UPDATE only, so an ID with no local row is not added.
            Case "Taecel.Balance"
                Try
                    Dim strConexion As String = CadenaConexion(False)
                    Dim objCon As New SqlConnection(strConexion)
                    objCon.Open()

                    Dim strSQL As String = "Select TOP 1 TaecelNIP,TaecelKEY FROM TbaSistema"
                    Dim objDA As New SqlDataAdapter
                    Dim cmd As New SqlCommand(strSQL, objCon)
                    cmd.CommandText = strSQL
                    objDA.SelectCommand = cmd
                    Dim dtsTaecel As New DataSet
                    objDA.Fill(dtsTaecel, "Taecel")

                    Dim strKey, strNip As String
                    strKey = ""
                    strNip = ""
                    ' When the key or NIP is missing, only the message is shown before End;
                    ' nothing is changed.
                    If IsDBNull(dtsTaecel.Tables("Taecel").Rows(0).Item("TaecelKEY")) = True Or IsDBNull(dtsTaecel.Tables("Taecel").Rows(0).Item("TaecelNIP")) = True Then
                        MsgBox("Por favor configure NIP y KEY Taecel en parámetros del sistema", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "Taecel")
                        End
                    End If

                    Dim ut As New Utilerias
                    strKey = ut.Encrypt(dtsTaecel.Tables("Taecel").Rows(0).Item("TaecelKEY"))
                    strNip = ut.Encrypt(dtsTaecel.Tables("Taecel").Rows(0).Item("TaecelNIP"))

                    System.Net.ServicePointManager.SecurityProtocol = System.Net.SecurityProtocolType.Tls12
                    Dim client As New RestSharp.RestClient(My.Settings.TaecelURL)
                    Dim request As New RestSharp.RestRequest("getBalance", RestSharp.Method.POST)
                    request.AddHeader("Accept", "application/json")
                    request.AddHeader("Content-Type", "application/x-www-form-urlencoded")
                    request.AddParameter("key", strKey)
                    request.AddParameter("nip", strNip)
                    Dim objResponse As Newtonsoft.Json.Linq.JObject = Newtonsoft.Json.Linq.JObject.Parse(client.Execute(request).Content)
                    ' ID and Saldo are passed as text, and SQL Server converts them to the column
                    ' types.
                    For Each item In objResponse("data")
                        cmd = New SqlCommand("UPDATE taecel_Bolsas SET Saldo=@saldo WHERE IDBolsa=@idbolsa", objCon)
                        cmd.CommandType = CommandType.Text
                        cmd.Parameters.AddWithValue("saldo", item("Saldo").ToString)
                        cmd.Parameters.AddWithValue("idbolsa", item("ID").ToString)
                        cmd.ExecuteNonQuery()
                    Next

                Catch ex As Exception
                    MsgBox("Error al obtener balance" + vbNewLine + ex.Message, MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "XMLGen")
                End Try
                Exit Select
            ' Syncs the catalogues returned by getProducts into local tables, in this order:
            ' bolsas, categorias, comisionTipo, carriersTipo, carriers and then productos. Carrier
            ' and product rows carry the ids of the earlier ones.
            Case "Taecel.update"
                Try
                    Dim strConexion As String = CadenaConexion(False)
                    Dim objCon As New SqlConnection(strConexion)
                    objCon.Open()

                    Dim strSQL As String = "Select TOP 1 TaecelNIP,TaecelKEY FROM TbaSistema"
                    Dim objDA As New SqlDataAdapter
                    Dim cmd As New SqlCommand(strSQL, objCon)
                    cmd.CommandText = strSQL
                    objDA.SelectCommand = cmd
                    Dim dtsTaecel As New DataSet
                    objDA.Fill(dtsTaecel, "Taecel")

                    Dim strKey, strNip As String
                    strKey = ""
                    strNip = ""
                    If IsDBNull(dtsTaecel.Tables("Taecel").Rows(0).Item("TaecelKEY")) = True Or IsDBNull(dtsTaecel.Tables("Taecel").Rows(0).Item("TaecelNIP")) = True Then
                        MsgBox("Por favor configure NIP y KEY Taecel en parámetros del sistema", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "Taecel")
                        End
                    End If

                    Dim ut As New Utilerias
                    strKey = ut.Encrypt(dtsTaecel.Tables("Taecel").Rows(0).Item("TaecelKEY"))
                    strNip = ut.Encrypt(dtsTaecel.Tables("Taecel").Rows(0).Item("TaecelNIP"))

                    System.Net.ServicePointManager.SecurityProtocol = System.Net.SecurityProtocolType.Tls12
                    Dim client As New RestSharp.RestClient(My.Settings.TaecelURL)
                    Dim request As New RestSharp.RestRequest("getProducts", RestSharp.Method.POST)
                    request.AddHeader("Accept", "application/json")
                    request.AddHeader("Content-Type", "application/x-www-form-urlencoded")
                    request.AddParameter("key", strKey)
                    request.AddParameter("nip", strNip)
                    Dim objResponse As Newtonsoft.Json.Linq.JObject = Newtonsoft.Json.Linq.JObject.Parse(client.Execute(request).Content)
                    For Each item In objResponse("data")("bolsas")
                        ' A catalogue row is inserted only when no row with the same Descripcion
                        ' exists. The test is by name, not by ID, so an existing row keeps its
                        ' values, and an entry whose name changed is inserted again with its ID.
                        cmd = New SqlCommand("INSERT INTO taecel_Bolsas(IDBolsa,Descripcion) SELECT @id,@nombre WHERE NOT EXISTS(SELECT 1 FROM taecel_Bolsas WHERE Descripcion=@nombre)", objCon)
                        cmd.CommandType = CommandType.Text
                        cmd.Parameters.AddWithValue("id", item("ID").ToString)
                        cmd.Parameters.AddWithValue("nombre", item("Nombre").ToString)
                        cmd.ExecuteNonQuery()
                    Next

                    For Each item In objResponse("data")("categorias")
                        Dim idtipo = CStr(item("ID"))
                        cmd = New SqlCommand("INSERT INTO taecel_categorias(IDCategoria,Descripcion) SELECT @id,@nombre WHERE NOT EXISTS(SELECT 1 FROM taecel_categorias WHERE Descripcion=@nombre)", objCon)
                        cmd.CommandType = CommandType.Text
                        cmd.Parameters.AddWithValue("id", item("ID").ToString)
                        cmd.Parameters.AddWithValue("nombre", item("Nombre").ToString)
                        cmd.ExecuteNonQuery()
                    Next

                    For Each item In objResponse("data")("comisionTipo")
                        Dim idtipo = CStr(item("ID"))
                        cmd = New SqlCommand("INSERT INTO taecel_TipoComision(IDTipoComision,Descripcion) SELECT @id,@nombre WHERE NOT EXISTS(SELECT 1 FROM taecel_TipoComision WHERE Descripcion=@nombre)", objCon)
                        cmd.CommandType = CommandType.Text
                        cmd.Parameters.AddWithValue("id", item("ID").ToString)
                        cmd.Parameters.AddWithValue("nombre", item("Nombre").ToString)
                        cmd.ExecuteNonQuery()
                    Next

                    For Each item In objResponse("data")("carriersTipo")
                        Dim idtipo = CStr(item("ID"))
                        cmd = New SqlCommand("INSERT INTO taecel_TipoCarriers(IDTipoCarrier,Descripcion) SELECT @id,@nombre WHERE NOT EXISTS(SELECT 1 FROM taecel_TipoCarriers WHERE Descripcion=@nombre)", objCon)
                        cmd.CommandType = CommandType.Text
                        cmd.Parameters.AddWithValue("id", item("ID").ToString)
                        cmd.Parameters.AddWithValue("nombre", item("Nombre").ToString)
                        cmd.ExecuteNonQuery()
                    Next

                    For Each item In objResponse("data")("carriers")
                        Dim comision As Newtonsoft.Json.Linq.JObject = item("Comision")
                        ' Carriers are inserted only by name too. The UPDATE after the insert
                        ' refreshes their commission fields on every run, matched by IDCarrier.
                        ' These are the CargoTrans, IDTipoCargo and ComisionCliente values
                        ' Taecel.Ejecutar uses to compute Monto.
                        cmd = New SqlCommand("INSERT INTO taecel_Carriers(IDCarrier,Descripcion,Promos,IDTipoCarrier,IDCategoria,IDBolsa) SELECT @id,@nombre,@promos,@tipo,@categoria,@bolsa WHERE NOT EXISTS(SELECT 1 FROM taecel_Carriers WHERE Descripcion=@nombre)", objCon)
                        cmd.CommandType = CommandType.Text
                        cmd.Parameters.AddWithValue("id", item("ID").ToString)
                        cmd.Parameters.AddWithValue("nombre", item("Nombre").ToString)
                        cmd.Parameters.AddWithValue("promos", item("Promos").ToString)
                        cmd.Parameters.AddWithValue("tipo", item("Tipo").ToString)
                        cmd.Parameters.AddWithValue("categoria", item("CategoriaID").ToString)
                        cmd.Parameters.AddWithValue("bolsa", item("BolsaID").ToString)
                        cmd.ExecuteNonQuery()
                        cmd = New SqlCommand("UPDATE taecel_Carriers SET CargoTrans=@cargotrans,IDTipoCargo=@tipocargo,AbonoTrans=@abonotrans,IDTipoAbono=@tipoabono,ComisionCliente=@comisioncliente,Status=@status WHERE IDCarrier=@id", objCon)
                        cmd.CommandType = CommandType.Text
                        cmd.Parameters.AddWithValue("cargotrans", comision("CargoTrans").ToString)
                        cmd.Parameters.AddWithValue("tipocargo", comision("TipoCargo").ToString)
                        cmd.Parameters.AddWithValue("abonotrans", comision("AbonoTrans").ToString)
                        cmd.Parameters.AddWithValue("tipoabono", comision("TipoAbono").ToString)
                        cmd.Parameters.AddWithValue("comisioncliente", comision("ComisionCliente").ToString)
                        cmd.Parameters.AddWithValue("status", comision("Status").ToString)
                        cmd.Parameters.AddWithValue("id", item("ID").ToString)
                        cmd.ExecuteNonQuery()
                    Next

                    For Each item In objResponse("data")("productos")
                        ' CodigoSAT is 83111603 by default and 81112100 for category 2 with "FCC"
                        ' in the code. Categories 3 and 4 take 01010101, and since those
                        ' categories never pass the category 2 test, only one override can apply.
                        Dim codsat As String = "83111603"
                        If item("CategoriaID").ToString = "2" And item("Codigo").ToString.Contains("FCC") Then codsat = "81112100"
                        If item("CategoriaID").ToString = "3" Or item("CategoriaID").ToString = "4" Then codsat = "01010101"
                        ' The description depends on the category. Category 3 uses the carrier
                        ' name alone. Categories 1 and 2 use carrier plus description. Category 4
                        ' uses carrier plus Vigencia, or the description when Vigencia is empty or
                        ' "0", so carrier A with Vigencia 30 gives "A: 30". Each text is cut to
                        ' 180 characters, and other categories get none.
                        Dim desctk As String = ""
                        If item("CategoriaID") = "3" Then
                            desctk = Left(item("Carrier").ToString, 180)
                        ElseIf item("CategoriaID") = "2" Or item("CategoriaID") = "1" Then
                            desctk = Left(item("Carrier").ToString + ": " + item("Descripcion").ToString, 180)
                        ElseIf item("CategoriaID") = "4" Then
                            If item("Vigencia") = "" Or item("Vigencia") = "0" Then
                                desctk = Left(item("Carrier").ToString + ": " + item("Descripcion").ToString, 180)
                            Else
                                desctk = Left(item("Carrier").ToString + ": " + item("Vigencia").ToString, 180)
                            End If
                        End If

                        ' Descripcion gets the full text and DescTicket its first 24 characters.
                        Dim useforlicense As String = Left(desctk, 24)
                        ' The product is inserted only if its code is in neither Codigo nor
                        ' Codigo2. Both columns get the code, with Activo and Servicio -1, IVA
                        ' 0.16, the other taxes 0 and today's date. Precio1 takes the service's
                        ' Monto as text. Scope_Identity() returns the new id, or NULL when the
                        ' insert was skipped.
                        cmd = New SqlCommand("INSERT INTO TbaProducto(Codigo,Codigo2,Descripcion,DescTicket,Precio1,IDCarrier,IDBolsa,IDCategoria,Activo,IVA,Servicio,CodigoSAT,Impuesto2,Impuesto3,Impuesto4,Impuesto5,Impuesto6,Impuesto7,Impuesto8,Impuesto9,Impuesto10,FechaAlta) SELECT " + _
                                             "@codigo,@codigo,@descripcion,@descticket,@precio,@idcarrier,@idbolsa,@idcategoria,-1,0.16,-1," + _
                                             "@codigosat,0,0,0,0,0,0,0,0,0,CONVERT(date, getdate()) WHERE NOT EXISTS(SELECT 1 FROM TbaProducto WHERE Codigo=@codigo OR Codigo2=@codigo);Select Scope_Identity()", objCon)
                        cmd.CommandType = CommandType.Text
                        cmd.Parameters.AddWithValue("codigo", item("Codigo").ToString)
                        cmd.Parameters.AddWithValue("descripcion", desctk)
                        cmd.Parameters.AddWithValue("descticket", useforlicense)
                        cmd.Parameters.AddWithValue("precio", item("Monto").ToString)
                        cmd.Parameters.AddWithValue("idcarrier", item("CarrierID").ToString)
                        cmd.Parameters.AddWithValue("idbolsa", item("BolsaID").ToString)
                        cmd.Parameters.AddWithValue("idcategoria", item("CategoriaID").ToString)
                        cmd.Parameters.AddWithValue("codigosat", codsat)
                        Dim idInsert = cmd.ExecuteScalar()
                        ' IsDBNull is False for a new id, and False = 0 holds. Stock rows are
                        ' therefore created only for products inserted just now: one row per
                        ' TbaAlmacen warehouse, with Existencia 0.
                        If IsDBNull(idInsert) = 0 Then
                            cmd = New SqlCommand("INSERT INTO TbaExistencia(IDAlmacen,IDProducto,Existencia) SELECT IDAlmacen,@idproducto,0 FROM TbaAlmacen", objCon)
                            cmd.CommandType = CommandType.Text
                            cmd.Parameters.AddWithValue("idproducto", idInsert)
                            cmd.ExecuteNonQuery()
                        End If
                    Next
                    MsgBox("Catálogos taecel actualizados", MsgBoxStyle.Information, "Tiempo aire y pago de servicios")
                    objCon.Close()
                Catch ex As Exception
                    MsgBox("Error al actualizar catálogos de Taecel" + vbNewLine + ex.Message, MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "XMLGen")
                End Try
                Exit Select
            ' Options 1 and 2 open a page in the default browser through GoUrl, and 3 shows a
            ' text. Any other answer, including Cancel, does nothing.
            Case "Taecel.Help"

                Dim ans = InputBox("1. Compra de saldos" + vbNewLine + _
                                   "2. Facturar compras de saldos" + vbNewLine + _
                                   "3. ¿Cómo funciona?" + vbNewLine + _
                                   "Ingrese la opción con el manual que desea: ", "Ayuda de servicio Taecel", "")
                Select Case ans
                    Case "1"
                        GoUrl("https://taecel.com/portal/cuentas-bancarias-para-recargas-electronicas.htm")
                    Case "2"
                        GoUrl("https://cdn.desiteg.com/src/portal/descargas/taecel-facturacion-automatica.pdf")
                    Case "3"
                        MsgBox("1. Reporta tu compra a taecel.com desde $50 la primera vez y desde $300 las siguientes veces y obtenga desde 5.75% hasta 7% en su bolsa de tiempo aire" + vbNewLine + _
                               "1. Usted obtendrá ")
                    Case Else

                End Select

                Exit Select
            ' Requests urlReporteCompra. When the reply carries urlReporte, the message shows
            ' refCompra for a transfer without a report; OK opens urlReporte, while Cancel ends
            ' the program at once. A reply without urlReporte shows the permission message.
            Case "Taecel.ReportaCompra"

                Try
                    Dim strConexion As String = CadenaConexion(False)
                    Dim objCon As New SqlConnection(strConexion)
                    objCon.Open()

                    Dim strSQL As String = "Select TOP 1 TaecelNIP,TaecelKEY FROM TbaSistema"
                    Dim objDA As New SqlDataAdapter
                    Dim cmd As New SqlCommand(strSQL, objCon)
                    cmd.CommandText = strSQL
                    objDA.SelectCommand = cmd
                    Dim dtsTaecel As New DataSet
                    objDA.Fill(dtsTaecel, "Taecel")

                    Dim strKey, strNip As String
                    strKey = ""
                    strNip = ""
                    If IsDBNull(dtsTaecel.Tables("Taecel").Rows(0).Item("TaecelKEY")) = True Or IsDBNull(dtsTaecel.Tables("Taecel").Rows(0).Item("TaecelNIP")) = True Then
                        MsgBox("Por favor configure NIP y KEY Taecel en parámetros del sistema", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "Taecel")
                        End
                    End If

                    Dim ut As New Utilerias
                    strKey = ut.Encrypt(dtsTaecel.Tables("Taecel").Rows(0).Item("TaecelKEY"))
                    strNip = ut.Encrypt(dtsTaecel.Tables("Taecel").Rows(0).Item("TaecelNIP"))

                    System.Net.ServicePointManager.SecurityProtocol = System.Net.SecurityProtocolType.Tls12
                    Dim client As New RestSharp.RestClient(My.Settings.TaecelURL)
                    Dim request As New RestSharp.RestRequest("urlReporteCompra", RestSharp.Method.POST)
                    request.AddHeader("Accept", "application/json")
                    request.AddHeader("Content-Type", "application/x-www-form-urlencoded")
                    request.AddParameter("key", strKey)
                    request.AddParameter("nip", strNip)
                    Dim objResponse As Newtonsoft.Json.Linq.JObject = Newtonsoft.Json.Linq.JObject.Parse(client.Execute(request).Content)
                    If Not objResponse("urlReporte") Is Nothing Then
                        If MsgBox("Opciones:" + vbNewLine + "*Reportar compra: Realiza el pago a una cuenta bancaria con la opción de obtener factura." + vbNewLine + _
                                  "Te recordamos que si deseas facturar tu reporte de compra de saldo en Taecel  es necesario que primero registres tus datos fiscales en taecel.com/app/datos-fiscales" + vbNewLine + _
                                  "*Sin reportar compra: Realizas una transferencia bancaria con la siguiente referencia " + objResponse("refCompra").ToString + ". No necesitas reportar compra, se reflejará en el módulo de Reporte de compras en el portal Taecel.com donde podrás solicitar la factura." + vbNewLine + _
                                  "Se abrirá la página donde verás las cuentas bancarias de Taecel", vbOKCancel + vbInformation, "Taecel") = vbOK Then
                            GoUrl(objResponse("urlReporte"))
                        Else
                            End
                        End If
                    Else
                        MsgBox("No puedes reportar compra, verifica tus key y nip además de tener éste permiso", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "Taecel")
                    End If
                Catch ex As Exception
                    MsgBox("Error al obtener balance" + vbNewLine + ex.Message, MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "Taecel")
                End Try

                Exit Select
            ' Same argument shape as Correo. "BarcodeConsignacion=" is 20 characters, so with inx
            ' 1, Right keeps Len - 1 - 19 characters. EnvioCorreo receives TipoEnvio.Taecel. The
            ' empty Catch discards any exception without a message.
            Case "BarcodeConsignacion"

                Try
                    ''Generar código para recarga
                    Dim inx As Long

                    inx = InStr(My.Application.CommandLineArgs.Item(0), "BarcodeConsignacion=")
                    If inx > 0 Then
                        Dim IDVenta As Int64 = 0

                        IDVenta = Val(Right(My.Application.CommandLineArgs.Item(0), Len(My.Application.CommandLineArgs.Item(0)) - inx - 19))
                        Dim IDSis As Int64

                        If My.Application.CommandLineArgs.Count > 1 Then
                            inx = InStr(My.Application.CommandLineArgs.Item(1), "IDSis=")
                            If inx > 0 Then
                                IDSis = Val(Right(My.Application.CommandLineArgs.Item(1), Len(My.Application.CommandLineArgs.Item(1)) - inx - 5))
                            End If
                        Else
                            MsgBox("No se especificó el parámetro IDSis=", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "Cancelado...")
                        End If

                        If IDVenta <> 0 And IDSis <> 0 Then
                            EnvioCorreo(IDVenta, IDSis, TipoEnvio.Taecel)
                        End If
                    Else
                        MsgBox("Parámetro incorrecto: [" + My.Application.CommandLineArgs.Item(0) + "]", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "Cancelado...")
                    End If
                Catch ex As Exception
                End Try

            Case "Taecel.Registro"

                Try
                    Dim client As New Utilerias

                    ' Taecel.Registro=nombre.apellidos,Correo=correo,Telefono=telefono,nomComercial=nombre comercial

                    Dim nomApeMat() As String = My.Application.CommandLineArgs.Item(0).Split(",")(0).Replace("Taecel.Registro=", "").Split(".")
                    ' The label is removed before splitting on ".", so the dot inside
                    ' "Taecel.Registro" does not count. "A.B" gives nombre A and apellidos B, and
                    ' text after a second dot is dropped. A first part without a dot throws at
                    ' nomApeMat(1), as does a missing comma field at Split(",")(3); both end in
                    ' the Catch.
                    Dim nombre As String = nomApeMat(0)
                    Dim apellidos As String = nomApeMat(1)
                    Dim correo As String = My.Application.CommandLineArgs.Item(0).Split(",")(1).Replace("Correo=", "")
                    Dim telefono As String = My.Application.CommandLineArgs.Item(0).Split(",")(2).Replace("Telefono=", "")

                    Dim nomComercial As String = ""
                    nomComercial = My.Application.CommandLineArgs.Item(0).Split(",")(3).Replace("nomComercial=", "")

                    Dim strKey = ""
                    Dim strNip = ""

                    System.Net.ServicePointManager.SecurityProtocol = System.Net.SecurityProtocolType.Tls12
                    Dim clientT As New RestSharp.RestClient(My.Settings.TaecelURL)
                    Dim requestT As New RestSharp.RestRequest("RegistroCuenta", RestSharp.Method.POST)
                    requestT.AddHeader("Accept", "application/json")
                    requestT.AddHeader("Content-Type", "application/x-www-form-urlencoded")
                    requestT.AddParameter("key", client.Encrypt(""))
                    requestT.AddParameter("nip", client.Encrypt(""))
                    requestT.AddParameter("nombre", nombre)
                    requestT.AddParameter("apellidos", apellidos)
                    requestT.AddParameter("correo", correo)
                    requestT.AddParameter("telefono", telefono)
                    If nomComercial <> "" Then
                        requestT.AddParameter("nomComercial", nomComercial)
                    End If
                    requestT.AddParameter("forzarActivacion", 0)

                    Dim objRespuesta As Newtonsoft.Json.Linq.JObject = Newtonsoft.Json.Linq.JObject.Parse(clientT.Execute(requestT).Content)
                    ' On success, the returned key and NIP are decoded with Desencrypt and stored
                    ' in that form. This is the form the other Taecel cases pass through Encrypt
                    ' before sending.
                    If CBool(objRespuesta("success")) = True Then
                        strKey = client.Desencrypt(objRespuesta("data")("ws")("key"))
                        strNip = client.Desencrypt(objRespuesta("data")("ws")("nip"))

                        Dim strConexion As String = CadenaConexion(False)
                        Dim cmd As SqlCommand
                        Dim objCon As New SqlConnection(strConexion)
                        objCon.Open()
                        ' The UPDATE has no WHERE clause, so every TbaSistema row gets the same
                        ' NIP and KEY; the other cases read only the first row.
                        Dim strSQL As String = "UPDATE TbaSistema SET TaecelNIP = @nip,TaecelKEY=@key "
                        cmd = New SqlCommand(strSQL, objCon)
                        cmd.Parameters.AddWithValue("nip", strNip)
                        cmd.Parameters.AddWithValue("key", strKey)

                        ' The confirmation, with account number, user, NIP and KEY, appears only
                        ' when at least one row was updated. An empty TbaSistema stores nothing
                        ' and shows nothing.
                        If cmd.ExecuteNonQuery > 0 Then

                            MsgBox("Registro exitoso, se ha enviado un correo electrónico para confirmar su cuenta, una vez confirmada podrá reportar compras en sus bolsas y comenzar vender tiempo aire, pagar servicios y vender PIN´s." + vbNewLine + _
                                   "Su número de cuenta es: " + objRespuesta("data")("NumeroCuenta").ToString + vbNewLine + _
                                   "Su nombre de usuario es: " + objRespuesta("data")("Usuario").ToString + vbNewLine + _
                                   "*Es importante que guarde en un lugar seguro la siguiente información, servirá para restaurar su servicio de venta en el sistema:" + vbNewLine + _
                                   "NIP: " + strNip + vbNewLine + "KEY: " + strKey, MsgBoxStyle.Information + MsgBoxStyle.OkOnly, "Taecel")
                        End If
                    Else
                        MsgBox("Hubo un error " + objRespuesta("message").ToString, MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "Taecel")
                    End If

                Catch ex As Exception
                    MsgBox("Error al obtener balance" + vbNewLine + ex.Message, MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "Taecel")
                End Try
            Case "Recarga"

                Try
                    Dim inx As Long
                    inx = InStr(My.Application.CommandLineArgs.Item(0), "Recarga=")
                    If inx > 0 Then
                        ' The text after "Recarga=" (8 characters) is split on spaces into the
                        ' three values for RecargaSaldo. Command-line parsing already splits on
                        ' spaces, so the whole argument must be quoted, as in "Recarga=x y z".
                        ' Otherwise arr is short, and the Catch shows the index error.
                        Dim arr As String() = Split(Right(My.Application.CommandLineArgs.Item(0), Len(My.Application.CommandLineArgs.Item(0)) - 8), " ")
                        Dim cls As New RecargaSaldo
                        Dim res As RespuestaSaldo
                        res = cls.RecargaSaldo(arr(0), arr(1), arr(2))
                        ' On Success, the SOAP reply is read into a DataSet, and the texts
                        ' EnumResultado returns for the first ventaResponse row's Resultado are
                        ' listed. ConErrores shows the Fault table's faultcode and faultstring,
                        ' and any other status shows nothing.
                        Select Case res.status
                            Case RecargaSaldo.StatusSoap.Success
                                Dim doc1 As New DataSet
                                Dim reader1 As New System.IO.StringReader(res.response)
                                doc1.ReadXml(reader1)
                                If doc1.Tables("ventaResponse").Rows.Count > 0 Then
                                    Dim msgst As String = ""
                                    For Each item In DirectCast(cls.EnumResultado(doc1.Tables("ventaResponse").Rows(0).Item("Resultado")), List(Of String))
                                        msgst += vbNewLine + item
                                    Next
                                    MsgBox("Status" + msgst)
                                End If
                            Case RecargaSaldo.StatusSoap.ConErrores
                                Dim doc As New DataSet
                                Dim reader As New System.IO.StringReader(res.response)
                                doc.ReadXml(reader)
                                If doc.Tables("Fault").Rows.Count > 0 Then
                                    MsgBox("Error" & vbNewLine & doc.Tables("Fault").Rows(0).Item("faultcode") & vbNewLine & doc.Tables("Fault").Rows(0).Item("faultstring"))
                                End If
                            Case Else

                        End Select
                    End If
                Catch ex As Exception
                    MsgBox("Error al generar la recarga" + vbNewLine + ex.Message, MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "XMLGen")
                End Try
        End Select

        End
    End Sub

    ''' <summary>
    ''' With a browser named, that program is started with the URL as its argument; if it fails to
    ''' start, the URL is started on its own. Every call in this file passes only the URL and takes
    ''' the default branch.
    ''' </summary>
    Private Sub GoUrl(ByVal strUrl As String, Optional ByVal navegador As String = "default")
        If navegador <> "default" Then
            Try
                System.Diagnostics.Process.Start(navegador, strUrl)
            Catch ex As Exception
                System.Diagnostics.Process.Start(strUrl)
            End Try
        Else
            System.Diagnostics.Process.Start(strUrl)
        End If
    End Sub

    ''' <summary>
    ''' Returns True only when the text parses as a JSON object; a JSON array or plain value also
    ''' fails JObject.Parse and gives False. Taecel.Ejecutar uses it to decide whether to ask for a
    ''' StatusTXN reply again.
    ''' </summary>
    Public Function IsJson(ByVal jsonData As String) As Boolean
        Try
            Newtonsoft.Json.Linq.JObject.Parse(jsonData)
            Return True
        Catch err As Exception
            Return False
        End Try
    End Function
End Module

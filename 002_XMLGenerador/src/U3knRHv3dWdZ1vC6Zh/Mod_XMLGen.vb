' Runs as a command-line dispatcher for document generation, cancellation, relation and
' catalog-synchronization tasks, chosen by the first argument. With arguments, Main first prepares
' its working files: a directory, a configuration file whose placeholder is filled with that
' directory's path, and a set of resource files extracted beside the executable. With no
' arguments, it instead asks for three values and cancels the first matching record from a
' database query. It then reads an optional mode from the second argument, cuts the first argument
' at a separator to get the command keyword, and runs one branch, most of which parse a folio and
' call one operation on a CFDi32, CFDi33, CFDi32OleDB, INomina or Compras object, while others
' call web services and write results to SQL Server. All literal text comes from Cadenas.Obtener,
' and every path ends the process with End.
Imports System.Data.SqlClient
Imports System.IO
Imports System.ServiceModel
Imports System.ServiceModel.Channels
Imports System.Xml
Imports Newtonsoft.Json.Linq
Imports RestSharp
Imports XMLGenerador
Imports U3knRHv3dWdZ1vC6Zh.Textos
Imports U3knRHv3dWdZ1vC6Zh.Comun

Namespace U3knRHv3dWdZ1vC6Zh
    Partial Module Mod_XMLGen

        ''' <summary>
        ''' Main runs in a single-threaded apartment, which the Windows dialogs it opens through
        ''' MsgBox and InputBox expect.
        ''' </summary>
        <STAThread()>
        Public Sub Main()

            ' comando holds the whole first argument until it is cut at the separator further
            ' down. With no arguments it stays empty, so the dispatch can then match only a Case
            ' whose key is empty.
            Dim comando As String
            ' modo starts at the value from 10234 and is changed only by the marker test on the
            ' second argument. It is passed to the generation methods and is also shown in their
            ' error messages.
            Dim modo As String
            ' folio is parsed separately in each branch. A value of 0 means nothing usable was
            ' parsed, and every branch treats 0 as invalid input.
            Dim folio As Long
            Dim posicion As Long
            Dim parametro As String
            ' These Long variables start at 0. The relation branches call Relacionar only when
            ' both of their folios are nonzero, so a missing or unparsable second argument leaves
            ' one at 0 and skips the call.
            Dim folioRelacion As Long
            Dim folioBase As Long
            Dim folioAsociado As Long
            Dim folioBase2 As Long
            Dim folioAsociado2 As Long

            ' Initialization runs before any string lookup, file write or database access in Main.
            Inicio.Aplicacion.Inicializar()

            ' An empty comando is the value the dispatch sees when no arguments were given and the
            ' interactive path falls through without ending the process.
            comando = ""
            modo = Cadenas.Obtener(10234)
            parametro = Cadenas.Obtener(11946)

            ' Any failure during setup or the interactive path shows a message and ends the
            ' process, so the command dispatch below never runs after a setup error.
            Try
                ' File preparation happens only for command-line runs. A run without arguments
                ' takes the interactive cancellation path instead.
                If My.Application.CommandLineArgs.Count > 0 Then
                    comando = My.Application.CommandLineArgs(0)
                    ' rutaApp is the executable's directory. Every path below is formed by plain
                    ' concatenation with no separator inserted, so any separation needed comes
                    ' from the looked-up suffix.
                    Dim rutaApp As String = My.Application.Info.DirectoryPath
                    ' Creates the working directory when it is missing. The same
                    ' rutaApp-plus-suffix path is later written into the configuration file.
                    If Not Directory.Exists(rutaApp & Cadenas.Obtener(73208)) Then
                        My.Computer.FileSystem.CreateDirectory(rutaApp & Cadenas.Obtener(73208))
                    End If
                    ' The resource manager is typed as Object so that CallByName makes late-bound
                    ' calls on it by method name.
                    Dim recursos As Object = My.Resources.ResourceManager
                    ' The configuration file is written only when absent, so an existing copy,
                    ' including one edited by hand, is never overwritten.
                    If Not File.Exists(rutaApp & Cadenas.Obtener(62080)) Then
                        ' CallByName invokes the method named by 73222 on the resource manager
                        ' with the key from 73244. A Nothing result means there is no such
                        ' resource, and the file is left unwritten. The same call is made twice:
                        ' once to test for Nothing and once to get the text.
                        If Not IsNothing(CallByName(recursos, Cadenas.Obtener(73222), CallType.Method, Cadenas.Obtener(73244))) Then
                            ' Writes the resource text first. The next line reads it back and
                            ' replaces every occurrence of the placeholder from 73284 with the
                            ' absolute path of the working directory created above.
                            File.WriteAllText(rutaApp & Cadenas.Obtener(62080), CStr(CallByName(recursos, Cadenas.Obtener(73222), CallType.Method, Cadenas.Obtener(73244))))
                            File.WriteAllText(rutaApp & Cadenas.Obtener(62080), File.ReadAllText(rutaApp & Cadenas.Obtener(62080)).Replace(Cadenas.Obtener(73284), rutaApp & Cadenas.Obtener(73208)))
                        End If
                    End If
                    ' Holds thirty-two resource keys. Each key is extracted to its own file by the
                    ' loop below.
                    Dim archivos As String() = {Cadenas.Obtener(73296), Cadenas.Obtener(73340), Cadenas.Obtener(73364), Cadenas.Obtener(73416),
                                                Cadenas.Obtener(73456), Cadenas.Obtener(73496), Cadenas.Obtener(73542), Cadenas.Obtener(73592),
                                                Cadenas.Obtener(73616), Cadenas.Obtener(73634), Cadenas.Obtener(73652), Cadenas.Obtener(73662),
                                                Cadenas.Obtener(73676), Cadenas.Obtener(73690), Cadenas.Obtener(23388), Cadenas.Obtener(73702),
                                                Cadenas.Obtener(73716), Cadenas.Obtener(73744), Cadenas.Obtener(73764), Cadenas.Obtener(73800),
                                                Cadenas.Obtener(73846), Cadenas.Obtener(73876), Cadenas.Obtener(73894), Cadenas.Obtener(73906),
                                                Cadenas.Obtener(73972), Cadenas.Obtener(74030), Cadenas.Obtener(74042), Cadenas.Obtener(74066),
                                                Cadenas.Obtener(74120), Cadenas.Obtener(74142), Cadenas.Obtener(74176), Cadenas.Obtener(74206)}
                    ' Each key becomes a file at rutaApp plus the prefix from 74242, the key and
                    ' the suffix from 74258. Only missing files are written, and keys whose
                    ' resource lookup returns Nothing are skipped.
                    For Each archivo As String In archivos
                        If Not File.Exists(rutaApp & Cadenas.Obtener(74242) & archivo & Cadenas.Obtener(74258)) Then
                            If Not IsNothing(CallByName(recursos, Cadenas.Obtener(73222), CallType.Method, archivo)) Then
                                File.WriteAllText(rutaApp & Cadenas.Obtener(74242) & archivo & Cadenas.Obtener(74258), CStr(CallByName(recursos, Cadenas.Obtener(73222), CallType.Method, archivo)))
                            End If
                        End If
                    Next
                Else
                    ' Interactive path, reached only when the program is started with no
                    ' arguments.
                    Dim dato1, dato2, dato3 As String
                    dato1 = ""
                    dato2 = ""
                    dato3 = ""
                    ' The first value may be empty. It still goes into the query below as an empty
                    ' literal.
                    dato1 = InputBox(Cadenas.Obtener(74272))
                    dato2 = InputBox(Cadenas.Obtener(74398))
                    ' An empty second value ends the program. InputBox also returns an empty
                    ' string when the user cancels, so cancelling here exits too.
                    If dato2 = "" Then
                        MsgBox(Cadenas.Obtener(74466))
                        End
                    End If
                    ' The third prompt is prefilled with the 11946 value. It is accepted only if
                    ' its upper-cased form equals 11946 or 74676, yet the text as typed, not the
                    ' upper-cased copy, is placed into the query.
                    dato3 = InputBox(Cadenas.Obtener(74536), "", Cadenas.Obtener(11946))
                    If Not (dato3.ToUpper() = Cadenas.Obtener(11946)) And Not (dato3.ToUpper() = Cadenas.Obtener(74676)) Then
                        MsgBox(Cadenas.Obtener(74682))
                        End
                    End If
                    Try
                        ' The connection string comes from Funciones.ObtenerCadenaConexion(False),
                        ' the same call every database branch in Main uses.
                        Dim cadenaConexion As String = Funciones.ObtenerCadenaConexion(False)
                        Dim conexion As New SqlConnection(cadenaConexion)
                        conexion.Open()
                        Dim adaptador As New SqlDataAdapter
                        ' Each user value has its single quotes doubled so it stays inside its
                        ' quoted SQL literal. For example, ab'c becomes ab''c.
                        Dim consulta As String = Cadenas.Obtener(74768) & dato1.Replace("'", "''") & Cadenas.Obtener(74856) & dato2.Replace("'", "''") & Cadenas.Obtener(74886) & dato3.Replace("'", "''") & Cadenas.Obtener(10802)
                        Dim comandoSql As New SqlCommand(consulta, conexion)
                        comandoSql.CommandType = CommandType.Text
                        adaptador.SelectCommand = comandoSql
                        Dim datos As New DataSet
                        ' The result is loaded into a table named by 1734, and that same name is
                        ' used to read it back. Other branches reuse this table name for their own
                        ' queries.
                        adaptador.Fill(datos, Cadenas.Obtener(1734))
                        ' When the query returns no rows, this block ends without End, and control
                        ' continues to argument handling with an empty comando.
                        If datos.Tables(Cadenas.Obtener(1734)) IsNot Nothing AndAlso datos.Tables(Cadenas.Obtener(1734)).Rows.Count > 0 Then
                            ' Convert.ToInt64 accepts only integer text. A value such as "12.5"
                            ' throws here and is reported by the Catch below, unlike the
                            ' CLng(CDbl(...)) parsing used elsewhere.
                            folio = Convert.ToInt64(datos.Tables(Cadenas.Obtener(1734)).Rows(0)(Cadenas.Obtener(74920)).ToString())
                            Try
                                ' Only the first row is used. The process ends after the
                                ' cancellation call whether it succeeds or fails.
                                Dim cfdi As New CFDi32(folio, 1)
                                cfdi.CancelarCFDiFormasDigitales()
                                cfdi = Nothing
                                End
                            Catch ex As Exception
                                ' The error text includes modo, which on this path is still its
                                ' starting value because the second argument has not been read
                                ' yet.
                                MsgBox(Cadenas.Obtener(74938) & modo & Cadenas.Obtener(832) & ex.Message, MsgBoxStyle.Exclamation, Cadenas.Obtener(74996))
                                End
                            End Try
                        End If
                    Catch ex As Exception
                        ' Database or query failures on the interactive path are shown with the
                        ' exception text, and then the program ends.
                        MsgBox(Cadenas.Obtener(58176) & ex.Message)
                        End
                    End Try
                End If
            Catch ex As Exception
                ' This Catch is reached by failures in directory creation, resource extraction or
                ' InputBox handling, which occur outside the inner Try.
                MsgBox(Cadenas.Obtener(58176) & ex.Message)
                End
            End Try

            ' The second argument can set the mode. This is skipped on the interactive path, since
            ' there the argument count is zero.
            If My.Application.CommandLineArgs.Count > 1 Then
                ' Any error while reading the second argument is swallowed, leaving modo and
                ' parametro as they were.
                Try
                    ' InStr is 1-based and returns 0 when the marker is absent, so any positive
                    ' value means the marker occurs somewhere in the argument.
                    posicion = InStr(My.Application.CommandLineArgs(1), Cadenas.Obtener(75012))
                    If posicion > 0 Then
                        modo = Cadenas.Obtener(11850)
                    Else
                        ' Without the marker, the whole argument becomes parametro. If it equals
                        ' neither the 11946 nor the 8774 value, modo is set to the 10234 value,
                        ' which is the same value it started with.
                        parametro = My.Application.CommandLineArgs(1)
                        If Not (parametro = Cadenas.Obtener(11946)) And Not (parametro = Cadenas.Obtener(8774)) Then
                            modo = Cadenas.Obtener(10234)
                        End If
                    End If
                Catch
                End Try
            End If

            ' The keyword is the text before the first separator. If the first argument is eleven
            ' characters long and the separator first appears at position 6, Left keeps the first
            ' 5 characters. With no separator, the whole argument is the keyword.
            If InStr(comando, Cadenas.Obtener(75026)) > 0 Then
                comando = Left(comando, InStr(comando, Cadenas.Obtener(75026)) - 1)
            End If

            ' The first Case whose looked-up key equals comando is run. There is no Case Else, so
            ' an unknown keyword goes straight to the final End.
            Select Case comando

                ' Regeneration branch. With more than three arguments it regenerates every folio
                ' returned by a query built from arguments 1 to 3; otherwise it regenerates the
                ' single folio given in argument 1.
                Case Cadenas.Obtener(75032)
                    Try
                        If My.Application.CommandLineArgs.Count > 3 Then
                            Dim arg1 As String = My.Application.CommandLineArgs(1)
                            Dim arg2 As String = My.Application.CommandLineArgs(2)
                            Dim arg3 As String = My.Application.CommandLineArgs(3)
                            Try
                                Dim cadenaConexion As String = Funciones.ObtenerCadenaConexion(False)
                                Dim conexion As New SqlConnection(cadenaConexion)
                                conexion.Open()
                                Dim adaptador As New SqlDataAdapter
                                ' Arguments 1, 2 and 3 are quote-doubled and placed into the query
                                ' text in that order.
                                Dim consulta As String = Cadenas.Obtener(75042) & arg1.Replace("'", "''") & Cadenas.Obtener(75148) & arg2.Replace("'", "''") & Cadenas.Obtener(75166) & arg3.Replace("'", "''") & Cadenas.Obtener(75204)
                                Dim comandoSql As New SqlCommand(consulta, conexion)
                                comandoSql.CommandType = CommandType.Text
                                adaptador.SelectCommand = comandoSql
                                Dim datos As New DataSet
                                adaptador.Fill(datos, Cadenas.Obtener(1734))
                                If datos.Tables(Cadenas.Obtener(1734)) IsNot Nothing AndAlso datos.Tables(Cadenas.Obtener(1734)).Rows.Count > 0 Then
                                    ' Each row is handled on its own: a failure on one folio shows
                                    ' a message and the loop moves to the next row. The process
                                    ' ends after the loop only when rows were found; with no rows,
                                    ' control reaches the final End anyway.
                                    For fila As Integer = 0 To datos.Tables(Cadenas.Obtener(1734)).Rows.Count - 1
                                        folio = 0
                                        ' CLng(CDbl(...)) accepts decimal text and rounds to the
                                        ' nearest even integer on a tie. For example, "7.5"
                                        ' becomes 8, "6.5" becomes 6, and "12.0" becomes 12.
                                        folio = CLng(CDbl(datos.Tables(Cadenas.Obtener(1734)).Rows(fila)(Cadenas.Obtener(74920)).ToString()))
                                        If folio <> 0 Then
                                            Try
                                                ' The batch path constructs CFDi33 with 1 as its
                                                ' second argument, while the single-folio path below
                                                ' passes 0.
                                                Dim cfdi As New CFDi33(folio, 1)
                                                cfdi.RegenerarXML()
                                                cfdi = Nothing
                                            Catch ex As Exception
                                                MsgBox(Cadenas.Obtener(75244) & modo & Cadenas.Obtener(832) & ex.Message, MsgBoxStyle.Exclamation, Cadenas.Obtener(74996))
                                            End Try
                                        Else
                                            MsgBox(Cadenas.Obtener(75308), MsgBoxStyle.Exclamation, Cadenas.Obtener(75388))
                                        End If
                                    Next
                                    End
                                End If
                            Catch ex As Exception
                                ' A query or connection failure in batch mode is shown here, and
                                ' control then falls through to the final End.
                                MsgBox(Cadenas.Obtener(58176) & ex.Message)
                            End Try
                        Else
                            ' When only one argument was given, indexing argument 1 throws an
                            ' ArgumentOutOfRangeException. It is reported by the outermost Catch
                            ' of this branch.
                            Dim arg1 As String = My.Application.CommandLineArgs(1)
                            Try
                                ' The folio is read directly from argument 1 with no marker
                                ' search. The rounding rules are the same as in the batch loop.
                                folio = CLng(CDbl(arg1))
                                If folio <> 0 Then
                                    Try
                                        Dim cfdi As New CFDi33(folio, 0)
                                        cfdi.RegenerarXML()
                                        cfdi = Nothing
                                        End
                                    Catch ex As Exception
                                        MsgBox(Cadenas.Obtener(75244) & modo & Cadenas.Obtener(832) & ex.Message, MsgBoxStyle.Exclamation, Cadenas.Obtener(74996))
                                    End Try
                                Else
                                    ' A folio that parses to 0 is reported as invalid and nothing
                                    ' is regenerated.
                                    MsgBox(Cadenas.Obtener(75308), MsgBoxStyle.Exclamation, Cadenas.Obtener(75388))
                                End If
                            Catch ex As Exception
                                ' Parsing errors are rethrown so the outer Catch of this branch
                                ' reports them with its own prefix text.
                                Throw
                            End Try
                        End If
                    Catch ex As Exception
                        MsgBox(Cadenas.Obtener(75416) & ex.Message, MsgBoxStyle.Exclamation, Cadenas.Obtener(74996))
                    End Try

                ' Delegates to Funciones.ProcesarPendientes, and the process then ends at the
                ' final End.
                Case Cadenas.Obtener(10704)
                    Funciones.ProcesarPendientes()

                Case Cadenas.Obtener(75468)
                    ' Delegates to Funciones.Configurar, and the process then ends at the final
                    ' End.
                    Funciones.Configurar()

                ' First relation branch. The base folio comes from the first argument after the
                ' 75502 marker, and the related folio comes from the second argument after the
                ' 75520 marker.
                Case Cadenas.Obtener(75486)
                    posicion = InStr(My.Application.CommandLineArgs(0), Cadenas.Obtener(75502))
                    If posicion > 0 Then
                        folio = 0
                        ' Right keeps the last Len-posicion-6 characters. For a 20-character
                        ' argument with the marker at position 4, it keeps the last 10 characters.
                        ' Val then reads the leading number and stops at the first character it
                        ' cannot use, so trailing text is ignored and non-numeric text gives 0.
                        folio = CLng(Val(Right(My.Application.CommandLineArgs(0), Len(My.Application.CommandLineArgs(0)) - posicion - 6)))
                        If My.Application.CommandLineArgs.Count > 1 Then
                            posicion = InStr(My.Application.CommandLineArgs(1), Cadenas.Obtener(75520))
                            If posicion > 0 Then
                                ' This uses the same scheme with an offset of 5: for a
                                ' 12-character argument with the marker at position 1, the last 6
                                ' characters are parsed.
                                folioRelacion = CLng(Val(Right(My.Application.CommandLineArgs(1), Len(My.Application.CommandLineArgs(1)) - posicion - 5)))
                            End If
                        Else
                            ' With no second argument, a message is shown and folioRelacion stays
                            ' 0, so Relacionar is skipped below.
                            MsgBox(Cadenas.Obtener(75536), MsgBoxStyle.Exclamation, Cadenas.Obtener(75388))
                        End If
                        ' And is not short-circuiting, so both sides are evaluated. Relacionar
                        ' runs only when both folios are nonzero.
                        If folio <> 0 And folioRelacion <> 0 Then
                            Funciones.Relacionar(folio, folioRelacion, Funciones.TipoRelacion.Primera)
                        End If
                    Else
                        ' The message embeds the unrecognised first argument between two looked-up
                        ' texts.
                        MsgBox(Cadenas.Obtener(75612) & My.Application.CommandLineArgs(0) & Cadenas.Obtener(75662), MsgBoxStyle.Exclamation, Cadenas.Obtener(75388))
                    End If

                ' Second relation branch. It has the same shape as the first, with its own marker,
                ' an offset of 17 on the first argument and TipoRelacion.Segunda.
                Case Cadenas.Obtener(75668)
                    posicion = InStr(My.Application.CommandLineArgs(0), Cadenas.Obtener(75706))
                    If posicion > 0 Then
                        folioBase = 0
                        ' For a 30-character argument with the marker at position 2, Right keeps
                        ' the last 30-2-17=11 characters.
                        folioBase = CLng(Val(Right(My.Application.CommandLineArgs(0), Len(My.Application.CommandLineArgs(0)) - posicion - 17)))
                        If My.Application.CommandLineArgs.Count > 1 Then
                            posicion = InStr(My.Application.CommandLineArgs(1), Cadenas.Obtener(75520))
                            If posicion > 0 Then
                                folioAsociado = CLng(Val(Right(My.Application.CommandLineArgs(1), Len(My.Application.CommandLineArgs(1)) - posicion - 5)))
                            End If
                        Else
                            MsgBox(Cadenas.Obtener(75536), MsgBoxStyle.Exclamation, Cadenas.Obtener(75388))
                        End If
                        If folioBase <> 0 And folioAsociado <> 0 Then
                            Funciones.Relacionar(folioBase, folioAsociado, Funciones.TipoRelacion.Segunda)
                        End If
                    Else
                        MsgBox(Cadenas.Obtener(75612) & My.Application.CommandLineArgs(0) & Cadenas.Obtener(75662), MsgBoxStyle.Exclamation, Cadenas.Obtener(75388))
                    End If

                ' Stamping branch. It first tries CFDi33.GenerarXMLTimbre and falls back to
                ' CFDi32OleDB only if that throws.
                Case Cadenas.Obtener(75746)
                    Try
                        posicion = InStr(My.Application.CommandLineArgs(0), Cadenas.Obtener(75766))
                        If posicion > 0 Then
                            folio = 0
                            ' The offset here is a fixed 9 characters and does not depend on
                            ' posicion, which only decides whether to continue. For a 15-character
                            ' argument, Right keeps the last 6 characters.
                            folio = CLng(Val(Right(My.Application.CommandLineArgs(0), Len(My.Application.CommandLineArgs(0)) - 9)))
                            If folio <> 0 Then
                                Try
                                    Dim cfdi As New CFDi33(folio, 0)
                                    ' The False argument and modo are passed as they stand. On
                                    ' success, End stops the process immediately.
                                    cfdi.GenerarXMLTimbre(modo, False)
                                    cfdi = Nothing
                                    End
                                Catch ex As Exception
                                    MsgBox(Cadenas.Obtener(74938) & modo & Cadenas.Obtener(832) & ex.Message, MsgBoxStyle.Exclamation, Cadenas.Obtener(74996))
                                End Try
                                ' Because a successful attempt above ends the process, this second
                                ' attempt runs only after the first one threw. It uses CFDi32OleDB
                                ' with 1 as its second constructor argument.
                                Try
                                    Dim cfdiOle As New CFDi32OleDB(folio, 1)
                                    cfdiOle.GenerarXMLFormasDigitales(modo)
                                    cfdiOle = Nothing
                                    End
                                Catch ex As Exception
                                    MsgBox(Cadenas.Obtener(74938) & modo & Cadenas.Obtener(832) & ex.Message, MsgBoxStyle.Exclamation, Cadenas.Obtener(74996))
                                End Try
                            Else
                                MsgBox(Cadenas.Obtener(75308), MsgBoxStyle.Exclamation, Cadenas.Obtener(75388))
                            End If
                        End If
                    Catch ex As Exception
                        ' Reached by parsing failures, such as a CLng overflow, that occur outside
                        ' the inner Try blocks.
                        MsgBox(Cadenas.Obtener(75788) & ex.Message, MsgBoxStyle.Exclamation, Cadenas.Obtener(74996))
                    End Try

                ' Three keywords share this branch. The marker tested is the keyword itself plus
                ' the separator, which rebuilds the prefix that was cut off earlier.
                Case Cadenas.Obtener(75882), Cadenas.Obtener(75910), Cadenas.Obtener(75938)
                    Try
                        posicion = InStr(My.Application.CommandLineArgs(0), comando & Cadenas.Obtener(75026))
                        If posicion > 0 Then
                            folio = 0
                            ' A fixed offset of 13 is used: a 20-character argument yields its
                            ' last 7 characters as the folio text.
                            folio = CLng(Val(Right(My.Application.CommandLineArgs(0), Len(My.Application.CommandLineArgs(0)) - 13)))
                            If folio <> 0 Then
                                Try
                                    Dim cfdi As New CFDi33(folio, 0)
                                    cfdi.GenerarXMLTimbre(modo, False)
                                    cfdi = Nothing
                                    End
                                Catch ex As Exception
                                    MsgBox(Cadenas.Obtener(74938) & modo & Cadenas.Obtener(832) & ex.Message, MsgBoxStyle.Exclamation, Cadenas.Obtener(74996))
                                End Try
                            Else
                                MsgBox(Cadenas.Obtener(75308), MsgBoxStyle.Exclamation, Cadenas.Obtener(75388))
                            End If
                        End If
                    Catch ex As Exception
                        MsgBox(Cadenas.Obtener(75966) & ex.Message, MsgBoxStyle.Exclamation, Cadenas.Obtener(74996))
                    End Try

                ' This branch has the same flow as the previous one but its own keyword and
                ' marker, again with a fixed 13-character offset and no fallback.
                Case Cadenas.Obtener(76064)
                    Try
                        posicion = InStr(My.Application.CommandLineArgs(0), Cadenas.Obtener(76092))
                        If posicion > 0 Then
                            folio = 0
                            folio = CLng(Val(Right(My.Application.CommandLineArgs(0), Len(My.Application.CommandLineArgs(0)) - 13)))
                            If folio <> 0 Then
                                Try
                                    Dim cfdi As New CFDi33(folio, 0)
                                    cfdi.GenerarXMLTimbre(modo, False)
                                    cfdi = Nothing
                                    End
                                Catch ex As Exception
                                    MsgBox(Cadenas.Obtener(74938) & modo & Cadenas.Obtener(832) & ex.Message, MsgBoxStyle.Exclamation, Cadenas.Obtener(74996))
                                End Try
                            Else
                                MsgBox(Cadenas.Obtener(75308), MsgBoxStyle.Exclamation, Cadenas.Obtener(75388))
                            End If
                        End If
                    Catch ex As Exception
                        MsgBox(Cadenas.Obtener(75966) & ex.Message, MsgBoxStyle.Exclamation, Cadenas.Obtener(74996))
                    End Try

                ' Unlike the other stamping branches, the folio is passed as the second CFDi33
                ' constructor argument with 0 as the first. GenerarXMLTimbre receives the fixed
                ' 76172 value and True instead of modo and False.
                Case Cadenas.Obtener(76122)
                    Try
                        posicion = InStr(My.Application.CommandLineArgs(0), Cadenas.Obtener(76146))
                        If posicion > 0 Then
                            folio = 0
                            ' A fixed offset of 11: a 16-character argument yields its last 5
                            ' characters.
                            folio = CLng(Val(Right(My.Application.CommandLineArgs(0), Len(My.Application.CommandLineArgs(0)) - 11)))
                            If folio <> 0 Then
                                Try
                                    Dim cfdi As New CFDi33(0, folio)
                                    cfdi.GenerarXMLTimbre(Cadenas.Obtener(76172), True)
                                    cfdi = Nothing
                                    End
                                Catch ex As Exception
                                    MsgBox(Cadenas.Obtener(74938) & modo & Cadenas.Obtener(832) & ex.Message, MsgBoxStyle.Exclamation, Cadenas.Obtener(74996))
                                End Try
                            Else
                                MsgBox(Cadenas.Obtener(75308), MsgBoxStyle.Exclamation, Cadenas.Obtener(75388))
                            End If
                        End If
                    Catch ex As Exception
                        MsgBox(Cadenas.Obtener(75966) & ex.Message, MsgBoxStyle.Exclamation, Cadenas.Obtener(74996))
                    End Try

                ' This branch calls GenerarXMLFormasDigitalesE on CFDi33 with modo, using a fixed
                ' 10-character offset.
                Case Cadenas.Obtener(76180)
                    Try
                        posicion = InStr(My.Application.CommandLineArgs(0), Cadenas.Obtener(76202))
                        If posicion > 0 Then
                            folio = 0
                            folio = CLng(Val(Right(My.Application.CommandLineArgs(0), Len(My.Application.CommandLineArgs(0)) - 10)))
                            If folio <> 0 Then
                                Try
                                    Dim cfdi As New CFDi33(folio, 0)
                                    cfdi.GenerarXMLFormasDigitalesE(modo)
                                    cfdi = Nothing
                                    End
                                Catch ex As Exception
                                    MsgBox(Cadenas.Obtener(74938) & modo & Cadenas.Obtener(832) & ex.Message, MsgBoxStyle.Exclamation, Cadenas.Obtener(74996))
                                End Try
                            Else
                                MsgBox(Cadenas.Obtener(75308), MsgBoxStyle.Exclamation, Cadenas.Obtener(75388))
                            End If
                        End If
                    Catch ex As Exception
                        MsgBox(Cadenas.Obtener(76226) & ex.Message, MsgBoxStyle.Exclamation, Cadenas.Obtener(74996))
                    End Try

                ' Cancellation through CFDi33.CancelarCFDiFormasDigitales. A zero folio shows the
                ' 76390 message instead of the one used by the generation branches.
                Case Cadenas.Obtener(76344)
                    Try
                        posicion = InStr(My.Application.CommandLineArgs(0), Cadenas.Obtener(76366))
                        If posicion > 0 Then
                            folio = 0
                            folio = CLng(Val(Right(My.Application.CommandLineArgs(0), Len(My.Application.CommandLineArgs(0)) - 10)))
                            If folio <> 0 Then
                                Try
                                    Dim cfdi As New CFDi33(folio, 0)
                                    cfdi.CancelarCFDiFormasDigitales()
                                    cfdi = Nothing
                                    End
                                Catch ex As Exception
                                    MsgBox(Cadenas.Obtener(74938) & modo & Cadenas.Obtener(832) & ex.Message, MsgBoxStyle.Exclamation, Cadenas.Obtener(74996))
                                End Try
                            Else
                                MsgBox(Cadenas.Obtener(76390), MsgBoxStyle.Exclamation, Cadenas.Obtener(75388))
                            End If
                        End If
                    Catch ex As Exception
                        MsgBox(Cadenas.Obtener(76472) & ex.Message, MsgBoxStyle.Exclamation, Cadenas.Obtener(74996))
                    End Try

                ' This branch has the same flow as the previous cancellation but constructs CFDi32
                ' instead of CFDi33.
                Case Cadenas.Obtener(76548)
                    Try
                        posicion = InStr(My.Application.CommandLineArgs(0), Cadenas.Obtener(76570))
                        If posicion > 0 Then
                            folio = 0
                            folio = CLng(Val(Right(My.Application.CommandLineArgs(0), Len(My.Application.CommandLineArgs(0)) - 10)))
                            If folio <> 0 Then
                                Try
                                    Dim cfdi As New CFDi32(folio, 0)
                                    cfdi.CancelarCFDiFormasDigitales()
                                    cfdi = Nothing
                                    End
                                Catch ex As Exception
                                    MsgBox(Cadenas.Obtener(74938) & modo & Cadenas.Obtener(832) & ex.Message, MsgBoxStyle.Exclamation, Cadenas.Obtener(74996))
                                End Try
                            Else
                                MsgBox(Cadenas.Obtener(76390), MsgBoxStyle.Exclamation, Cadenas.Obtener(75388))
                            End If
                        End If
                    Catch ex As Exception
                        MsgBox(Cadenas.Obtener(76472) & ex.Message, MsgBoxStyle.Exclamation, Cadenas.Obtener(74996))
                    End Try

                ' This branch runs CFDi32.GenerarXMLFormasDigitales and falls back to
                ' CFDi32OleDB(folio, 1) only when the first attempt throws.
                Case Cadenas.Obtener(76594)
                    Try
                        posicion = InStr(My.Application.CommandLineArgs(0), Cadenas.Obtener(76618))
                        If posicion > 0 Then
                            folio = 0
                            folio = CLng(Val(Right(My.Application.CommandLineArgs(0), Len(My.Application.CommandLineArgs(0)) - 11)))
                            If folio <> 0 Then
                                Try
                                    Dim cfdi As New CFDi32(folio, 0)
                                    cfdi.GenerarXMLFormasDigitales(modo)
                                    cfdi = Nothing
                                    End
                                Catch ex As Exception
                                    MsgBox(Cadenas.Obtener(74938) & modo & Cadenas.Obtener(832) & ex.Message, MsgBoxStyle.Exclamation, Cadenas.Obtener(74996))
                                End Try
                                Try
                                    Dim cfdiOle As New CFDi32OleDB(folio, 1)
                                    cfdiOle.GenerarXMLFormasDigitales(modo)
                                    cfdiOle = Nothing
                                    End
                                Catch ex As Exception
                                    MsgBox(Cadenas.Obtener(74938) & modo & Cadenas.Obtener(832) & ex.Message, MsgBoxStyle.Exclamation, Cadenas.Obtener(74996))
                                End Try
                            Else
                                MsgBox(Cadenas.Obtener(75308), MsgBoxStyle.Exclamation, Cadenas.Obtener(75388))
                            End If
                        End If
                    Catch ex As Exception
                        MsgBox(Cadenas.Obtener(75788) & ex.Message, MsgBoxStyle.Exclamation, Cadenas.Obtener(74996))
                    End Try

                ' Cancellation through CFDi33 with a 12-character offset. It shares its zero-folio
                ' and error messages with the other cancellation branches.
                Case Cadenas.Obtener(76644)
                    Try
                        posicion = InStr(My.Application.CommandLineArgs(0), Cadenas.Obtener(76670))
                        If posicion > 0 Then
                            folio = 0
                            folio = CLng(Val(Right(My.Application.CommandLineArgs(0), Len(My.Application.CommandLineArgs(0)) - 12)))
                            If folio <> 0 Then
                                Try
                                    Dim cfdi As New CFDi33(folio, 0)
                                    cfdi.CancelarCFDiFormasDigitales()
                                    cfdi = Nothing
                                    End
                                Catch ex As Exception
                                    MsgBox(Cadenas.Obtener(74938) & modo & Cadenas.Obtener(832) & ex.Message, MsgBoxStyle.Exclamation, Cadenas.Obtener(74996))
                                End Try
                            Else
                                MsgBox(Cadenas.Obtener(76390), MsgBoxStyle.Exclamation, Cadenas.Obtener(75388))
                            End If
                        End If
                    Catch ex As Exception
                        MsgBox(Cadenas.Obtener(76472) & ex.Message, MsgBoxStyle.Exclamation, Cadenas.Obtener(74996))
                    End Try

                ' Cancellation through CFDi33.CancelarCFDISW, parsed with an 11-character offset.
                Case Cadenas.Obtener(76698)
                    Try
                        posicion = InStr(My.Application.CommandLineArgs(0), Cadenas.Obtener(76722))
                        If posicion > 0 Then
                            folio = 0
                            folio = CLng(Val(Right(My.Application.CommandLineArgs(0), Len(My.Application.CommandLineArgs(0)) - 11)))
                            If folio <> 0 Then
                                Try
                                    Dim cfdi As New CFDi33(folio, 0)
                                    cfdi.CancelarCFDISW()
                                    cfdi = Nothing
                                    End
                                Catch ex As Exception
                                    MsgBox(Cadenas.Obtener(74938) & modo & Cadenas.Obtener(832) & ex.Message, MsgBoxStyle.Exclamation, Cadenas.Obtener(74996))
                                End Try
                            Else
                                MsgBox(Cadenas.Obtener(76390), MsgBoxStyle.Exclamation, Cadenas.Obtener(75388))
                            End If
                        End If
                    Catch ex As Exception
                        MsgBox(Cadenas.Obtener(76472) & ex.Message, MsgBoxStyle.Exclamation, Cadenas.Obtener(74996))
                    End Try

                ' Cancellation through CFDi33.CancelarCFDISF, parsed with an 11-character offset.
                Case Cadenas.Obtener(76748)
                    Try
                        posicion = InStr(My.Application.CommandLineArgs(0), Cadenas.Obtener(76772))
                        If posicion > 0 Then
                            folio = 0
                            folio = CLng(Val(Right(My.Application.CommandLineArgs(0), Len(My.Application.CommandLineArgs(0)) - 11)))
                            If folio <> 0 Then
                                Try
                                    Dim cfdi As New CFDi33(folio, 0)
                                    cfdi.CancelarCFDISF()
                                    cfdi = Nothing
                                    End
                                Catch ex As Exception
                                    MsgBox(Cadenas.Obtener(74938) & modo & Cadenas.Obtener(832) & ex.Message, MsgBoxStyle.Exclamation, Cadenas.Obtener(74996))
                                End Try
                            Else
                                MsgBox(Cadenas.Obtener(76390), MsgBoxStyle.Exclamation, Cadenas.Obtener(75388))
                            End If
                        End If
                    Catch ex As Exception
                        MsgBox(Cadenas.Obtener(76472) & ex.Message, MsgBoxStyle.Exclamation, Cadenas.Obtener(74996))
                    End Try

                ' Balance query. This branch has no Try, so any database or service exception here
                ' propagates out of Main.
                Case Cadenas.Obtener(76798)
                    Dim cadenaConexion As String = Funciones.ObtenerCadenaConexion(False)
                    Dim conexion As New SqlConnection(cadenaConexion)
                    conexion.Open()
                    Dim consulta As String = Cadenas.Obtener(76820)
                    Dim comandoSql As New SqlCommand(consulta, conexion)
                    comandoSql.CommandText = consulta
                    Dim adaptador As New SqlDataAdapter
                    adaptador.SelectCommand = comandoSql
                    Dim datos As New DataSet
                    ' Rows(0) below assumes the configuration query returns at least one row. An
                    ' empty result throws at the comparison.
                    adaptador.Fill(datos, Cadenas.Obtener(2762))
                    ' The column value is compared late-bound with 4. The balance is queried only
                    ' when it matches.
                    If datos.Tables(Cadenas.Obtener(2762)).Rows(0)(Cadenas.Obtener(45558)) = 4 Then
                        ' BalanceAccount receives the 45582 text, two column values converted to
                        ' strings, 0 and Nothing. ConsultarSaldo then performs the request.
                        Dim cuenta As New SW.Services.Account.BalanceAccount(Cadenas.Obtener(45582), datos.Tables(Cadenas.Obtener(2762)).Rows(0)(Cadenas.Obtener(19654)).ToString(), datos.Tables(Cadenas.Obtener(2762)).Rows(0)(Cadenas.Obtener(19678)).ToString(), 0, Nothing)
                        Dim saldo As SW.Services.Account.AccountResponse = cuenta.ConsultarSaldo()
                        ' When the response carries no data, nothing is shown and the branch ends
                        ' silently.
                        If saldo.data IsNot Nothing Then
                            MsgBox(Cadenas.Obtener(76946) & CStr(saldo.data.saldoTimbres), MsgBoxStyle.Exclamation, Cadenas.Obtener(74996))
                        End If
                    End If

                ' Purchase branch, parsed with a fixed 9-character offset. cargarconc runs only
                ' when validar returns True, and this branch has no Try around either call.
                Case Cadenas.Obtener(77036)
                    posicion = InStr(My.Application.CommandLineArgs(0), Cadenas.Obtener(77056))
                    If posicion > 0 Then
                        folio = 0
                        folio = CLng(Val(Right(My.Application.CommandLineArgs(0), Len(My.Application.CommandLineArgs(0)) - 9)))
                        If folio <> 0 Then
                            Dim compra As New Compras(folio)
                            Dim valido As Boolean = compra.validar()
                            If valido Then
                                compra.cargarconc(folio)
                            End If
                            compra = Nothing
                        Else
                            MsgBox(Cadenas.Obtener(77078), MsgBoxStyle.Exclamation, Cadenas.Obtener(74996))
                        End If
                    End If

                ' This branch generates through CFDi32.GenerarXMLCP and falls back to
                ' CFDi32OleDB(folio, 0) only when that throws.
                Case Cadenas.Obtener(77134)
                    Try
                        posicion = InStr(My.Application.CommandLineArgs(0), Cadenas.Obtener(77158))
                        If posicion > 0 Then
                            folio = 0
                            folio = CLng(Val(Right(My.Application.CommandLineArgs(0), Len(My.Application.CommandLineArgs(0)) - 11)))
                            If folio <> 0 Then
                                Try
                                    Dim cfdi As New CFDi32(folio, 0)
                                    cfdi.GenerarXMLCP(modo)
                                    cfdi = Nothing
                                    End
                                Catch ex As Exception
                                    MsgBox(Cadenas.Obtener(74938) & modo & Cadenas.Obtener(832) & ex.Message, MsgBoxStyle.Exclamation, Cadenas.Obtener(74996))
                                End Try
                                Try
                                    Dim cfdiOle As New CFDi32OleDB(folio, 0)
                                    cfdiOle.GenerarXMLFormasDigitales(modo)
                                    cfdiOle = Nothing
                                    End
                                Catch ex As Exception
                                    MsgBox(Cadenas.Obtener(74938) & modo & Cadenas.Obtener(832) & ex.Message, MsgBoxStyle.Exclamation, Cadenas.Obtener(74996))
                                End Try
                            Else
                                MsgBox(Cadenas.Obtener(75308), MsgBoxStyle.Exclamation, Cadenas.Obtener(75388))
                            End If
                        End If
                    Catch ex As Exception
                        MsgBox(Cadenas.Obtener(75788) & ex.Message, MsgBoxStyle.Exclamation, Cadenas.Obtener(74996))
                    End Try

                ' Same flow as the previous branch but with its own marker and a 12-character
                ' offset.
                Case Cadenas.Obtener(77184)
                    Try
                        posicion = InStr(My.Application.CommandLineArgs(0), Cadenas.Obtener(77210))
                        If posicion > 0 Then
                            folio = 0
                            folio = CLng(Val(Right(My.Application.CommandLineArgs(0), Len(My.Application.CommandLineArgs(0)) - 12)))
                            If folio <> 0 Then
                                Try
                                    Dim cfdi As New CFDi32(folio, 0)
                                    cfdi.GenerarXMLCP(modo)
                                    cfdi = Nothing
                                    End
                                Catch ex As Exception
                                    MsgBox(Cadenas.Obtener(74938) & modo & Cadenas.Obtener(832) & ex.Message, MsgBoxStyle.Exclamation, Cadenas.Obtener(74996))
                                End Try
                                Try
                                    Dim cfdiOle As New CFDi32OleDB(folio, 0)
                                    cfdiOle.GenerarXMLFormasDigitales(modo)
                                    cfdiOle = Nothing
                                    End
                                Catch ex As Exception
                                    MsgBox(Cadenas.Obtener(74938) & modo & Cadenas.Obtener(832) & ex.Message, MsgBoxStyle.Exclamation, Cadenas.Obtener(74996))
                                End Try
                            Else
                                MsgBox(Cadenas.Obtener(75308), MsgBoxStyle.Exclamation, Cadenas.Obtener(75388))
                            End If
                        End If
                    Catch ex As Exception
                        MsgBox(Cadenas.Obtener(75788) & ex.Message, MsgBoxStyle.Exclamation, Cadenas.Obtener(74996))
                    End Try

                ' Payroll branch, parsed with a 7-character offset. The INomina constructor sits
                ' outside the inner Try, so constructor failures reach the outer Catch with the
                ' exception text.
                Case Cadenas.Obtener(68666)
                    Try
                        posicion = InStr(My.Application.CommandLineArgs(0), Cadenas.Obtener(77238))
                        If posicion > 0 Then
                            folio = 0
                            folio = CLng(Val(Right(My.Application.CommandLineArgs(0), Len(My.Application.CommandLineArgs(0)) - 7)))
                            If folio <> 0 Then
                                Dim nomina As New INomina(folio, 1)
                                Try
                                    ' A GenerarNomina failure shows only the 74938 text plus modo,
                                    ' without exception details. There is no End here, so the
                                    ' process stops at the final End.
                                    nomina.GenerarNomina()
                                    nomina = Nothing
                                Catch
                                    MsgBox(Cadenas.Obtener(74938) & modo)
                                End Try
                            Else
                                MsgBox(Cadenas.Obtener(75308), MsgBoxStyle.Exclamation, Cadenas.Obtener(75388))
                            End If
                        End If
                    Catch ex As Exception
                        MsgBox(Cadenas.Obtener(75788) & ex.Message, MsgBoxStyle.Exclamation, Cadenas.Obtener(74996))
                    End Try

                ' Remote lookup over a service client. The first argument carries two
                ' comma-separated values, each with a fixed prefix removed.
                Case Cadenas.Obtener(77256)
                    Try
                        Dim cifrador As New Encriptacion
                        Dim credencial As String = cifrador.DesEncripta(Cadenas.Obtener(77284))
                        ' Part 0 of the first argument becomes the user and part 1 the key. An
                        ' argument without a comma makes the index 1 lookup throw, and the Catch
                        ' shows that error.
                        Dim usuarioServicio As String = My.Application.CommandLineArgs(0).Split(","c)(0).Replace(Cadenas.Obtener(77364), "")
                        Dim claveServicio As String = My.Application.CommandLineArgs(0).Split(","c)(1).Replace(Cadenas.Obtener(77394), "")
                        Dim servicio As New PRIRETROService.ServicioPRIRETROClient
                        Dim encabezado As MessageHeader
                        Dim respuestaIP As Object
                        ' Inside the OperationContextScope, headers added to
                        ' OperationContext.Current apply to calls made on this client's channel.
                        ' That is why the header is added before GetIP.
                        Using alcance As New OperationContextScope(servicio.InnerChannel)
                            ' The header's name and namespace come from Cadenas, and its value is
                            ' the decrypted 77284 text.
                            encabezado = MessageHeader.CreateHeader(Cadenas.Obtener(77418), Cadenas.Obtener(77448), cifrador.DesEncripta(Cadenas.Obtener(77284)))
                            OperationContext.Current.OutgoingMessageHeaders.Add(encabezado)
                            ' The result is used late-bound: element 0 is compared with the 11850
                            ' value and element 1 is the text shown to the user.
                            respuestaIP = servicio.GetIP(usuarioServicio, claveServicio)
                            ' Funciones.Notificar is called with False and the response text only
                            ' when element 0 matches.
                            If respuestaIP(0) = Cadenas.Obtener(11850) Then
                                Funciones.Notificar(False, CStr(respuestaIP(1)))
                            End If
                        End Using
                        ' The response text is shown after the scope closes, whether or not the
                        ' notification ran.
                        MsgBox(respuestaIP(1), MsgBoxStyle.Exclamation, Cadenas.Obtener(74996))
                    Catch ex As Exception
                        MsgBox(ex.Message)
                    End Try

                ' Pending-registration processing. For each pending record of one client, it calls
                ' two web endpoints, stores the outcome and lets the user retry a record.
                Case Cadenas.Obtener(77506)
                    Try
                        MsgBox(Cadenas.Obtener(77540))
                        Dim idCliente As Integer
                        ' The client id is the first comma part of the first argument with the
                        ' 77596 prefix removed. Non-numeric text makes CInt throw, and the Catch
                        ' below reports it.
                        idCliente = CInt(My.Application.CommandLineArgs(0).Split(","c)(0).Replace(Cadenas.Obtener(77596), ""))
                        Dim cadenaConexion As String = Funciones.ObtenerCadenaConexion(False)
                        Dim conexion As New SqlConnection(cadenaConexion)
                        conexion.Open()
                        ' The 77632 configuration query is shared with three other branches. It
                        ' supplies the encrypted user and key columns.
                        Dim consulta As String = Cadenas.Obtener(77632)
                        Dim adaptador As New SqlDataAdapter
                        Dim comandoSql As New SqlCommand(consulta, conexion)
                        comandoSql.CommandText = consulta
                        adaptador.SelectCommand = comandoSql
                        Dim datosConfig As New DataSet
                        adaptador.Fill(datosConfig, Cadenas.Obtener(77732))
                        Dim usuario As String = ""
                        Dim clave As String = ""
                        ' Or is not short-circuiting and checks both columns. If either is DBNull,
                        ' a message is shown and the process ends.
                        If IsDBNull(datosConfig.Tables(Cadenas.Obtener(77732)).Rows(0)(Cadenas.Obtener(77748))) Or IsDBNull(datosConfig.Tables(Cadenas.Obtener(77732)).Rows(0)(Cadenas.Obtener(77898))) Then
                            MsgBox(Cadenas.Obtener(77770), MsgBoxStyle.Exclamation, Cadenas.Obtener(77732))
                            End
                        End If
                        Dim util As New Utilerias
                        usuario = util.Desencriptar(CStr(datosConfig.Tables(Cadenas.Obtener(77732)).Rows(0)(Cadenas.Obtener(77748))))
                        clave = util.Desencriptar(CStr(datosConfig.Tables(Cadenas.Obtener(77732)).Rows(0)(Cadenas.Obtener(77898))))
                        ' The same SqlCommand is reused with new text and one parameter named by
                        ' 74920, and the adapter still points at it for the second Fill.
                        consulta = Cadenas.Obtener(77920)
                        comandoSql.CommandText = consulta
                        comandoSql.Parameters.AddWithValue(Cadenas.Obtener(74920), idCliente)
                        adaptador.SelectCommand = comandoSql
                        Dim datosPendientes As New DataSet
                        adaptador.Fill(datosPendientes, Cadenas.Obtener(78798))
                        Dim indice As Integer
                        ' The upper bound is evaluated once, at the start. The loop variable may
                        ' be decremented further down to process the same record again.
                        For indice = 0 To datosPendientes.Tables(Cadenas.Obtener(78798)).Rows.Count - 1
                            Dim idRegistro As Integer = CInt(datosPendientes.Tables(Cadenas.Obtener(78798)).Rows(indice)(Cadenas.Obtener(78824)))
                            Dim descripcion As String = CStr(datosPendientes.Tables(Cadenas.Obtener(78798)).Rows(indice)(Cadenas.Obtener(23298)))
                            Dim claveRegistro As String = CStr(datosPendientes.Tables(Cadenas.Obtener(78798)).Rows(indice)(Cadenas.Obtener(78848)))
                            Dim valorExtra As Integer
                            ' When the type column equals 3, the extra value column is parsed with
                            ' Double.Parse under the current culture and then rounded by CInt. For
                            ' example, "12.0" gives 12 and "2.5" gives 2.
                            If datosPendientes.Tables(Cadenas.Obtener(78798)).Rows(indice)(Cadenas.Obtener(78858)) = 3 Then
                                valorExtra = CInt(Double.Parse(CStr(datosPendientes.Tables(Cadenas.Obtener(78798)).Rows(indice)(Cadenas.Obtener(78884)))))
                            Else
                                ' For any other type the extra value is 0, which keeps it out of
                                ' the request below.
                                valorExtra = CInt(Double.Parse(CStr(0)))
                            End If
                            ' The TLS 1.2 setting is process-wide through ServicePointManager and
                            ' is applied before each record's requests.
                            System.Net.ServicePointManager.SecurityProtocol = System.Net.SecurityProtocolType.Tls12
                            Dim clienteRest As New RestClient(Cadenas.Obtener(78898))
                            ' First request: a POST to the 78956 resource on the 78898 base
                            ' address, carrying the two 78980 and 79032 headers used by every REST
                            ' call in this file.
                            Dim solicitud As New RestRequest(Cadenas.Obtener(78956), Method.POST)
                            solicitud.AddHeader(Cadenas.Obtener(78980), Cadenas.Obtener(78996))
                            solicitud.AddHeader(Cadenas.Obtener(79032), Cadenas.Obtener(79060))
                            solicitud.AddParameter(Cadenas.Obtener(79130), usuario)
                            solicitud.AddParameter(Cadenas.Obtener(79140), clave)
                            solicitud.AddParameter(Cadenas.Obtener(79150), claveRegistro)
                            solicitud.AddParameter(Cadenas.Obtener(79174), descripcion)
                            ' The extra value is sent only when nonzero, so a parsed value of 0 is
                            ' indistinguishable from no value.
                            If valorExtra <> 0 Then
                                solicitud.AddParameter(Cadenas.Obtener(79194), valorExtra)
                            End If
                            Dim respuesta As IRestResponse = clienteRest.Execute(solicitud)
                            Dim contenido As String = respuesta.Content
                            ' A non-JSON response makes JObject.Parse throw. The outer Catch then
                            ' stops processing of all remaining records.
                            Dim json As JObject = JObject.Parse(contenido)
                            ' The flag is converted to Boolean?. A missing or null flag gives
                            ' Nothing, which If treats as False, sending the record to the 79934
                            ' update in the Else branch.
                            If CType(json(Cadenas.Obtener(79208)), Boolean?) Then
                                ' The loop iterates a one-element array, so its body runs exactly
                                ' once per successful first request.
                                For Each elemento As JToken In {json(Cadenas.Obtener(79226))}
                                    Dim token As String = json(Cadenas.Obtener(79226))(Cadenas.Obtener(79238)).ToString()
                                    clienteRest = New RestClient(Cadenas.Obtener(78898))
                                    ' Second request: a POST to the 79256 resource carrying the
                                    ' credentials and the token returned by the first request.
                                    solicitud = New RestRequest(Cadenas.Obtener(79256), Method.POST)
                                    solicitud.AddHeader(Cadenas.Obtener(78980), Cadenas.Obtener(78996))
                                    solicitud.AddHeader(Cadenas.Obtener(79032), Cadenas.Obtener(79060))
                                    solicitud.AddParameter(Cadenas.Obtener(79130), usuario)
                                    solicitud.AddParameter(Cadenas.Obtener(79140), clave)
                                    solicitud.AddParameter(Cadenas.Obtener(79238), token)
                                    respuesta = clienteRest.Execute(solicitud)
                                    contenido = respuesta.Content
                                    ' EsJsonValido decides whether the response can be parsed. If
                                    ' not, the request is sent once more and the second response
                                    ' is parsed without a check.
                                    If EsJsonValido(contenido) Then
                                        json = JObject.Parse(contenido)
                                    Else
                                        respuesta = clienteRest.Execute(solicitud)
                                        contenido = respuesta.Content
                                        json = JObject.Parse(contenido)
                                    End If
                                    Dim datos As JToken = json(Cadenas.Obtener(79226))
                                    ' Only a successful second response writes the composed result
                                    ' to the record identified by idRegistro.
                                    If CType(json(Cadenas.Obtener(79208)), Boolean?) Then
                                        comandoSql = New SqlCommand(Cadenas.Obtener(79278), conexion)
                                        comandoSql.CommandType = CommandType.Text
                                        ' The text parameter is the 79454 prefix, the 79472 field,
                                        ' the 65122 separator, and then either the 11850 or the
                                        ' 10234 value, chosen by whether the 79490 field equals
                                        ' the 79506 value.
                                        comandoSql.Parameters.AddWithValue(Cadenas.Obtener(79430), Cadenas.Obtener(79454) & datos(Cadenas.Obtener(79472)).ToString() & Cadenas.Obtener(65122) & If(datos(Cadenas.Obtener(79490)).ToString() = Cadenas.Obtener(79506), Cadenas.Obtener(11850), Cadenas.Obtener(10234)))
                                        comandoSql.Parameters.AddWithValue(Cadenas.Obtener(79524), idRegistro)
                                        comandoSql.ExecuteNonQuery()
                                    End If
                                    ' The prompt shows the record key and several response fields.
                                    ' Yes decrements indice, so Next returns to the same record
                                    ' and both requests are repeated. No runs the 79934 update for
                                    ' the record.
                                    If MsgBox(Cadenas.Obtener(79548) & claveRegistro & Cadenas.Obtener(79576) & datos(Cadenas.Obtener(2080)).ToString() & Cadenas.Obtener(79596) & datos(Cadenas.Obtener(78884)).ToString() & Cadenas.Obtener(79616) & datos(Cadenas.Obtener(79642)).ToString() & Cadenas.Obtener(79660) & datos(Cadenas.Obtener(9912)).ToString() & Cadenas.Obtener(79680) & datos(Cadenas.Obtener(79472)).ToString() & Cadenas.Obtener(79732) & json(Cadenas.Obtener(79758)).ToString() & Cadenas.Obtener(79776), MsgBoxStyle.YesNo Or MsgBoxStyle.Critical Or MsgBoxStyle.Question, Cadenas.Obtener(74996)) = MsgBoxResult.Yes Then
                                        indice = indice - 1
                                    Else
                                        comandoSql = New SqlCommand(Cadenas.Obtener(79934), conexion)
                                        comandoSql.CommandType = CommandType.Text
                                        comandoSql.Parameters.AddWithValue(Cadenas.Obtener(79524), idRegistro)
                                        comandoSql.ExecuteNonQuery()
                                    End If
                                Next
                            Else
                                ' When the first request reports failure, the same 79934 update is
                                ' run for the record without asking the user.
                                comandoSql = New SqlCommand(Cadenas.Obtener(79934), conexion)
                                comandoSql.CommandType = CommandType.Text
                                comandoSql.Parameters.AddWithValue(Cadenas.Obtener(79524), idRegistro)
                                comandoSql.ExecuteNonQuery()
                            End If
                        Next
                    Catch ex As Exception
                        ' Any exception stops the loop, so records after the failing one remain
                        ' unprocessed.
                        MsgBox(Cadenas.Obtener(80046) & ex.Message, MsgBoxStyle.Exclamation, Cadenas.Obtener(77732))
                    End Try

                ' List synchronisation: reads the stored credentials, posts to the 80138 resource
                ' and runs one statement per returned record.
                Case Cadenas.Obtener(80106)
                    Try
                        Dim cadenaConexion As String = Funciones.ObtenerCadenaConexion(False)
                        Dim conexion As New SqlConnection(cadenaConexion)
                        conexion.Open()
                        Dim consulta As String = Cadenas.Obtener(77632)
                        Dim adaptador As New SqlDataAdapter
                        Dim comandoSql As New SqlCommand(consulta, conexion)
                        comandoSql.CommandText = consulta
                        adaptador.SelectCommand = comandoSql
                        Dim datosConfig As New DataSet
                        adaptador.Fill(datosConfig, Cadenas.Obtener(77732))
                        Dim usuario As String = ""
                        Dim clave As String = ""
                        If IsDBNull(datosConfig.Tables(Cadenas.Obtener(77732)).Rows(0)(Cadenas.Obtener(77748))) Or IsDBNull(datosConfig.Tables(Cadenas.Obtener(77732)).Rows(0)(Cadenas.Obtener(77898))) Then
                            MsgBox(Cadenas.Obtener(77770), MsgBoxStyle.Exclamation, Cadenas.Obtener(77732))
                            End
                        End If
                        Dim util As New Utilerias
                        usuario = util.Desencriptar(CStr(datosConfig.Tables(Cadenas.Obtener(77732)).Rows(0)(Cadenas.Obtener(77748))))
                        clave = util.Desencriptar(CStr(datosConfig.Tables(Cadenas.Obtener(77732)).Rows(0)(Cadenas.Obtener(77898))))
                        System.Net.ServicePointManager.SecurityProtocol = System.Net.SecurityProtocolType.Tls12
                        Dim clienteRest As New RestClient(Cadenas.Obtener(78898))
                        Dim solicitud As New RestRequest(Cadenas.Obtener(80138), Method.POST)
                        solicitud.AddHeader(Cadenas.Obtener(78980), Cadenas.Obtener(78996))
                        solicitud.AddHeader(Cadenas.Obtener(79032), Cadenas.Obtener(79060))
                        solicitud.AddParameter(Cadenas.Obtener(79130), usuario)
                        solicitud.AddParameter(Cadenas.Obtener(79140), clave)
                        Dim respuesta As IRestResponse = clienteRest.Execute(solicitud)
                        Dim contenido As String = respuesta.Content
                        Dim json As JObject = JObject.Parse(contenido)
                        ' Each record's 80230 and 80282 fields are quote-doubled into the
                        ' statement text. A response without the 79226 field makes the For Each
                        ' throw, and the Catch reports it.
                        For Each registro As JToken In json(Cadenas.Obtener(79226))
                            comandoSql = New SqlCommand(Cadenas.Obtener(80162) & registro(Cadenas.Obtener(80230)).ToString().Replace("'", "''") & Cadenas.Obtener(80244) & registro(Cadenas.Obtener(80282)).ToString().Replace("'", "''") & Cadenas.Obtener(10802), conexion)
                            comandoSql.CommandType = CommandType.Text
                            comandoSql.ExecuteNonQuery()
                        Next
                    Catch ex As Exception
                        MsgBox(Cadenas.Obtener(80290) & ex.Message, MsgBoxStyle.Exclamation, Cadenas.Obtener(74996))
                    End Try

                ' Catalog synchronisation: one response carries several arrays under the 79226
                ' field, and each array is written with its own statement text.
                Case Cadenas.Obtener(80346)
                    Try
                        Dim cadenaConexion As String = Funciones.ObtenerCadenaConexion(False)
                        Dim conexion As New SqlConnection(cadenaConexion)
                        conexion.Open()
                        Dim consulta As String = Cadenas.Obtener(77632)
                        Dim adaptador As New SqlDataAdapter
                        Dim comandoSql As New SqlCommand(consulta, conexion)
                        comandoSql.CommandText = consulta
                        adaptador.SelectCommand = comandoSql
                        Dim datosConfig As New DataSet
                        adaptador.Fill(datosConfig, Cadenas.Obtener(77732))
                        Dim usuario As String = ""
                        Dim clave As String = ""
                        If IsDBNull(datosConfig.Tables(Cadenas.Obtener(77732)).Rows(0)(Cadenas.Obtener(77748))) Or IsDBNull(datosConfig.Tables(Cadenas.Obtener(77732)).Rows(0)(Cadenas.Obtener(77898))) Then
                            MsgBox(Cadenas.Obtener(77770), MsgBoxStyle.Exclamation, Cadenas.Obtener(77732))
                            End
                        End If
                        Dim util As New Utilerias
                        usuario = util.Desencriptar(CStr(datosConfig.Tables(Cadenas.Obtener(77732)).Rows(0)(Cadenas.Obtener(77748))))
                        clave = util.Desencriptar(CStr(datosConfig.Tables(Cadenas.Obtener(77732)).Rows(0)(Cadenas.Obtener(77898))))
                        System.Net.ServicePointManager.SecurityProtocol = System.Net.SecurityProtocolType.Tls12
                        Dim clienteRest As New RestClient(Cadenas.Obtener(78898))
                        Dim solicitud As New RestRequest(Cadenas.Obtener(80376), Method.POST)
                        solicitud.AddHeader(Cadenas.Obtener(78980), Cadenas.Obtener(78996))
                        solicitud.AddHeader(Cadenas.Obtener(79032), Cadenas.Obtener(79060))
                        solicitud.AddParameter(Cadenas.Obtener(79130), usuario)
                        solicitud.AddParameter(Cadenas.Obtener(79140), clave)
                        Dim respuesta As IRestResponse = clienteRest.Execute(solicitud)
                        Dim contenido As String = respuesta.Content
                        Dim json As JObject = JObject.Parse(contenido)
                        Dim claveCatalogo As String

                        ' Each element's 80282 key and 13024 description are inserted into the
                        ' statement, with the description appearing twice.
                        For Each catalogo As JToken In json(Cadenas.Obtener(79226))(Cadenas.Obtener(80402))
                            comandoSql = New SqlCommand(Cadenas.Obtener(80418) & catalogo(Cadenas.Obtener(80282)).ToString().Replace("'", "''") & Cadenas.Obtener(21842) & catalogo(Cadenas.Obtener(13024)).ToString().Replace("'", "''") & Cadenas.Obtener(80532) & catalogo(Cadenas.Obtener(13024)).ToString().Replace("'", "''") & Cadenas.Obtener(21852), conexion)
                            comandoSql.CommandType = CommandType.Text
                            comandoSql.ExecuteNonQuery()
                        Next

                        ' This loop has the same shape as the previous one, with its own statement
                        ' text, reading the 80668 array.
                        For Each catalogo As JToken In json(Cadenas.Obtener(79226))(Cadenas.Obtener(80668))
                            claveCatalogo = CStr(catalogo(Cadenas.Obtener(80282)))
                            comandoSql = New SqlCommand(Cadenas.Obtener(80692) & catalogo(Cadenas.Obtener(80282)).ToString().Replace("'", "''") & Cadenas.Obtener(21842) & catalogo(Cadenas.Obtener(13024)).ToString().Replace("'", "''") & Cadenas.Obtener(80822) & catalogo(Cadenas.Obtener(13024)).ToString().Replace("'", "''") & Cadenas.Obtener(21852), conexion)
                            comandoSql.CommandType = CommandType.Text
                            comandoSql.ExecuteNonQuery()
                        Next

                        ' This loop has the same shape again, with its own statement text, reading
                        ' the 80966 array.
                        For Each catalogo As JToken In json(Cadenas.Obtener(79226))(Cadenas.Obtener(80966))
                            claveCatalogo = CStr(catalogo(Cadenas.Obtener(80282)))
                            comandoSql = New SqlCommand(Cadenas.Obtener(80994) & catalogo(Cadenas.Obtener(80282)).ToString().Replace("'", "''") & Cadenas.Obtener(21842) & catalogo(Cadenas.Obtener(13024)).ToString().Replace("'", "''") & Cadenas.Obtener(81134) & catalogo(Cadenas.Obtener(13024)).ToString().Replace("'", "''") & Cadenas.Obtener(21852), conexion)
                            comandoSql.CommandType = CommandType.Text
                            comandoSql.ExecuteNonQuery()
                        Next

                        ' This loop has the same shape again, with its own statement text, reading
                        ' the 81282 array.
                        For Each catalogo As JToken In json(Cadenas.Obtener(79226))(Cadenas.Obtener(81282))
                            claveCatalogo = CStr(catalogo(Cadenas.Obtener(80282)))
                            comandoSql = New SqlCommand(Cadenas.Obtener(81310) & catalogo(Cadenas.Obtener(80282)).ToString().Replace("'", "''") & Cadenas.Obtener(21842) & catalogo(Cadenas.Obtener(13024)).ToString().Replace("'", "''") & Cadenas.Obtener(81448) & catalogo(Cadenas.Obtener(13024)).ToString().Replace("'", "''") & Cadenas.Obtener(21852), conexion)
                            comandoSql.CommandType = CommandType.Text
                            comandoSql.ExecuteNonQuery()
                        Next

                        ' Each element here produces two statements: one from six of its own
                        ' fields, then one from six fields of its nested 81616 object together
                        ' with the element's key.
                        For Each catalogo As JToken In json(Cadenas.Obtener(79226))(Cadenas.Obtener(81596))
                            Dim detalle As JObject = CType(catalogo(Cadenas.Obtener(81616)), JObject)
                            comandoSql = New SqlCommand(Cadenas.Obtener(81636) & catalogo(Cadenas.Obtener(80282)).ToString().Replace("'", "''") & Cadenas.Obtener(21842) & catalogo(Cadenas.Obtener(13024)).ToString().Replace("'", "''") & Cadenas.Obtener(21842) & catalogo(Cadenas.Obtener(81840)).ToString().Replace("'", "''") & Cadenas.Obtener(21842) & catalogo(Cadenas.Obtener(81856)).ToString().Replace("'", "''") & Cadenas.Obtener(21842) & catalogo(Cadenas.Obtener(81868)).ToString().Replace("'", "''") & Cadenas.Obtener(21842) & catalogo(Cadenas.Obtener(81894)).ToString().Replace("'", "''") & Cadenas.Obtener(81912) & catalogo(Cadenas.Obtener(13024)).ToString().Replace("'", "''") & Cadenas.Obtener(21852), conexion)
                            comandoSql.CommandType = CommandType.Text
                            comandoSql.ExecuteNonQuery()
                            comandoSql = New SqlCommand(Cadenas.Obtener(82052) & detalle(Cadenas.Obtener(82134)).ToString().Replace("'", "''") & Cadenas.Obtener(82158) & detalle(Cadenas.Obtener(82192)).ToString().Replace("'", "''") & Cadenas.Obtener(82214) & detalle(Cadenas.Obtener(82246)).ToString().Replace("'", "''") & Cadenas.Obtener(82270) & detalle(Cadenas.Obtener(82304)).ToString().Replace("'", "''") & Cadenas.Obtener(82326) & detalle(Cadenas.Obtener(82368)).ToString().Replace("'", "''") & Cadenas.Obtener(82402) & detalle(Cadenas.Obtener(79490)).ToString().Replace("'", "''") & Cadenas.Obtener(82426) & catalogo(Cadenas.Obtener(80282)).ToString().Replace("'", "''") & Cadenas.Obtener(10802), conexion)
                            comandoSql.CommandType = CommandType.Text
                            comandoSql.ExecuteNonQuery()
                        Next

                        Dim tipo As String
                        Dim descripcionLarga As String
                        Dim descripcionCorta As String
                        Dim idExistente As Object
                        ' The last array sets a type and two description lengths for each element
                        ' before running a scalar statement.
                        For Each catalogo As JToken In json(Cadenas.Obtener(79226))(Cadenas.Obtener(82468))
                            ' The type starts at the 82490 value and changes only when one of the
                            ' two conditions below matches.
                            tipo = Cadenas.Obtener(82490)
                            ' And evaluates both tests. The 82520 type needs the 81868 field to
                            ' equal the 2810 value and the 23298 field to contain the 82510 text.
                            If catalogo(Cadenas.Obtener(81868)).ToString() = Cadenas.Obtener(2810) And catalogo(Cadenas.Obtener(23298)).ToString().Contains(Cadenas.Obtener(82510)) Then
                                tipo = Cadenas.Obtener(82520)
                            ElseIf catalogo(Cadenas.Obtener(81868)).ToString() = Cadenas.Obtener(72304) Or catalogo(Cadenas.Obtener(81868)).ToString() = Cadenas.Obtener(72338) Then
                                tipo = Cadenas.Obtener(82540)
                            End If
                            ' The long description depends on the 81868 field. Any value other
                            ' than the four handled below leaves it empty, which in turn makes the
                            ' short description empty.
                            descripcionLarga = ""
                            If CStr(catalogo(Cadenas.Obtener(81868))) = Cadenas.Obtener(72304) Then
                                ' The 79642 text is cut to 180 characters. For example, a
                                ' 200-character value keeps its first 180.
                                descripcionLarga = Left(catalogo(Cadenas.Obtener(79642)).ToString(), 180)
                            ElseIf CStr(catalogo(Cadenas.Obtener(81868))) = Cadenas.Obtener(2810) Or CStr(catalogo(Cadenas.Obtener(81868))) = Cadenas.Obtener(11850) Then
                                descripcionLarga = Left(catalogo(Cadenas.Obtener(79642)).ToString() & Cadenas.Obtener(82560) & catalogo(Cadenas.Obtener(304)).ToString(), 180)
                            ElseIf CStr(catalogo(Cadenas.Obtener(81868))) = Cadenas.Obtener(72338) Then
                                ' An empty 82568 field, or one equal to the 10234 value, falls
                                ' back to the 304 field. Otherwise the 82568 field follows the
                                ' separator.
                                If CStr(catalogo(Cadenas.Obtener(82568))) = "" Or CStr(catalogo(Cadenas.Obtener(82568))) = Cadenas.Obtener(10234) Then
                                    descripcionLarga = Left(catalogo(Cadenas.Obtener(79642)).ToString() & Cadenas.Obtener(82560) & catalogo(Cadenas.Obtener(304)).ToString(), 180)
                                Else
                                    descripcionLarga = Left(catalogo(Cadenas.Obtener(79642)).ToString() & Cadenas.Obtener(82560) & catalogo(Cadenas.Obtener(82568)).ToString(), 180)
                                End If
                            End If
                            ' The short description is the first 24 characters of the long one. A
                            ' 180-character long description gives 24 characters, while a
                            ' 10-character one is kept whole.
                            descripcionCorta = Left(descripcionLarga, 24)
                            ' The statement returns a single value through ExecuteScalar. The type
                            ' is inserted unescaped because it always comes from Cadenas, while
                            ' every catalog field is quote-doubled.
                            comandoSql = New SqlCommand(Cadenas.Obtener(82588) & catalogo(Cadenas.Obtener(23298)).ToString().Replace("'", "''") & Cadenas.Obtener(21842) & catalogo(Cadenas.Obtener(23298)).ToString().Replace("'", "''") & Cadenas.Obtener(21842) & descripcionLarga.Replace("'", "''") & Cadenas.Obtener(21842) & descripcionCorta.Replace("'", "''") & Cadenas.Obtener(21842) & catalogo(Cadenas.Obtener(78884)).ToString().Replace("'", "''") & Cadenas.Obtener(21842) & catalogo(Cadenas.Obtener(83052)).ToString().Replace("'", "''") & Cadenas.Obtener(21842) & catalogo(Cadenas.Obtener(81894)).ToString().Replace("'", "''") & Cadenas.Obtener(21842) & catalogo(Cadenas.Obtener(81868)).ToString().Replace("'", "''") & Cadenas.Obtener(83074) & tipo & Cadenas.Obtener(83106) & catalogo(Cadenas.Obtener(23298)).ToString().Replace("'", "''") & Cadenas.Obtener(83264) & catalogo(Cadenas.Obtener(23298)).ToString().Replace("'", "''") & Cadenas.Obtener(83296), conexion)
                            comandoSql.CommandType = CommandType.Text
                            idExistente = comandoSql.ExecuteScalar()
                            ' The follow-up statement runs whenever the scalar result is not
                            ' DBNull, with that result concatenated into its text.
                            If Not IsDBNull(idExistente) Then
                                comandoSql = New SqlCommand(Cadenas.Obtener(83352) & idExistente & Cadenas.Obtener(83508), conexion)
                                comandoSql.CommandType = CommandType.Text
                                comandoSql.ExecuteNonQuery()
                            End If
                        Next

                        ' The completion message and the connection close run only when every
                        ' statement in the branch succeeded.
                        MsgBox(Cadenas.Obtener(83548), MsgBoxStyle.Information, Cadenas.Obtener(83610))
                        conexion.Close()
                    Catch ex As Exception
                        MsgBox(Cadenas.Obtener(83676) & ex.Message, MsgBoxStyle.Exclamation, Cadenas.Obtener(74996))
                    End Try

                ' The user's answer picks what Ejecutar runs, with the same 84226 second argument
                ' in both cases. A third answer shows a message, and any other answer, including
                ' an empty one from Cancel, does nothing.
                Case Cadenas.Obtener(83762)
                    Dim respuesta As String = InputBox(Cadenas.Obtener(83788), Cadenas.Obtener(84022), "")
                    Select Case respuesta
                        Case Cadenas.Obtener(11850)
                            Ejecutar(Cadenas.Obtener(84074), Cadenas.Obtener(84226))
                        Case Cadenas.Obtener(2810)
                            Ejecutar(Cadenas.Obtener(84244), Cadenas.Obtener(84226))
                        Case Cadenas.Obtener(72304)
                            MsgBox(Cadenas.Obtener(84404))
                    End Select

                ' Update check: posts the stored credentials to the 84788 resource and, when the
                ' response contains the 84824 field, offers to run it.
                Case Cadenas.Obtener(84744)
                    Try
                        Dim cadenaConexion As String = Funciones.ObtenerCadenaConexion(False)
                        Dim conexion As New SqlConnection(cadenaConexion)
                        conexion.Open()
                        Dim consulta As String = Cadenas.Obtener(77632)
                        Dim adaptador As New SqlDataAdapter
                        Dim comandoSql As New SqlCommand(consulta, conexion)
                        comandoSql.CommandText = consulta
                        adaptador.SelectCommand = comandoSql
                        Dim datosConfig As New DataSet
                        adaptador.Fill(datosConfig, Cadenas.Obtener(77732))
                        Dim usuario As String = ""
                        Dim clave As String = ""
                        If IsDBNull(datosConfig.Tables(Cadenas.Obtener(77732)).Rows(0)(Cadenas.Obtener(77748))) Or IsDBNull(datosConfig.Tables(Cadenas.Obtener(77732)).Rows(0)(Cadenas.Obtener(77898))) Then
                            MsgBox(Cadenas.Obtener(77770), MsgBoxStyle.Exclamation, Cadenas.Obtener(77732))
                            End
                        End If
                        Dim util As New Utilerias
                        usuario = util.Desencriptar(CStr(datosConfig.Tables(Cadenas.Obtener(77732)).Rows(0)(Cadenas.Obtener(77748))))
                        clave = util.Desencriptar(CStr(datosConfig.Tables(Cadenas.Obtener(77732)).Rows(0)(Cadenas.Obtener(77898))))
                        System.Net.ServicePointManager.SecurityProtocol = System.Net.SecurityProtocolType.Tls12
                        Dim clienteRest As New RestClient(Cadenas.Obtener(78898))
                        Dim solicitud As New RestRequest(Cadenas.Obtener(84788), Method.POST)
                        solicitud.AddHeader(Cadenas.Obtener(78980), Cadenas.Obtener(78996))
                        solicitud.AddHeader(Cadenas.Obtener(79032), Cadenas.Obtener(79060))
                        solicitud.AddParameter(Cadenas.Obtener(79130), usuario)
                        solicitud.AddParameter(Cadenas.Obtener(79140), clave)
                        Dim respuesta As IRestResponse = clienteRest.Execute(solicitud)
                        Dim contenido As String = respuesta.Content
                        Dim json As JObject = JObject.Parse(contenido)
                        If json(Cadenas.Obtener(84824)) IsNot Nothing Then
                            ' OK passes the 84824 value to Ejecutar. Cancel ends the process at
                            ' once.
                            Dim resultado As MsgBoxResult = MsgBox(Cadenas.Obtener(84848) & json(Cadenas.Obtener(85560)).ToString() & Cadenas.Obtener(85582), MsgBoxStyle.OkCancel Or MsgBoxStyle.Information, Cadenas.Obtener(77732))
                            If resultado = MsgBoxResult.Ok Then
                                Ejecutar(CStr(json(Cadenas.Obtener(84824))), Cadenas.Obtener(84226))
                            Else
                                End
                            End If
                        Else
                            ' A response without the 84824 field only shows a message.
                            MsgBox(Cadenas.Obtener(85992), MsgBoxStyle.Exclamation, Cadenas.Obtener(77732))
                        End If
                    Catch ex As Exception
                        MsgBox(Cadenas.Obtener(80290) & ex.Message, MsgBoxStyle.Exclamation, Cadenas.Obtener(77732))
                    End Try

                ' Third relation branch. Unlike the first two relation branches it sits in a Try,
                ' and it uses a 19-character offset with TipoRelacion.Tercera.
                Case Cadenas.Obtener(86152)
                    Try
                        posicion = InStr(My.Application.CommandLineArgs(0), Cadenas.Obtener(86194))
                        If posicion > 0 Then
                            folioBase2 = 0
                            ' For a 40-character argument with the marker at position 1, Right
                            ' keeps the last 40-1-19=20 characters.
                            folioBase2 = CLng(Val(Right(My.Application.CommandLineArgs(0), Len(My.Application.CommandLineArgs(0)) - posicion - 19)))
                            If My.Application.CommandLineArgs.Count > 1 Then
                                posicion = InStr(My.Application.CommandLineArgs(1), Cadenas.Obtener(75520))
                                If posicion > 0 Then
                                    folioAsociado2 = CLng(Val(Right(My.Application.CommandLineArgs(1), Len(My.Application.CommandLineArgs(1)) - posicion - 5)))
                                End If
                            Else
                                MsgBox(Cadenas.Obtener(75536), MsgBoxStyle.Exclamation, Cadenas.Obtener(75388))
                            End If
                            If folioBase2 <> 0 And folioAsociado2 <> 0 Then
                                Funciones.Relacionar(folioBase2, folioAsociado2, Funciones.TipoRelacion.Tercera)
                            End If
                        Else
                            MsgBox(Cadenas.Obtener(75612) & My.Application.CommandLineArgs(0) & Cadenas.Obtener(75662), MsgBoxStyle.Exclamation, Cadenas.Obtener(75388))
                        End If
                    Catch ex As Exception
                        MsgBox(ex.Message)
                    End Try

                ' Credential refresh: sends version and identity data with built-in encrypted
                ' credentials and stores the returned user and key, re-encrypted, in the database.
                Case Cadenas.Obtener(86238)
                    Try
                        Dim util As New Utilerias
                        Dim extra As String = ""
                        ' Part 0, with its prefix removed, is split on dots. For example, "3.1.4"
                        ' gives "3" and "1", and the rest is ignored. Text without a dot makes the
                        ' index 1 lookup throw.
                        Dim partesVersion As String() = My.Application.CommandLineArgs(0).Split(","c)(0).Replace(Cadenas.Obtener(86272), "").Split("."c)
                        Dim version1 As String = partesVersion(0)
                        Dim version2 As String = partesVersion(1)
                        ' The first argument needs at least four comma-separated parts. Fewer
                        ' parts make the part 3 lookup throw, and the Catch reports it.
                        Dim dato As String = My.Application.CommandLineArgs(0).Split(","c)(1).Replace(Cadenas.Obtener(75502), "")
                        Dim dato2 As String = My.Application.CommandLineArgs(0).Split(","c)(2).Replace(Cadenas.Obtener(86308), "")
                        extra = My.Application.CommandLineArgs(0).Split(","c)(3).Replace(Cadenas.Obtener(86330), "")
                        Dim usuarioCifrado As String = ""
                        Dim claveCifrada As String = ""
                        System.Net.ServicePointManager.SecurityProtocol = System.Net.SecurityProtocolType.Tls12
                        Dim clienteRest As New RestClient(Cadenas.Obtener(78898))
                        Dim solicitud As New RestRequest(Cadenas.Obtener(86360), Method.POST)
                        solicitud.AddHeader(Cadenas.Obtener(78980), Cadenas.Obtener(78996))
                        solicitud.AddHeader(Cadenas.Obtener(79032), Cadenas.Obtener(79060))
                        ' The request's user and key are decrypted from built-in text, not read
                        ' from the database as in the other service branches.
                        solicitud.AddParameter(Cadenas.Obtener(79130), util.Desencriptar(Cadenas.Obtener(86392)))
                        solicitud.AddParameter(Cadenas.Obtener(79140), util.Desencriptar(Cadenas.Obtener(86508)))
                        solicitud.AddParameter(Cadenas.Obtener(86624), version1)
                        solicitud.AddParameter(Cadenas.Obtener(86640), version2)
                        solicitud.AddParameter(Cadenas.Obtener(86662), dato)
                        solicitud.AddParameter(Cadenas.Obtener(86678), dato2)
                        If extra <> "" Then
                            solicitud.AddParameter(Cadenas.Obtener(86698), extra)
                        End If
                        ' Alongside the optional extra value, a fixed 0 is always sent under the
                        ' 86726 name.
                        solicitud.AddParameter(Cadenas.Obtener(86726), 0)
                        Dim respuesta As IRestResponse = clienteRest.Execute(solicitud)
                        Dim contenido As String = respuesta.Content
                        Dim json As JObject = JObject.Parse(contenido)
                        ' On success, the returned user and key are encrypted with
                        ' Utilerias.Encriptar before being written through a parameterised update.
                        If CType(json(Cadenas.Obtener(79208)), Boolean?) Then
                            usuarioCifrado = util.Encriptar(CStr(json(Cadenas.Obtener(79226))(Cadenas.Obtener(86762))(Cadenas.Obtener(79130))))
                            claveCifrada = util.Encriptar(CStr(json(Cadenas.Obtener(79226))(Cadenas.Obtener(86762))(Cadenas.Obtener(79140))))
                            Dim cadenaConexion As String = Funciones.ObtenerCadenaConexion(False)
                            Dim conexion As New SqlConnection(cadenaConexion)
                            conexion.Open()
                            Dim consulta As String = Cadenas.Obtener(86770)
                            Dim comandoSql As New SqlCommand(consulta, conexion)
                            comandoSql.Parameters.AddWithValue(Cadenas.Obtener(79140), claveCifrada)
                            comandoSql.Parameters.AddWithValue(Cadenas.Obtener(79130), usuarioCifrado)
                            ' The confirmation, including the encrypted values, is shown only when
                            ' the update affected at least one row. Zero rows gives no message.
                            If comandoSql.ExecuteNonQuery() > 0 Then
                                MsgBox(Cadenas.Obtener(86882) & json(Cadenas.Obtener(79226))(Cadenas.Obtener(87334)).ToString() & Cadenas.Obtener(87362) & json(Cadenas.Obtener(79226))(Cadenas.Obtener(87420)).ToString() & Cadenas.Obtener(87438) & claveCifrada & Cadenas.Obtener(87718) & usuarioCifrado, MsgBoxStyle.Information, Cadenas.Obtener(77732))
                            End If
                        Else
                            ' A failed response shows its 79758 field.
                            MsgBox(Cadenas.Obtener(87736) & json(Cadenas.Obtener(79758)).ToString(), MsgBoxStyle.Exclamation, Cadenas.Obtener(77732))
                        End If
                    Catch ex As Exception
                        MsgBox(Cadenas.Obtener(80290) & ex.Message, MsgBoxStyle.Exclamation, Cadenas.Obtener(77732))
                    End Try

                ' Recharge sale. The text after the first 8 characters of the first argument is
                ' split on the 2636 separator and needs at least three parts.
                Case Cadenas.Obtener(87768)
                    Try
                        posicion = InStr(My.Application.CommandLineArgs(0), Cadenas.Obtener(87786))
                        If posicion > 0 Then
                            Dim datosVenta As String() = Split(Right(My.Application.CommandLineArgs(0), Len(My.Application.CommandLineArgs(0)) - 8), Cadenas.Obtener(2636))
                            Dim recarga As New RecargaSaldo
                            ' Venta receives the first three parts in order, and its Err code
                            ' decides how Descripcion is read.
                            Dim resultado As RespuestaSaldo = recarga.Venta(datosVenta(0), datosVenta(1), datosVenta(2))
                            ' Err 2 does nothing, 0 reads a success XML, 1 reads an error XML, and
                            ' any other code is ignored.
                            Select Case resultado.Err
                                Case 2
                                Case 0
                                    Dim datosOk As New DataSet
                                    Dim lector As New StringReader(resultado.Descripcion)
                                    ' ReadXml infers DataSet tables from the XML elements. A
                                    ' missing 87806 table makes Tables return Nothing, and the
                                    ' Catch reports the resulting exception.
                                    datosOk.ReadXml(XmlReader.Create(lector))
                                    If datosOk.Tables(Cadenas.Obtener(87806)).Rows.Count > 0 Then
                                        Dim lista As String = ""
                                        ' JsonLista receives the 87836 column of the first row,
                                        ' and its result is cast to List(Of String).
                                        Dim elementos As List(Of String) = CType(recarga.JsonLista(CStr(datosOk.Tables(Cadenas.Obtener(87806)).Rows(0)(Cadenas.Obtener(87836)))), List(Of String))
                                        For Each elemento As String In elementos
                                            ' Each item is prefixed with the 832 separator, so the
                                            ' list {"a","b"} becomes separator, a, separator, b.
                                            lista = lista & Cadenas.Obtener(832) & elemento
                                        Next
                                        MsgBox(Cadenas.Obtener(79490) & lista)
                                    End If
                                Case 1
                                    Dim datosError As New DataSet
                                    Dim lectorError As New StringReader(resultado.Descripcion)
                                    datosError.ReadXml(XmlReader.Create(lectorError))
                                    If datosError.Tables(Cadenas.Obtener(87858)).Rows.Count > 0 Then
                                        ' The error message shows the 87890 and 87912 columns of
                                        ' the first error row, joined by the 832 separator.
                                        MsgBox(Cadenas.Obtener(87872) & datosError.Tables(Cadenas.Obtener(87858)).Rows(0)(Cadenas.Obtener(87890)) & Cadenas.Obtener(832) & datosError.Tables(Cadenas.Obtener(87858)).Rows(0)(Cadenas.Obtener(87912)))
                                    End If
                            End Select
                        End If
                    Catch ex As Exception
                        ' Splitting or service failures in this branch are reported with the 87938
                        ' prefix text.
                        MsgBox(Cadenas.Obtener(87938) & ex.Message, MsgBoxStyle.Exclamation, Cadenas.Obtener(74996))
                    End Try

            End Select

            End

        End Sub

    End Module
End Namespace

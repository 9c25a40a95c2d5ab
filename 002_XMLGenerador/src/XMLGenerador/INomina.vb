' Loads one payroll record, the single company record and the payroll lines from SQL Server into a
' DataSet, cleans their whitespace, and turns them into a CFDI 3.2 comprobante (Fact) plus a
' payroll complement (SP). The constructor fills ds and calls Validar; Llenar then fills SP, and
' ComprobanteV32 fills Fact, collecting absent required fields in ErrCamposC and, when none are
' reported, calling CrearSelloDigital. CrearSelloDigital builds the pipe-separated original chain
' through CrearCadenaOriginal, which reads both Fact and SP, signs it with the emisor's private
' key through Chilkat, and leaves the seal and certificate text in strSello and strCertificado.
' Because the chain reads SP's first earning and deduction, Llenar has to run before
' ComprobanteV32. Database, certificate and signing errors are shown in message boxes, and several
' of them end the process with End.
Imports System.Xml
Imports System.Security
Imports System.Text
Imports System.Xml.Schema
Imports System.Security.Cryptography
Imports System.IO
Imports System.Security.Cryptography.X509Certificates
Imports System.Net.Security
Imports System.Data.SqlClient
Imports PagoElectronicos
Imports ELROVEX.EnLetras
Imports ELROVEX.DLL
Imports System.Data.SqlTypes

Namespace XMLGenerador
Public Class INomina
    ''' <summary>
    ''' Payroll complement filled by Llenar and read field by field by CrearCadena and
    ''' CrearCadenaOriginal. Its Percepciones and Deducciones stay Nothing until Llenar runs, so
    ''' both chain builders depend on Llenar having been called first.
    ''' </summary>
    Dim SP As New Nomina
    ''' <summary>
    ''' Opened in the constructor and shared by all four queries there through cmd and da.
    ''' </summary>
    Dim SQLConexion2 As SqlClient.SqlConnection

    Dim cn As String
    Dim da As SqlClient.SqlDataAdapter
    ''' <summary>
    ''' Starts with empty text and is replaced in the constructor by a command bound to
    ''' SQLConexion2. The later queries reuse that same object by swapping only its CommandText.
    ''' </summary>
    Dim cmd As SqlClient.SqlCommand = New SqlClient.SqlCommand("")
    ''' <summary>
    ''' Holds the Nomina, Emisor and Conceptos tables filled by the constructor. Validar rewrites
    ''' its cell values in place, and Llenar, ComprobanteV32, LeerCertificado and CrearSelloDigital
    ''' all read from it by table name. A DataSet looks up table names case-insensitively when only
    ''' one table matches, so "emisor" and "Emisor" reach the same table.
    ''' </summary>
    Dim ds As DataSet
    ''' <summary>
    ''' Separate DataSet that receives only the Cancelacion table, the UUID rows already stored in
    ''' TbaVentaFE for this id. Validar walks ds only, so it leaves these rows as loaded.
    ''' </summary>
    Dim dg As DataSet
    ''' <summary>
    ''' CFDI 3.2 comprobante built by ComprobanteV32 and serialized by CrearCadenaOriginal. Its
    ''' sello is set from strSello only after signing succeeds.
    ''' </summary>
    Dim Fact As New XMLGenerador.cfdv32n.Comprobante
    Dim timbre As New TimbreFiscalDigital
    Dim IDVenta As Integer
    Dim GIDVenta As Long
    Dim AdendaXML As New wsFac.TimbreFiscalDigital
    Dim FacturaXML As New Xml.XmlDocument
    Dim FacturaXMLOriginal As New Xml.XmlDocument
    Dim FacturaTXT As String = ""
    Dim XMLRet As String = ""
    Dim TimbreFE As New wsFac.TimbreFiscalDigital
    ''' <summary>
    ''' Last chain produced by CrearCadenaOriginal. It is kept after the call so the exact text that
    ''' was signed can be read back later.
    ''' </summary>
    Dim strCadenaMP As String = ""

    ''' <summary>
    ''' DirectoryInfo.FullName gives the absolute, normalized form of the executable's folder.
    ''' </summary>
    Private ReadOnly Start As String = (New DirectoryInfo(Application.StartupPath)).FullName   'ruta ejecutable
    Private ReadOnly RutaFecha As String
    ''' <summary>
    ''' Appending the four ".." hops and resolving through FullName climbs four folders. For
    ''' example, a startup folder A\B\C\D\E resolves to A.
    ''' </summary>
    Private ReadOnly ProjectPath As String = (New DirectoryInfo(Application.StartupPath + TruncarruteBin)).FullName   'ruta principal del proyecto XMLGen
    Private ReadOnly NomArchivo As New System.Text.StringBuilder
    ''' <summary>
    ''' Four parent hops. The ProjectPath initializer above can use this constant because constants
    ''' are compile-time values, whatever their position in the class.
    ''' </summary>
    Private Const TruncarruteBin As String = "\..\..\..\.." 'quitar a la ruta .\XMLGen\bin\Debug

    ''' <summary>
    ''' Accumulates the names of required values found null, each written as "Name, ".
    ''' ComprobanteV32 signs only while it is still empty. The class only ever appends to it, so
    ''' entries from an earlier call would still be present on a second call.
    ''' </summary>
    Dim ErrCamposC As String = ""
    ''' <summary>
    ''' Base64 RSA signature of the original chain, written by CrearSelloDigital and copied into
    ''' Fact.sello by ComprobanteV32.
    ''' </summary>
    Dim strSello As String = ""
    ''' <summary>
    ''' Certificate text from Chilkat's GetEncoded, written by CrearSelloDigital with its last two
    ''' characters removed.
    ''' </summary>
    Dim strCertificado As String = ""
    ''' <summary>
    ''' Decides whether ComprobanteV32 checks the retained-tax total against Total. It starts False,
    ''' so that branch runs only if the flag is set before the call.
    ''' </summary>
    Dim blRetenciones As Boolean = False
    Dim strMetodoPagoControl As String = ""
    Dim strOriginal As String = ""

    ''' <summary>
    ''' Loads all data for one payroll id, then derives the month folder and trims the loaded
    ''' values. The inner Try shows query failures and swallows them, so the code after it still
    ''' runs against whatever ds holds. Only an error that escapes that Try reaches the outer
    ''' handler, which ends the process with End.
    ''' </summary>
    Public Sub New(ByVal IDVenta As Long, ByVal idPAC As Integer)
        Try
            GIDVenta = IDVenta


            Try
                cn = q.CadenaConexion(False)
                SQLConexion2 = New SqlConnection(cn)
                SQLConexion2.Open()

                da = New SqlDataAdapter

                'carga base 
                Dim sql As String

                '1 la primera tabla contiene lo principal de la factura
                sql = "SELECT tNomina.Fecha, tNomina.FInicio, tNomina.FFin, tNomina.SubTotal, tNomina.DescImp, tNomina.Total, " _
                      & "tEmpleado.Codigo, tEmpleado.Fecha as FechaEmp, tEmpleado.Nombre, tEmpleado.RFC, tEmpleado.CURP, tEmpleado.Seguro, tEmpleado.Calle, tEmpleado.NoInt, tEmpleado.NoExt," _
                      & "tEmpleado.Referencia, tEmpleado.Colonia, tEmpleado.CP, tEmpleado.Estado, tEmpleado.Telefono, tEmpleado.EMail, tEmpleado.PagoNota," _
                      & "tEmpleado.Observaciones, tRegimen.Clave as regimen, tRiesgo.Clave as riesgo, tDepto.Descripcion as depto, tPais.Descripcion as pais, tEstado.Descripcion as estado," _
                      & "tPoblacion.Descripcion as poblacion, tMunicipio.Descripcion as municipio, tFormaPago.Descripcion as formapago" _
                      & " FROM tNomina left join tEmpleado on tNomina.IDEmpleado=tEmpleado.IDEmpleado" _
                      & " left join tRegimen on tRegimen.IDRegimen=tEmpleado.IDRegimen" _
                      & " left join tRiesgo on tRiesgo.IDRiesgo=tEmpleado.IDRiesgo" _
                      & " left join tDepto on tDepto.IDDepto=tEmpleado.IDDepto " _
                      & " left join tPais on tPais.IDPais=tEmpleado.IDPais" _
                      & " left join tEstado on tEstado.IDEstado=tEmpleado.IDEstado " _
                      & " left join tPoblacion on tPoblacion.IDPoblacion=tEmpleado.IDPoblacion " _
                      & " left join tMunicipio on tMunicipio.IDMunicipio=tEmpleado.IDMunicipio" _
                      & " left join tFormaPago on tFormaPago.IDFPago=tEmpleado.IDFormaPago" _
                      & " Where tNomina.IDNomina=" & IDVenta

                ' The first query joins the payroll header to its employee and to the catalog
                ' tables with left joins. A missing catalog row therefore yields DBNull in that
                ' column instead of dropping the payroll row. Zero rows come back only when the id
                ' has no tNomina row.
                cmd = New SqlCommand(sql, SQLConexion2)
                cmd.CommandType = CommandType.Text
                da.SelectCommand = cmd
                ds = New DataSet
                ' Fill creates the Nomina table from the result's columns. The names read later,
                ' such as codigo, curp, regimen and FechaEmp, are the aliases in the SELECT above,
                ' and DataRow lookups by column name ignore case.
                da.Fill(ds, "Nomina")

                '2 la segunda tabla contiene todos los datos de la empresa
                sql = "SELECT top 1 tSistema.RazonSocial, tSistema.NombreComercial, tSistema.Calle, tSistema.NoExt, tSistema.NoInt, tSistema.Colonia, tSistema.CP, " _
                      & "tPoblacion.Descripcion as poblacion, tMunicipio.Descripcion as municipio," _
                      & "tEstado.Descripcion as estado, tPais.Descripcion as pais," _
                      & " tSistema.eCalle, tSistema.eNoExt, tSistema.eNoInt, tSistema.eColonia, tSistema.eCP, " _
                      & "etPoblacion.Descripcion as epoblacion, etMunicipio.Descripcion as emunicipio," _
                      & "etEstado.Descripcion as eestado, etPais.Descripcion as epais, tSistema.varios, tSistema.RutaFE" _
                      & " FROM tSistema left join tPoblacion on tPoblacion.IDPoblacion=tSistema.IDPoblacion" _
                      & " left join tMunicipio on tMunicipio.IDMunicipio=tSistema.IDMunicipio" _
                      & " left join tEstado on tEstado.IDEstado=tSistema.IDEstado" _
                      & " left join tPais on tPais.IDPais=tSistema.IDPais" _
                      & " left join tPoblacion as etPoblacion on etpoblacion.IDPoblacion=tSistema.eIDPoblacion" _
                      & " left join tMunicipio as etMunicipio on etMunicipio.IDMunicipio=tSistema.eIDMunicipio" _
                      & " left join tEstado as etEstado on etEstado.IDEstado=tSistema.eIDEstado" _
                      & " left join tPais as etPais on etPais.IDPais=tSistema.eIDPais"

                ' Same command object with new text. The emisor query uses top 1 with no filter,
                ' so it takes a single tSistema row. Each catalog table is joined twice under
                ' separate aliases: once for the fiscal address and once for the e-prefixed
                ' issuing address.
                cmd.CommandText = sql
                da.SelectCommand = cmd
                ' Becomes the Emisor table. Its RutaFE column supplies the base folder for
                ' RutaFecha.
                da.Fill(ds, "Emisor")

                '3 la tabla tres carga los productos en el detalle
                sql = "SELECT tNominaDet.Cantidad, tNominaDet.ImporteU, tNominaDet.ImporteTotal, tNominaDet.IVAPorc, tNominaDet.IVAImp," _
                      & "tTipoPercDeduc.Clave, tTipoPercDeduc.Descripcion, tTipoPercDeduc.EsPercepcion, tTipoPercDeduc.Comentario" _
                      & " FROM tNominaDet left join tTipoPercDeduc on tTipoPercDeduc.IDTipoPercDeduc=tNominaDet.IDPercDeduc" _
                        & " Where tNominaDet.IDNomina=" & IDVenta
                ' Conceptos holds one row per payroll line with its amounts. EsPercepcion, joined
                ' from tTipoPercDeduc, marks whether a line is an earning or a deduction. Llenar
                ' takes NumDiasPagados from the Cantidad of the first row here.
                cmd.CommandText = sql
                da.SelectCommand = cmd
                da.Fill(ds, "Conceptos")

                'verifica si ya existe en la tabla tbaventafe
                sql = "select UUID from TbaVentaFE where idventa=" & IDVenta
                ' The existing-UUID lookup goes into the separate dg DataSet, keyed by the same id
                ' as the payroll queries.
                cmd.CommandText = sql
                da.SelectCommand = cmd
                dg = New DataSet
                da.Fill(dg, "Cancelacion")
            Catch err As Exception
                ' Shows the database error and continues. ds then holds only the tables filled
                ' before the failure.
                MsgBox("Error al conectar a la base de datos" & vbCrLf & vbCrLf & err.Message, MsgBoxStyle.Critical)
            End Try

        Catch ex As Exception
            ' Any error that escapes the inner handler ends the whole application immediately with
            ' End.
            MsgBox("Error al leer base de datos")
            End
        End Try

        ' RutaFE is concatenated with no separator added, so it must end in a backslash for the
        ' yyyy-MM part to become a subfolder. The trailing backslash lets file names be appended
        ' directly. All receipts dated in the same month share one folder. This line needs at
        ' least one row in both Emisor and Nomina.
        RutaFecha = ds.Tables("emisor").Rows(0).Item("RutaFE") & Format(ds.Tables("Nomina").Rows(0).Item("Fecha"), "yyyy-MM") & "\"

        If Not System.IO.Directory.Exists(RutaFecha) Then
            Try
                ' CreateDirectory also creates any parent folders that don't exist yet.
                System.IO.Directory.CreateDirectory(RutaFecha)
            Catch
                Windows.Forms.MessageBox.Show("No se pudo crear el directorio donde se van a almacenar el CFDI." & Chr(10) & RutaFecha, "Crear Directorio", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error, System.Windows.Forms.MessageBoxDefaultButton.Button1)
                ' Application.Exit asks the message loop to close the forms. It does not stop this
                ' constructor, which goes on to Validar.
                Windows.Forms.Application.Exit()
            End Try
        End If

        Try
            ' Validar runs last so that every loaded value is trimmed before Llenar or
            ' ComprobanteV32 read it. Any error it raises is ignored here.
            Validar()

        Catch ex As Exception

        End Try


    End Sub

    ''' <summary>
    ''' Fills SP from the first Nomina row and the first Conceptos row; the fields it doesn't read
    ''' from the database get fixed literal values. It must run before CrearCadenaOriginal, which
    ''' reads Percepcion(0) and Deduccion(0). It needs at least one row in both tables.
    ''' </summary>
    Sub Llenar()
        'cargar caabecera nomina
        SP.Version = "1.1"
        SP.NumEmpleado = ds.Tables("Nomina").Rows(0).Item("codigo")
        SP.CURP = ds.Tables("Nomina").Rows(0).Item("curp")
        SP.TipoRegimen = ds.Tables("Nomina").Rows(0).Item("regimen")
        SP.NumSeguridadSocial = ds.Tables("Nomina").Rows(0).Item("seguro")
        SP.FechaPago = ds.Tables("Nomina").Rows(0).Item("fecha")
        SP.FechaInicialPago = ds.Tables("Nomina").Rows(0).Item("finicio")
        SP.FechaFinalPago = ds.Tables("Nomina").Rows(0).Item("ffin")
        ' Days paid come from the Cantidad of whichever Conceptos row comes first in the query
        ' result.
        SP.NumDiasPagados = ds.Tables("conceptos").Rows(0).Item("cantidad")
        SP.Departamento = ds.Tables("Nomina").Rows(0).Item("depto")
        SP.CLABE = "1"
        SP.Banco = ds.Tables("Nomina").Rows(0).Item("PagoNota")
        SP.FechaInicioRelLaboral = ds.Tables("Nomina").Rows(0).Item("FechaEmp")
        ' From Antiguedad through SalarioDiarioIntegrado the values are literals, the same for
        ' every employee, not data from ds.
        SP.Antiguedad = "228"
        SP.Puesto = "admin"
        SP.TipoContrato = "base"
        SP.TipoJornada = "diurna"
        SP.PeriodicidadPago = "quincenal"
        SP.SalarioBaseCotApor = "10000.00"
        SP.RiesgoPuesto = "7"
        SP.SalarioDiarioIntegrado = "335.00"
        'carga percepciones
        SP.Percepciones = New NominaPercepciones
        ' The totals are fixed and match the single earning below: 10000.00 taxed plus 0.00
        ' exempt.
        SP.Percepciones.TotalGravado = "10000.00"
        SP.Percepciones.TotalExento = "0.00"
        With SP.Percepciones
            ' On a fresh NominaPercepciones the array is Nothing, so the If yields 0 and ReDim
            ' creates upper bound 0, which is one slot. An array that already held n items would
            ' grow to n+1, and the lines below would still write index 0.
            ReDim Preserve .Percepcion(If(SP.Percepciones.Percepcion Is Nothing, 0, SP.Percepciones.Percepcion.Length))
        End With

        ' Index 0 is the slot created above. CrearCadenaOriginal reads this same index for the
        ' chain.
        SP.Percepciones.Percepcion(0) = New NominaPercepcionesPercepcion
        SP.Percepciones.Percepcion(0).TipoPercepcion = "001"
        SP.Percepciones.Percepcion(0).Clave = "223"
        SP.Percepciones.Percepcion(0).Concepto = "sueldo"
        SP.Percepciones.Percepcion(0).ImporteGravado = "10000.00"
        SP.Percepciones.Percepcion(0).ImporteExento = "0.00"

        'deducciones
        SP.Deducciones = New NominaDeducciones
        ' The deduction totals likewise mirror the single deduction below: 2400.00 taxed and 0.00
        ' exempt.
        SP.Deducciones.TotalGravado = "2400.00"
        SP.Deducciones.TotalExento = "0.00"
        With SP.Deducciones
            ' Same grow-by-one idiom as for Percepcion: an array that is Nothing gets one slot, at
            ' index 0.
            ReDim Preserve .Deduccion(If(SP.Deducciones.Deduccion Is Nothing, 0, SP.Deducciones.Deduccion.Length))
        End With

        SP.Deducciones.Deduccion(0) = New NominaDeduccionesDeduccion
        SP.Deducciones.Deduccion(0).TipoDeduccion = "001"
        SP.Deducciones.Deduccion(0).Clave = "122"
        SP.Deducciones.Deduccion(0).Concepto = "imss"
        SP.Deducciones.Deduccion(0).ImporteGravado = "2400.00"
        SP.Deducciones.Deduccion(0).ImporteExento = "0.00"


    End Sub

    ''' <summary>
    ''' Builds a payroll-only chain framed by "||" at both ends, with the same whitespace
    ''' clean-up as CrearCadenaOriginal.
    ''' </summary>
    Public Function CrearCadena() As String
        CrearCadena = ""

        ' Starts with the payroll version. RegistroPatronal is added only when it isn't empty, and
        ' VB compares Nothing as equal to "", so an unset value is skipped as well. Every other
        ' field is appended unconditionally in the numbered order, so an empty field still leaves
        ' its separator.
        Dim s As String = "||" & SP.Version
        ' 1
        If SP.RegistroPatronal <> "" Then
            s = s & "|" & SP.RegistroPatronal.ToString
        End If
        ' 2
        s = s & "|" & SP.NumEmpleado.ToString
        '3
        s = s & "|" & SP.CURP.ToString
        '4
        s = s & "|" & SP.TipoRegimen.ToString
        '5
        s = s & "|" & SP.NumSeguridadSocial.ToString
        '6
        s = s & "|" & SP.FechaPago.ToString
        '7
        s = s & "|" & SP.FechaInicialPago.ToString
        '8
        s = s & "|" & SP.FechaFinalPago.ToString
        '9
        s = s & "|" & SP.NumDiasPagados.ToString
        '10
        s = s & "|" & SP.Departamento.ToString
        '11
        s = s & "|" & SP.CLABE.ToString
        '12
        s = s & "|" & SP.Banco.ToString
        '13
        s = s & "|" & SP.FechaInicioRelLaboral.ToString
        '14
        s = s & "|" & SP.Antiguedad.ToString
        '15
        s = s & "|" & SP.Puesto.ToString
        '16
        s = s & "|" & SP.TipoContrato.ToString
        '17
        s = s & "|" & SP.TipoJornada.ToString
        '18
        s = s & "|" & SP.PeriodicidadPago.ToString
        '19
        s = s & "|" & SP.SalarioBaseCotApor.ToString
        '20
        s = s & "|" & SP.RiesgoPuesto.ToString
        '21
        s = s & "|" & SP.SalarioDiarioIntegrado.ToString

        '22
        s = s & "|" & SP.Percepciones.TotalGravado.ToString
        '23
        s = s & "|" & SP.Percepciones.TotalExento.ToString
        '24
        s = s & "|" & SP.Percepciones.Percepcion(1).TipoPercepcion.ToString
        '25
        s = s & "|" & SP.Percepciones.Percepcion(1).Clave.ToString
        '26
        s = s & "|" & SP.Percepciones.Percepcion(1).Concepto.ToString
        '27
        s = s & "|" & SP.Percepciones.Percepcion(1).ImporteGravado.ToString
        '28
        s = s & "|" & SP.Percepciones.Percepcion(1).ImporteExento.ToString

        '29
        s = s & "|" & SP.Deducciones.TotalGravado.ToString
        '30
        s = s & "|" & SP.Deducciones.TotalExento.ToString
        '31
        s = s & "|" & SP.Deducciones.Deduccion(1).TipoDeduccion.ToString
        '32
        s = s & "|" & SP.Deducciones.Deduccion(1).Clave.ToString
        '33
        s = s & "|" & SP.Deducciones.Deduccion(1).Concepto.ToString
        '34
        s = s & "|" & SP.Deducciones.Deduccion(1).ImporteGravado.ToString
        '35
        s = s & "|" & SP.Deducciones.Deduccion(1).ImporteExento.ToString

        '38
        s = s & "|" & SP.Incapacidades(1).DiasIncapacidad.ToString
        '39
        s = s & "|" & SP.Incapacidades(1).TipoIncapacidad.ToString
        '40
        s = s & "|" & SP.Incapacidades(1).Descuento.ToString

        'I.- Horas extras
        '41
        s = s & "|" & SP.HorasExtras(1).Dias.ToString
        '42
        s = s & "|" & SP.HorasExtras(1).TipoHoras.ToString
        '43
        s = s & "|" & SP.HorasExtras(1).HorasExtra.ToString
        '44
        s = s & "|" & SP.HorasExtras(1).ImportePagado.ToString

        ' Order matters: tabs and line breaks become spaces first, so the next two replacements
        ' can strip them next to separators. Example: "|Calle 5" followed by a tab and "|" becomes
        ' "|Calle 5 |" and then "|Calle 5|".
        s = Replace(s, vbTab, " ")
        s = Replace(s, vbCr, " ")
        s = Replace(s, vbLf, " ")
        s = Replace(s, " |", "|")
        s = Replace(s, "| ", "|")
        ' This is a single left-to-right pass that doesn't rescan, so two spaces become one but
        ' three become two.
        s = Replace(s, "  ", " ")
        ' The closing "||" pairs with the opening one, so the chain is framed by double separators
        ' at both ends.
        s = s & "||"


        CrearCadena = s

    End Function

    ''' <summary>
    ''' Populates Fact from the Venta, FacturaOriginal, Ventafpago, Emisor and Conceptos tables. A
    ''' missing required value adds its name to ErrCamposC instead of stopping the method. Optional
    ''' values are left Nothing, and CrearCadenaOriginal then skips them. When nothing was reported,
    ''' it signs through CrearSelloDigital, so SP must already be filled because the chain includes
    ''' the payroll complement.
    ''' </summary>
    Private Sub ComprobanteV32()

        Fact.version = "3.2"

        '1 Validación datos Comprobante

        '2

        If IsDBNull(ds.Tables("Venta").Rows(0).Item("Fecha")) Or ds.Tables("Venta").Rows(0).Item("Fecha").ToString = "" Then
            ErrCamposC += "Fecha, "
        ElseIf IsDBNull(ds.Tables("Venta").Rows(0).Item("ImpresionHora")) Or ds.Tables("Venta").Rows(0).Item("ImpresionHora").ToString = "" Then
            ErrCamposC += "ImpresionHora, "
        Else
            ' Date and time come from two columns: Fecha supplies yyyy-MM-dd and ImpresionHora
            ' supplies HH:mm:ss, joined by a T. Because of the ElseIf, only the first of the two
            ' null values is reported.
            Fact.fecha = Format(ds.Tables("Venta").Rows(0).Item("Fecha"), "yyyy-MM-dd") &
            "T" &
            Format(ds.Tables("Venta").Rows(0).Item("ImpresionHora"), "HH:mm:ss")
        End If
        '3
        Try
            ' With a FacturaOriginal row the payment form becomes "Parcialidad N DE X", with N the
            ' Parcialidad value; for example, 2 gives "Parcialidad 2 DE X", and a null or empty
            ' value gives N = 1. With no rows, formaDePago stays Nothing and the chain omits it.
            ' Any exception, for example when ds has no FacturaOriginal table, falls through to
            ' the single-payment text instead.
            If ds.Tables("FacturaOriginal").Rows.Count > 0 Then
                If Not IsDBNull(ds.Tables("FacturaOriginal").Rows(0).Item("Parcialidad")) Then
                    If ds.Tables("FacturaOriginal").Rows(0).Item("Parcialidad").ToString <> "" Then
                        Fact.formaDePago = "Parcialidad " & ds.Tables("FacturaOriginal").Rows(0).Item("Parcialidad") & " DE X"
                    Else
                        Fact.formaDePago = "Parcialidad 1 DE X"
                    End If
                Else
                    Fact.formaDePago = "Parcialidad 1 DE X"

                End If
            End If

        Catch ex As Exception
            Fact.formaDePago = "Pago en una sola exhibición"
        End Try

        '4
        If IsDBNull(ds.Tables("Venta").Rows(0).Item("CertificadoSerie")) Then
            ErrCamposC += "CertificadoSerie, "
        Else
            ' Certificate serial number as stored on the Venta row. A null value blocks signing
            ' through ErrCamposC.
            Fact.noCertificado = ds.Tables("Venta").Rows(0).Item("CertificadoSerie")
        End If


        '5
        Fact.certificado = LeerCertificado()
        '6
        If IsDBNull(ds.Tables("Venta").Rows(0).Item("CondPago")) Then
            ErrCamposC += "CondPago, "
        ElseIf ds.Tables("Venta").Rows(0).Item("CondPago") = "C" Then
            ' Only the code C gives Contado. Any other non-null code gives Credito.
            Fact.condicionesDePago = "Contado"
        Else
            Fact.condicionesDePago = "Credito"
        End If
        '7
        If IsDBNull(ds.Tables("Venta").Rows(0).Item("SubTotal")) Then
            ErrCamposC += "SubTotal, "
        Else
            ' The null check is on SubTotal, but the value written is ImporteConIVA plus
            ' ImporteSinIVA. The format "##0.00##" keeps at least two and at most four decimals:
            ' 100 + 50.5 gives "150.50", and 12.34567 gives "12.3457".
            Fact.subTotal = Format(ds.Tables("Venta").Rows(0).Item("ImporteConIVA") + ds.Tables("Venta").Rows(0).Item("ImporteSinIVA"), "##0.00##")
        End If

        '8
        If IsDBNull(ds.Tables("Venta").Rows(0).Item("DescImporte")) Then
            ErrCamposC += "DescImporte, "
        Else
            ' The discount uses the same two-to-four decimal format. A null DescImporte is
            ' reported even though descuento is optional in CrearCadenaOriginal.
            Fact.descuento = Format(ds.Tables("Venta").Rows(0).Item("DescImporte"), "##0.00##")
        End If

        '8a
        Try
            ' If the Ventafpago table or its first row isn't available, the access throws and the
            ' catch sets the exchange rate to "1". A row that is present but null is reported as
            ' missing instead.
            If IsDBNull(ds.Tables("Ventafpago").Rows(0).Item("TipoCambio")) Then
                ErrCamposC += "TipoCambio, "
            Else
                Fact.TipoCambio = CStr(ds.Tables("Ventafpago").Rows(0).Item("TipoCambio"))
            End If


        Catch
            Fact.TipoCambio = "1"
        End Try

        '9
        Try
            If IsDBNull(ds.Tables("Ventafpago").Rows(0).Item("Moneda")) Then
                ErrCamposC += "Moneda, "
            Else
                Fact.Moneda = ds.Tables("Ventafpago").Rows(0).Item("Moneda")
            End If

        Catch
            ' Same pattern as TipoCambio: a Ventafpago table or row that can't be read makes the
            ' currency fall back to "Peso".
            Fact.Moneda = "Peso"
        End Try
        '10
        If IsDBNull(ds.Tables("Venta").Rows(0).Item("Total")) Then
            ErrCamposC += "Total, "
        Else
            ' Total is formatted like the other amounts, so 1160 becomes "1160.00".
            Fact.total = Format(ds.Tables("Venta").Rows(0).Item("Total"), "##0.00##")

        End If
        '11
        If IsDBNull(ds.Tables("Venta").Rows(0).Item("TipoDoc")) Then
            ErrCamposC += "TipoDoc, "
        Else
            ' F and G map to ingreso and D maps to egreso. Any other code also maps to ingreso, so
            ' a non-null TipoDoc never adds an entry to ErrCamposC.
            Select Case ds.Tables("Venta").Rows(0).Item("TipoDoc")
                Case "F", "G"
                    Fact.tipoDeComprobante = cfdv32n.ComprobanteTipoDeComprobante.ingreso
                Case "D"
                    Fact.tipoDeComprobante = cfdv32n.ComprobanteTipoDeComprobante.egreso
                Case Else
                    Fact.tipoDeComprobante = cfdv32n.ComprobanteTipoDeComprobante.ingreso
            End Select
        End If

        '32
        Try
            ' Three routes lead to "No identificado": a null FormaPago, an empty Ventafpago table,
            ' or any exception, such as the table not being in ds.
            If ds.Tables("VentaFPAgo").Rows.Count > 0 Then
                If Not IsDBNull(ds.Tables("ventafpago").Rows(0).Item("FormaPago")) Then
                    Fact.metodoDePago = ds.Tables("ventafpago").Rows(0).Item("formapago")
                Else
                    Fact.metodoDePago = "No identificado"
                End If
            Else
                Fact.metodoDePago = "No identificado"
            End If

        Catch
            Fact.metodoDePago = "No identificado"
        End Try

        '13 Validación datos Emisor
        If IsDBNull(ds.Tables("Emisor").Rows(0).Item("eEstado")) Or ds.Tables("Emisor").Rows(0).Item("ePais").ToString = "" Then
            ' eEstado is tested for null and ePais for empty text. DBNull.ToString returns an
            ' empty string, so a null ePais is caught as well. The value written is eEstado and
            ' ePais joined by ", ".
            ErrCamposC += "LugarExpedicion, "
        Else
            Fact.LugarExpedicion = ds.Tables("Emisor").Rows(0).Item("eEstado") &
            ", " & ds.Tables("Emisor").Rows(0).Item("ePais")
        End If

        '37
        Try
            ' A non-empty Notas value becomes NumCtaPago. An empty value, a null or any exception
            ' leaves it Nothing, so it stays out of the chain.
            If Not IsDBNull(ds.Tables("ventafpago").Rows(0).Item("Notas")) Then
                If ds.Tables("ventafpago").Rows(0).Item("Notas") <> "" Then
                    Fact.NumCtaPago = ds.Tables("ventafpago").Rows(0).Item("Notas")
                End If
            End If

        Catch

        End Try

        'serie y folio fiscal original
        Try
            ' All four original-folio fields share one Try, so the first exception skips every
            ' assignment after it. For example, with no FacturaOriginal row none of the four is
            ' set. Each one is written only when it is neither null nor empty.
            If Not IsDBNull(ds.Tables("FacturaOriginal").Rows(0).Item("Total")) Then
                If ds.Tables("FacturaOriginal").Rows(0).Item("Total").ToString <> "" Then
                    Fact.MontoFolioFiscalOrig = ds.Tables("FacturaOriginal").Rows(0).Item("Total")
                End If
            End If

            If Not IsDBNull(ds.Tables("FacturaOriginal").Rows(0).Item("Fecha")) Then
                If ds.Tables("FacturaOriginal").Rows(0).Item("Fecha").ToString <> "" Then
                    Fact.FechaFolioFiscalOrig = Format(ds.Tables("FacturaOriginal").Rows(0).Item("Fecha"), "yyyy-MM-ddTHH:mm:ss")
                End If
            End If

            If Not IsDBNull(ds.Tables("FacturaOriginal").Rows(0).Item("Serie")) Then
                If ds.Tables("FacturaOriginal").Rows(0).Item("Serie").ToString <> "" Then
                    Fact.SerieFolioFiscalOrig = ds.Tables("FacturaOriginal").Rows(0).Item("Serie")
                End If
            End If

            If Not IsDBNull(ds.Tables("FacturaOriginal").Rows(0).Item("NoDoc")) Then
                If ds.Tables("FacturaOriginal").Rows(0).Item("NoDoc").ToString <> "" Then
                    Fact.FolioFiscalOrig = ds.Tables("FacturaOriginal").Rows(0).Item("NoDoc")
                End If
            End If

        Catch

        End Try


        ' Once the collected list is longer than 80 characters a line break is appended. The same
        ' test repeats at later checkpoints, so each checkpoint past that length adds another
        ' break.
        If (Len(ErrCamposC) > 80) Then
            ErrCamposC = ErrCamposC & vbCrLf
        End If

        'emisor
        Fact.Emisor = New XMLGenerador.cfdv32n.ComprobanteEmisor

        '14
        If IsDBNull(ds.Tables("Emisor").Rows(0).Item("Empresa")) Then
            ErrCamposC += "Emisor.Nombre, "
        Else
            ' The emisor name and RFC are required. Each absent one is reported with an Emisor.
            ' prefix so the list shows which party it belongs to.
            Fact.Emisor.nombre = ds.Tables("Emisor").Rows(0).Item("Empresa")
        End If
        '15
        If IsDBNull(ds.Tables("Emisor").Rows(0).Item("RFC")) Then
            ErrCamposC += "Emisor.RFC, "
        Else
            Fact.Emisor.rfc = ds.Tables("Emisor").Rows(0).Item("RFC")
        End If

        'domicilio fiscal
        Fact.Emisor.DomicilioFiscal = New cfdv32n.t_UbicacionFiscal
        '16
        If IsDBNull(ds.Tables("Emisor").Rows(0).Item("CP")) Then
            ErrCamposC += "Emisor.DomicilioFiscal.CP, "
        Else
            ' The fiscal address requires CP, Pais, Estado, Municipio, NoExt and Calle.
            ' Referencia, Poblacion, Colonia and NoInt are written only when present and otherwise
            ' stay Nothing, so the chain skips them.
            Fact.Emisor.DomicilioFiscal.codigoPostal = ds.Tables("Emisor").Rows(0).Item("CP")
        End If
        '17
        If IsDBNull(ds.Tables("Emisor").Rows(0).Item("Pais")) Then
            ErrCamposC += "Emisor.DomicilioFiscal.Pais, "
        Else
            Fact.Emisor.DomicilioFiscal.pais = ds.Tables("Emisor").Rows(0).Item("Pais")
        End If
        '18
        If IsDBNull(ds.Tables("Emisor").Rows(0).Item("Estado")) Then
            ErrCamposC += "Emisor.DomicilioFiscal.Estado, "
        Else
            Fact.Emisor.DomicilioFiscal.estado = ds.Tables("Emisor").Rows(0).Item("Estado")
        End If
        '19
        If IsDBNull(ds.Tables("Emisor").Rows(0).Item("Municipio")) Then
            ErrCamposC += "Emisor.DomicilioFiscal.Municipio, "
        Else
            Fact.Emisor.DomicilioFiscal.municipio = ds.Tables("Emisor").Rows(0).Item("Municipio")
        End If

        If Not IsDBNull(ds.Tables("Emisor").Rows(0).Item("Referencia")) Then
            Fact.Emisor.DomicilioFiscal.referencia = ds.Tables("Emisor").Rows(0).Item("Referencia")
        End If

        If Not IsDBNull(ds.Tables("Emisor").Rows(0).Item("Poblacion")) Then
            Fact.Emisor.DomicilioFiscal.localidad = ds.Tables("Emisor").Rows(0).Item("Poblacion")
        End If

        '21 opcional
        If Not IsDBNull(ds.Tables("Emisor").Rows(0).Item("Colonia")) Then
            Fact.Emisor.DomicilioFiscal.colonia = ds.Tables("Emisor").Rows(0).Item("Colonia")
        End If
        '22 opcional
        If Not IsDBNull(ds.Tables("Emisor").Rows(0).Item("NoInt")) Then
            Fact.Emisor.DomicilioFiscal.noInterior = ds.Tables("Emisor").Rows(0).Item("NoInt")
        End If
        '20
        If IsDBNull(ds.Tables("Emisor").Rows(0).Item("NoExt")) Then
            ErrCamposC += "Emisor.DomicilioFiscal.NoExt, "
        Else
            Fact.Emisor.DomicilioFiscal.noExterior = ds.Tables("Emisor").Rows(0).Item("NoExt")
        End If
        '23
        If IsDBNull(ds.Tables("Emisor").Rows(0).Item("Calle")) Then
            ErrCamposC += "Emisor.DomicilioFiscal.Calle, "
        Else
            Fact.Emisor.DomicilioFiscal.calle = ds.Tables("Emisor").Rows(0).Item("Calle")
        End If
        If (Len(ErrCamposC) > 80) Then
            ErrCamposC = ErrCamposC & vbCrLf
        End If

        'expedido en
        Fact.Emisor.ExpedidoEn = New XMLGenerador.cfdv32n.t_Ubicacion
        '24
        If Not IsDBNull(ds.Tables("Emisor").Rows(0).Item("eCP")) Then
            ' Unlike the fiscal address, the issuing address requires only ePais. Every other
            ' e-prefixed part is optional.
            Fact.Emisor.ExpedidoEn.codigoPostal = ds.Tables("Emisor").Rows(0).Item("eCP")
        End If
        '25
        If IsDBNull(ds.Tables("Emisor").Rows(0).Item("ePais")) Then
            ErrCamposC += "Emisor.ExpedidoEn.ePais, "
        Else
            Fact.Emisor.ExpedidoEn.pais = ds.Tables("Emisor").Rows(0).Item("ePais")
        End If
        '26
        If Not IsDBNull(ds.Tables("Emisor").Rows(0).Item("eEstado")) Then
            Fact.Emisor.ExpedidoEn.estado = ds.Tables("Emisor").Rows(0).Item("eEstado")
        End If
        '27
        If Not IsDBNull(ds.Tables("Emisor").Rows(0).Item("eMunicipio")) Then
            Fact.Emisor.ExpedidoEn.municipio = ds.Tables("Emisor").Rows(0).Item("eMunicipio")
        End If

        If Not IsDBNull(ds.Tables("Emisor").Rows(0).Item("ePoblacion")) Then
            Fact.Emisor.ExpedidoEn.localidad = ds.Tables("Emisor").Rows(0).Item("ePoblacion")
        End If
        '30 opcional
        If Not IsDBNull(ds.Tables("Emisor").Rows(0).Item("eColonia")) Then
            Fact.Emisor.ExpedidoEn.colonia = ds.Tables("Emisor").Rows(0).Item("eColonia")
        End If
        '31 opcional
        If Not IsDBNull(ds.Tables("Emisor").Rows(0).Item("eNoInt")) Then
            Fact.Emisor.ExpedidoEn.noInterior = ds.Tables("Emisor").Rows(0).Item("eNoInt")
        End If
        '29
        If Not IsDBNull(ds.Tables("Emisor").Rows(0).Item("eNoExt")) Then
            Fact.Emisor.ExpedidoEn.noExterior = ds.Tables("Emisor").Rows(0).Item("eNoExt")
        End If
        '32
        If Not IsDBNull(ds.Tables("Emisor").Rows(0).Item("eCalle")) Then
            Fact.Emisor.ExpedidoEn.calle = ds.Tables("Emisor").Rows(0).Item("eCalle")
        End If
        '33
        If IsDBNull(ds.Tables("Emisor").Rows(0).Item("RegimenFiscal")) Then
            ErrCamposC += "Emisor.RegimenFiscal, "
        Else
            With Fact.Emisor
                ' ReDim Preserve with upper bound 0 leaves exactly one RegimenFiscal slot.
                ' CrearCadenaOriginal reads it as index 0.
                ReDim Preserve .RegimenFiscal(0)
            End With
            Fact.Emisor.RegimenFiscal(0) = New cfdv32n.ComprobanteEmisorRegimenFiscal
            Fact.Emisor.RegimenFiscal(0).Regimen = ds.Tables("Emisor").Rows(0).Item("RegimenFiscal")
        End If

        'receptor
        If ds.Tables("Venta").Rows.Count > 0 Then
            ' The receptor, concepts, taxes and the signing step all sit inside this block. With
            ' no Venta row, Fact gets none of them and is not sealed.
            If (Len(ErrCamposC) > 80) Then
                ErrCamposC = ErrCamposC & vbCrLf
            End If

            Fact.Receptor = New XMLGenerador.cfdv32n.ComprobanteReceptor
            '34
            If Not IsDBNull(ds.Tables("Venta").Rows(0).Item("Nombre")) Then
                ' Only the receptor RFC and Pais are required. The name and every other address
                ' part are written only when present.
                Fact.Receptor.nombre = ds.Tables("Venta").Rows(0).Item("Nombre")
            End If
            '35
            If IsDBNull(ds.Tables("Venta").Rows(0).Item("RFC")) Then
                ErrCamposC += "Receptor.RFC, "
            Else
                Fact.Receptor.rfc = ds.Tables("Venta").Rows(0).Item("RFC")
            End If
            'domicilio
            Fact.Receptor.Domicilio = New cfdv32n.t_Ubicacion
            '36
            If Not IsDBNull(ds.Tables("Venta").Rows(0).Item("CP")) Then
                Fact.Receptor.Domicilio.codigoPostal = ds.Tables("Venta").Rows(0).Item("CP")
            End If

            '37
            If IsDBNull(ds.Tables("Venta").Rows(0).Item("Pais")) Then
                ErrCamposC += "Receptor.Pais, "
            Else
                Fact.Receptor.Domicilio.pais = ds.Tables("Venta").Rows(0).Item("Pais")
            End If
            '38
            If Not IsDBNull(ds.Tables("Venta").Rows(0).Item("Estado")) Then
                Fact.Receptor.Domicilio.estado = ds.Tables("Venta").Rows(0).Item("Estado")
            End If

            '39
            If Not IsDBNull(ds.Tables("Venta").Rows(0).Item("Municipio")) Then
                Fact.Receptor.Domicilio.municipio = ds.Tables("Venta").Rows(0).Item("Municipio")
            End If
            '40 opcional
            If Not IsDBNull(ds.Tables("Venta").Rows(0).Item("Referencia")) Then
                Fact.Receptor.Domicilio.referencia = ds.Tables("Venta").Rows(0).Item("Referencia")
            End If
            '41 opcional
            If Not IsDBNull(ds.Tables("Venta").Rows(0).Item("Poblacion")) Then
                Fact.Receptor.Domicilio.localidad = ds.Tables("Venta").Rows(0).Item("Poblacion")
            End If
            '42 opcional
            If Not IsDBNull(ds.Tables("Venta").Rows(0).Item("Colonia")) Then
                Fact.Receptor.Domicilio.colonia = ds.Tables("Venta").Rows(0).Item("Colonia")
            End If

            '43 opcional
            If Not IsDBNull(ds.Tables("Venta").Rows(0).Item("NoInt")) Then
                Fact.Receptor.Domicilio.noInterior = ds.Tables("Venta").Rows(0).Item("NoInt")
            End If
            '44
            If Not IsDBNull(ds.Tables("Venta").Rows(0).Item("NoExt")) Then
                Fact.Receptor.Domicilio.noExterior = ds.Tables("Venta").Rows(0).Item("NoExt")
            End If

            '45
            If Not IsDBNull(ds.Tables("Venta").Rows(0).Item("Calle")) Then
                Fact.Receptor.Domicilio.calle = ds.Tables("Venta").Rows(0).Item("Calle")
            End If

            If (Len(ErrCamposC) > 80) Then
                ErrCamposC = ErrCamposC & vbCrLf
            End If

            'conceptos detalle
            ReDim Preserve Fact.Conceptos(ds.Tables("Conceptos").Rows.Count - 1)

            ' Conceptos is sized to the row count before the loop. With 3 rows ReDim gives upper
            ' bound 2. With no rows the bound is -1, an empty array, so the loop and the chain's
            ' concept section add nothing.
            For x As Integer = 0 To ds.Tables("Conceptos").Rows.Count - 1
                Fact.Conceptos(x) = New cfdv32n.ComprobanteConcepto

                '61
                If Not IsDBNull(ds.Tables("Conceptos").Rows(x).Item("Importe")) Then
                    Fact.Conceptos(x).importe = Format(ds.Tables("Conceptos").Rows(x).Item("Importe"), "##0.00##")
                End If

                '62 valor unitario
                If Not IsDBNull(ds.Tables("Conceptos").Rows(x).Item("PrecioU")) Then
                    ' The unit value is the price net of the line discount: PrecioU 100 and
                    ' DescImp 10 give "90.00".
                    Fact.Conceptos(x).valorUnitario = Format(ds.Tables("Conceptos").Rows(x).Item("PrecioU") - ds.Tables("Conceptos").Rows(x).Item("DescImp"), "##0.00##")
                End If

                '58  Descripcion detalle
                If Not IsDBNull(ds.Tables("Conceptos").Rows(x).Item("Descripcion")) Then
                    Fact.Conceptos(x).descripcion = ds.Tables("Conceptos").Rows(x).Item("Descripcion")
                End If

                'obtiene la unidad
                If Not IsDBNull(ds.Tables("Conceptos").Rows(x).Item("Unidad")) Then
                    Fact.Conceptos(x).unidad = ds.Tables("Conceptos").Rows(x).Item("Unidad")

                Else
                    ' A missing unit defaults to Pieza, the same fallback CrearCadenaOriginal
                    ' applies to an empty unit.
                    Fact.Conceptos(x).unidad = "Pieza"

                End If

                '53
                If IsDBNull(ds.Tables("Conceptos").Rows(x).Item("Cantidad")) Then
                    ErrCamposC += "Conceptos.Cantidad, "
                Else

                    ' A null Cantidad is reported but the concept stays in the array, with
                    ' cantidad unset.
                    Fact.Conceptos(x).cantidad = Format(ds.Tables("Conceptos").Rows(x).Item("Cantidad"), "##0.00##")
                End If

            Next

            'impuestos totales
            Dim ImpuestosRetenidos As Double = 0
            Dim ImpuestosTrasladados As Double = 0

            'calcula el total de los traslados
            Try
                ' Adds TIVA and TImpuesto2 through TImpuesto10. If the addition throws for any
                ' column, the catch leaves the total at 0, and then no transfer entries are
                ' written.
                ImpuestosTrasladados = ds.Tables("Venta").Rows(0).Item("TIVA") +
                    ds.Tables("Venta").Rows(0).Item("TImpuesto2") +
                    ds.Tables("Venta").Rows(0).Item("TImpuesto3") +
                    ds.Tables("Venta").Rows(0).Item("TImpuesto4") +
                    ds.Tables("Venta").Rows(0).Item("TImpuesto5") +
                    ds.Tables("Venta").Rows(0).Item("TImpuesto6") +
                    ds.Tables("Venta").Rows(0).Item("TImpuesto7") +
                    ds.Tables("Venta").Rows(0).Item("TImpuesto8") +
                    ds.Tables("Venta").Rows(0).Item("TImpuesto9") +
                    ds.Tables("Venta").Rows(0).Item("TImpuesto10")
            Catch
            End Try

            'calcula el total de las retenciones
            Try
                ' Val turns each retention column into a number before the addition. Any exception
                ' leaves the total at 0.
                ImpuestosRetenidos = Val(ds.Tables("Venta").Rows(0).Item("RetencionIVAImp")) +
                    Val(ds.Tables("Venta").Rows(0).Item("RetencionISRImp")) +
                    Val(ds.Tables("Venta").Rows(0).Item("RetencionOtrasImp"))

            Catch
            End Try

            Dim TotByN As Double = 0

            Try
                'valida los totales con los impuestos retenidos

                If blRetenciones Then
                    ' With blRetenciones set, the expected total is subtotal plus transfers, and a
                    ' Total that differs turns the difference into the retained amount. Example:
                    ' subtotal 1000.00 and transfers 160.00 give TotByN 1160. With a Total of
                    ' 1100.00, the retained amount is 60 and TotByN drops to 0. Without the flag,
                    ' TotByN is 1.
                    TotByN = Format(ds.Tables("Venta").Rows(0).Item("ImporteConIVA") + ds.Tables("Venta").Rows(0).Item("ImporteSinIVA"), "##0.00##") + ImpuestosTrasladados
                    If Format(ds.Tables("Venta").Rows(0).Item("Total"), "##0.00##") <> TotByN Then
                        ImpuestosRetenidos = TotByN - Format(ds.Tables("Venta").Rows(0).Item("Total"), "##0.00##")
                        TotByN = 0
                    End If

                Else
                    TotByN = 1
                End If

            Catch ex As Exception
                MsgBox("Error en impuestos retenidos " & ex.Message)

            End Try

            'Totales de los impuestos
            Fact.Impuestos = New XMLGenerador.cfdv32n.ComprobanteImpuestos

            ' Only a positive retained total is written; otherwise it stays Nothing and
            ' CrearCadenaOriginal omits it. The transferred total below is written in every case,
            ' even as "0.00".
            If ImpuestosRetenidos > 0 Then
                Fact.Impuestos.totalImpuestosRetenidos = Format(ImpuestosRetenidos, "##0.00##")
            End If

            Fact.Impuestos.totalImpuestosTrasladados = Format(ImpuestosTrasladados, "##0.00##")

            'impuestos retenidos
            If ImpuestosRetenidos > 0 And TotByN > 0 Then

                ' Per-tax retention entries need both a positive total and TotByN above 0. After
                ' the difference above sets TotByN to 0, only the total is emitted, with no
                ' breakdown.
                If Not IsDBNull(ds.Tables("Venta").Rows(0).Item("RetencionIVAImp")) Then

                    If ds.Tables("Venta").Rows(0).Item("RetencionIVAImp") > 0 Then

                        ' Grows Retenciones by one each time: Nothing gives one slot, a length of
                        ' 1 gives two. The new entry is always written at Length - 1, so the
                        ' entries keep the order in which they are checked.
                        ReDim Preserve Fact.Impuestos.Retenciones(If(Fact.Impuestos.Retenciones Is Nothing, 0, Fact.Impuestos.Retenciones.Length))
                        Fact.Impuestos.Retenciones(Fact.Impuestos.Retenciones.Length - 1) = New cfdv32n.ComprobanteImpuestosRetencion
                        Fact.Impuestos.Retenciones(Fact.Impuestos.Retenciones.Length - 1).impuesto = cfdv32n.ComprobanteImpuestosRetencionImpuesto.IVA

                        Fact.Impuestos.Retenciones(Fact.Impuestos.Retenciones.Length - 1).importe = Format(ds.Tables("Venta").Rows(0).Item("RetencionIVAImp"), "##0.00##")
                    End If
                End If

                If Not IsDBNull(ds.Tables("Venta").Rows(0).Item("RetencionISRImp")) Then

                    If ds.Tables("Venta").Rows(0).Item("RetencionISRImp") > 0 Then

                        ReDim Preserve Fact.Impuestos.Retenciones(If(Fact.Impuestos.Retenciones Is Nothing, 0, Fact.Impuestos.Retenciones.Length))
                        Fact.Impuestos.Retenciones(Fact.Impuestos.Retenciones.Length - 1) = New cfdv32n.ComprobanteImpuestosRetencion
                        Fact.Impuestos.Retenciones(Fact.Impuestos.Retenciones.Length - 1).impuesto = cfdv32n.ComprobanteImpuestosRetencionImpuesto.ISR

                        Fact.Impuestos.Retenciones(Fact.Impuestos.Retenciones.Length - 1).importe = Format(ds.Tables("Venta").Rows(0).Item("RetencionISRImp"), "##0.00##")
                    End If
                End If

                If Not IsDBNull(ds.Tables("Venta").Rows(0).Item("RetencionOtrasImp")) Then

                    If ds.Tables("Venta").Rows(0).Item("RetencionOtrasImp") > 0 Then

                        ReDim Preserve Fact.Impuestos.Retenciones(If(Fact.Impuestos.Retenciones Is Nothing, 0, Fact.Impuestos.Retenciones.Length))
                        Fact.Impuestos.Retenciones(Fact.Impuestos.Retenciones.Length - 1) = New cfdv32n.ComprobanteImpuestosRetencion
                        Fact.Impuestos.Retenciones(Fact.Impuestos.Retenciones.Length - 1).impuesto = cfdv32n.ComprobanteImpuestosRetencionImpuesto.ISR

                        Fact.Impuestos.Retenciones(Fact.Impuestos.Retenciones.Length - 1).importe = Format(ds.Tables("Venta").Rows(0).Item("RetencionOtrasImp"), "##0.00##")

                    End If
                End If

            End If

            'impuestos trasladados
            If ImpuestosTrasladados > 0 Then
                'traslado IVA
                If Not IsDBNull(ds.Tables("Venta").Rows(0).Item("TIVA")) Then

                    If ds.Tables("Venta").Rows(0).Item("TIVA") > 0 Then

                        ' Same grow-by-one idiom for Traslados. Only taxes with a positive amount
                        ' get an entry, so the array holds the positive taxes in column order.
                        ReDim Preserve Fact.Impuestos.Traslados(If(Fact.Impuestos.Traslados Is Nothing, 0, Fact.Impuestos.Traslados.Length))
                        Fact.Impuestos.Traslados(Fact.Impuestos.Traslados.Length - 1) = New cfdv32n.ComprobanteImpuestosTraslado
                        Fact.Impuestos.Traslados(Fact.Impuestos.Traslados.Length - 1).impuesto = cfdv32n.ComprobanteImpuestosTrasladoImpuesto.IVA

                        ' The rate is the emisor's stored fraction times 100; for example, 0.16
                        ' gives "16.00".
                        Fact.Impuestos.Traslados(Fact.Impuestos.Traslados.Length - 1).tasa = Format(Val(ds.Tables("Emisor").Rows(0).Item("IVAXDefecto")) * 100, "##0.00##")

                        Fact.Impuestos.Traslados(Fact.Impuestos.Traslados.Length - 1).importe = Format(ds.Tables("Venta").Rows(0).Item("TIVA"), "##0.00##")

                    End If
                End If

                'traslado IEPS 2
                If Not IsDBNull(ds.Tables("Venta").Rows(0).Item("TImpuesto2")) Then

                    ' TImpuesto2 through TImpuesto10 follow the TIVA pattern but are tagged IEPS.
                    ' Each takes its rate from the matching ImpNPorc column of Emisor.
                    If ds.Tables("Venta").Rows(0).Item("TImpuesto2") > 0 Then

                        ReDim Preserve Fact.Impuestos.Traslados(If(Fact.Impuestos.Traslados Is Nothing, 0, Fact.Impuestos.Traslados.Length))
                        Fact.Impuestos.Traslados(Fact.Impuestos.Traslados.Length - 1) = New cfdv32n.ComprobanteImpuestosTraslado
                        Fact.Impuestos.Traslados(Fact.Impuestos.Traslados.Length - 1).impuesto = cfdv32n.ComprobanteImpuestosTrasladoImpuesto.IEPS

                        Fact.Impuestos.Traslados(Fact.Impuestos.Traslados.Length - 1).tasa = Format(Val(ds.Tables("Emisor").Rows(0).Item("Imp2Porc")) * 100, "##0.00##")

                        Fact.Impuestos.Traslados(Fact.Impuestos.Traslados.Length - 1).importe = Format(ds.Tables("Venta").Rows(0).Item("TImpuesto2"), "##0.00##")
                    End If

                End If

                If Not IsDBNull(ds.Tables("Venta").Rows(0).Item("TImpuesto3")) Then

                    If ds.Tables("Venta").Rows(0).Item("TImpuesto3") > 0 Then

                        ReDim Preserve Fact.Impuestos.Traslados(If(Fact.Impuestos.Traslados Is Nothing, 0, Fact.Impuestos.Traslados.Length))
                        Fact.Impuestos.Traslados(Fact.Impuestos.Traslados.Length - 1) = New cfdv32n.ComprobanteImpuestosTraslado
                        Fact.Impuestos.Traslados(Fact.Impuestos.Traslados.Length - 1).impuesto = cfdv32n.ComprobanteImpuestosTrasladoImpuesto.IEPS

                        Fact.Impuestos.Traslados(Fact.Impuestos.Traslados.Length - 1).tasa = Format(Val(ds.Tables("Emisor").Rows(0).Item("Imp3Porc")) * 100, "##0.00##")

                        Fact.Impuestos.Traslados(Fact.Impuestos.Traslados.Length - 1).importe = Format(ds.Tables("Venta").Rows(0).Item("TImpuesto3"), "##0.00##")
                    End If

                End If

                If Not IsDBNull(ds.Tables("Venta").Rows(0).Item("TImpuesto4")) Then

                    If ds.Tables("Venta").Rows(0).Item("TImpuesto4") > 0 Then

                        ReDim Preserve Fact.Impuestos.Traslados(If(Fact.Impuestos.Traslados Is Nothing, 0, Fact.Impuestos.Traslados.Length))
                        Fact.Impuestos.Traslados(Fact.Impuestos.Traslados.Length - 1) = New cfdv32n.ComprobanteImpuestosTraslado
                        Fact.Impuestos.Traslados(Fact.Impuestos.Traslados.Length - 1).impuesto = cfdv32n.ComprobanteImpuestosTrasladoImpuesto.IEPS

                        Fact.Impuestos.Traslados(Fact.Impuestos.Traslados.Length - 1).tasa = Format(Val(ds.Tables("Emisor").Rows(0).Item("Imp4Porc")) * 100, "##0.00##")

                        Fact.Impuestos.Traslados(Fact.Impuestos.Traslados.Length - 1).importe = Format(ds.Tables("Venta").Rows(0).Item("TImpuesto4"), "##0.00##")
                    End If

                End If

                If Not IsDBNull(ds.Tables("Venta").Rows(0).Item("TImpuesto5")) Then

                    If ds.Tables("Venta").Rows(0).Item("TImpuesto5") > 0 Then

                        ReDim Preserve Fact.Impuestos.Traslados(If(Fact.Impuestos.Traslados Is Nothing, 0, Fact.Impuestos.Traslados.Length))
                        Fact.Impuestos.Traslados(Fact.Impuestos.Traslados.Length - 1) = New cfdv32n.ComprobanteImpuestosTraslado
                        Fact.Impuestos.Traslados(Fact.Impuestos.Traslados.Length - 1).impuesto = cfdv32n.ComprobanteImpuestosTrasladoImpuesto.IEPS

                        Fact.Impuestos.Traslados(Fact.Impuestos.Traslados.Length - 1).tasa = Format(Val(ds.Tables("Emisor").Rows(0).Item("Imp5Porc")) * 100, "##0.00##")

                        Fact.Impuestos.Traslados(Fact.Impuestos.Traslados.Length - 1).importe = Format(ds.Tables("Venta").Rows(0).Item("TImpuesto5"), "##0.00##")


                    End If

                End If

                If Not IsDBNull(ds.Tables("Venta").Rows(0).Item("TImpuesto6")) Then

                    If ds.Tables("Venta").Rows(0).Item("TImpuesto6") > 0 Then

                        ReDim Preserve Fact.Impuestos.Traslados(If(Fact.Impuestos.Traslados Is Nothing, 0, Fact.Impuestos.Traslados.Length))
                        Fact.Impuestos.Traslados(Fact.Impuestos.Traslados.Length - 1) = New cfdv32n.ComprobanteImpuestosTraslado
                        Fact.Impuestos.Traslados(Fact.Impuestos.Traslados.Length - 1).impuesto = cfdv32n.ComprobanteImpuestosTrasladoImpuesto.IEPS

                        Fact.Impuestos.Traslados(Fact.Impuestos.Traslados.Length - 1).tasa = Format(Val(ds.Tables("Emisor").Rows(0).Item("Imp6Porc")) * 100, "##0.00##")

                        Fact.Impuestos.Traslados(Fact.Impuestos.Traslados.Length - 1).importe = Format(ds.Tables("Venta").Rows(0).Item("TImpuesto6"), "##0.00##")
                    End If

                End If

                If Not IsDBNull(ds.Tables("Venta").Rows(0).Item("TImpuesto7")) Then

                    If ds.Tables("Venta").Rows(0).Item("TImpuesto7") > 0 Then

                        ReDim Preserve Fact.Impuestos.Traslados(If(Fact.Impuestos.Traslados Is Nothing, 0, Fact.Impuestos.Traslados.Length))
                        Fact.Impuestos.Traslados(Fact.Impuestos.Traslados.Length - 1) = New cfdv32n.ComprobanteImpuestosTraslado
                        Fact.Impuestos.Traslados(Fact.Impuestos.Traslados.Length - 1).impuesto = cfdv32n.ComprobanteImpuestosTrasladoImpuesto.IEPS

                        Fact.Impuestos.Traslados(Fact.Impuestos.Traslados.Length - 1).tasa = Format(Val(ds.Tables("Emisor").Rows(0).Item("Imp7Porc")) * 100, "##0.00##")

                        Fact.Impuestos.Traslados(Fact.Impuestos.Traslados.Length - 1).importe = Format(ds.Tables("Venta").Rows(0).Item("TImpuesto7"), "##0.00##")
                    End If

                End If

                If Not IsDBNull(ds.Tables("Venta").Rows(0).Item("TImpuesto8")) Then

                    If ds.Tables("Venta").Rows(0).Item("TImpuesto8") > 0 Then

                        ReDim Preserve Fact.Impuestos.Traslados(If(Fact.Impuestos.Traslados Is Nothing, 0, Fact.Impuestos.Traslados.Length))
                        Fact.Impuestos.Traslados(Fact.Impuestos.Traslados.Length - 1) = New cfdv32n.ComprobanteImpuestosTraslado
                        Fact.Impuestos.Traslados(Fact.Impuestos.Traslados.Length - 1).impuesto = cfdv32n.ComprobanteImpuestosTrasladoImpuesto.IEPS

                        Fact.Impuestos.Traslados(Fact.Impuestos.Traslados.Length - 1).tasa = Format(Val(ds.Tables("Emisor").Rows(0).Item("Imp8Porc")) * 100, "##0.00##")

                        Fact.Impuestos.Traslados(Fact.Impuestos.Traslados.Length - 1).importe = Format(ds.Tables("Venta").Rows(0).Item("TImpuesto8"), "##0.00##")
                    End If

                End If

                If Not IsDBNull(ds.Tables("Venta").Rows(0).Item("TImpuesto9")) Then

                    If ds.Tables("Venta").Rows(0).Item("TImpuesto9") > 0 Then

                        ReDim Preserve Fact.Impuestos.Traslados(If(Fact.Impuestos.Traslados Is Nothing, 0, Fact.Impuestos.Traslados.Length))
                        Fact.Impuestos.Traslados(Fact.Impuestos.Traslados.Length - 1) = New cfdv32n.ComprobanteImpuestosTraslado
                        Fact.Impuestos.Traslados(Fact.Impuestos.Traslados.Length - 1).impuesto = cfdv32n.ComprobanteImpuestosTrasladoImpuesto.IEPS

                        Fact.Impuestos.Traslados(Fact.Impuestos.Traslados.Length - 1).tasa = Format(Val(ds.Tables("Emisor").Rows(0).Item("Imp9Porc")) * 100, "##0.00##")

                        Fact.Impuestos.Traslados(Fact.Impuestos.Traslados.Length - 1).importe = Format(ds.Tables("Venta").Rows(0).Item("TImpuesto9"), "##0.00##")
                    End If

                End If

                If Not IsDBNull(ds.Tables("Venta").Rows(0).Item("TImpuesto10")) Then

                    If ds.Tables("Venta").Rows(0).Item("TImpuesto10") > 0 Then

                        ReDim Preserve Fact.Impuestos.Traslados(If(Fact.Impuestos.Traslados Is Nothing, 0, Fact.Impuestos.Traslados.Length))
                        Fact.Impuestos.Traslados(Fact.Impuestos.Traslados.Length - 1) = New cfdv32n.ComprobanteImpuestosTraslado
                        Fact.Impuestos.Traslados(Fact.Impuestos.Traslados.Length - 1).impuesto = cfdv32n.ComprobanteImpuestosTrasladoImpuesto.IEPS

                        Fact.Impuestos.Traslados(Fact.Impuestos.Traslados.Length - 1).tasa = Format(Val(ds.Tables("Emisor").Rows(0).Item("Imp10Porc")) * 100, "##0.00##")

                        Fact.Impuestos.Traslados(Fact.Impuestos.Traslados.Length - 1).importe = Format(ds.Tables("Venta").Rows(0).Item("TImpuesto10"), "##0.00##")
                    End If

                End If
            End If

            ' Signing happens only when nothing was reported. CrearSelloDigital(0) selects SHA-1
            ' and leaves the signature in strSello, which becomes the comprobante's sello.
            If ErrCamposC = "" Then

                CrearSelloDigital(0)

                Fact.sello = strSello

            End If

        End If

    End Sub

    ''' <summary>
    ''' Parses SrcXML and writes it to path. Only XmlException is caught, and its message goes to
    ''' the console; errors from Save propagate to the caller. The fixed text it returns is the same
    ''' whether or not the parse succeeded.
    ''' </summary>
    Private Function xsltTransform(ByVal SrcXML As String, ByVal path As String) As String
        'function to save xml document during serialization
        Dim myXmlDocument As New XmlDocument
        Try
            myXmlDocument.LoadXml(SrcXML)
            myXmlDocument.Save(path)

        Catch e As XmlException
            System.Console.WriteLine(e.Message)
        End Try
        Return "Se guardo"

    End Function

    ''' <summary>
    ''' Walks every cell of every table in ds, trims spaces at both ends and reduces every run of
    ''' spaces to one. If a cell's conversion or write throws, it keeps its value, because the inner
    ''' Try swallows the error.
    ''' </summary>
    Public Sub Validar()
        'limpia todos los valores de los espacios en blanco al inicio y al final
        Try

            Dim y, x, z As Integer
            For y = 0 To ds.Tables.Count - 1
                For x = 0 To ds.Tables(y).Rows.Count - 1
                    For z = 0 To ds.Tables(y).Columns.Count - 1
                        Try
                            'omite descripcion2 para viajes (no eliminar espacios mas de uno)
                            If Not ds.Tables(y).Columns.Contains("Descripcion2") Then
                                ds.Tables(y).Rows(x).Item(z) = Trim(ds.Tables(y).Rows(x).Item(z))
                                ' The loop repeats the replacement until no double space remains.
                                ' Four spaces become two after the first pass and one after the
                                ' second.
                                While ds.Tables(y).Rows(x).Item(z).ToString.Contains("  ")
                                    ds.Tables(y).Rows(x).Item(z) = ds.Tables(y).Rows(x).Item(z).ToString.Replace("  ", " ")
                                End While
                            End If
                        Catch
                        End Try
                    Next
                Next
            Next
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Matches the RemoteCertificateValidationCallback signature. It returns True only when the TLS
    ''' layer reported no policy errors, so any name, chain or availability error makes it return
    ''' False.
    ''' </summary>
    Public Shared Function ValidateServerCertificate(ByVal sender As Object, ByVal certificate As X509Certificate, ByVal chain As X509Chain, ByVal policyErrors As SslPolicyErrors) As Boolean
        Return policyErrors = Net.Security.SslPolicyErrors.None
    End Function

    ''' <summary>
    ''' Loads the certificate file whose path is in the Emisor Certificado column and returns its
    ''' DER bytes as base64 text. ComprobanteV32 stores that text in Fact.certificado. Any failure
    ''' shows a message and ends the process with End, so no exception from here reaches callers.
    ''' </summary>
    Public Function LeerCertificado()
        Try
            Dim c As X509Certificate = X509Certificate.CreateFromCertFile(ds.Tables("emisor").Rows(0).Item("Certificado"))

            ' se lee el numero de serie
            Dim serie = StrReverse(Encoding.ASCII.GetString(c.GetSerialNumber()))

            'obtiene el certificado como cadena 
            Dim content = Convert.ToBase64String(c.GetRawCertData())

            Return content
        Catch ex As Exception
            MsgBox("Error el leer certificado" & vbCrLf & ex.Message)
            End
        End Try
    End Function

    ''' <summary>
    ''' Signs the original chain with the emisor's private key and stores the base64 signature in
    ''' strSello and the certificate text in strCertificado. TipoAlgoritmo 0 selects SHA-1 and 1
    ''' selects MD5; any other value leaves the signature empty. Every failure path shows a message
    ''' and ends the process with End.
    ''' </summary>
    Public Sub CrearSelloDigital(Optional ByVal TipoAlgoritmo As Long = 0)

        Dim lcPrivateKey As New Chilkat.PrivateKey
        Dim strQueKey As String
        Dim rsa1 As New Chilkat.Rsa
        Dim c3 As New Chilkat.Cert

        Dim strSelloGenerado As String = ""

        Try

            ' The certificate path, key file path and key password all come from the first Emisor
            ' row.
            Dim path As String = ds.Tables("emisor").Rows(0).Item("Certificado")
            Dim key As String = ds.Tables("emisor").Rows(0).Item("CertificadoLlavePrivada")
            Dim passwordkey As String = ds.Tables("emisor").Rows(0).Item("CertificadoPassword")
            q.acu(path)
            c3.LoadFromFile(path)
            ' The key file is PKCS#8, encrypted with the password from CertificadoPassword. GetXml
            ' exports the key in the XML form that ImportPrivateKey below accepts.
            lcPrivateKey.LoadPkcs8EncryptedFile(key, passwordkey)
            strQueKey = lcPrivateKey.GetXml()

            '  cargamos los datos para hacer el sello con chilkat
            Dim bSuccess As Boolean

            ' UnlockComponent has to succeed before this Rsa object is used. On failure,
            ' LastErrorText is shown and the process ends.
            bSuccess = rsa1.UnlockComponent("CHILKAT_UNLOCK_CODE")
            If (bSuccess <> True) Then
                MsgBox(rsa1.LastErrorText)
                End
            End If

            bSuccess = rsa1.ImportPrivateKey(strQueKey)
            If (bSuccess <> True) Then
                MsgBox("Contraseña de certificado incorrecta" & vbLf & rsa1.LastErrorText)
                End
            End If

            ' The signature bytes are big-endian, the chain is encoded as UTF-8 before hashing,
            ' and the signature is returned as base64 text instead of raw bytes.
            rsa1.LittleEndian = False
            rsa1.Charset = "utf-8"
            rsa1.EncodingMode = "base64"

            Dim strCertificadoCadena As String
            Try

                ' CrearCadenaOriginal runs at this point, so it reads Fact and SP as they are at
                ' signing time. It also refreshes strCadenaMP with the exact text that gets
                ' signed.
                If TipoAlgoritmo = 0 Then
                    'sello con la cadena original
                    strSelloGenerado = rsa1.SignStringENC(CrearCadenaOriginal(), "SHA-1")
                ElseIf TipoAlgoritmo = 1 Then
                    'sello con la cadena original
                    strSelloGenerado = rsa1.SignStringENC(CrearCadenaOriginal(), "MD5")
                End If


            Catch ex As Exception
                MsgBox("Error en la cadena original" & vbCrLf & ex.Message)
                End
            End Try
            'solo la parte base64 del certificado
            strCertificadoCadena = c3.GetEncoded().Substring(0, Len(c3.GetEncoded()) - 2)
            strSello = strSelloGenerado
            strCertificado = strCertificadoCadena

        Catch ex As Exception
            MsgBox("Error al generar el sello digital" & vbCrLf & ex.Message)
            End
        End Try

    End Sub

    ''' <summary>
    ''' Serializes Fact and then SP into one pipe-separated chain in a fixed field order and returns
    ''' it. Reference fields tested with Is Nothing, and string fields tested with &lt;&gt; "", are
    ''' skipped when unset, so an absent value leaves no empty separator. Emisor, both of its
    ''' addresses, RegimenFiscal(0), Receptor, Conceptos, Impuestos and SP's earnings and deductions
    ''' must all be set before the call.
    ''' </summary>
    Public Function CrearCadenaOriginal() As String

        'Crear Cadena original

        Dim s As String

        s = "||" & Fact.version

        ' 1
        If Fact.fecha <> "" Then
            ' An empty or unset fecha is left out completely, not written as an empty field.
            s = s & "|" & Fact.fecha.ToString
        End If

        ' 2
        s = s & "|" & Fact.tipoDeComprobante.ToString

        ' 3
        If Fact.formaDePago <> "" Then
            s = s & "|" & Fact.formaDePago
        End If
        ' 4
        s = s & "|" & Fact.condicionesDePago
        '8
        s = s & "|" & Fact.subTotal.ToString
        '9
        If Not Fact.descuento Is Nothing Then
            ' Descuento, TipoCambio and Moneda come between subTotal and total, and each is
            ' written only when set.
            s = s & "|" & Fact.descuento
        End If
        '9a
        If Not Fact.TipoCambio Is Nothing Then
            s = s & "|" & Fact.TipoCambio
        End If
        '9b
        If Not Fact.Moneda Is Nothing Then
            s = s & "|" & Fact.Moneda
        End If
        '10
        s = s & "|" & Fact.total
        ' 5
        s = s & "|" & Fact.metodoDePago
        ' 6
        s = s & "|" & Fact.LugarExpedicion
        '38
        If Not Fact.NumCtaPago Is Nothing Then
            s = s & "|" & Fact.NumCtaPago
        End If

        ' The original-folio fields are written in the order folio, serie, fecha, monto, each only
        ' when ComprobanteV32 set it.
        If Not Fact.FolioFiscalOrig Is Nothing Then
            s = s & "|" & Fact.FolioFiscalOrig
        End If

        If Not Fact.SerieFolioFiscalOrig Is Nothing Then
            s = s & "|" & Fact.SerieFolioFiscalOrig
        End If

        If Not Fact.FechaFolioFiscalOrig Is Nothing Then
            s = s & "|" & Fact.FechaFolioFiscalOrig
        End If

        If Not Fact.MontoFolioFiscalOrig Is Nothing Then
            s = s & "|" & Fact.MontoFolioFiscalOrig
        End If

        'emisor
        If Fact.Emisor.rfc <> "" Then
            s = s & "|" & Fact.Emisor.rfc
        End If

        If Fact.Emisor.nombre <> "" Then
            s = s & "|" & Fact.Emisor.nombre     '7
        End If
        ' Calle and noExterior are tested with <> "", so a Nothing value is skipped exactly like
        ' empty text.
        If Fact.Emisor.DomicilioFiscal.calle <> "" Then '8
            s = s & "|" & Fact.Emisor.DomicilioFiscal.calle
        End If
        If Fact.Emisor.DomicilioFiscal.noExterior <> "" Then '9
            s = s & "|" & Fact.Emisor.DomicilioFiscal.noExterior
        End If

        If Not Fact.Emisor.DomicilioFiscal.noInterior Is Nothing Then
            s = s & "|" & Fact.Emisor.DomicilioFiscal.noInterior
        End If

        If Not Fact.Emisor.DomicilioFiscal.colonia Is Nothing Then
            s = s & "|" & Fact.Emisor.DomicilioFiscal.colonia
        End If

        If Not Fact.Emisor.DomicilioFiscal.localidad Is Nothing Then
            s = s & "|" & Fact.Emisor.DomicilioFiscal.localidad
        End If
        If Not Fact.Emisor.DomicilioFiscal.referencia Is Nothing Then
            s = s & "|" & Fact.Emisor.DomicilioFiscal.referencia
        End If

        If Not Fact.Emisor.DomicilioFiscal.municipio Is Nothing Then
            s = s & "|" & Fact.Emisor.DomicilioFiscal.municipio
        End If
        If Not Fact.Emisor.DomicilioFiscal.estado Is Nothing Then
            s = s & "|" & Fact.Emisor.DomicilioFiscal.estado
        End If
        If Not Fact.Emisor.DomicilioFiscal.pais Is Nothing Then
            s = s & "|" & Fact.Emisor.DomicilioFiscal.pais
        End If
        If Not Fact.Emisor.DomicilioFiscal.codigoPostal Is Nothing Then
            s = s & "|" & Fact.Emisor.DomicilioFiscal.codigoPostal
        End If

        'expedido en
        If Not Fact.Emisor.ExpedidoEn.calle Is Nothing Then '18
            ' The ExpedidoEn parts follow the same order as the fiscal address, from calle to
            ' codigoPostal.
            s = s & "|" & Fact.Emisor.ExpedidoEn.calle
        End If
        If Not Fact.Emisor.ExpedidoEn.noExterior Is Nothing Then '19
            s = s & "|" & Fact.Emisor.ExpedidoEn.noExterior
        End If
        If Not Fact.Emisor.ExpedidoEn.noInterior Is Nothing Then
            s = s & "|" & Fact.Emisor.ExpedidoEn.noInterior
        End If
        If Not Fact.Emisor.ExpedidoEn.colonia Is Nothing Then
            s = s & "|" & Fact.Emisor.ExpedidoEn.colonia
        End If
        If Not Fact.Emisor.ExpedidoEn.localidad Is Nothing Then
            s = s & "|" & Fact.Emisor.ExpedidoEn.localidad
        End If
        If Not Fact.Emisor.ExpedidoEn.referencia Is Nothing Then
            s = s & "|" & Fact.Emisor.ExpedidoEn.referencia
        End If
        If Not Fact.Emisor.ExpedidoEn.municipio Is Nothing Then
            s = s & "|" & Fact.Emisor.ExpedidoEn.municipio
        End If
        If Not Fact.Emisor.ExpedidoEn.estado Is Nothing Then
            s = s & "|" & Fact.Emisor.ExpedidoEn.estado
        End If
        If Not Fact.Emisor.ExpedidoEn.pais Is Nothing Then
            s = s & "|" & Fact.Emisor.ExpedidoEn.pais
        End If
        If Not Fact.Emisor.ExpedidoEn.codigoPostal Is Nothing Then
            s = s & "|" & Fact.Emisor.ExpedidoEn.codigoPostal
        End If

        'regimen fiscal ref multiples
        s = s & "|" & Fact.Emisor.RegimenFiscal(0).Regimen


        '31 opcional
        If Fact.Receptor.rfc <> "" Then
            ' The receptor block goes after RegimenFiscal(0), which is appended unconditionally
            ' and so must exist by this point. The RFC comes before the name, then the address
            ' parts in the same order as the emisor's.
            s = s & "|" & Fact.Receptor.rfc
        End If
        '32 opcional
        If Fact.Receptor.nombre <> "" Then
            s = s & "|" & Fact.Receptor.nombre
        End If
        '33
        If Not Fact.Receptor.Domicilio.calle Is Nothing Then
            s = s & "|" & Fact.Receptor.Domicilio.calle
        End If
        '34
        If Not Fact.Receptor.Domicilio.noExterior Is Nothing Then
            s = s & "|" & Fact.Receptor.Domicilio.noExterior
        End If
        '35
        If Not Fact.Receptor.Domicilio.noInterior Is Nothing Then
            s = s & "|" & Fact.Receptor.Domicilio.noInterior
        End If
        '36
        If Not Fact.Receptor.Domicilio.colonia Is Nothing Then
            s = s & "|" & Fact.Receptor.Domicilio.colonia
        End If
        '37
        If Not Fact.Receptor.Domicilio.localidad Is Nothing Then
            s = s & "|" & Fact.Receptor.Domicilio.localidad
        End If
        '38
        If Not Fact.Receptor.Domicilio.referencia Is Nothing Then
            s = s & "|" & Fact.Receptor.Domicilio.referencia
        End If
        '39
        If Not Fact.Receptor.Domicilio.municipio Is Nothing Then
            s = s & "|" & Fact.Receptor.Domicilio.municipio
        End If
        '40
        If Not Fact.Receptor.Domicilio.estado Is Nothing Then
            s = s & "|" & Fact.Receptor.Domicilio.estado
        End If
        '41
        If Not Fact.Receptor.Domicilio.pais Is Nothing Then
            s = s & "|" & Fact.Receptor.Domicilio.pais
        End If
        '42
        If Not Fact.Receptor.Domicilio.codigoPostal Is Nothing Then
            s = s & "|" & Fact.Receptor.Domicilio.codigoPostal
        End If

        ' Each concept contributes cantidad, unidad, descripcion, valorUnitario and importe, in
        ' that order. An empty unidad falls back to Pieza here as well.
        For x As Integer = 0 To Fact.Conceptos.Length - 1
            '59
            If Fact.Conceptos(x).cantidad.ToString <> "" Then
                s = s & "|" & Fact.Conceptos(x).cantidad.ToString
            End If

            '60
            If Fact.Conceptos(x).unidad <> "" Then
                s = s & "|" & Fact.Conceptos(x).unidad
            Else
                s = s & "|" & "Pieza"
            End If


            '58    
            If Fact.Conceptos(x).descripcion <> "" Then
                s = s & "|" & Fact.Conceptos(x).descripcion
            End If

            '62      valor unitario
            If Fact.Conceptos(x).valorUnitario.ToString <> "" Then
                s = s & "|" & Fact.Conceptos(x).valorUnitario.ToString
            End If

            '61
            If Fact.Conceptos(x).importe.ToString <> "" Then
                s = s & "|" & Fact.Conceptos(x).importe.ToString
            End If

        Next

        If Not Fact.Impuestos.Retenciones Is Nothing Then

            For x As Integer = 0 To Fact.Impuestos.Retenciones.Length - 1

                ' Each retention contributes its tax name, through the enum's ToString such as
                ' IVA, followed by its amount.
                s = s & "|" & Fact.Impuestos.Retenciones(x).impuesto.ToString
                s = s & "|" & Fact.Impuestos.Retenciones(x).importe
            Next
        End If

        ' The retained total comes after its detail entries. The transferred total likewise comes
        ' after the transfers, each of which adds name, rate and amount.
        If Not Fact.Impuestos.totalImpuestosRetenidos Is Nothing Then
            s = s & "|" & Fact.Impuestos.totalImpuestosRetenidos
        End If

        If Not Fact.Impuestos.Traslados Is Nothing Then

            For x As Integer = 0 To Fact.Impuestos.Traslados.Length - 1
                s = s & "|" & Fact.Impuestos.Traslados(x).impuesto.ToString
                s = s & "|" & Fact.Impuestos.Traslados(x).tasa
                s = s & "|" & Fact.Impuestos.Traslados(x).importe
            Next

        End If
        If Not Fact.Impuestos.totalImpuestosTrasladados Is Nothing Then
            s = s & "|" & Fact.Impuestos.totalImpuestosTrasladados
        End If

        'nomina cfdi
        s = s & "|" & SP.Version
        ' 1
        If SP.RegistroPatronal <> "" Then
            ' The payroll complement follows the taxes with no extra framing, starting from
            ' SP.Version. Only RegistroPatronal is optional; every other payroll field always adds
            ' its separator.
            s = s & "|" & SP.RegistroPatronal.ToString
        End If
        ' 2
        s = s & "|" & SP.NumEmpleado.ToString
        '3
        s = s & "|" & SP.CURP.ToString
        '4
        s = s & "|" & SP.TipoRegimen.ToString
        '5
        s = s & "|" & SP.NumSeguridadSocial.ToString
        '6
        s = s & "|" & SP.FechaPago.ToString
        '7
        s = s & "|" & SP.FechaInicialPago.ToString
        '8
        s = s & "|" & SP.FechaFinalPago.ToString
        '9
        s = s & "|" & SP.NumDiasPagados.ToString
        '10
        s = s & "|" & SP.Departamento.ToString
        '11
        s = s & "|" & SP.CLABE.ToString
        '12
        s = s & "|" & SP.Banco.ToString
        '13
        s = s & "|" & SP.FechaInicioRelLaboral.ToString
        '14
        s = s & "|" & SP.Antiguedad.ToString
        '15
        s = s & "|" & SP.Puesto.ToString
        '16
        s = s & "|" & SP.TipoContrato.ToString
        '17
        s = s & "|" & SP.TipoJornada.ToString
        '18
        s = s & "|" & SP.PeriodicidadPago.ToString
        '19
        s = s & "|" & SP.SalarioBaseCotApor.ToString
        '20
        s = s & "|" & SP.RiesgoPuesto.ToString
        '21
        s = s & "|" & SP.SalarioDiarioIntegrado.ToString

        '22
        s = s & "|" & SP.Percepciones.TotalGravado.ToString
        '23
        s = s & "|" & SP.Percepciones.TotalExento.ToString
        '24
        s = s & "|" & SP.Percepciones.Percepcion(0).TipoPercepcion.ToString
        '25
        s = s & "|" & SP.Percepciones.Percepcion(0).Clave.ToString
        '26
        s = s & "|" & SP.Percepciones.Percepcion(0).Concepto.ToString
        '27
        s = s & "|" & SP.Percepciones.Percepcion(0).ImporteGravado.ToString
        '28
        s = s & "|" & SP.Percepciones.Percepcion(0).ImporteExento.ToString

        '29
        s = s & "|" & SP.Deducciones.TotalGravado.ToString
        '30
        s = s & "|" & SP.Deducciones.TotalExento.ToString
        '31
        s = s & "|" & SP.Deducciones.Deduccion(0).TipoDeduccion.ToString
        '32
        s = s & "|" & SP.Deducciones.Deduccion(0).Clave.ToString
        '33
        s = s & "|" & SP.Deducciones.Deduccion(0).Concepto.ToString
        '34
        s = s & "|" & SP.Deducciones.Deduccion(0).ImporteGravado.ToString
        '35
        s = s & "|" & SP.Deducciones.Deduccion(0).ImporteExento.ToString

        ' The clean-up covers the whole chain, so spaces next to separators in Fact values are
        ' removed too; for example, "|Emisor |" ends up as "|Emisor|".
        s = Replace(s, vbTab, " ")
        s = Replace(s, vbCr, " ")
        s = Replace(s, vbLf, " ")
        s = Replace(s, " |", "|")
        s = Replace(s, "| ", "|")
        s = Replace(s, "  ", " ")
        s = s & "||"

        ' Kept in strCadenaMP as well as returned, so the text that CrearSelloDigital signed is
        ' still available after signing.
        strCadenaMP = s

        Return s

    End Function

End Class
End Namespace

Namespace XMLGenerador
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class XMLGen
    Inherits System.Windows.Forms.Form

    'Form reemplaza a Dispose para limpiar la lista de componentes.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Requerido por el Diseñador de Windows Forms
    Private components As System.ComponentModel.IContainer

    'NOTA: el Diseñador de Windows Forms necesita el siguiente procedimiento
    'Se puede modificar usando el Diseñador de Windows Forms.  
    'No lo modifique con el editor de código.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.btnIDVenta4FDPagos = New System.Windows.Forms.Button()
        Me.btnIDCobranza4 = New System.Windows.Forms.Button()
        Me.btnIDVenta4C = New System.Windows.Forms.Button()
        Me.btnIDVenta4CFD = New System.Windows.Forms.Button()
        Me.btnIDVenta3CFD = New System.Windows.Forms.Button()
        Me.txtCorreo = New System.Windows.Forms.TextBox()
        Me.txtIDCreditoMerc = New System.Windows.Forms.TextBox()
        Me.rbArchivoXML = New System.Windows.Forms.RadioButton()
        Me.txtTxCIFproveedor = New System.Windows.Forms.TextBox()
        Me.btnIDVenta4 = New System.Windows.Forms.Button()
        Me.btnIDVenta4Pagos = New System.Windows.Forms.Button()
        Me.txtIDOrdenPago = New System.Windows.Forms.TextBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.txtFechaFin = New System.Windows.Forms.TextBox()
        Me.btnRegenAfecto = New System.Windows.Forms.Button()
        Me.btnIDVenta4CP = New System.Windows.Forms.Button()
        Me.txtIDVenta4CP = New System.Windows.Forms.TextBox()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.txtIDVenta = New System.Windows.Forms.TextBox()
        Me.btnVerificar = New System.Windows.Forms.Button()
        Me.btnIDVenta3B = New System.Windows.Forms.Button()
        Me.btnIDVenta3C = New System.Windows.Forms.Button()
        Me.btnIDCobranza = New System.Windows.Forms.Button()
        Me.txtIDCobranza = New System.Windows.Forms.TextBox()
        Me.btnIDAbrirCaja = New System.Windows.Forms.Button()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.btnIDVentaSWP = New System.Windows.Forms.Button()
        Me.txtFechaInicio = New System.Windows.Forms.TextBox()
        Me.btnIDVenta4CPP = New System.Windows.Forms.Button()
        Me.btnIDVentaSFC = New System.Windows.Forms.Button()
        Me.btnIDVentaSWC = New System.Windows.Forms.Button()
        Me.txtIDVenta3C = New System.Windows.Forms.TextBox()
        Me.rbCfdiBancos = New System.Windows.Forms.RadioButton()
        Me.rbCFDi33 = New System.Windows.Forms.RadioButton()
        Me.txtTxcompra = New System.Windows.Forms.TextBox()
        Me.txtIDnomina = New System.Windows.Forms.TextBox()
        Me.btnIDVenta4_3 = New System.Windows.Forms.Button()
        Me.btnAddenda = New System.Windows.Forms.Button()
        Me.btnTimbres = New System.Windows.Forms.Button()
        Me.btnCorreo = New System.Windows.Forms.Button()
        Me.lblCliente = New System.Windows.Forms.Label()
        Me.btnNomina = New System.Windows.Forms.Button()
        Me.btnRentasEgre = New System.Windows.Forms.Button()
        Me.btnRentasIngre = New System.Windows.Forms.Button()
        Me.btnCertificado = New System.Windows.Forms.Button()
        Me.btnAddpath = New System.Windows.Forms.Button()
        Me.txtIDVenta4CPP = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.btnIDVenta30 = New System.Windows.Forms.Button()
        Me.txtRutaArchivos = New System.Windows.Forms.TextBox()
        Me.GroupBox3 = New System.Windows.Forms.GroupBox()
        Me.btnTaecelVerificar = New System.Windows.Forms.Button()
        Me.btnTaecelBalance = New System.Windows.Forms.Button()
        Me.btnTaecelBarcode = New System.Windows.Forms.Button()
        Me.btnrecarga = New System.Windows.Forms.Button()
        Me.btnTaecelRegistro = New System.Windows.Forms.Button()
        Me.btnTaecelUpdate = New System.Windows.Forms.Button()
        Me.btnTaecelHelp = New System.Windows.Forms.Button()
        Me.btnTaecelReportaCompra = New System.Windows.Forms.Button()
        Me.lblServidorTaecel = New System.Windows.Forms.Label()
        Me.GroupBox1.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.GroupBox3.SuspendLayout()
        Me.SuspendLayout()
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.Label11)
        Me.GroupBox1.Controls.Add(Me.btnIDVenta4FDPagos)
        Me.GroupBox1.Controls.Add(Me.btnIDCobranza4)
        Me.GroupBox1.Controls.Add(Me.btnIDVenta4C)
        Me.GroupBox1.Controls.Add(Me.btnIDVenta4CFD)
        Me.GroupBox1.Controls.Add(Me.btnIDVenta3CFD)
        Me.GroupBox1.Controls.Add(Me.txtCorreo)
        Me.GroupBox1.Controls.Add(Me.txtIDCreditoMerc)
        Me.GroupBox1.Controls.Add(Me.rbArchivoXML)
        Me.GroupBox1.Controls.Add(Me.txtTxCIFproveedor)
        Me.GroupBox1.Controls.Add(Me.btnIDVenta4)
        Me.GroupBox1.Controls.Add(Me.btnIDVenta4Pagos)
        Me.GroupBox1.Controls.Add(Me.txtIDOrdenPago)
        Me.GroupBox1.Controls.Add(Me.Label7)
        Me.GroupBox1.Controls.Add(Me.Label6)
        Me.GroupBox1.Controls.Add(Me.txtFechaFin)
        Me.GroupBox1.Controls.Add(Me.btnRegenAfecto)
        Me.GroupBox1.Controls.Add(Me.btnIDVenta4CP)
        Me.GroupBox1.Controls.Add(Me.txtIDVenta4CP)
        Me.GroupBox1.Controls.Add(Me.Label12)
        Me.GroupBox1.Controls.Add(Me.txtIDVenta)
        Me.GroupBox1.Controls.Add(Me.btnVerificar)
        Me.GroupBox1.Controls.Add(Me.btnIDVenta3B)
        Me.GroupBox1.Controls.Add(Me.btnIDVenta3C)
        Me.GroupBox1.Controls.Add(Me.btnIDCobranza)
        Me.GroupBox1.Controls.Add(Me.txtIDCobranza)
        Me.GroupBox1.Controls.Add(Me.btnIDAbrirCaja)
        Me.GroupBox1.Location = New System.Drawing.Point(9, 112)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(257, 383)
        Me.GroupBox1.TabIndex = 28
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Generar XML CFDi 3.2 y 3.3"
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.Location = New System.Drawing.Point(10, 24)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(41, 13)
        Me.Label11.TabIndex = 69
        Me.Label11.Text = "IDVenta"
        '
        'btnIDVenta4FDPagos
        '
        Me.btnIDVenta4FDPagos.Location = New System.Drawing.Point(112, 314)
        Me.btnIDVenta4FDPagos.Name = "btnIDVenta4FDPagos"
        Me.btnIDVenta4FDPagos.Size = New System.Drawing.Size(139, 20)
        Me.btnIDVenta4FDPagos.TabIndex = 43
        Me.btnIDVenta4FDPagos.Text = "IDVenta4FDPagoCanc="
        '
        'btnIDCobranza4
        '
        Me.btnIDCobranza4.Location = New System.Drawing.Point(112, 272)
        Me.btnIDCobranza4.Name = "btnIDCobranza4"
        Me.btnIDCobranza4.Size = New System.Drawing.Size(139, 20)
        Me.btnIDCobranza4.TabIndex = 41
        Me.btnIDCobranza4.Text = "IDCobranza4="
        '
        'btnIDVenta4C
        '
        Me.btnIDVenta4C.Location = New System.Drawing.Point(112, 251)
        Me.btnIDVenta4C.Name = "btnIDVenta4C"
        Me.btnIDVenta4C.Size = New System.Drawing.Size(139, 20)
        Me.btnIDVenta4C.TabIndex = 40
        Me.btnIDVenta4C.Text = "IDVenta4C="
        '
        'btnIDVenta4CFD
        '
        Me.btnIDVenta4CFD.Location = New System.Drawing.Point(112, 230)
        Me.btnIDVenta4CFD.Name = "btnIDVenta4CFD"
        Me.btnIDVenta4CFD.Size = New System.Drawing.Size(139, 20)
        Me.btnIDVenta4CFD.TabIndex = 39
        Me.btnIDVenta4CFD.Text = "IDVenta4CFD="
        '
        'btnIDVenta3CFD
        '
        Me.btnIDVenta3CFD.Location = New System.Drawing.Point(112, 150)
        Me.btnIDVenta3CFD.Name = "btnIDVenta3CFD"
        Me.btnIDVenta3CFD.Size = New System.Drawing.Size(139, 20)
        Me.btnIDVenta3CFD.TabIndex = 33
        Me.btnIDVenta3CFD.Text = "IDVenta3CFD="
        '
        'txtCorreo
        '
        Me.txtCorreo.Location = New System.Drawing.Point(16, 356)
        Me.txtCorreo.Name = "txtCorreo"
        Me.txtCorreo.Size = New System.Drawing.Size(97, 20)
        Me.txtCorreo.TabIndex = 46
        '
        'txtIDCreditoMerc
        '
        Me.txtIDCreditoMerc.Location = New System.Drawing.Point(168, 55)
        Me.txtIDCreditoMerc.Name = "txtIDCreditoMerc"
        Me.txtIDCreditoMerc.Size = New System.Drawing.Size(75, 20)
        Me.txtIDCreditoMerc.TabIndex = 49
        '
        'rbArchivoXML
        '
        Me.rbArchivoXML.AutoSize = True
        Me.rbArchivoXML.Location = New System.Drawing.Point(89, 19)
        Me.rbArchivoXML.Name = "rbArchivoXML"
        Me.rbArchivoXML.Size = New System.Drawing.Size(14, 13)
        Me.rbArchivoXML.TabIndex = 24
        Me.rbArchivoXML.TabStop = True
        Me.rbArchivoXML.UseVisualStyleBackColor = True
        '
        'txtTxCIFproveedor
        '
        Me.txtTxCIFproveedor.Location = New System.Drawing.Point(63, 55)
        Me.txtTxCIFproveedor.Name = "txtTxCIFproveedor"
        Me.txtTxCIFproveedor.Size = New System.Drawing.Size(102, 20)
        Me.txtTxCIFproveedor.TabIndex = 47
        '
        'btnIDVenta4
        '
        Me.btnIDVenta4.Location = New System.Drawing.Point(112, 169)
        Me.btnIDVenta4.Name = "btnIDVenta4"
        Me.btnIDVenta4.Size = New System.Drawing.Size(139, 20)
        Me.btnIDVenta4.TabIndex = 35
        Me.btnIDVenta4.Text = "IDVenta4="
        '
        'btnIDVenta4Pagos
        '
        Me.btnIDVenta4Pagos.Location = New System.Drawing.Point(112, 293)
        Me.btnIDVenta4Pagos.Name = "btnIDVenta4Pagos"
        Me.btnIDVenta4Pagos.Size = New System.Drawing.Size(139, 20)
        Me.btnIDVenta4Pagos.TabIndex = 42
        Me.btnIDVenta4Pagos.Text = "IDVenta40Pagos="
        '
        'txtIDOrdenPago
        '
        Me.txtIDOrdenPago.Location = New System.Drawing.Point(149, 356)
        Me.txtIDOrdenPago.Name = "txtIDOrdenPago"
        Me.txtIDOrdenPago.Size = New System.Drawing.Size(100, 20)
        Me.txtIDOrdenPago.TabIndex = 48
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(123, 359)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(20, 13)
        Me.Label7.TabIndex = 43
        Me.Label7.Text = "OP"
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(148, 24)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(67, 13)
        Me.Label6.TabIndex = 41
        Me.Label6.Text = "IDCreditoMerc"
        '
        'txtFechaFin
        '
        Me.txtFechaFin.Location = New System.Drawing.Point(462, 368)
        Me.txtFechaFin.Name = "txtFechaFin"
        Me.txtFechaFin.Size = New System.Drawing.Size(63, 20)
        Me.txtFechaFin.TabIndex = 34
        '
        'btnRegenAfecto
        '
        Me.btnRegenAfecto.Location = New System.Drawing.Point(530, 366)
        Me.btnRegenAfecto.Name = "btnRegenAfecto"
        Me.btnRegenAfecto.Size = New System.Drawing.Size(116, 23)
        Me.btnRegenAfecto.TabIndex = 33
        Me.btnRegenAfecto.Text = "Regenerar XML"
        '
        'btnIDVenta4CP
        '
        Me.btnIDVenta4CP.Location = New System.Drawing.Point(112, 188)
        Me.btnIDVenta4CP.Name = "btnIDVenta4CP"
        Me.btnIDVenta4CP.Size = New System.Drawing.Size(139, 20)
        Me.btnIDVenta4CP.TabIndex = 36
        Me.btnIDVenta4CP.Text = "IDVenta4CP="
        '
        'txtIDVenta4CP
        '
        Me.txtIDVenta4CP.Location = New System.Drawing.Point(397, 366)
        Me.txtIDVenta4CP.Name = "txtIDVenta4CP"
        Me.txtIDVenta4CP.Size = New System.Drawing.Size(60, 20)
        Me.txtIDVenta4CP.TabIndex = 31
        '
        'Label12
        '
        Me.Label12.AutoSize = True
        Me.Label12.Location = New System.Drawing.Point(70, 24)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(41, 13)
        Me.Label12.TabIndex = 68
        Me.Label12.Text = "IDVenta"
        '
        'txtIDVenta
        '
        Me.txtIDVenta.Location = New System.Drawing.Point(396, 342)
        Me.txtIDVenta.Name = "txtIDVenta"
        Me.txtIDVenta.Size = New System.Drawing.Size(460, 20)
        Me.txtIDVenta.TabIndex = 32
        '
        'btnVerificar
        '
        Me.btnVerificar.Location = New System.Drawing.Point(112, 90)
        Me.btnVerificar.Name = "btnVerificar"
        Me.btnVerificar.Size = New System.Drawing.Size(139, 20)
        Me.btnVerificar.TabIndex = 27
        Me.btnVerificar.Text = "Verificar"
        '
        'btnIDVenta3B
        '
        Me.btnIDVenta3B.Location = New System.Drawing.Point(112, 339)
        Me.btnIDVenta3B.Name = "btnIDVenta3B"
        Me.btnIDVenta3B.Size = New System.Drawing.Size(124, 8)
        Me.btnIDVenta3B.TabIndex = 38
        Me.btnIDVenta3B.Text = "IDVenta3B="
        '
        'btnIDVenta3C
        '
        Me.btnIDVenta3C.Location = New System.Drawing.Point(112, 110)
        Me.btnIDVenta3C.Name = "btnIDVenta3C"
        Me.btnIDVenta3C.Size = New System.Drawing.Size(139, 20)
        Me.btnIDVenta3C.TabIndex = 28
        Me.btnIDVenta3C.Text = "IDVenta3C="
        '
        'btnIDCobranza
        '
        Me.btnIDCobranza.Location = New System.Drawing.Point(112, 251)
        Me.btnIDCobranza.Name = "btnIDCobranza"
        Me.btnIDCobranza.Size = New System.Drawing.Size(139, 20)
        Me.btnIDCobranza.TabIndex = 40
        Me.btnIDCobranza.Text = "IDCobranza="
        Me.btnIDCobranza.Visible = False
        '
        'txtIDCobranza
        '
        Me.txtIDCobranza.Location = New System.Drawing.Point(10, 251)
        Me.txtIDCobranza.Name = "txtIDCobranza"
        Me.txtIDCobranza.Size = New System.Drawing.Size(100, 20)
        Me.txtIDCobranza.TabIndex = 68
        '
        'btnIDAbrirCaja
        '
        Me.btnIDAbrirCaja.Location = New System.Drawing.Point(10, 19)
        Me.btnIDAbrirCaja.Name = "btnIDAbrirCaja"
        Me.btnIDAbrirCaja.Size = New System.Drawing.Size(63, 23)
        Me.btnIDAbrirCaja.TabIndex = 37
        Me.btnIDAbrirCaja.Text = "Abrir Caja"
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.btnIDVentaSWP)
        Me.GroupBox2.Controls.Add(Me.txtFechaInicio)
        Me.GroupBox2.Controls.Add(Me.btnIDVenta4CPP)
        Me.GroupBox2.Controls.Add(Me.btnIDVentaSFC)
        Me.GroupBox2.Controls.Add(Me.btnIDVentaSWC)
        Me.GroupBox2.Controls.Add(Me.txtIDVenta3C)
        Me.GroupBox2.Controls.Add(Me.rbCfdiBancos)
        Me.GroupBox2.Controls.Add(Me.rbCFDi33)
        Me.GroupBox2.Controls.Add(Me.txtTxcompra)
        Me.GroupBox2.Controls.Add(Me.txtIDnomina)
        Me.GroupBox2.Controls.Add(Me.btnIDVenta4_3)
        Me.GroupBox2.Controls.Add(Me.btnAddenda)
        Me.GroupBox2.Controls.Add(Me.btnTimbres)
        Me.GroupBox2.Controls.Add(Me.btnCorreo)
        Me.GroupBox2.Controls.Add(Me.lblCliente)
        Me.GroupBox2.Controls.Add(Me.btnNomina)
        Me.GroupBox2.Controls.Add(Me.btnRentasEgre)
        Me.GroupBox2.Controls.Add(Me.btnRentasIngre)
        Me.GroupBox2.Controls.Add(Me.btnCertificado)
        Me.GroupBox2.Controls.Add(Me.btnAddpath)
        Me.GroupBox2.Controls.Add(Me.txtIDVenta4CPP)
        Me.GroupBox2.Controls.Add(Me.Label1)
        Me.GroupBox2.Controls.Add(Me.btnIDVenta30)
        Me.GroupBox2.Location = New System.Drawing.Point(9, 26)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(381, 80)
        Me.GroupBox2.TabIndex = 26
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Config y Facturar"
        '
        'btnIDVentaSWP
        '
        Me.btnIDVentaSWP.Location = New System.Drawing.Point(71, 28)
        Me.btnIDVentaSWP.Name = "btnIDVentaSWP"
        Me.btnIDVentaSWP.Size = New System.Drawing.Size(75, 46)
        Me.btnIDVentaSWP.TabIndex = 29
        Me.btnIDVentaSWP.Text = "*PF4.0"
        '
        'txtFechaInicio
        '
        Me.txtFechaInicio.Location = New System.Drawing.Point(391, 342)
        Me.txtFechaInicio.Name = "txtFechaInicio"
        Me.txtFechaInicio.Size = New System.Drawing.Size(65, 20)
        Me.txtFechaInicio.TabIndex = 30
        '
        'btnIDVenta4CPP
        '
        Me.btnIDVenta4CPP.Location = New System.Drawing.Point(334, 27)
        Me.btnIDVenta4CPP.Name = "btnIDVenta4CPP"
        Me.btnIDVenta4CPP.Size = New System.Drawing.Size(41, 23)
        Me.btnIDVenta4CPP.TabIndex = 36
        Me.btnIDVenta4CPP.Text = "Del"
        '
        'btnIDVentaSFC
        '
        Me.btnIDVentaSFC.Location = New System.Drawing.Point(149, 14)
        Me.btnIDVentaSFC.Name = "btnIDVentaSFC"
        Me.btnIDVentaSFC.Size = New System.Drawing.Size(75, 59)
        Me.btnIDVentaSFC.TabIndex = 31
        Me.btnIDVentaSFC.Text = "*CFDi 3.3 con Flujo Completo"
        '
        'btnIDVentaSWC
        '
        Me.btnIDVentaSWC.Location = New System.Drawing.Point(149, 13)
        Me.btnIDVentaSWC.Name = "btnIDVentaSWC"
        Me.btnIDVentaSWC.Size = New System.Drawing.Size(75, 59)
        Me.btnIDVentaSWC.TabIndex = 30
        Me.btnIDVentaSWC.Text = "*CFDi 3.3 con CFDi Relacionados"
        '
        'txtIDVenta3C
        '
        Me.txtIDVenta3C.Location = New System.Drawing.Point(383, 29)
        Me.txtIDVenta3C.Name = "txtIDVenta3C"
        Me.txtIDVenta3C.Size = New System.Drawing.Size(52, 20)
        Me.txtIDVenta3C.TabIndex = 36
        '
        'rbCfdiBancos
        '
        Me.rbCfdiBancos.AutoSize = True
        Me.rbCfdiBancos.Location = New System.Drawing.Point(89, 70)
        Me.rbCfdiBancos.Name = "rbCfdiBancos"
        Me.rbCfdiBancos.Size = New System.Drawing.Size(14, 13)
        Me.rbCfdiBancos.TabIndex = 25
        Me.rbCfdiBancos.TabStop = True
        Me.rbCfdiBancos.UseVisualStyleBackColor = True
        '
        'rbCFDi33
        '
        Me.rbCFDi33.AutoSize = True
        Me.rbCFDi33.Location = New System.Drawing.Point(89, 37)
        Me.rbCFDi33.Name = "rbCFDi33"
        Me.rbCFDi33.Size = New System.Drawing.Size(14, 13)
        Me.rbCFDi33.TabIndex = 24
        Me.rbCFDi33.TabStop = True
        Me.rbCFDi33.UseVisualStyleBackColor = True
        '
        'txtTxcompra
        '
        Me.txtTxcompra.Location = New System.Drawing.Point(414, 342)
        Me.txtTxcompra.Name = "txtTxcompra"
        Me.txtTxcompra.Size = New System.Drawing.Size(145, 20)
        Me.txtTxcompra.TabIndex = 30
        Me.txtTxcompra.Visible = False
        '
        'txtIDnomina
        '
        Me.txtIDnomina.Location = New System.Drawing.Point(380, 25)
        Me.txtIDnomina.Name = "txtIDnomina"
        Me.txtIDnomina.Size = New System.Drawing.Size(61, 20)
        Me.txtIDnomina.TabIndex = 27
        '
        'btnIDVenta4_3
        '
        Me.btnIDVenta4_3.Location = New System.Drawing.Point(301, 52)
        Me.btnIDVenta4_3.Name = "btnIDVenta4_3"
        Me.btnIDVenta4_3.Size = New System.Drawing.Size(75, 23)
        Me.btnIDVenta4_3.TabIndex = 35
        Me.btnIDVenta4_3.Text = "Factoraje"
        '
        'btnAddenda
        '
        Me.btnAddenda.Location = New System.Drawing.Point(66, 52)
        Me.btnAddenda.Name = "btnAddenda"
        Me.btnAddenda.Size = New System.Drawing.Size(80, 23)
        Me.btnAddenda.TabIndex = 33
        Me.btnAddenda.Text = "Addenda"
        '
        'btnTimbres
        '
        Me.btnTimbres.Location = New System.Drawing.Point(229, 13)
        Me.btnTimbres.Name = "btnTimbres"
        Me.btnTimbres.Size = New System.Drawing.Size(70, 59)
        Me.btnTimbres.TabIndex = 31
        Me.btnTimbres.Text = "Timbres"
        '
        'btnCorreo
        '
        Me.btnCorreo.Location = New System.Drawing.Point(301, 27)
        Me.btnCorreo.Name = "btnCorreo"
        Me.btnCorreo.Size = New System.Drawing.Size(75, 23)
        Me.btnCorreo.TabIndex = 26
        Me.btnCorreo.Text = "Correo"
        '
        'lblCliente
        '
        Me.lblCliente.AutoSize = True
        Me.lblCliente.BackColor = System.Drawing.Color.Transparent
        Me.lblCliente.ForeColor = System.Drawing.Color.Blue
        Me.lblCliente.Location = New System.Drawing.Point(122, 36)
        Me.lblCliente.Name = "lblCliente"
        Me.lblCliente.Size = New System.Drawing.Size(24, 13)
        Me.lblCliente.TabIndex = 34
        Me.lblCliente.Text = "web"
        '
        'btnNomina
        '
        Me.btnNomina.Location = New System.Drawing.Point(66, 27)
        Me.btnNomina.Name = "btnNomina"
        Me.btnNomina.Size = New System.Drawing.Size(79, 23)
        Me.btnNomina.TabIndex = 32
        Me.btnNomina.Text = "Regerar Nom"
        '
        'btnRentasEgre
        '
        Me.btnRentasEgre.Location = New System.Drawing.Point(7, 14)
        Me.btnRentasEgre.Name = "btnRentasEgre"
        Me.btnRentasEgre.Size = New System.Drawing.Size(59, 23)
        Me.btnRentasEgre.TabIndex = 2
        Me.btnRentasEgre.Text = "RExcento"
        '
        'btnRentasIngre
        '
        Me.btnRentasIngre.Location = New System.Drawing.Point(301, 14)
        Me.btnRentasIngre.Name = "btnRentasIngre"
        Me.btnRentasIngre.Size = New System.Drawing.Size(75, 23)
        Me.btnRentasIngre.TabIndex = 1
        Me.btnRentasIngre.Text = "RIngresos"
        '
        'btnCertificado
        '
        Me.btnCertificado.Location = New System.Drawing.Point(8, 52)
        Me.btnCertificado.Name = "btnCertificado"
        Me.btnCertificado.Size = New System.Drawing.Size(59, 23)
        Me.btnCertificado.TabIndex = 1
        Me.btnCertificado.Text = "Cert"
        '
        'btnAddpath
        '
        Me.btnAddpath.Location = New System.Drawing.Point(8, 29)
        Me.btnAddpath.Name = "btnAddpath"
        Me.btnAddpath.Size = New System.Drawing.Size(59, 23)
        Me.btnAddpath.TabIndex = 0
        Me.btnAddpath.Text = "Config"
        '
        'txtIDVenta4CPP
        '
        Me.txtIDVenta4CPP.Location = New System.Drawing.Point(378, 52)
        Me.txtIDVenta4CPP.Name = "txtIDVenta4CPP"
        Me.txtIDVenta4CPP.Size = New System.Drawing.Size(56, 20)
        Me.txtIDVenta4CPP.TabIndex = 28
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(84, 70)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(20, 13)
        Me.Label1.TabIndex = 29
        Me.Label1.Text = "SF"
        '
        'btnIDVenta30
        '
        Me.btnIDVenta30.Location = New System.Drawing.Point(301, 78)
        Me.btnIDVenta30.Name = "btnIDVenta30"
        Me.btnIDVenta30.Size = New System.Drawing.Size(75, 20)
        Me.btnIDVenta30.TabIndex = 34
        Me.btnIDVenta30.Text = "IDVenta3B="
        '
        'txtRutaArchivos
        '
        Me.txtRutaArchivos.Location = New System.Drawing.Point(104, 503)
        Me.txtRutaArchivos.Name = "txtRutaArchivos"
        Me.txtRutaArchivos.Size = New System.Drawing.Size(350, 20)
        Me.txtRutaArchivos.TabIndex = 44
        '
        'GroupBox3
        '
        Me.GroupBox3.Controls.Add(Me.lblServidorTaecel)
        Me.GroupBox3.Controls.Add(Me.btnTaecelVerificar)
        Me.GroupBox3.Controls.Add(Me.btnTaecelBalance)
        Me.GroupBox3.Controls.Add(Me.btnTaecelBarcode)
        Me.GroupBox3.Controls.Add(Me.btnrecarga)
        Me.GroupBox3.Controls.Add(Me.btnTaecelRegistro)
        Me.GroupBox3.Controls.Add(Me.btnTaecelUpdate)
        Me.GroupBox3.Controls.Add(Me.btnTaecelHelp)
        Me.GroupBox3.Controls.Add(Me.btnTaecelReportaCompra)
        Me.GroupBox3.Location = New System.Drawing.Point(276, 115)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(114, 376)
        Me.GroupBox3.TabIndex = 45
        Me.GroupBox3.TabStop = False
        Me.GroupBox3.Text = "Taecel"
        '
        'btnTaecelVerificar
        '
        Me.btnTaecelVerificar.Location = New System.Drawing.Point(7, 115)
        Me.btnTaecelVerificar.Name = "btnTaecelVerificar"
        Me.btnTaecelVerificar.Size = New System.Drawing.Size(75, 40)
        Me.btnTaecelVerificar.TabIndex = 36
        Me.btnTaecelVerificar.Text = "Verificar"
        '
        'btnTaecelBalance
        '
        Me.btnTaecelBalance.Location = New System.Drawing.Point(6, 63)
        Me.btnTaecelBalance.Name = "btnTaecelBalance"
        Me.btnTaecelBalance.Size = New System.Drawing.Size(75, 20)
        Me.btnTaecelBalance.TabIndex = 29
        Me.btnTaecelBalance.Text = "Balance"
        '
        'btnTaecelBarcode
        '
        Me.btnTaecelBarcode.Location = New System.Drawing.Point(6, 18)
        Me.btnTaecelBarcode.Name = "btnTaecelBarcode"
        Me.btnTaecelBarcode.Size = New System.Drawing.Size(75, 40)
        Me.btnTaecelBarcode.TabIndex = 30
        Me.btnTaecelBarcode.Text = "Barcode"
        '
        'btnrecarga
        '
        Me.btnrecarga.Location = New System.Drawing.Point(7, 159)
        Me.btnrecarga.Name = "btnrecarga"
        Me.btnrecarga.Size = New System.Drawing.Size(75, 40)
        Me.btnrecarga.TabIndex = 35
        Me.btnrecarga.Text = "Recarga"
        '
        'btnTaecelRegistro
        '
        Me.btnTaecelRegistro.Location = New System.Drawing.Point(6, 327)
        Me.btnTaecelRegistro.Name = "btnTaecelRegistro"
        Me.btnTaecelRegistro.Size = New System.Drawing.Size(75, 40)
        Me.btnTaecelRegistro.TabIndex = 32
        Me.btnTaecelRegistro.Text = "Registro"
        '
        'btnTaecelUpdate
        '
        Me.btnTaecelUpdate.Location = New System.Drawing.Point(7, 277)
        Me.btnTaecelUpdate.Name = "btnTaecelUpdate"
        Me.btnTaecelUpdate.Size = New System.Drawing.Size(75, 40)
        Me.btnTaecelUpdate.TabIndex = 33
        Me.btnTaecelUpdate.Text = "Catálogos"
        '
        'btnTaecelHelp
        '
        Me.btnTaecelHelp.Location = New System.Drawing.Point(7, 235)
        Me.btnTaecelHelp.Name = "btnTaecelHelp"
        Me.btnTaecelHelp.Size = New System.Drawing.Size(75, 40)
        Me.btnTaecelHelp.TabIndex = 34
        Me.btnTaecelHelp.Text = "Ayuda"
        '
        'btnTaecelReportaCompra
        '
        Me.btnTaecelReportaCompra.Location = New System.Drawing.Point(6, 86)
        Me.btnTaecelReportaCompra.Name = "btnTaecelReportaCompra"
        Me.btnTaecelReportaCompra.Size = New System.Drawing.Size(75, 20)
        Me.btnTaecelReportaCompra.TabIndex = 31
        Me.btnTaecelReportaCompra.Text = "RepCompra"
        '
        'lblServidorTaecel
        '
        Me.lblServidorTaecel.AutoSize = True
        Me.lblServidorTaecel.BackColor = System.Drawing.Color.Transparent
        Me.lblServidorTaecel.ForeColor = System.Drawing.Color.Blue
        Me.lblServidorTaecel.Location = New System.Drawing.Point(21, 11)
        Me.lblServidorTaecel.Name = "lblServidorTaecel"
        Me.lblServidorTaecel.Size = New System.Drawing.Size(50, 13)
        Me.lblServidorTaecel.TabIndex = 37
        Me.lblServidorTaecel.Text = "taecel.com"
        '
        'XMLGen
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(393, 534)
        Me.Controls.Add(Me.GroupBox3)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.GroupBox2)
        Me.Controls.Add(Me.txtRutaArchivos)
        Me.MaximizeBox = False
        Me.Name = "XMLGen"
        Me.Text = "XMLGen por web Taecel.com - rev."
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.GroupBox3.ResumeLayout(False)
        Me.GroupBox3.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Public WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Public WithEvents txtCorreo As System.Windows.Forms.TextBox
    Public WithEvents txtIDOrdenPago As System.Windows.Forms.TextBox
    Public WithEvents Label7 As System.Windows.Forms.Label
    Public WithEvents btnVerificar As System.Windows.Forms.Button
    Public WithEvents btnIDCobranza As System.Windows.Forms.Button
    Public WithEvents btnIDAbrirCaja As System.Windows.Forms.Button
    Public WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Public WithEvents lblCliente As System.Windows.Forms.Label
    Public WithEvents btnCorreo As System.Windows.Forms.Button
    Public WithEvents btnIDVenta4 As System.Windows.Forms.Button
    Public WithEvents btnIDVenta4Pagos As System.Windows.Forms.Button
    Public WithEvents txtRutaArchivos As System.Windows.Forms.TextBox
    Public WithEvents btnCertificado As System.Windows.Forms.Button
    Public WithEvents btnAddpath As System.Windows.Forms.Button
    Public WithEvents btnAddenda As System.Windows.Forms.Button
    Public WithEvents btnIDVenta4CP As System.Windows.Forms.Button
    Public WithEvents btnIDVenta4_3 As System.Windows.Forms.Button
    Public WithEvents txtIDVenta4CP As System.Windows.Forms.TextBox
    Public WithEvents btnRegenAfecto As System.Windows.Forms.Button
    Public WithEvents txtFechaFin As System.Windows.Forms.TextBox
    Public WithEvents btnRentasEgre As System.Windows.Forms.Button
    Public WithEvents btnRentasIngre As System.Windows.Forms.Button
    Public WithEvents btnIDCobranza4 As System.Windows.Forms.Button
    Public WithEvents btnIDVenta4C As System.Windows.Forms.Button
    Public WithEvents btnIDVenta4CFD As System.Windows.Forms.Button
    Public WithEvents btnIDVenta3CFD As System.Windows.Forms.Button
    Public WithEvents txtIDVenta3C As System.Windows.Forms.TextBox
    Public WithEvents btnIDVenta4CPP As System.Windows.Forms.Button
    Public WithEvents Label1 As System.Windows.Forms.Label
    Public WithEvents txtIDVenta4CPP As System.Windows.Forms.TextBox
    Public WithEvents txtIDCreditoMerc As System.Windows.Forms.TextBox
    Public WithEvents Label6 As System.Windows.Forms.Label
    Public WithEvents txtFechaInicio As System.Windows.Forms.TextBox
    Public WithEvents btnTimbres As System.Windows.Forms.Button
    Public WithEvents btnNomina As System.Windows.Forms.Button
    Public WithEvents txtTxCIFproveedor As System.Windows.Forms.TextBox
    Public WithEvents txtTxcompra As System.Windows.Forms.TextBox
    Public WithEvents txtIDnomina As System.Windows.Forms.TextBox
    Public WithEvents rbArchivoXML As System.Windows.Forms.RadioButton
    Public WithEvents rbCFDi33 As RadioButton
    Public WithEvents btnIDVenta30 As Button

    Public WithEvents GroupBox3 As GroupBox
    Public WithEvents btnIDVentaSWC As Button
    Public WithEvents btnIDVentaSWP As Button
    Public WithEvents btnIDVentaSFC As Button
    Public WithEvents btnIDVenta3C As Button
    Public WithEvents btnTaecelBalance As Button
    Public WithEvents btnTaecelBarcode As Button
    Public WithEvents btnTaecelReportaCompra As Button
    Public WithEvents btnTaecelRegistro As Button
    Public WithEvents btnTaecelUpdate As Button
    Public WithEvents btnTaecelHelp As Button
    Public WithEvents btnrecarga As Button
    Friend WithEvents btnIDVenta4FDPagos As Button
    Public WithEvents btnTaecelVerificar As Button
    Public WithEvents Label11 As Label
    Public WithEvents Label12 As Label
    Public WithEvents txtIDVenta As TextBox
    Public WithEvents txtIDCobranza As TextBox
    Public WithEvents btnIDVenta3B As Button
    Public WithEvents rbCfdiBancos As RadioButton
    Public WithEvents lblServidorTaecel As Label
End Class
End Namespace

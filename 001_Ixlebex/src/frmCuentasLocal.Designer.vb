<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmCuentasLocal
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
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle2 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle3 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle4 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle5 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle6 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle7 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle8 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle9 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle10 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.lblNombreEmpresa = New System.Windows.Forms.Label()
        Me.cboxEmpresa = New System.Windows.Forms.ComboBox()
        Me.PanelVentas = New System.Windows.Forms.Panel()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.mtbPropinas = New System.Windows.Forms.MaskedTextBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.mtbInvitaciones = New System.Windows.Forms.MaskedTextBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.gbContaplus = New System.Windows.Forms.GroupBox()
        Me.lblDepartamento = New System.Windows.Forms.Label()
        Me.tbDepartamento = New System.Windows.Forms.MaskedTextBox()
        Me.gbRecalcularIva = New System.Windows.Forms.GroupBox()
        Me.mtbDiferenciasRedondeo = New System.Windows.Forms.MaskedTextBox()
        Me.Label15 = New System.Windows.Forms.Label()
        Me.cbRecalcular = New System.Windows.Forms.CheckBox()
        Me.gbClientesIdentificados = New System.Windows.Forms.GroupBox()
        Me.GroupBox7 = New System.Windows.Forms.GroupBox()
        Me.rbCuentaIndividualClientes = New System.Windows.Forms.RadioButton()
        Me.rbCuentaGenericaClientes = New System.Windows.Forms.RadioButton()
        Me.mtbCuentaGenerica = New System.Windows.Forms.MaskedTextBox()
        Me.Label16 = New System.Windows.Forms.Label()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.mtbPrefijoClientes = New System.Windows.Forms.MaskedTextBox()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.gbClientesNoIdentificados = New System.Windows.Forms.GroupBox()
        Me.mtbCuentaClientes = New System.Windows.Forms.MaskedTextBox()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.gbCuentasDeIva = New System.Windows.Forms.GroupBox()
        Me.dgvTiposDeIvaVentas = New System.Windows.Forms.DataGridView()
        Me.IdIva = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.NombreIva = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.TipoIva = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.CuentaIva = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.gbCuentasFinancieras = New System.Windows.Forms.GroupBox()
        Me.dgvModosDePagoVentas = New System.Windows.Forms.DataGridView()
        Me.FormaPago = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Nombre = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Tipo = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Cuenta = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.gbCuentasDeVentas = New System.Windows.Forms.GroupBox()
        Me.gbTerminal = New System.Windows.Forms.GroupBox()
        Me.dgvVentas = New System.Windows.Forms.DataGridView()
        Me.IdPos = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.NombrePos = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.SufijoPos = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.mtbPrefijoAbonos = New System.Windows.Forms.MaskedTextBox()
        Me.mtbPrefijoFacturas = New System.Windows.Forms.MaskedTextBox()
        Me.mtbPrefijoAbonoTickets = New System.Windows.Forms.MaskedTextBox()
        Me.mtbPrefijoTickets = New System.Windows.Forms.MaskedTextBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.cbVentas = New System.Windows.Forms.CheckBox()
        Me.llReiniciarDatos = New System.Windows.Forms.LinkLabel()
        Me.lblTraspasar = New System.Windows.Forms.Label()
        Me.lblEmpresaContable = New System.Windows.Forms.Label()
        Me.lblNombreDelLocal = New System.Windows.Forms.Label()
        Me.lblSalir = New System.Windows.Forms.Label()
        Me.label_Salir = New System.Windows.Forms.Label()
        Me.GroupBox3 = New System.Windows.Forms.GroupBox()
        Me.rbTicketsIndividual = New System.Windows.Forms.RadioButton()
        Me.rbTicketsAgrupados = New System.Windows.Forms.RadioButton()
        Me.Panel1.SuspendLayout()
        Me.PanelVentas.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.gbContaplus.SuspendLayout()
        Me.gbRecalcularIva.SuspendLayout()
        Me.gbClientesIdentificados.SuspendLayout()
        Me.GroupBox7.SuspendLayout()
        Me.gbClientesNoIdentificados.SuspendLayout()
        Me.gbCuentasDeIva.SuspendLayout()
        CType(Me.dgvTiposDeIvaVentas, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.gbCuentasFinancieras.SuspendLayout()
        CType(Me.dgvModosDePagoVentas, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.gbCuentasDeVentas.SuspendLayout()
        Me.gbTerminal.SuspendLayout()
        CType(Me.dgvVentas, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox2.SuspendLayout()
        Me.GroupBox3.SuspendLayout()
        Me.SuspendLayout()
        '
        'Panel1
        '
        Me.Panel1.BackColor = System.Drawing.Color.White
        Me.Panel1.Controls.Add(Me.lblNombreEmpresa)
        Me.Panel1.Controls.Add(Me.cboxEmpresa)
        Me.Panel1.Controls.Add(Me.PanelVentas)
        Me.Panel1.Controls.Add(Me.cbVentas)
        Me.Panel1.Controls.Add(Me.llReiniciarDatos)
        Me.Panel1.Controls.Add(Me.lblTraspasar)
        Me.Panel1.Controls.Add(Me.lblEmpresaContable)
        Me.Panel1.Controls.Add(Me.lblNombreDelLocal)
        Me.Panel1.Controls.Add(Me.lblSalir)
        Me.Panel1.Controls.Add(Me.label_Salir)
        Me.Panel1.Location = New System.Drawing.Point(0, 0)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(1024, 768)
        Me.Panel1.TabIndex = 0
        '
        'lblNombreEmpresa
        '
        Me.lblNombreEmpresa.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblNombreEmpresa.ForeColor = System.Drawing.Color.Crimson
        Me.lblNombreEmpresa.Location = New System.Drawing.Point(166, 63)
        Me.lblNombreEmpresa.Name = "lblNombreEmpresa"
        Me.lblNombreEmpresa.Size = New System.Drawing.Size(199, 21)
        Me.lblNombreEmpresa.TabIndex = 92
        Me.lblNombreEmpresa.Text = "."
        Me.lblNombreEmpresa.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'cboxEmpresa
        '
        Me.cboxEmpresa.FormattingEnabled = True
        Me.cboxEmpresa.Location = New System.Drawing.Point(106, 63)
        Me.cboxEmpresa.Name = "cboxEmpresa"
        Me.cboxEmpresa.Size = New System.Drawing.Size(54, 21)
        Me.cboxEmpresa.TabIndex = 91
        '
        'PanelVentas
        '
        Me.PanelVentas.Controls.Add(Me.GroupBox3)
        Me.PanelVentas.Controls.Add(Me.GroupBox1)
        Me.PanelVentas.Controls.Add(Me.gbContaplus)
        Me.PanelVentas.Controls.Add(Me.gbRecalcularIva)
        Me.PanelVentas.Controls.Add(Me.gbClientesIdentificados)
        Me.PanelVentas.Controls.Add(Me.gbClientesNoIdentificados)
        Me.PanelVentas.Controls.Add(Me.gbCuentasDeIva)
        Me.PanelVentas.Controls.Add(Me.gbCuentasFinancieras)
        Me.PanelVentas.Controls.Add(Me.gbCuentasDeVentas)
        Me.PanelVentas.Location = New System.Drawing.Point(21, 113)
        Me.PanelVentas.Name = "PanelVentas"
        Me.PanelVentas.Size = New System.Drawing.Size(983, 548)
        Me.PanelVentas.TabIndex = 88
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.mtbPropinas)
        Me.GroupBox1.Controls.Add(Me.Label6)
        Me.GroupBox1.Controls.Add(Me.mtbInvitaciones)
        Me.GroupBox1.Controls.Add(Me.Label5)
        Me.GroupBox1.Location = New System.Drawing.Point(100, 425)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(504, 57)
        Me.GroupBox1.TabIndex = 97
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Visible = False
        '
        'mtbPropinas
        '
        Me.mtbPropinas.Location = New System.Drawing.Point(412, 23)
        Me.mtbPropinas.Mask = "000000000000"
        Me.mtbPropinas.Name = "mtbPropinas"
        Me.mtbPropinas.Size = New System.Drawing.Size(81, 20)
        Me.mtbPropinas.TabIndex = 35
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(280, 26)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(102, 13)
        Me.Label6.TabIndex = 36
        Me.Label6.Text = "Propinas registradas"
        '
        'mtbInvitaciones
        '
        Me.mtbInvitaciones.Location = New System.Drawing.Point(145, 23)
        Me.mtbInvitaciones.Mask = "000000000000"
        Me.mtbInvitaciones.Name = "mtbInvitaciones"
        Me.mtbInvitaciones.Size = New System.Drawing.Size(81, 20)
        Me.mtbInvitaciones.TabIndex = 33
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(13, 26)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(112, 13)
        Me.Label5.TabIndex = 34
        Me.Label5.Text = "Invitaciones a clientes"
        '
        'gbContaplus
        '
        Me.gbContaplus.Controls.Add(Me.lblDepartamento)
        Me.gbContaplus.Controls.Add(Me.tbDepartamento)
        Me.gbContaplus.Location = New System.Drawing.Point(665, 471)
        Me.gbContaplus.Name = "gbContaplus"
        Me.gbContaplus.Size = New System.Drawing.Size(211, 60)
        Me.gbContaplus.TabIndex = 96
        Me.gbContaplus.TabStop = False
        Me.gbContaplus.Text = "Contaplus"
        '
        'lblDepartamento
        '
        Me.lblDepartamento.AutoSize = True
        Me.lblDepartamento.Location = New System.Drawing.Point(3, 29)
        Me.lblDepartamento.Name = "lblDepartamento"
        Me.lblDepartamento.Size = New System.Drawing.Size(119, 13)
        Me.lblDepartamento.TabIndex = 36
        Me.lblDepartamento.Text = "Departamento.Proyecto"
        '
        'tbDepartamento
        '
        Me.tbDepartamento.Location = New System.Drawing.Point(128, 25)
        Me.tbDepartamento.Mask = "&&&.&&&&&&"
        Me.tbDepartamento.Name = "tbDepartamento"
        Me.tbDepartamento.Size = New System.Drawing.Size(68, 20)
        Me.tbDepartamento.TabIndex = 35
        '
        'gbRecalcularIva
        '
        Me.gbRecalcularIva.Controls.Add(Me.mtbDiferenciasRedondeo)
        Me.gbRecalcularIva.Controls.Add(Me.Label15)
        Me.gbRecalcularIva.Controls.Add(Me.cbRecalcular)
        Me.gbRecalcularIva.Location = New System.Drawing.Point(100, 488)
        Me.gbRecalcularIva.Name = "gbRecalcularIva"
        Me.gbRecalcularIva.Size = New System.Drawing.Size(350, 43)
        Me.gbRecalcularIva.TabIndex = 95
        Me.gbRecalcularIva.TabStop = False
        '
        'mtbDiferenciasRedondeo
        '
        Me.mtbDiferenciasRedondeo.Location = New System.Drawing.Point(249, 15)
        Me.mtbDiferenciasRedondeo.Mask = "000000000000"
        Me.mtbDiferenciasRedondeo.Name = "mtbDiferenciasRedondeo"
        Me.mtbDiferenciasRedondeo.Size = New System.Drawing.Size(81, 20)
        Me.mtbDiferenciasRedondeo.TabIndex = 33
        '
        'Label15
        '
        Me.Label15.AutoSize = True
        Me.Label15.Location = New System.Drawing.Point(117, 18)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(126, 13)
        Me.Label15.TabIndex = 34
        Me.Label15.Text = "Diferencias por redondeo"
        '
        'cbRecalcular
        '
        Me.cbRecalcular.AutoSize = True
        Me.cbRecalcular.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.cbRecalcular.Checked = True
        Me.cbRecalcular.CheckState = System.Windows.Forms.CheckState.Checked
        Me.cbRecalcular.Location = New System.Drawing.Point(6, 17)
        Me.cbRecalcular.Name = "cbRecalcular"
        Me.cbRecalcular.Size = New System.Drawing.Size(95, 17)
        Me.cbRecalcular.TabIndex = 32
        Me.cbRecalcular.Text = "Recalcular Iva"
        Me.cbRecalcular.UseVisualStyleBackColor = True
        '
        'gbClientesIdentificados
        '
        Me.gbClientesIdentificados.Controls.Add(Me.GroupBox7)
        Me.gbClientesIdentificados.Controls.Add(Me.mtbCuentaGenerica)
        Me.gbClientesIdentificados.Controls.Add(Me.Label16)
        Me.gbClientesIdentificados.Controls.Add(Me.Label13)
        Me.gbClientesIdentificados.Controls.Add(Me.mtbPrefijoClientes)
        Me.gbClientesIdentificados.Controls.Add(Me.Label11)
        Me.gbClientesIdentificados.Location = New System.Drawing.Point(610, 258)
        Me.gbClientesIdentificados.Name = "gbClientesIdentificados"
        Me.gbClientesIdentificados.Size = New System.Drawing.Size(266, 196)
        Me.gbClientesIdentificados.TabIndex = 94
        Me.gbClientesIdentificados.TabStop = False
        Me.gbClientesIdentificados.Text = "Cuenta clientes identificados"
        '
        'GroupBox7
        '
        Me.GroupBox7.Controls.Add(Me.rbCuentaIndividualClientes)
        Me.GroupBox7.Controls.Add(Me.rbCuentaGenericaClientes)
        Me.GroupBox7.Location = New System.Drawing.Point(46, 26)
        Me.GroupBox7.Name = "GroupBox7"
        Me.GroupBox7.Size = New System.Drawing.Size(176, 52)
        Me.GroupBox7.TabIndex = 24
        Me.GroupBox7.TabStop = False
        Me.GroupBox7.Text = "Modo"
        '
        'rbCuentaIndividualClientes
        '
        Me.rbCuentaIndividualClientes.AutoSize = True
        Me.rbCuentaIndividualClientes.Checked = True
        Me.rbCuentaIndividualClientes.Location = New System.Drawing.Point(92, 27)
        Me.rbCuentaIndividualClientes.Name = "rbCuentaIndividualClientes"
        Me.rbCuentaIndividualClientes.Size = New System.Drawing.Size(70, 17)
        Me.rbCuentaIndividualClientes.TabIndex = 6
        Me.rbCuentaIndividualClientes.TabStop = True
        Me.rbCuentaIndividualClientes.Text = "Individual"
        Me.rbCuentaIndividualClientes.UseVisualStyleBackColor = True
        '
        'rbCuentaGenericaClientes
        '
        Me.rbCuentaGenericaClientes.AutoSize = True
        Me.rbCuentaGenericaClientes.Location = New System.Drawing.Point(13, 27)
        Me.rbCuentaGenericaClientes.Name = "rbCuentaGenericaClientes"
        Me.rbCuentaGenericaClientes.Size = New System.Drawing.Size(68, 17)
        Me.rbCuentaGenericaClientes.TabIndex = 5
        Me.rbCuentaGenericaClientes.Text = "Genérica"
        Me.rbCuentaGenericaClientes.UseVisualStyleBackColor = True
        '
        'mtbCuentaGenerica
        '
        Me.mtbCuentaGenerica.Enabled = False
        Me.mtbCuentaGenerica.Location = New System.Drawing.Point(143, 85)
        Me.mtbCuentaGenerica.Mask = "000000000000"
        Me.mtbCuentaGenerica.Name = "mtbCuentaGenerica"
        Me.mtbCuentaGenerica.Size = New System.Drawing.Size(79, 20)
        Me.mtbCuentaGenerica.TabIndex = 7
        '
        'Label16
        '
        Me.Label16.AutoSize = True
        Me.Label16.Enabled = False
        Me.Label16.Location = New System.Drawing.Point(45, 88)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(85, 13)
        Me.Label16.TabIndex = 22
        Me.Label16.Text = "Cuenta genérica"
        '
        'Label13
        '
        Me.Label13.Location = New System.Drawing.Point(6, 110)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(254, 54)
        Me.Label13.TabIndex = 21
        Me.Label13.Text = "Prefijo para la cuenta de clientes." & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "La cuenta estar" &
    "á formada por este prefijo más el Id de Cliente en Ágora."
        '
        'mtbPrefijoClientes
        '
        Me.mtbPrefijoClientes.Location = New System.Drawing.Point(169, 167)
        Me.mtbPrefijoClientes.Mask = "000000000"
        Me.mtbPrefijoClientes.Name = "mtbPrefijoClientes"
        Me.mtbPrefijoClientes.Size = New System.Drawing.Size(61, 20)
        Me.mtbPrefijoClientes.TabIndex = 8
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.Location = New System.Drawing.Point(46, 171)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(108, 13)
        Me.Label11.TabIndex = 19
        Me.Label11.Text = "Prefijo Cuenta Cliente"
        '
        'gbClientesNoIdentificados
        '
        Me.gbClientesNoIdentificados.Controls.Add(Me.mtbCuentaClientes)
        Me.gbClientesNoIdentificados.Controls.Add(Me.Label10)
        Me.gbClientesNoIdentificados.Location = New System.Drawing.Point(610, 203)
        Me.gbClientesNoIdentificados.Name = "gbClientesNoIdentificados"
        Me.gbClientesNoIdentificados.Size = New System.Drawing.Size(217, 50)
        Me.gbClientesNoIdentificados.TabIndex = 93
        Me.gbClientesNoIdentificados.TabStop = False
        Me.gbClientesNoIdentificados.Text = "Cuenta clientes no identificados"
        '
        'mtbCuentaClientes
        '
        Me.mtbCuentaClientes.CutCopyMaskFormat = System.Windows.Forms.MaskFormat.ExcludePromptAndLiterals
        Me.mtbCuentaClientes.Location = New System.Drawing.Point(125, 19)
        Me.mtbCuentaClientes.Mask = "000000000000"
        Me.mtbCuentaClientes.Name = "mtbCuentaClientes"
        Me.mtbCuentaClientes.Size = New System.Drawing.Size(85, 20)
        Me.mtbCuentaClientes.TabIndex = 0
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Location = New System.Drawing.Point(9, 22)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(85, 13)
        Me.Label10.TabIndex = 10
        Me.Label10.Text = "Cuenta genérica"
        '
        'gbCuentasDeIva
        '
        Me.gbCuentasDeIva.Controls.Add(Me.dgvTiposDeIvaVentas)
        Me.gbCuentasDeIva.Location = New System.Drawing.Point(95, 7)
        Me.gbCuentasDeIva.Name = "gbCuentasDeIva"
        Me.gbCuentasDeIva.Size = New System.Drawing.Size(339, 189)
        Me.gbCuentasDeIva.TabIndex = 92
        Me.gbCuentasDeIva.TabStop = False
        Me.gbCuentasDeIva.Text = "Cuentas grupo 4 - (Tipos de Iva)"
        '
        'dgvTiposDeIvaVentas
        '
        Me.dgvTiposDeIvaVentas.AllowUserToAddRows = False
        Me.dgvTiposDeIvaVentas.AllowUserToDeleteRows = False
        Me.dgvTiposDeIvaVentas.AllowUserToOrderColumns = True
        Me.dgvTiposDeIvaVentas.AllowUserToResizeColumns = False
        Me.dgvTiposDeIvaVentas.AllowUserToResizeRows = False
        Me.dgvTiposDeIvaVentas.ClipboardCopyMode = System.Windows.Forms.DataGridViewClipboardCopyMode.Disable
        Me.dgvTiposDeIvaVentas.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.DisableResizing
        Me.dgvTiposDeIvaVentas.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.IdIva, Me.NombreIva, Me.TipoIva, Me.CuentaIva})
        Me.dgvTiposDeIvaVentas.Location = New System.Drawing.Point(9, 19)
        Me.dgvTiposDeIvaVentas.Name = "dgvTiposDeIvaVentas"
        Me.dgvTiposDeIvaVentas.RowHeadersVisible = False
        Me.dgvTiposDeIvaVentas.RowHeadersWidthSizeMode = System.Windows.Forms.DataGridViewRowHeadersWidthSizeMode.DisableResizing
        Me.dgvTiposDeIvaVentas.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.dgvTiposDeIvaVentas.ShowCellErrors = False
        Me.dgvTiposDeIvaVentas.ShowRowErrors = False
        Me.dgvTiposDeIvaVentas.Size = New System.Drawing.Size(324, 164)
        Me.dgvTiposDeIvaVentas.TabIndex = 2
        '
        'IdIva
        '
        Me.IdIva.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        DataGridViewCellStyle1.Format = "N0"
        DataGridViewCellStyle1.NullValue = "0"
        Me.IdIva.DefaultCellStyle = DataGridViewCellStyle1
        Me.IdIva.Frozen = True
        Me.IdIva.HeaderText = "Id"
        Me.IdIva.Name = "IdIva"
        Me.IdIva.ReadOnly = True
        Me.IdIva.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.IdIva.Visible = False
        Me.IdIva.Width = 40
        '
        'NombreIva
        '
        Me.NombreIva.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        DataGridViewCellStyle2.NullValue = """"""
        Me.NombreIva.DefaultCellStyle = DataGridViewCellStyle2
        Me.NombreIva.Frozen = True
        Me.NombreIva.HeaderText = "Nombre"
        Me.NombreIva.Name = "NombreIva"
        Me.NombreIva.ReadOnly = True
        Me.NombreIva.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.NombreIva.Width = 190
        '
        'TipoIva
        '
        Me.TipoIva.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        DataGridViewCellStyle3.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleRight
        Me.TipoIva.DefaultCellStyle = DataGridViewCellStyle3
        Me.TipoIva.Frozen = True
        Me.TipoIva.HeaderText = "Tipo"
        Me.TipoIva.Name = "TipoIva"
        Me.TipoIva.ReadOnly = True
        Me.TipoIva.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.TipoIva.Width = 50
        '
        'CuentaIva
        '
        Me.CuentaIva.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        DataGridViewCellStyle4.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleRight
        DataGridViewCellStyle4.Format = "000000000000"
        DataGridViewCellStyle4.NullValue = Nothing
        Me.CuentaIva.DefaultCellStyle = DataGridViewCellStyle4
        Me.CuentaIva.Frozen = True
        Me.CuentaIva.HeaderText = "Subcuenta"
        Me.CuentaIva.MaxInputLength = 12
        Me.CuentaIva.Name = "CuentaIva"
        Me.CuentaIva.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.CuentaIva.Width = 80
        '
        'gbCuentasFinancieras
        '
        Me.gbCuentasFinancieras.Controls.Add(Me.dgvModosDePagoVentas)
        Me.gbCuentasFinancieras.Location = New System.Drawing.Point(440, 7)
        Me.gbCuentasFinancieras.Name = "gbCuentasFinancieras"
        Me.gbCuentasFinancieras.Size = New System.Drawing.Size(437, 189)
        Me.gbCuentasFinancieras.TabIndex = 91
        Me.gbCuentasFinancieras.TabStop = False
        Me.gbCuentasFinancieras.Text = "Cuentas grupo 5 - (Formas de pago)"
        '
        'dgvModosDePagoVentas
        '
        Me.dgvModosDePagoVentas.AllowUserToAddRows = False
        Me.dgvModosDePagoVentas.AllowUserToDeleteRows = False
        Me.dgvModosDePagoVentas.AllowUserToOrderColumns = True
        Me.dgvModosDePagoVentas.AllowUserToResizeColumns = False
        Me.dgvModosDePagoVentas.AllowUserToResizeRows = False
        Me.dgvModosDePagoVentas.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.AllCells
        Me.dgvModosDePagoVentas.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgvModosDePagoVentas.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.FormaPago, Me.Nombre, Me.Tipo, Me.Cuenta})
        Me.dgvModosDePagoVentas.Location = New System.Drawing.Point(6, 19)
        Me.dgvModosDePagoVentas.Name = "dgvModosDePagoVentas"
        Me.dgvModosDePagoVentas.RowHeadersVisible = False
        Me.dgvModosDePagoVentas.Size = New System.Drawing.Size(425, 164)
        Me.dgvModosDePagoVentas.TabIndex = 1
        '
        'FormaPago
        '
        Me.FormaPago.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        DataGridViewCellStyle5.Format = "N0"
        DataGridViewCellStyle5.NullValue = "0"
        Me.FormaPago.DefaultCellStyle = DataGridViewCellStyle5
        Me.FormaPago.Frozen = True
        Me.FormaPago.HeaderText = "Id"
        Me.FormaPago.Name = "FormaPago"
        Me.FormaPago.ReadOnly = True
        Me.FormaPago.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.FormaPago.Visible = False
        Me.FormaPago.Width = 40
        '
        'Nombre
        '
        Me.Nombre.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        DataGridViewCellStyle6.NullValue = """"""
        Me.Nombre.DefaultCellStyle = DataGridViewCellStyle6
        Me.Nombre.Frozen = True
        Me.Nombre.HeaderText = "Nombre"
        Me.Nombre.Name = "Nombre"
        Me.Nombre.ReadOnly = True
        Me.Nombre.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.Nombre.Width = 220
        '
        'Tipo
        '
        Me.Tipo.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.Tipo.Frozen = True
        Me.Tipo.HeaderText = "Tipo"
        Me.Tipo.Name = "Tipo"
        Me.Tipo.ReadOnly = True
        Me.Tipo.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        '
        'Cuenta
        '
        Me.Cuenta.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        DataGridViewCellStyle7.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleRight
        DataGridViewCellStyle7.Format = "000000000000"
        DataGridViewCellStyle7.NullValue = "00000"
        Me.Cuenta.DefaultCellStyle = DataGridViewCellStyle7
        Me.Cuenta.Frozen = True
        Me.Cuenta.HeaderText = "Subcuenta"
        Me.Cuenta.MaxInputLength = 12
        Me.Cuenta.Name = "Cuenta"
        Me.Cuenta.Width = 85
        '
        'gbCuentasDeVentas
        '
        Me.gbCuentasDeVentas.Controls.Add(Me.gbTerminal)
        Me.gbCuentasDeVentas.Controls.Add(Me.GroupBox2)
        Me.gbCuentasDeVentas.Location = New System.Drawing.Point(100, 203)
        Me.gbCuentasDeVentas.Name = "gbCuentasDeVentas"
        Me.gbCuentasDeVentas.Size = New System.Drawing.Size(504, 219)
        Me.gbCuentasDeVentas.TabIndex = 90
        Me.gbCuentasDeVentas.TabStop = False
        Me.gbCuentasDeVentas.Text = "Cuentas grupo 7 - (Ventas y Devoluciones de ventas)"
        '
        'gbTerminal
        '
        Me.gbTerminal.Controls.Add(Me.dgvVentas)
        Me.gbTerminal.Location = New System.Drawing.Point(210, 22)
        Me.gbTerminal.Name = "gbTerminal"
        Me.gbTerminal.Size = New System.Drawing.Size(288, 187)
        Me.gbTerminal.TabIndex = 2
        Me.gbTerminal.TabStop = False
        Me.gbTerminal.Text = "Sufijo terminal"
        '
        'dgvVentas
        '
        Me.dgvVentas.AllowUserToAddRows = False
        Me.dgvVentas.AllowUserToDeleteRows = False
        Me.dgvVentas.AllowUserToOrderColumns = True
        Me.dgvVentas.AllowUserToResizeColumns = False
        Me.dgvVentas.AllowUserToResizeRows = False
        Me.dgvVentas.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.AllCells
        Me.dgvVentas.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgvVentas.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.IdPos, Me.NombrePos, Me.SufijoPos})
        Me.dgvVentas.Location = New System.Drawing.Point(6, 19)
        Me.dgvVentas.Name = "dgvVentas"
        Me.dgvVentas.RowHeadersVisible = False
        Me.dgvVentas.Size = New System.Drawing.Size(276, 159)
        Me.dgvVentas.TabIndex = 0
        '
        'IdPos
        '
        Me.IdPos.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        DataGridViewCellStyle8.Format = "N0"
        DataGridViewCellStyle8.NullValue = "0"
        Me.IdPos.DefaultCellStyle = DataGridViewCellStyle8
        Me.IdPos.Frozen = True
        Me.IdPos.HeaderText = "POS"
        Me.IdPos.Name = "IdPos"
        Me.IdPos.ReadOnly = True
        Me.IdPos.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.IdPos.Visible = False
        Me.IdPos.Width = 50
        '
        'NombrePos
        '
        Me.NombrePos.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        DataGridViewCellStyle9.NullValue = """"""
        Me.NombrePos.DefaultCellStyle = DataGridViewCellStyle9
        Me.NombrePos.Frozen = True
        Me.NombrePos.HeaderText = "Nombre"
        Me.NombrePos.MaxInputLength = 50
        Me.NombrePos.Name = "NombrePos"
        Me.NombrePos.ReadOnly = True
        Me.NombrePos.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.NombrePos.Width = 200
        '
        'SufijoPos
        '
        Me.SufijoPos.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        DataGridViewCellStyle10.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleRight
        DataGridViewCellStyle10.Format = "0000000"
        DataGridViewCellStyle10.NullValue = Nothing
        Me.SufijoPos.DefaultCellStyle = DataGridViewCellStyle10
        Me.SufijoPos.HeaderText = "Sufijo"
        Me.SufijoPos.MaxInputLength = 2
        Me.SufijoPos.Name = "SufijoPos"
        Me.SufijoPos.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.SufijoPos.Width = 50
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.mtbPrefijoAbonos)
        Me.GroupBox2.Controls.Add(Me.mtbPrefijoFacturas)
        Me.GroupBox2.Controls.Add(Me.mtbPrefijoAbonoTickets)
        Me.GroupBox2.Controls.Add(Me.mtbPrefijoTickets)
        Me.GroupBox2.Controls.Add(Me.Label4)
        Me.GroupBox2.Controls.Add(Me.Label3)
        Me.GroupBox2.Controls.Add(Me.Label2)
        Me.GroupBox2.Controls.Add(Me.Label1)
        Me.GroupBox2.Location = New System.Drawing.Point(7, 22)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(197, 187)
        Me.GroupBox2.TabIndex = 1
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Prefijo"
        '
        'mtbPrefijoAbonos
        '
        Me.mtbPrefijoAbonos.Location = New System.Drawing.Point(122, 156)
        Me.mtbPrefijoAbonos.Mask = "0000000000"
        Me.mtbPrefijoAbonos.Name = "mtbPrefijoAbonos"
        Me.mtbPrefijoAbonos.Size = New System.Drawing.Size(67, 20)
        Me.mtbPrefijoAbonos.TabIndex = 4
        Me.mtbPrefijoAbonos.TextMaskFormat = System.Windows.Forms.MaskFormat.ExcludePromptAndLiterals
        '
        'mtbPrefijoFacturas
        '
        Me.mtbPrefijoFacturas.Location = New System.Drawing.Point(122, 66)
        Me.mtbPrefijoFacturas.Mask = "0000000000"
        Me.mtbPrefijoFacturas.Name = "mtbPrefijoFacturas"
        Me.mtbPrefijoFacturas.Size = New System.Drawing.Size(67, 20)
        Me.mtbPrefijoFacturas.TabIndex = 2
        Me.mtbPrefijoFacturas.TextMaskFormat = System.Windows.Forms.MaskFormat.ExcludePromptAndLiterals
        '
        'mtbPrefijoAbonoTickets
        '
        Me.mtbPrefijoAbonoTickets.Location = New System.Drawing.Point(122, 111)
        Me.mtbPrefijoAbonoTickets.Mask = "0000000000"
        Me.mtbPrefijoAbonoTickets.Name = "mtbPrefijoAbonoTickets"
        Me.mtbPrefijoAbonoTickets.Size = New System.Drawing.Size(67, 20)
        Me.mtbPrefijoAbonoTickets.TabIndex = 3
        Me.mtbPrefijoAbonoTickets.TextMaskFormat = System.Windows.Forms.MaskFormat.ExcludePromptAndLiterals
        '
        'mtbPrefijoTickets
        '
        Me.mtbPrefijoTickets.Location = New System.Drawing.Point(122, 21)
        Me.mtbPrefijoTickets.Mask = "0000000000"
        Me.mtbPrefijoTickets.Name = "mtbPrefijoTickets"
        Me.mtbPrefijoTickets.Size = New System.Drawing.Size(67, 20)
        Me.mtbPrefijoTickets.TabIndex = 1
        Me.mtbPrefijoTickets.TextMaskFormat = System.Windows.Forms.MaskFormat.ExcludePromptAndLiterals
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(6, 159)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(43, 13)
        Me.Label4.TabIndex = 3
        Me.Label4.Text = "Abonos"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(6, 69)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(48, 13)
        Me.Label3.TabIndex = 2
        Me.Label3.Text = "Facturas"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(6, 114)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(102, 13)
        Me.Label2.TabIndex = 1
        Me.Label2.Text = "Abonos Fras.Simplif."
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(6, 24)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(91, 13)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Fras.Simplificadas"
        '
        'cbVentas
        '
        Me.cbVentas.AutoSize = True
        Me.cbVentas.Location = New System.Drawing.Point(884, 66)
        Me.cbVentas.Name = "cbVentas"
        Me.cbVentas.Size = New System.Drawing.Size(59, 17)
        Me.cbVentas.TabIndex = 48
        Me.cbVentas.Text = "Ventas"
        Me.cbVentas.UseVisualStyleBackColor = True
        '
        'llReiniciarDatos
        '
        Me.llReiniciarDatos.AutoSize = True
        Me.llReiniciarDatos.Location = New System.Drawing.Point(936, 9)
        Me.llReiniciarDatos.Name = "llReiniciarDatos"
        Me.llReiniciarDatos.Size = New System.Drawing.Size(77, 13)
        Me.llReiniciarDatos.TabIndex = 46
        Me.llReiniciarDatos.TabStop = True
        Me.llReiniciarDatos.Text = "Reiniciar datos"
        '
        'lblTraspasar
        '
        Me.lblTraspasar.AutoSize = True
        Me.lblTraspasar.Location = New System.Drawing.Point(824, 66)
        Me.lblTraspasar.Name = "lblTraspasar"
        Me.lblTraspasar.Size = New System.Drawing.Size(54, 13)
        Me.lblTraspasar.TabIndex = 50
        Me.lblTraspasar.Text = "Traspasar"
        '
        'lblEmpresaContable
        '
        Me.lblEmpresaContable.AutoSize = True
        Me.lblEmpresaContable.Location = New System.Drawing.Point(7, 66)
        Me.lblEmpresaContable.Name = "lblEmpresaContable"
        Me.lblEmpresaContable.Size = New System.Drawing.Size(93, 13)
        Me.lblEmpresaContable.TabIndex = 86
        Me.lblEmpresaContable.Text = "Empresa Contable"
        '
        'lblNombreDelLocal
        '
        Me.lblNombreDelLocal.AutoSize = True
        Me.lblNombreDelLocal.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblNombreDelLocal.Location = New System.Drawing.Point(5, 23)
        Me.lblNombreDelLocal.Name = "lblNombreDelLocal"
        Me.lblNombreDelLocal.Size = New System.Drawing.Size(173, 25)
        Me.lblNombreDelLocal.TabIndex = 83
        Me.lblNombreDelLocal.Text = "Nombre del local"
        '
        'lblSalir
        '
        Me.lblSalir.Location = New System.Drawing.Point(934, 747)
        Me.lblSalir.Name = "lblSalir"
        Me.lblSalir.Size = New System.Drawing.Size(65, 13)
        Me.lblSalir.TabIndex = 81
        Me.lblSalir.Text = "Salir"
        Me.lblSalir.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'label_Salir
        '
        Me.label_Salir.Cursor = System.Windows.Forms.Cursors.Hand
        Me.label_Salir.Image = My.Resources.Resources.Cerrar_44x44
        Me.label_Salir.Location = New System.Drawing.Point(934, 695)
        Me.label_Salir.Name = "label_Salir"
        Me.label_Salir.Size = New System.Drawing.Size(65, 46)
        Me.label_Salir.TabIndex = 80
        Me.label_Salir.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        '
        'GroupBox3
        '
        Me.GroupBox3.Controls.Add(Me.rbTicketsIndividual)
        Me.GroupBox3.Controls.Add(Me.rbTicketsAgrupados)
        Me.GroupBox3.Location = New System.Drawing.Point(467, 488)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(176, 44)
        Me.GroupBox3.TabIndex = 98
        Me.GroupBox3.TabStop = False
        Me.GroupBox3.Text = "Asientos por tickets"
        '
        'rbTicketsIndividual
        '
        Me.rbTicketsIndividual.AutoSize = True
        Me.rbTicketsIndividual.Location = New System.Drawing.Point(100, 18)
        Me.rbTicketsIndividual.Name = "rbTicketsIndividual"
        Me.rbTicketsIndividual.Size = New System.Drawing.Size(70, 17)
        Me.rbTicketsIndividual.TabIndex = 6
        Me.rbTicketsIndividual.Text = "Individual"
        Me.rbTicketsIndividual.UseVisualStyleBackColor = True
        '
        'rbTicketsAgrupados
        '
        Me.rbTicketsAgrupados.AutoSize = True
        Me.rbTicketsAgrupados.Checked = True
        Me.rbTicketsAgrupados.Location = New System.Drawing.Point(9, 18)
        Me.rbTicketsAgrupados.Name = "rbTicketsAgrupados"
        Me.rbTicketsAgrupados.Size = New System.Drawing.Size(76, 17)
        Me.rbTicketsAgrupados.TabIndex = 5
        Me.rbTicketsAgrupados.TabStop = True
        Me.rbTicketsAgrupados.Text = "Agrupados"
        Me.rbTicketsAgrupados.UseVisualStyleBackColor = True
        '
        'frmCuentasLocal
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1024, 768)
        Me.ControlBox = False
        Me.Controls.Add(Me.Panel1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.Name = "frmCuentasLocal"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Cuentas Local"
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.PanelVentas.ResumeLayout(False)
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.gbContaplus.ResumeLayout(False)
        Me.gbContaplus.PerformLayout()
        Me.gbRecalcularIva.ResumeLayout(False)
        Me.gbRecalcularIva.PerformLayout()
        Me.gbClientesIdentificados.ResumeLayout(False)
        Me.gbClientesIdentificados.PerformLayout()
        Me.GroupBox7.ResumeLayout(False)
        Me.GroupBox7.PerformLayout()
        Me.gbClientesNoIdentificados.ResumeLayout(False)
        Me.gbClientesNoIdentificados.PerformLayout()
        Me.gbCuentasDeIva.ResumeLayout(False)
        CType(Me.dgvTiposDeIvaVentas, System.ComponentModel.ISupportInitialize).EndInit()
        Me.gbCuentasFinancieras.ResumeLayout(False)
        CType(Me.dgvModosDePagoVentas, System.ComponentModel.ISupportInitialize).EndInit()
        Me.gbCuentasDeVentas.ResumeLayout(False)
        Me.gbTerminal.ResumeLayout(False)
        CType(Me.dgvVentas, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.GroupBox3.ResumeLayout(False)
        Me.GroupBox3.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents Panel1 As Panel
    Friend WithEvents lblSalir As Label
    Friend WithEvents label_Salir As Label
    Friend WithEvents lblNombreDelLocal As Label
    Friend WithEvents lblEmpresaContable As Label
    Friend WithEvents llReiniciarDatos As LinkLabel
    Friend WithEvents cbVentas As CheckBox
    Friend WithEvents lblTraspasar As Label
    Friend WithEvents PanelVentas As Panel
    Friend WithEvents gbClientesIdentificados As GroupBox
    Friend WithEvents GroupBox7 As GroupBox
    Friend WithEvents rbCuentaIndividualClientes As RadioButton
    Friend WithEvents rbCuentaGenericaClientes As RadioButton
    Private WithEvents mtbCuentaGenerica As MaskedTextBox
    Friend WithEvents Label16 As Label
    Friend WithEvents Label13 As Label
    Friend WithEvents mtbPrefijoClientes As MaskedTextBox
    Friend WithEvents Label11 As Label
    Friend WithEvents gbClientesNoIdentificados As GroupBox
    Friend WithEvents mtbCuentaClientes As MaskedTextBox
    Friend WithEvents Label10 As Label
    Friend WithEvents gbCuentasDeIva As GroupBox
    Public WithEvents dgvTiposDeIvaVentas As DataGridView
    Friend WithEvents IdIva As DataGridViewTextBoxColumn
    Friend WithEvents NombreIva As DataGridViewTextBoxColumn
    Friend WithEvents TipoIva As DataGridViewTextBoxColumn
    Friend WithEvents CuentaIva As DataGridViewTextBoxColumn
    Friend WithEvents gbCuentasFinancieras As GroupBox
    Public WithEvents dgvModosDePagoVentas As DataGridView
    Friend WithEvents gbCuentasDeVentas As GroupBox
    Friend WithEvents gbTerminal As GroupBox
    Public WithEvents dgvVentas As DataGridView
    Friend WithEvents IdPos As DataGridViewTextBoxColumn
    Friend WithEvents NombrePos As DataGridViewTextBoxColumn
    Friend WithEvents SufijoPos As DataGridViewTextBoxColumn
    Friend WithEvents GroupBox2 As GroupBox
    Public WithEvents mtbPrefijoAbonos As MaskedTextBox
    Public WithEvents mtbPrefijoFacturas As MaskedTextBox
    Public WithEvents mtbPrefijoAbonoTickets As MaskedTextBox
    Public WithEvents mtbPrefijoTickets As MaskedTextBox
    Friend WithEvents Label4 As Label
    Friend WithEvents Label3 As Label
    Friend WithEvents Label2 As Label
    Friend WithEvents Label1 As Label
    Friend WithEvents gbContaplus As GroupBox
    Friend WithEvents lblDepartamento As Label
    Friend WithEvents tbDepartamento As MaskedTextBox
    Friend WithEvents gbRecalcularIva As GroupBox
    Friend WithEvents mtbDiferenciasRedondeo As MaskedTextBox
    Friend WithEvents Label15 As Label
    Friend WithEvents cbRecalcular As CheckBox
    Friend WithEvents lblNombreEmpresa As Label
    Friend WithEvents cboxEmpresa As ComboBox
    Friend WithEvents FormaPago As DataGridViewTextBoxColumn
    Friend WithEvents Nombre As DataGridViewTextBoxColumn
    Friend WithEvents Tipo As DataGridViewTextBoxColumn
    Friend WithEvents Cuenta As DataGridViewTextBoxColumn
    Friend WithEvents GroupBox1 As GroupBox
    Friend WithEvents mtbPropinas As MaskedTextBox
    Friend WithEvents Label6 As Label
    Friend WithEvents mtbInvitaciones As MaskedTextBox
    Friend WithEvents Label5 As Label
    Friend WithEvents GroupBox3 As GroupBox
    Friend WithEvents rbTicketsIndividual As RadioButton
    Friend WithEvents rbTicketsAgrupados As RadioButton
End Class

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class frmCuentasAlmacen
    Inherits System.Windows.Forms.Form

    'Form reemplaza a Dispose para limpiar la lista de componentes.
    <System.Diagnostics.DebuggerNonUserCode()>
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
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Dim DataGridViewCellStyle15 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle16 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle17 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle18 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle19 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle20 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle21 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.lblNombreEmpresa = New System.Windows.Forms.Label()
        Me.cboxEmpresa = New System.Windows.Forms.ComboBox()
        Me.PanelCompras = New System.Windows.Forms.Panel()
        Me.gbContaplus = New System.Windows.Forms.GroupBox()
        Me.lblDepartamento = New System.Windows.Forms.Label()
        Me.tbDepartamento = New System.Windows.Forms.MaskedTextBox()
        Me.gbRecalcularIva = New System.Windows.Forms.GroupBox()
        Me.mtbDiferenciasRedondeo = New System.Windows.Forms.MaskedTextBox()
        Me.Label15 = New System.Windows.Forms.Label()
        Me.cbRecalcular = New System.Windows.Forms.CheckBox()
        Me.gbCuentasDeIvaCompras = New System.Windows.Forms.GroupBox()
        Me.dgvTiposDeIvaCompras = New System.Windows.Forms.DataGridView()
        Me.TipoIvaCompra = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.NombreTipoIvaCompra = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.TipoTipoIvaCompra = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.CuentaTipoIvaCompra = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.gbCuentasFinancierasCompras = New System.Windows.Forms.GroupBox()
        Me.dgvModosDePagoCompras = New System.Windows.Forms.DataGridView()
        Me.FormaPagoCompra = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.NombreFormaPagoCompra = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.TipoFormaPagoCompra = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.CuentaFormaPagoCompra = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.GroupBox6 = New System.Windows.Forms.GroupBox()
        Me.GroupBox3 = New System.Windows.Forms.GroupBox()
        Me.rbCuentaIndividualProveedores = New System.Windows.Forms.RadioButton()
        Me.rbCuentaGenericaProveedores = New System.Windows.Forms.RadioButton()
        Me.mtbCuentaGenericaProveedores = New System.Windows.Forms.MaskedTextBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.mtbPrefijoProveedores = New System.Windows.Forms.MaskedTextBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.mtbCuentaCompras = New System.Windows.Forms.MaskedTextBox()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.llReiniciarDatos = New System.Windows.Forms.LinkLabel()
        Me.cbCompras = New System.Windows.Forms.CheckBox()
        Me.lblTraspasar = New System.Windows.Forms.Label()
        Me.lblEmpresaContable = New System.Windows.Forms.Label()
        Me.lblNombreDelAlmacen = New System.Windows.Forms.Label()
        Me.lblSalir = New System.Windows.Forms.Label()
        Me.label_Salir = New System.Windows.Forms.Label()
        Me.Panel1.SuspendLayout()
        Me.PanelCompras.SuspendLayout()
        Me.gbContaplus.SuspendLayout()
        Me.gbRecalcularIva.SuspendLayout()
        Me.gbCuentasDeIvaCompras.SuspendLayout()
        CType(Me.dgvTiposDeIvaCompras, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.gbCuentasFinancierasCompras.SuspendLayout()
        CType(Me.dgvModosDePagoCompras, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox6.SuspendLayout()
        Me.GroupBox3.SuspendLayout()
        Me.SuspendLayout()
        '
        'Panel1
        '
        Me.Panel1.BackColor = System.Drawing.Color.White
        Me.Panel1.Controls.Add(Me.lblNombreEmpresa)
        Me.Panel1.Controls.Add(Me.cboxEmpresa)
        Me.Panel1.Controls.Add(Me.PanelCompras)
        Me.Panel1.Controls.Add(Me.llReiniciarDatos)
        Me.Panel1.Controls.Add(Me.cbCompras)
        Me.Panel1.Controls.Add(Me.lblTraspasar)
        Me.Panel1.Controls.Add(Me.lblEmpresaContable)
        Me.Panel1.Controls.Add(Me.lblNombreDelAlmacen)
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
        Me.lblNombreEmpresa.Location = New System.Drawing.Point(166, 64)
        Me.lblNombreEmpresa.Name = "lblNombreEmpresa"
        Me.lblNombreEmpresa.Size = New System.Drawing.Size(199, 21)
        Me.lblNombreEmpresa.TabIndex = 90
        Me.lblNombreEmpresa.Text = "."
        Me.lblNombreEmpresa.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'cboxEmpresa
        '
        Me.cboxEmpresa.FormattingEnabled = True
        Me.cboxEmpresa.Location = New System.Drawing.Point(106, 64)
        Me.cboxEmpresa.Name = "cboxEmpresa"
        Me.cboxEmpresa.Size = New System.Drawing.Size(54, 21)
        Me.cboxEmpresa.TabIndex = 89
        '
        'PanelCompras
        '
        Me.PanelCompras.Controls.Add(Me.gbContaplus)
        Me.PanelCompras.Controls.Add(Me.gbRecalcularIva)
        Me.PanelCompras.Controls.Add(Me.gbCuentasDeIvaCompras)
        Me.PanelCompras.Controls.Add(Me.gbCuentasFinancierasCompras)
        Me.PanelCompras.Controls.Add(Me.GroupBox6)
        Me.PanelCompras.Controls.Add(Me.mtbCuentaCompras)
        Me.PanelCompras.Controls.Add(Me.Label8)
        Me.PanelCompras.Location = New System.Drawing.Point(21, 144)
        Me.PanelCompras.Name = "PanelCompras"
        Me.PanelCompras.Size = New System.Drawing.Size(983, 494)
        Me.PanelCompras.TabIndex = 88
        '
        'gbContaplus
        '
        Me.gbContaplus.Controls.Add(Me.lblDepartamento)
        Me.gbContaplus.Controls.Add(Me.tbDepartamento)
        Me.gbContaplus.Location = New System.Drawing.Point(607, 417)
        Me.gbContaplus.Name = "gbContaplus"
        Me.gbContaplus.Size = New System.Drawing.Size(211, 60)
        Me.gbContaplus.TabIndex = 93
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
        Me.gbRecalcularIva.Location = New System.Drawing.Point(174, 421)
        Me.gbRecalcularIva.Name = "gbRecalcularIva"
        Me.gbRecalcularIva.Size = New System.Drawing.Size(350, 43)
        Me.gbRecalcularIva.TabIndex = 92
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
        'gbCuentasDeIvaCompras
        '
        Me.gbCuentasDeIvaCompras.Controls.Add(Me.dgvTiposDeIvaCompras)
        Me.gbCuentasDeIvaCompras.Location = New System.Drawing.Point(165, 85)
        Me.gbCuentasDeIvaCompras.Name = "gbCuentasDeIvaCompras"
        Me.gbCuentasDeIvaCompras.Size = New System.Drawing.Size(297, 189)
        Me.gbCuentasDeIvaCompras.TabIndex = 20
        Me.gbCuentasDeIvaCompras.TabStop = False
        Me.gbCuentasDeIvaCompras.Text = "Cuentas grupo 4 - (Tipos de Iva)"
        '
        'dgvTiposDeIvaCompras
        '
        Me.dgvTiposDeIvaCompras.AllowUserToAddRows = False
        Me.dgvTiposDeIvaCompras.AllowUserToDeleteRows = False
        Me.dgvTiposDeIvaCompras.AllowUserToOrderColumns = True
        Me.dgvTiposDeIvaCompras.AllowUserToResizeColumns = False
        Me.dgvTiposDeIvaCompras.AllowUserToResizeRows = False
        Me.dgvTiposDeIvaCompras.ClipboardCopyMode = System.Windows.Forms.DataGridViewClipboardCopyMode.Disable
        Me.dgvTiposDeIvaCompras.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.DisableResizing
        Me.dgvTiposDeIvaCompras.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.TipoIvaCompra, Me.NombreTipoIvaCompra, Me.TipoTipoIvaCompra, Me.CuentaTipoIvaCompra})
        Me.dgvTiposDeIvaCompras.Location = New System.Drawing.Point(6, 19)
        Me.dgvTiposDeIvaCompras.Name = "dgvTiposDeIvaCompras"
        Me.dgvTiposDeIvaCompras.RowHeadersVisible = False
        Me.dgvTiposDeIvaCompras.RowHeadersWidthSizeMode = System.Windows.Forms.DataGridViewRowHeadersWidthSizeMode.DisableResizing
        Me.dgvTiposDeIvaCompras.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.dgvTiposDeIvaCompras.ShowCellErrors = False
        Me.dgvTiposDeIvaCompras.ShowRowErrors = False
        Me.dgvTiposDeIvaCompras.Size = New System.Drawing.Size(285, 164)
        Me.dgvTiposDeIvaCompras.TabIndex = 2
        '
        'TipoIvaCompra
        '
        Me.TipoIvaCompra.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        DataGridViewCellStyle15.Format = "N0"
        DataGridViewCellStyle15.NullValue = "0"
        Me.TipoIvaCompra.DefaultCellStyle = DataGridViewCellStyle15
        Me.TipoIvaCompra.Frozen = True
        Me.TipoIvaCompra.HeaderText = "Id"
        Me.TipoIvaCompra.Name = "TipoIvaCompra"
        Me.TipoIvaCompra.ReadOnly = True
        Me.TipoIvaCompra.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.TipoIvaCompra.Visible = False
        Me.TipoIvaCompra.Width = 40
        '
        'NombreTipoIvaCompra
        '
        Me.NombreTipoIvaCompra.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        DataGridViewCellStyle16.NullValue = """"""
        Me.NombreTipoIvaCompra.DefaultCellStyle = DataGridViewCellStyle16
        Me.NombreTipoIvaCompra.Frozen = True
        Me.NombreTipoIvaCompra.HeaderText = "Nombre"
        Me.NombreTipoIvaCompra.Name = "NombreTipoIvaCompra"
        Me.NombreTipoIvaCompra.ReadOnly = True
        Me.NombreTipoIvaCompra.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.NombreTipoIvaCompra.Width = 150
        '
        'TipoTipoIvaCompra
        '
        Me.TipoTipoIvaCompra.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        DataGridViewCellStyle17.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleRight
        Me.TipoTipoIvaCompra.DefaultCellStyle = DataGridViewCellStyle17
        Me.TipoTipoIvaCompra.Frozen = True
        Me.TipoTipoIvaCompra.HeaderText = "Tipo"
        Me.TipoTipoIvaCompra.Name = "TipoTipoIvaCompra"
        Me.TipoTipoIvaCompra.ReadOnly = True
        Me.TipoTipoIvaCompra.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.TipoTipoIvaCompra.Width = 50
        '
        'CuentaTipoIvaCompra
        '
        Me.CuentaTipoIvaCompra.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        DataGridViewCellStyle18.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleRight
        DataGridViewCellStyle18.Format = "000_00_0000000"
        DataGridViewCellStyle18.NullValue = Nothing
        Me.CuentaTipoIvaCompra.DefaultCellStyle = DataGridViewCellStyle18
        Me.CuentaTipoIvaCompra.Frozen = True
        Me.CuentaTipoIvaCompra.HeaderText = "Subcuenta"
        Me.CuentaTipoIvaCompra.MaxInputLength = 12
        Me.CuentaTipoIvaCompra.Name = "CuentaTipoIvaCompra"
        Me.CuentaTipoIvaCompra.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.CuentaTipoIvaCompra.Width = 80
        '
        'gbCuentasFinancierasCompras
        '
        Me.gbCuentasFinancierasCompras.Controls.Add(Me.dgvModosDePagoCompras)
        Me.gbCuentasFinancierasCompras.Location = New System.Drawing.Point(471, 85)
        Me.gbCuentasFinancierasCompras.Name = "gbCuentasFinancierasCompras"
        Me.gbCuentasFinancierasCompras.Size = New System.Drawing.Size(386, 189)
        Me.gbCuentasFinancierasCompras.TabIndex = 19
        Me.gbCuentasFinancierasCompras.TabStop = False
        Me.gbCuentasFinancierasCompras.Text = "Cuentas grupo 5 - (Formas de pago)"
        '
        'dgvModosDePagoCompras
        '
        Me.dgvModosDePagoCompras.AllowUserToAddRows = False
        Me.dgvModosDePagoCompras.AllowUserToDeleteRows = False
        Me.dgvModosDePagoCompras.AllowUserToOrderColumns = True
        Me.dgvModosDePagoCompras.AllowUserToResizeColumns = False
        Me.dgvModosDePagoCompras.AllowUserToResizeRows = False
        Me.dgvModosDePagoCompras.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.AllCells
        Me.dgvModosDePagoCompras.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgvModosDePagoCompras.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.FormaPagoCompra, Me.NombreFormaPagoCompra, Me.TipoFormaPagoCompra, Me.CuentaFormaPagoCompra})
        Me.dgvModosDePagoCompras.Location = New System.Drawing.Point(6, 19)
        Me.dgvModosDePagoCompras.Name = "dgvModosDePagoCompras"
        Me.dgvModosDePagoCompras.RowHeadersVisible = False
        Me.dgvModosDePagoCompras.Size = New System.Drawing.Size(360, 164)
        Me.dgvModosDePagoCompras.TabIndex = 1
        '
        'FormaPagoCompra
        '
        Me.FormaPagoCompra.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        DataGridViewCellStyle19.Format = "N0"
        DataGridViewCellStyle19.NullValue = "0"
        Me.FormaPagoCompra.DefaultCellStyle = DataGridViewCellStyle19
        Me.FormaPagoCompra.Frozen = True
        Me.FormaPagoCompra.HeaderText = "Id"
        Me.FormaPagoCompra.Name = "FormaPagoCompra"
        Me.FormaPagoCompra.ReadOnly = True
        Me.FormaPagoCompra.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.FormaPagoCompra.Visible = False
        Me.FormaPagoCompra.Width = 40
        '
        'NombreFormaPagoCompra
        '
        Me.NombreFormaPagoCompra.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        DataGridViewCellStyle20.NullValue = """"""
        Me.NombreFormaPagoCompra.DefaultCellStyle = DataGridViewCellStyle20
        Me.NombreFormaPagoCompra.Frozen = True
        Me.NombreFormaPagoCompra.HeaderText = "Nombre"
        Me.NombreFormaPagoCompra.Name = "NombreFormaPagoCompra"
        Me.NombreFormaPagoCompra.ReadOnly = True
        Me.NombreFormaPagoCompra.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.NombreFormaPagoCompra.Width = 150
        '
        'TipoFormaPagoCompra
        '
        Me.TipoFormaPagoCompra.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.TipoFormaPagoCompra.Frozen = True
        Me.TipoFormaPagoCompra.HeaderText = "Tipo"
        Me.TipoFormaPagoCompra.Name = "TipoFormaPagoCompra"
        Me.TipoFormaPagoCompra.ReadOnly = True
        Me.TipoFormaPagoCompra.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        '
        'CuentaFormaPagoCompra
        '
        Me.CuentaFormaPagoCompra.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        DataGridViewCellStyle21.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleRight
        DataGridViewCellStyle21.Format = "000_00_0000000"
        DataGridViewCellStyle21.NullValue = "00000"
        Me.CuentaFormaPagoCompra.DefaultCellStyle = DataGridViewCellStyle21
        Me.CuentaFormaPagoCompra.Frozen = True
        Me.CuentaFormaPagoCompra.HeaderText = "Subcuenta"
        Me.CuentaFormaPagoCompra.MaxInputLength = 12
        Me.CuentaFormaPagoCompra.Name = "CuentaFormaPagoCompra"
        Me.CuentaFormaPagoCompra.Width = 80
        '
        'GroupBox6
        '
        Me.GroupBox6.Controls.Add(Me.GroupBox3)
        Me.GroupBox6.Controls.Add(Me.mtbCuentaGenericaProveedores)
        Me.GroupBox6.Controls.Add(Me.Label5)
        Me.GroupBox6.Controls.Add(Me.Label6)
        Me.GroupBox6.Controls.Add(Me.mtbPrefijoProveedores)
        Me.GroupBox6.Controls.Add(Me.Label7)
        Me.GroupBox6.Location = New System.Drawing.Point(165, 281)
        Me.GroupBox6.Name = "GroupBox6"
        Me.GroupBox6.Size = New System.Drawing.Size(512, 115)
        Me.GroupBox6.TabIndex = 22
        Me.GroupBox6.TabStop = False
        Me.GroupBox6.Text = "Cuenta Proveedores"
        '
        'GroupBox3
        '
        Me.GroupBox3.Controls.Add(Me.rbCuentaIndividualProveedores)
        Me.GroupBox3.Controls.Add(Me.rbCuentaGenericaProveedores)
        Me.GroupBox3.Location = New System.Drawing.Point(6, 19)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(181, 52)
        Me.GroupBox3.TabIndex = 24
        Me.GroupBox3.TabStop = False
        Me.GroupBox3.Text = "Modo"
        '
        'rbCuentaIndividualProveedores
        '
        Me.rbCuentaIndividualProveedores.AutoSize = True
        Me.rbCuentaIndividualProveedores.Checked = True
        Me.rbCuentaIndividualProveedores.Location = New System.Drawing.Point(92, 27)
        Me.rbCuentaIndividualProveedores.Name = "rbCuentaIndividualProveedores"
        Me.rbCuentaIndividualProveedores.Size = New System.Drawing.Size(70, 17)
        Me.rbCuentaIndividualProveedores.TabIndex = 1
        Me.rbCuentaIndividualProveedores.TabStop = True
        Me.rbCuentaIndividualProveedores.Text = "Individual"
        Me.rbCuentaIndividualProveedores.UseVisualStyleBackColor = True
        '
        'rbCuentaGenericaProveedores
        '
        Me.rbCuentaGenericaProveedores.AutoSize = True
        Me.rbCuentaGenericaProveedores.Location = New System.Drawing.Point(13, 27)
        Me.rbCuentaGenericaProveedores.Name = "rbCuentaGenericaProveedores"
        Me.rbCuentaGenericaProveedores.Size = New System.Drawing.Size(68, 17)
        Me.rbCuentaGenericaProveedores.TabIndex = 0
        Me.rbCuentaGenericaProveedores.Text = "Genérica"
        Me.rbCuentaGenericaProveedores.UseVisualStyleBackColor = True
        '
        'mtbCuentaGenericaProveedores
        '
        Me.mtbCuentaGenericaProveedores.Enabled = False
        Me.mtbCuentaGenericaProveedores.Location = New System.Drawing.Point(104, 86)
        Me.mtbCuentaGenericaProveedores.Mask = "999999999999"
        Me.mtbCuentaGenericaProveedores.Name = "mtbCuentaGenericaProveedores"
        Me.mtbCuentaGenericaProveedores.Size = New System.Drawing.Size(85, 20)
        Me.mtbCuentaGenericaProveedores.TabIndex = 2
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Enabled = False
        Me.Label5.Location = New System.Drawing.Point(6, 89)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(85, 13)
        Me.Label5.TabIndex = 22
        Me.Label5.Text = "Cuenta genérica"
        '
        'Label6
        '
        Me.Label6.Location = New System.Drawing.Point(200, 16)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(306, 70)
        Me.Label6.TabIndex = 21
        Me.Label6.Text = "Prefijo para la cuenta de proveedores." & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "En el caso de que la ficha del proveedor no " &
    "tenga asignada su cuenta contable, la cuenta estará formada por este prefijo más" &
    " el Id de Proveedor en Ágora."
        '
        'mtbPrefijoProveedores
        '
        Me.mtbPrefijoProveedores.Location = New System.Drawing.Point(357, 89)
        Me.mtbPrefijoProveedores.Mask = "000000000"
        Me.mtbPrefijoProveedores.Name = "mtbPrefijoProveedores"
        Me.mtbPrefijoProveedores.Size = New System.Drawing.Size(62, 20)
        Me.mtbPrefijoProveedores.TabIndex = 3
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(226, 92)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(125, 13)
        Me.Label7.TabIndex = 19
        Me.Label7.Text = "Prefijo Cuenta Proveedor"
        '
        'mtbCuentaCompras
        '
        Me.mtbCuentaCompras.Location = New System.Drawing.Point(708, 307)
        Me.mtbCuentaCompras.Mask = "000000000000"
        Me.mtbCuentaCompras.Name = "mtbCuentaCompras"
        Me.mtbCuentaCompras.Size = New System.Drawing.Size(80, 20)
        Me.mtbCuentaCompras.TabIndex = 21
        Me.mtbCuentaCompras.TextMaskFormat = System.Windows.Forms.MaskFormat.ExcludePromptAndLiterals
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(699, 291)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(99, 13)
        Me.Label8.TabIndex = 23
        Me.Label8.Text = "Cuenta de compras"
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
        'cbCompras
        '
        Me.cbCompras.AutoSize = True
        Me.cbCompras.Location = New System.Drawing.Point(884, 66)
        Me.cbCompras.Name = "cbCompras"
        Me.cbCompras.Size = New System.Drawing.Size(67, 17)
        Me.cbCompras.TabIndex = 49
        Me.cbCompras.Text = "Compras"
        Me.cbCompras.UseVisualStyleBackColor = True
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
        'lblNombreDelAlmacen
        '
        Me.lblNombreDelAlmacen.AutoSize = True
        Me.lblNombreDelAlmacen.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblNombreDelAlmacen.Location = New System.Drawing.Point(5, 23)
        Me.lblNombreDelAlmacen.Name = "lblNombreDelAlmacen"
        Me.lblNombreDelAlmacen.Size = New System.Drawing.Size(211, 25)
        Me.lblNombreDelAlmacen.TabIndex = 83
        Me.lblNombreDelAlmacen.Text = "Nombre del Almacen"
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
        'frmCuentasAlmacen
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1024, 768)
        Me.ControlBox = False
        Me.Controls.Add(Me.Panel1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.Name = "frmCuentasAlmacen"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Cuentas Almacen"
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.PanelCompras.ResumeLayout(False)
        Me.PanelCompras.PerformLayout()
        Me.gbContaplus.ResumeLayout(False)
        Me.gbContaplus.PerformLayout()
        Me.gbRecalcularIva.ResumeLayout(False)
        Me.gbRecalcularIva.PerformLayout()
        Me.gbCuentasDeIvaCompras.ResumeLayout(False)
        CType(Me.dgvTiposDeIvaCompras, System.ComponentModel.ISupportInitialize).EndInit()
        Me.gbCuentasFinancierasCompras.ResumeLayout(False)
        CType(Me.dgvModosDePagoCompras, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox6.ResumeLayout(False)
        Me.GroupBox6.PerformLayout()
        Me.GroupBox3.ResumeLayout(False)
        Me.GroupBox3.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents Panel1 As Panel
    Friend WithEvents lblSalir As Label
    Friend WithEvents label_Salir As Label
    Friend WithEvents lblNombreDelAlmacen As Label
    Friend WithEvents lblEmpresaContable As Label
    Friend WithEvents llReiniciarDatos As LinkLabel
    Friend WithEvents cbCompras As CheckBox
    Friend WithEvents lblTraspasar As Label
    Friend WithEvents PanelCompras As Panel
    Friend WithEvents gbCuentasDeIvaCompras As GroupBox
    Public WithEvents dgvTiposDeIvaCompras As DataGridView
    Friend WithEvents TipoIvaCompra As DataGridViewTextBoxColumn
    Friend WithEvents NombreTipoIvaCompra As DataGridViewTextBoxColumn
    Friend WithEvents TipoTipoIvaCompra As DataGridViewTextBoxColumn
    Friend WithEvents CuentaTipoIvaCompra As DataGridViewTextBoxColumn
    Friend WithEvents gbCuentasFinancierasCompras As GroupBox
    Public WithEvents dgvModosDePagoCompras As DataGridView
    Friend WithEvents FormaPagoCompra As DataGridViewTextBoxColumn
    Friend WithEvents NombreFormaPagoCompra As DataGridViewTextBoxColumn
    Friend WithEvents TipoFormaPagoCompra As DataGridViewTextBoxColumn
    Friend WithEvents CuentaFormaPagoCompra As DataGridViewTextBoxColumn
    Friend WithEvents GroupBox6 As GroupBox
    Friend WithEvents GroupBox3 As GroupBox
    Friend WithEvents rbCuentaIndividualProveedores As RadioButton
    Friend WithEvents rbCuentaGenericaProveedores As RadioButton
    Friend WithEvents mtbCuentaGenericaProveedores As MaskedTextBox
    Friend WithEvents Label5 As Label
    Friend WithEvents Label6 As Label
    Friend WithEvents mtbPrefijoProveedores As MaskedTextBox
    Friend WithEvents Label7 As Label
    Public WithEvents mtbCuentaCompras As MaskedTextBox
    Friend WithEvents Label8 As Label
    Friend WithEvents gbRecalcularIva As GroupBox
    Friend WithEvents mtbDiferenciasRedondeo As MaskedTextBox
    Friend WithEvents Label15 As Label
    Friend WithEvents cbRecalcular As CheckBox
    Friend WithEvents gbContaplus As GroupBox
    Friend WithEvents lblDepartamento As Label
    Friend WithEvents tbDepartamento As MaskedTextBox
    Friend WithEvents cboxEmpresa As ComboBox
    Friend WithEvents lblNombreEmpresa As Label
End Class

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmDatosEmpresa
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
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.tbCodigoEmpresa = New System.Windows.Forms.MaskedTextBox()
        Me.gbTraspasos = New System.Windows.Forms.GroupBox()
        Me.cbVentas = New System.Windows.Forms.CheckBox()
        Me.cbCompras = New System.Windows.Forms.CheckBox()
        Me.tbNombreEmpresa = New System.Windows.Forms.TextBox()
        Me.gbDigitosPlan = New System.Windows.Forms.GroupBox()
        Me.rb12digitos = New System.Windows.Forms.RadioButton()
        Me.rb11digitos = New System.Windows.Forms.RadioButton()
        Me.rb10digitos = New System.Windows.Forms.RadioButton()
        Me.rb9digitos = New System.Windows.Forms.RadioButton()
        Me.rb8digitos = New System.Windows.Forms.RadioButton()
        Me.rb7digitos = New System.Windows.Forms.RadioButton()
        Me.rb6digitos = New System.Windows.Forms.RadioButton()
        Me.gbContasol = New System.Windows.Forms.GroupBox()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.lblLibroRegistro = New System.Windows.Forms.Label()
        Me.mtbUltimoSoportado = New System.Windows.Forms.MaskedTextBox()
        Me.mtbUltimoRepercutido = New System.Windows.Forms.MaskedTextBox()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.gbTratamientoImpuesto = New System.Windows.Forms.GroupBox()
        Me.rbTratamientoIgic = New System.Windows.Forms.RadioButton()
        Me.rbTratamientoIva = New System.Windows.Forms.RadioButton()
        Me.gbContaplus = New System.Windows.Forms.GroupBox()
        Me.lblDepartamento = New System.Windows.Forms.Label()
        Me.tbDepartamento = New System.Windows.Forms.MaskedTextBox()
        Me.lblEmpresaContable = New System.Windows.Forms.Label()
        Me.lblSalir = New System.Windows.Forms.Label()
        Me.label_Salir = New System.Windows.Forms.Label()
        Me.mtbLibroDeIva = New System.Windows.Forms.MaskedTextBox()
        Me.Panel1.SuspendLayout()
        Me.gbTraspasos.SuspendLayout()
        Me.gbDigitosPlan.SuspendLayout()
        Me.gbContasol.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.gbTratamientoImpuesto.SuspendLayout()
        Me.gbContaplus.SuspendLayout()
        Me.SuspendLayout()
        '
        'Panel1
        '
        Me.Panel1.BackColor = System.Drawing.Color.White
        Me.Panel1.Controls.Add(Me.tbCodigoEmpresa)
        Me.Panel1.Controls.Add(Me.gbTraspasos)
        Me.Panel1.Controls.Add(Me.tbNombreEmpresa)
        Me.Panel1.Controls.Add(Me.gbDigitosPlan)
        Me.Panel1.Controls.Add(Me.gbContasol)
        Me.Panel1.Controls.Add(Me.gbContaplus)
        Me.Panel1.Controls.Add(Me.lblEmpresaContable)
        Me.Panel1.Controls.Add(Me.lblSalir)
        Me.Panel1.Controls.Add(Me.label_Salir)
        Me.Panel1.Location = New System.Drawing.Point(0, 0)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(1024, 768)
        Me.Panel1.TabIndex = 0
        '
        'tbCodigoEmpresa
        '
        Me.tbCodigoEmpresa.Location = New System.Drawing.Point(250, 236)
        Me.tbCodigoEmpresa.Name = "tbCodigoEmpresa"
        Me.tbCodigoEmpresa.Size = New System.Drawing.Size(54, 20)
        Me.tbCodigoEmpresa.TabIndex = 95
        '
        'gbTraspasos
        '
        Me.gbTraspasos.Controls.Add(Me.cbVentas)
        Me.gbTraspasos.Controls.Add(Me.cbCompras)
        Me.gbTraspasos.Location = New System.Drawing.Point(531, 282)
        Me.gbTraspasos.Name = "gbTraspasos"
        Me.gbTraspasos.Size = New System.Drawing.Size(201, 43)
        Me.gbTraspasos.TabIndex = 94
        Me.gbTraspasos.TabStop = False
        Me.gbTraspasos.Text = "Contabilizar"
        '
        'cbVentas
        '
        Me.cbVentas.AutoSize = True
        Me.cbVentas.Location = New System.Drawing.Point(30, 20)
        Me.cbVentas.Name = "cbVentas"
        Me.cbVentas.Size = New System.Drawing.Size(59, 17)
        Me.cbVentas.TabIndex = 3
        Me.cbVentas.Text = "Ventas"
        Me.cbVentas.UseVisualStyleBackColor = True
        '
        'cbCompras
        '
        Me.cbCompras.AutoSize = True
        Me.cbCompras.Location = New System.Drawing.Point(103, 20)
        Me.cbCompras.Name = "cbCompras"
        Me.cbCompras.Size = New System.Drawing.Size(67, 17)
        Me.cbCompras.TabIndex = 4
        Me.cbCompras.Text = "Compras"
        Me.cbCompras.UseVisualStyleBackColor = True
        '
        'tbNombreEmpresa
        '
        Me.tbNombreEmpresa.Location = New System.Drawing.Point(312, 236)
        Me.tbNombreEmpresa.Name = "tbNombreEmpresa"
        Me.tbNombreEmpresa.Size = New System.Drawing.Size(420, 20)
        Me.tbNombreEmpresa.TabIndex = 1
        '
        'gbDigitosPlan
        '
        Me.gbDigitosPlan.Controls.Add(Me.rb12digitos)
        Me.gbDigitosPlan.Controls.Add(Me.rb11digitos)
        Me.gbDigitosPlan.Controls.Add(Me.rb10digitos)
        Me.gbDigitosPlan.Controls.Add(Me.rb9digitos)
        Me.gbDigitosPlan.Controls.Add(Me.rb8digitos)
        Me.gbDigitosPlan.Controls.Add(Me.rb7digitos)
        Me.gbDigitosPlan.Controls.Add(Me.rb6digitos)
        Me.gbDigitosPlan.Location = New System.Drawing.Point(156, 282)
        Me.gbDigitosPlan.Name = "gbDigitosPlan"
        Me.gbDigitosPlan.Size = New System.Drawing.Size(334, 43)
        Me.gbDigitosPlan.TabIndex = 90
        Me.gbDigitosPlan.TabStop = False
        Me.gbDigitosPlan.Text = "Dígitos Plan Contable"
        '
        'rb12digitos
        '
        Me.rb12digitos.AutoSize = True
        Me.rb12digitos.Location = New System.Drawing.Point(282, 20)
        Me.rb12digitos.Name = "rb12digitos"
        Me.rb12digitos.Size = New System.Drawing.Size(37, 17)
        Me.rb12digitos.TabIndex = 17
        Me.rb12digitos.Text = "12"
        Me.rb12digitos.UseVisualStyleBackColor = True
        '
        'rb11digitos
        '
        Me.rb11digitos.AutoSize = True
        Me.rb11digitos.Location = New System.Drawing.Point(232, 20)
        Me.rb11digitos.Name = "rb11digitos"
        Me.rb11digitos.Size = New System.Drawing.Size(37, 17)
        Me.rb11digitos.TabIndex = 16
        Me.rb11digitos.Text = "11"
        Me.rb11digitos.UseVisualStyleBackColor = True
        '
        'rb10digitos
        '
        Me.rb10digitos.AutoSize = True
        Me.rb10digitos.Location = New System.Drawing.Point(182, 20)
        Me.rb10digitos.Name = "rb10digitos"
        Me.rb10digitos.Size = New System.Drawing.Size(37, 17)
        Me.rb10digitos.TabIndex = 15
        Me.rb10digitos.Text = "10"
        Me.rb10digitos.UseVisualStyleBackColor = True
        '
        'rb9digitos
        '
        Me.rb9digitos.AutoSize = True
        Me.rb9digitos.Location = New System.Drawing.Point(138, 20)
        Me.rb9digitos.Name = "rb9digitos"
        Me.rb9digitos.Size = New System.Drawing.Size(31, 17)
        Me.rb9digitos.TabIndex = 14
        Me.rb9digitos.Text = "9"
        Me.rb9digitos.UseVisualStyleBackColor = True
        '
        'rb8digitos
        '
        Me.rb8digitos.AutoSize = True
        Me.rb8digitos.Location = New System.Drawing.Point(94, 20)
        Me.rb8digitos.Name = "rb8digitos"
        Me.rb8digitos.Size = New System.Drawing.Size(31, 17)
        Me.rb8digitos.TabIndex = 2
        Me.rb8digitos.Text = "8"
        Me.rb8digitos.UseVisualStyleBackColor = True
        '
        'rb7digitos
        '
        Me.rb7digitos.AutoSize = True
        Me.rb7digitos.Location = New System.Drawing.Point(50, 20)
        Me.rb7digitos.Name = "rb7digitos"
        Me.rb7digitos.Size = New System.Drawing.Size(31, 17)
        Me.rb7digitos.TabIndex = 12
        Me.rb7digitos.Text = "7"
        Me.rb7digitos.UseVisualStyleBackColor = True
        '
        'rb6digitos
        '
        Me.rb6digitos.AutoSize = True
        Me.rb6digitos.Location = New System.Drawing.Point(6, 20)
        Me.rb6digitos.Name = "rb6digitos"
        Me.rb6digitos.Size = New System.Drawing.Size(31, 17)
        Me.rb6digitos.TabIndex = 11
        Me.rb6digitos.Text = "6"
        Me.rb6digitos.UseVisualStyleBackColor = True
        '
        'gbContasol
        '
        Me.gbContasol.Controls.Add(Me.GroupBox1)
        Me.gbContasol.Controls.Add(Me.gbTratamientoImpuesto)
        Me.gbContasol.Location = New System.Drawing.Point(458, 359)
        Me.gbContasol.Name = "gbContasol"
        Me.gbContasol.Size = New System.Drawing.Size(274, 208)
        Me.gbContasol.TabIndex = 89
        Me.gbContasol.TabStop = False
        Me.gbContasol.Text = "Contasol"
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.mtbLibroDeIva)
        Me.GroupBox1.Controls.Add(Me.lblLibroRegistro)
        Me.GroupBox1.Controls.Add(Me.mtbUltimoSoportado)
        Me.GroupBox1.Controls.Add(Me.mtbUltimoRepercutido)
        Me.GroupBox1.Controls.Add(Me.Label12)
        Me.GroupBox1.Controls.Add(Me.Label14)
        Me.GroupBox1.Location = New System.Drawing.Point(14, 89)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(229, 113)
        Me.GroupBox1.TabIndex = 41
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Libro registro de Iva"
        '
        'lblLibroRegistro
        '
        Me.lblLibroRegistro.AutoSize = True
        Me.lblLibroRegistro.Location = New System.Drawing.Point(6, 39)
        Me.lblLibroRegistro.Name = "lblLibroRegistro"
        Me.lblLibroRegistro.Size = New System.Drawing.Size(56, 13)
        Me.lblLibroRegistro.TabIndex = 46
        Me.lblLibroRegistro.Text = "Nº de libro"
        '
        'mtbUltimoSoportado
        '
        Me.mtbUltimoSoportado.Location = New System.Drawing.Point(182, 84)
        Me.mtbUltimoSoportado.Mask = "99999"
        Me.mtbUltimoSoportado.Name = "mtbUltimoSoportado"
        Me.mtbUltimoSoportado.Size = New System.Drawing.Size(41, 20)
        Me.mtbUltimoSoportado.TabIndex = 42
        Me.mtbUltimoSoportado.Text = "0"
        Me.mtbUltimoSoportado.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.mtbUltimoSoportado.TextMaskFormat = System.Windows.Forms.MaskFormat.ExcludePromptAndLiterals
        Me.mtbUltimoSoportado.ValidatingType = GetType(Integer)
        '
        'mtbUltimoRepercutido
        '
        Me.mtbUltimoRepercutido.Location = New System.Drawing.Point(182, 61)
        Me.mtbUltimoRepercutido.Mask = "99999"
        Me.mtbUltimoRepercutido.Name = "mtbUltimoRepercutido"
        Me.mtbUltimoRepercutido.Size = New System.Drawing.Size(41, 20)
        Me.mtbUltimoRepercutido.TabIndex = 41
        Me.mtbUltimoRepercutido.Text = "0"
        Me.mtbUltimoRepercutido.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.mtbUltimoRepercutido.TextMaskFormat = System.Windows.Forms.MaskFormat.ExcludePromptAndLiterals
        Me.mtbUltimoRepercutido.ValidatingType = GetType(Integer)
        '
        'Label12
        '
        Me.Label12.AutoSize = True
        Me.Label12.Location = New System.Drawing.Point(6, 87)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(161, 13)
        Me.Label12.TabIndex = 44
        Me.Label12.Text = "Último nº Registro Iva Soportado"
        '
        'Label14
        '
        Me.Label14.AutoSize = True
        Me.Label14.Location = New System.Drawing.Point(6, 64)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(170, 13)
        Me.Label14.TabIndex = 43
        Me.Label14.Text = "Último nº Registro Iva Repercutido"
        '
        'gbTratamientoImpuesto
        '
        Me.gbTratamientoImpuesto.Controls.Add(Me.rbTratamientoIgic)
        Me.gbTratamientoImpuesto.Controls.Add(Me.rbTratamientoIva)
        Me.gbTratamientoImpuesto.Location = New System.Drawing.Point(14, 29)
        Me.gbTratamientoImpuesto.Name = "gbTratamientoImpuesto"
        Me.gbTratamientoImpuesto.Size = New System.Drawing.Size(169, 44)
        Me.gbTratamientoImpuesto.TabIndex = 38
        Me.gbTratamientoImpuesto.TabStop = False
        Me.gbTratamientoImpuesto.Text = "Tratamiento Impuesto"
        '
        'rbTratamientoIgic
        '
        Me.rbTratamientoIgic.AutoSize = True
        Me.rbTratamientoIgic.Location = New System.Drawing.Point(104, 21)
        Me.rbTratamientoIgic.Name = "rbTratamientoIgic"
        Me.rbTratamientoIgic.Size = New System.Drawing.Size(58, 17)
        Me.rbTratamientoIgic.TabIndex = 7
        Me.rbTratamientoIgic.Text = "I.G.I.C."
        Me.rbTratamientoIgic.UseVisualStyleBackColor = True
        '
        'rbTratamientoIva
        '
        Me.rbTratamientoIva.AutoSize = True
        Me.rbTratamientoIva.Checked = True
        Me.rbTratamientoIva.Location = New System.Drawing.Point(6, 21)
        Me.rbTratamientoIva.Name = "rbTratamientoIva"
        Me.rbTratamientoIva.Size = New System.Drawing.Size(51, 17)
        Me.rbTratamientoIva.TabIndex = 6
        Me.rbTratamientoIva.TabStop = True
        Me.rbTratamientoIva.Text = "I.V.A."
        Me.rbTratamientoIva.UseVisualStyleBackColor = True
        '
        'gbContaplus
        '
        Me.gbContaplus.Controls.Add(Me.lblDepartamento)
        Me.gbContaplus.Controls.Add(Me.tbDepartamento)
        Me.gbContaplus.Location = New System.Drawing.Point(156, 359)
        Me.gbContaplus.Name = "gbContaplus"
        Me.gbContaplus.Size = New System.Drawing.Size(211, 127)
        Me.gbContaplus.TabIndex = 88
        Me.gbContaplus.TabStop = False
        Me.gbContaplus.Text = "Contaplus"
        '
        'lblDepartamento
        '
        Me.lblDepartamento.AutoSize = True
        Me.lblDepartamento.Location = New System.Drawing.Point(9, 57)
        Me.lblDepartamento.Name = "lblDepartamento"
        Me.lblDepartamento.Size = New System.Drawing.Size(119, 13)
        Me.lblDepartamento.TabIndex = 36
        Me.lblDepartamento.Text = "Departamento.Proyecto"
        '
        'tbDepartamento
        '
        Me.tbDepartamento.Location = New System.Drawing.Point(134, 53)
        Me.tbDepartamento.Mask = "&&&.&&&&&&"
        Me.tbDepartamento.Name = "tbDepartamento"
        Me.tbDepartamento.Size = New System.Drawing.Size(68, 20)
        Me.tbDepartamento.TabIndex = 5
        '
        'lblEmpresaContable
        '
        Me.lblEmpresaContable.AutoSize = True
        Me.lblEmpresaContable.Location = New System.Drawing.Point(153, 239)
        Me.lblEmpresaContable.Name = "lblEmpresaContable"
        Me.lblEmpresaContable.Size = New System.Drawing.Size(93, 13)
        Me.lblEmpresaContable.TabIndex = 86
        Me.lblEmpresaContable.Text = "Empresa Contable"
        '
        'lblSalir
        '
        Me.lblSalir.Location = New System.Drawing.Point(880, 680)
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
        Me.label_Salir.Location = New System.Drawing.Point(880, 634)
        Me.label_Salir.Name = "label_Salir"
        Me.label_Salir.Size = New System.Drawing.Size(65, 46)
        Me.label_Salir.TabIndex = 10
        Me.label_Salir.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        '
        'mtbLibroDeIva
        '
        Me.mtbLibroDeIva.Location = New System.Drawing.Point(182, 36)
        Me.mtbLibroDeIva.Mask = "9"
        Me.mtbLibroDeIva.Name = "mtbLibroDeIva"
        Me.mtbLibroDeIva.Size = New System.Drawing.Size(17, 20)
        Me.mtbLibroDeIva.TabIndex = 48
        Me.mtbLibroDeIva.Text = "1"
        Me.mtbLibroDeIva.ValidatingType = GetType(Integer)
        '
        'frmDatosEmpresa
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1024, 768)
        Me.ControlBox = False
        Me.Controls.Add(Me.Panel1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.Name = "frmDatosEmpresa"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Cuentas Empresa"
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.gbTraspasos.ResumeLayout(False)
        Me.gbTraspasos.PerformLayout()
        Me.gbDigitosPlan.ResumeLayout(False)
        Me.gbDigitosPlan.PerformLayout()
        Me.gbContasol.ResumeLayout(False)
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.gbTratamientoImpuesto.ResumeLayout(False)
        Me.gbTratamientoImpuesto.PerformLayout()
        Me.gbContaplus.ResumeLayout(False)
        Me.gbContaplus.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents lblSalir As System.Windows.Forms.Label
    Friend WithEvents label_Salir As System.Windows.Forms.Label
    Friend WithEvents lblEmpresaContable As System.Windows.Forms.Label
    Friend WithEvents gbDigitosPlan As System.Windows.Forms.GroupBox
    Friend WithEvents rb12digitos As System.Windows.Forms.RadioButton
    Friend WithEvents rb11digitos As System.Windows.Forms.RadioButton
    Friend WithEvents rb10digitos As System.Windows.Forms.RadioButton
    Friend WithEvents rb9digitos As System.Windows.Forms.RadioButton
    Friend WithEvents rb8digitos As System.Windows.Forms.RadioButton
    Friend WithEvents rb7digitos As System.Windows.Forms.RadioButton
    Friend WithEvents rb6digitos As System.Windows.Forms.RadioButton
    Friend WithEvents gbContasol As System.Windows.Forms.GroupBox
    Friend WithEvents gbTratamientoImpuesto As System.Windows.Forms.GroupBox
    Friend WithEvents rbTratamientoIgic As System.Windows.Forms.RadioButton
    Friend WithEvents rbTratamientoIva As System.Windows.Forms.RadioButton
    Friend WithEvents gbContaplus As System.Windows.Forms.GroupBox
    Friend WithEvents lblDepartamento As System.Windows.Forms.Label
    Friend WithEvents tbDepartamento As System.Windows.Forms.MaskedTextBox
    Friend WithEvents tbNombreEmpresa As System.Windows.Forms.TextBox
    Friend WithEvents gbTraspasos As System.Windows.Forms.GroupBox
    Friend WithEvents cbVentas As System.Windows.Forms.CheckBox
    Friend WithEvents cbCompras As System.Windows.Forms.CheckBox
    Friend WithEvents tbCodigoEmpresa As System.Windows.Forms.MaskedTextBox
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents mtbUltimoSoportado As System.Windows.Forms.MaskedTextBox
    Friend WithEvents mtbUltimoRepercutido As System.Windows.Forms.MaskedTextBox
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents Label14 As System.Windows.Forms.Label
    Friend WithEvents lblLibroRegistro As System.Windows.Forms.Label
    Friend WithEvents mtbLibroDeIva As System.Windows.Forms.MaskedTextBox
End Class

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmLicencia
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmLicencia))
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.labelAviso = New System.Windows.Forms.Label()
        Me.dgvLicencias = New System.Windows.Forms.DataGridView()
        Me.dgvcModulo = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.dgvcLicencia = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.dgvcTipo = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.dgvcValidez = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.lblIdEquipo = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.mtbNumeroDeSerie = New System.Windows.Forms.MaskedTextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.lblTitulo = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.label_ActivarLicencia = New System.Windows.Forms.Label()
        Me.lblActivarLicencia = New System.Windows.Forms.Label()
        Me.lblSalir = New System.Windows.Forms.Label()
        Me.label_Salir = New System.Windows.Forms.Label()
        Me.GroupBox1.SuspendLayout()
        CType(Me.dgvLicencias, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel1.SuspendLayout()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel2.SuspendLayout()
        Me.SuspendLayout()
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.labelAviso)
        Me.GroupBox1.Controls.Add(Me.dgvLicencias)
        Me.GroupBox1.Controls.Add(Me.lblIdEquipo)
        Me.GroupBox1.Controls.Add(Me.Label2)
        Me.GroupBox1.Location = New System.Drawing.Point(134, 179)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(542, 306)
        Me.GroupBox1.TabIndex = 8
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Datos de Licencia"
        '
        'labelAviso
        '
        Me.labelAviso.AutoSize = True
        Me.labelAviso.Font = New System.Drawing.Font("PT Sans Narrow", 20.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.labelAviso.ForeColor = System.Drawing.Color.Crimson
        Me.labelAviso.Location = New System.Drawing.Point(143, 136)
        Me.labelAviso.Name = "labelAviso"
        Me.labelAviso.Size = New System.Drawing.Size(256, 34)
        Me.labelAviso.TabIndex = 92
        Me.labelAviso.Text = "Activando licencia. Espere"
        Me.labelAviso.Visible = False
        '
        'dgvLicencias
        '
        Me.dgvLicencias.AllowUserToAddRows = False
        Me.dgvLicencias.AllowUserToDeleteRows = False
        Me.dgvLicencias.AllowUserToOrderColumns = True
        Me.dgvLicencias.AllowUserToResizeRows = False
        Me.dgvLicencias.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgvLicencias.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.dgvcModulo, Me.dgvcLicencia, Me.dgvcTipo, Me.dgvcValidez})
        Me.dgvLicencias.Location = New System.Drawing.Point(14, 60)
        Me.dgvLicencias.Name = "dgvLicencias"
        Me.dgvLicencias.RowHeadersVisible = False
        Me.dgvLicencias.Size = New System.Drawing.Size(518, 236)
        Me.dgvLicencias.TabIndex = 11
        '
        'dgvcModulo
        '
        Me.dgvcModulo.HeaderText = "Módulo"
        Me.dgvcModulo.Name = "dgvcModulo"
        Me.dgvcModulo.ReadOnly = True
        Me.dgvcModulo.Width = 90
        '
        'dgvcLicencia
        '
        Me.dgvcLicencia.HeaderText = "Licencia"
        Me.dgvcLicencia.Name = "dgvcLicencia"
        Me.dgvcLicencia.ReadOnly = True
        Me.dgvcLicencia.Width = 265
        '
        'dgvcTipo
        '
        Me.dgvcTipo.HeaderText = "Tipo"
        Me.dgvcTipo.Name = "dgvcTipo"
        Me.dgvcTipo.ReadOnly = True
        Me.dgvcTipo.Width = 80
        '
        'dgvcValidez
        '
        DataGridViewCellStyle1.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleRight
        Me.dgvcValidez.DefaultCellStyle = DataGridViewCellStyle1
        Me.dgvcValidez.HeaderText = "Válida Hasta"
        Me.dgvcValidez.Name = "dgvcValidez"
        Me.dgvcValidez.ReadOnly = True
        Me.dgvcValidez.Width = 80
        '
        'lblIdEquipo
        '
        Me.lblIdEquipo.AutoSize = True
        Me.lblIdEquipo.Enabled = False
        Me.lblIdEquipo.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblIdEquipo.Location = New System.Drawing.Point(118, 32)
        Me.lblIdEquipo.Name = "lblIdEquipo"
        Me.lblIdEquipo.Size = New System.Drawing.Size(259, 13)
        Me.lblIdEquipo.TabIndex = 10
        Me.lblIdEquipo.Text = "0000-0000-0000-0000-0000-0000-0000-0000"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(11, 32)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(72, 13)
        Me.Label2.TabIndex = 9
        Me.Label2.Text = "ID de Equipo:"
        '
        'mtbNumeroDeSerie
        '
        Me.mtbNumeroDeSerie.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.mtbNumeroDeSerie.Location = New System.Drawing.Point(305, 525)
        Me.mtbNumeroDeSerie.Mask = "&&&&-&&&&-&&&&-&&&&-&&&&-&&&&"
        Me.mtbNumeroDeSerie.Name = "mtbNumeroDeSerie"
        Me.mtbNumeroDeSerie.Size = New System.Drawing.Size(206, 20)
        Me.mtbNumeroDeSerie.TabIndex = 91
        Me.mtbNumeroDeSerie.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(213, 528)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(86, 13)
        Me.Label1.TabIndex = 8
        Me.Label1.Text = "Número de Serie"
        '
        'Panel1
        '
        Me.Panel1.BackColor = System.Drawing.Color.White
        Me.Panel1.Controls.Add(Me.PictureBox1)
        Me.Panel1.Controls.Add(Me.lblTitulo)
        Me.Panel1.Location = New System.Drawing.Point(134, 93)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(542, 69)
        Me.Panel1.TabIndex = 9
        '
        'PictureBox1
        '
        Me.PictureBox1.Image = My.Resources.Resources._3_5
        Me.PictureBox1.Location = New System.Drawing.Point(11, 11)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(124, 47)
        Me.PictureBox1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.PictureBox1.TabIndex = 10
        Me.PictureBox1.TabStop = False
        '
        'lblTitulo
        '
        Me.lblTitulo.AutoSize = True
        Me.lblTitulo.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTitulo.ForeColor = System.Drawing.Color.Gray
        Me.lblTitulo.Location = New System.Drawing.Point(141, 27)
        Me.lblTitulo.Name = "lblTitulo"
        Me.lblTitulo.Size = New System.Drawing.Size(136, 20)
        Me.lblTitulo.TabIndex = 0
        Me.lblTitulo.Text = "enlace contable"
        '
        'Label4
        '
        Me.Label4.Location = New System.Drawing.Point(137, 9)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(531, 92)
        Me.Label4.TabIndex = 10
        Me.Label4.Text = resources.GetString("Label4.Text")
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Panel2
        '
        Me.Panel2.Controls.Add(Me.mtbNumeroDeSerie)
        Me.Panel2.Controls.Add(Me.label_ActivarLicencia)
        Me.Panel2.Controls.Add(Me.lblActivarLicencia)
        Me.Panel2.Controls.Add(Me.Label1)
        Me.Panel2.Controls.Add(Me.lblSalir)
        Me.Panel2.Controls.Add(Me.label_Salir)
        Me.Panel2.Controls.Add(Me.Panel1)
        Me.Panel2.Controls.Add(Me.Label4)
        Me.Panel2.Controls.Add(Me.GroupBox1)
        Me.Panel2.Location = New System.Drawing.Point(0, 0)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(800, 600)
        Me.Panel2.TabIndex = 11
        '
        'label_ActivarLicencia
        '
        Me.label_ActivarLicencia.Location = New System.Drawing.Point(590, 551)
        Me.label_ActivarLicencia.Name = "label_ActivarLicencia"
        Me.label_ActivarLicencia.Size = New System.Drawing.Size(86, 13)
        Me.label_ActivarLicencia.TabIndex = 90
        Me.label_ActivarLicencia.Text = "Activar Licencia"
        Me.label_ActivarLicencia.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'lblActivarLicencia
        '
        Me.lblActivarLicencia.Cursor = System.Windows.Forms.Cursors.Hand
        Me.lblActivarLicencia.Image = My.Resources.Resources.Preferencias_44x44
        Me.lblActivarLicencia.Location = New System.Drawing.Point(601, 499)
        Me.lblActivarLicencia.Name = "lblActivarLicencia"
        Me.lblActivarLicencia.Size = New System.Drawing.Size(65, 52)
        Me.lblActivarLicencia.TabIndex = 89
        Me.lblActivarLicencia.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        '
        'lblSalir
        '
        Me.lblSalir.Location = New System.Drawing.Point(680, 551)
        Me.lblSalir.Name = "lblSalir"
        Me.lblSalir.Size = New System.Drawing.Size(65, 13)
        Me.lblSalir.TabIndex = 88
        Me.lblSalir.Text = "Salir"
        Me.lblSalir.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'label_Salir
        '
        Me.label_Salir.Cursor = System.Windows.Forms.Cursors.Hand
        Me.label_Salir.Image = My.Resources.Resources.Cerrar_44x44
        Me.label_Salir.Location = New System.Drawing.Point(680, 499)
        Me.label_Salir.Name = "label_Salir"
        Me.label_Salir.Size = New System.Drawing.Size(65, 46)
        Me.label_Salir.TabIndex = 87
        Me.label_Salir.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        '
        'frmLicencia
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.White
        Me.ClientSize = New System.Drawing.Size(800, 600)
        Me.Controls.Add(Me.Panel2)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmLicencia"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Activación de licencia"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        CType(Me.dgvLicencias, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel2.ResumeLayout(False)
        Me.Panel2.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents lblIdEquipo As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents lblTitulo As System.Windows.Forms.Label
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents lblSalir As System.Windows.Forms.Label
    Friend WithEvents label_Salir As System.Windows.Forms.Label
    Friend WithEvents label_ActivarLicencia As System.Windows.Forms.Label
    Friend WithEvents lblActivarLicencia As System.Windows.Forms.Label
    Friend WithEvents mtbNumeroDeSerie As System.Windows.Forms.MaskedTextBox
    Friend WithEvents dgvLicencias As System.Windows.Forms.DataGridView
    Friend WithEvents dgvcModulo As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents dgvcLicencia As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents dgvcTipo As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents dgvcValidez As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents labelAviso As System.Windows.Forms.Label
End Class

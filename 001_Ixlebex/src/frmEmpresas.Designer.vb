<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmEmpresas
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
        Me.lblSalir = New System.Windows.Forms.Label()
        Me.label_Salir = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.dgvEmpresas = New System.Windows.Forms.DataGridView()
        Me.dgvIdEmpresa = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.dgvNombreEmpresa = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.dgvSeleccionarEmpresa = New System.Windows.Forms.DataGridViewButtonColumn()
        Me.dgvObjetoEmpresa = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Panel1.SuspendLayout()
        CType(Me.dgvEmpresas, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Panel1
        '
        Me.Panel1.BackColor = System.Drawing.Color.White
        Me.Panel1.Controls.Add(Me.lblSalir)
        Me.Panel1.Controls.Add(Me.label_Salir)
        Me.Panel1.Controls.Add(Me.Label1)
        Me.Panel1.Controls.Add(Me.dgvEmpresas)
        Me.Panel1.Location = New System.Drawing.Point(0, 0)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(800, 600)
        Me.Panel1.TabIndex = 0
        '
        'lblSalir
        '
        Me.lblSalir.Location = New System.Drawing.Point(678, 564)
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
        Me.label_Salir.Location = New System.Drawing.Point(678, 512)
        Me.label_Salir.Name = "label_Salir"
        Me.label_Salir.Size = New System.Drawing.Size(65, 46)
        Me.label_Salir.TabIndex = 80
        Me.label_Salir.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(108, 45)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(584, 32)
        Me.Label1.TabIndex = 1
        Me.Label1.Text = "Pulsando el botón Editar podrá parametrizar las cuentas que desea usar. Al salir," &
    " los datos se grabrán automáticamente."
        '
        'dgvEmpresas
        '
        Me.dgvEmpresas.AllowUserToAddRows = False
        Me.dgvEmpresas.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgvEmpresas.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.dgvIdEmpresa, Me.dgvNombreEmpresa, Me.dgvSeleccionarEmpresa, Me.dgvObjetoEmpresa})
        Me.dgvEmpresas.Location = New System.Drawing.Point(108, 90)
        Me.dgvEmpresas.Name = "dgvEmpresas"
        Me.dgvEmpresas.Size = New System.Drawing.Size(584, 392)
        Me.dgvEmpresas.TabIndex = 0
        '
        'dgvIdEmpresa
        '
        Me.dgvIdEmpresa.Frozen = True
        Me.dgvIdEmpresa.HeaderText = "Id"
        Me.dgvIdEmpresa.Name = "dgvIdEmpresa"
        Me.dgvIdEmpresa.ReadOnly = True
        Me.dgvIdEmpresa.Width = 40
        '
        'dgvNombreEmpresa
        '
        Me.dgvNombreEmpresa.Frozen = True
        Me.dgvNombreEmpresa.HeaderText = "Nombre"
        Me.dgvNombreEmpresa.Name = "dgvNombreEmpresa"
        Me.dgvNombreEmpresa.ReadOnly = True
        Me.dgvNombreEmpresa.Width = 400
        '
        'dgvSeleccionarEmpresa
        '
        Me.dgvSeleccionarEmpresa.Frozen = True
        Me.dgvSeleccionarEmpresa.HeaderText = ""
        Me.dgvSeleccionarEmpresa.Name = "dgvSeleccionarEmpresa"
        Me.dgvSeleccionarEmpresa.Resizable = System.Windows.Forms.DataGridViewTriState.[True]
        Me.dgvSeleccionarEmpresa.Text = "Editar"
        '
        'dgvObjetoEmpresa
        '
        Me.dgvObjetoEmpresa.HeaderText = "ObjetoEmpresa"
        Me.dgvObjetoEmpresa.Name = "dgvObjetoEmpresa"
        Me.dgvObjetoEmpresa.Visible = False
        '
        'frmEmpresas
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(800, 600)
        Me.Controls.Add(Me.Panel1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.Name = "frmEmpresas"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "frmEmpresas"
        Me.Panel1.ResumeLayout(False)
        CType(Me.dgvEmpresas, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents dgvEmpresas As System.Windows.Forms.DataGridView
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents lblSalir As System.Windows.Forms.Label
    Friend WithEvents label_Salir As System.Windows.Forms.Label
    Friend WithEvents dgvIdEmpresa As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents dgvNombreEmpresa As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents dgvSeleccionarEmpresa As System.Windows.Forms.DataGridViewButtonColumn
    Friend WithEvents dgvObjetoEmpresa As System.Windows.Forms.DataGridViewTextBoxColumn
End Class

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmLocales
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
        Me.dgvLocales = New System.Windows.Forms.DataGridView()
        Me.dgvIdLocal = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.dgvNombreLocal = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.dgvSeleccionar = New System.Windows.Forms.DataGridViewButtonColumn()
        Me.dgvObjetoLocal = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Panel1.SuspendLayout()
        CType(Me.dgvLocales, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Panel1
        '
        Me.Panel1.BackColor = System.Drawing.Color.White
        Me.Panel1.Controls.Add(Me.lblSalir)
        Me.Panel1.Controls.Add(Me.label_Salir)
        Me.Panel1.Controls.Add(Me.Label1)
        Me.Panel1.Controls.Add(Me.dgvLocales)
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
        'dgvLocales
        '
        Me.dgvLocales.AllowUserToAddRows = False
        Me.dgvLocales.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgvLocales.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.dgvIdLocal, Me.dgvNombreLocal, Me.dgvSeleccionar, Me.dgvObjetoLocal})
        Me.dgvLocales.Location = New System.Drawing.Point(108, 90)
        Me.dgvLocales.Name = "dgvLocales"
        Me.dgvLocales.Size = New System.Drawing.Size(584, 392)
        Me.dgvLocales.TabIndex = 0
        '
        'dgvIdLocal
        '
        Me.dgvIdLocal.Frozen = True
        Me.dgvIdLocal.HeaderText = "Id"
        Me.dgvIdLocal.Name = "dgvIdLocal"
        Me.dgvIdLocal.ReadOnly = True
        Me.dgvIdLocal.Width = 40
        '
        'dgvNombreLocal
        '
        Me.dgvNombreLocal.Frozen = True
        Me.dgvNombreLocal.HeaderText = "Nombre"
        Me.dgvNombreLocal.Name = "dgvNombreLocal"
        Me.dgvNombreLocal.ReadOnly = True
        Me.dgvNombreLocal.Width = 400
        '
        'dgvSeleccionar
        '
        Me.dgvSeleccionar.Frozen = True
        Me.dgvSeleccionar.HeaderText = ""
        Me.dgvSeleccionar.Name = "dgvSeleccionar"
        Me.dgvSeleccionar.Resizable = System.Windows.Forms.DataGridViewTriState.[True]
        Me.dgvSeleccionar.Text = "Editar"
        '
        'dgvObjetoLocal
        '
        Me.dgvObjetoLocal.HeaderText = "ObjetoLocal"
        Me.dgvObjetoLocal.Name = "dgvObjetoLocal"
        Me.dgvObjetoLocal.Visible = False
        '
        'frmLocales
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(800, 600)
        Me.Controls.Add(Me.Panel1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.Name = "frmLocales"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "frmLocales"
        Me.Panel1.ResumeLayout(False)
        CType(Me.dgvLocales, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents Panel1 As Panel
    Friend WithEvents dgvLocales As DataGridView
    Friend WithEvents Label1 As Label
    Friend WithEvents lblSalir As Label
    Friend WithEvents label_Salir As Label
    Friend WithEvents dgvIdLocal As DataGridViewTextBoxColumn
    Friend WithEvents dgvNombreLocal As DataGridViewTextBoxColumn
    Friend WithEvents dgvSeleccionar As DataGridViewButtonColumn
    Friend WithEvents dgvObjetoLocal As DataGridViewTextBoxColumn
End Class

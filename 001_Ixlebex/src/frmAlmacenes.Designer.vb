<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmAlmacenes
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
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.lblSalir = New System.Windows.Forms.Label
        Me.label_Salir = New System.Windows.Forms.Label
        Me.Label1 = New System.Windows.Forms.Label
        Me.dgvAlmacenes = New System.Windows.Forms.DataGridView
        Me.dgvIdAlmacen = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.dgvNombreAlmacen = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.dgvSeleccionarAlmacen = New System.Windows.Forms.DataGridViewButtonColumn
        Me.dgvObjetoAlmacen = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.Panel1.SuspendLayout()
        CType(Me.dgvAlmacenes, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Panel1
        '
        Me.Panel1.BackColor = System.Drawing.Color.White
        Me.Panel1.Controls.Add(Me.lblSalir)
        Me.Panel1.Controls.Add(Me.label_Salir)
        Me.Panel1.Controls.Add(Me.Label1)
        Me.Panel1.Controls.Add(Me.dgvAlmacenes)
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
        Me.Label1.Text = "Pulsando el botón Editar podrá parametrizar las cuentas que desea usar. Al salir," & _
            " los datos se grabrán automáticamente."
        '
        'dgvAlmacenes
        '
        Me.dgvAlmacenes.AllowUserToAddRows = False
        Me.dgvAlmacenes.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgvAlmacenes.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.dgvIdAlmacen, Me.dgvNombreAlmacen, Me.dgvSeleccionarAlmacen, Me.dgvObjetoAlmacen})
        Me.dgvAlmacenes.Location = New System.Drawing.Point(108, 90)
        Me.dgvAlmacenes.Name = "dgvAlmacenes"
        Me.dgvAlmacenes.Size = New System.Drawing.Size(584, 392)
        Me.dgvAlmacenes.TabIndex = 0
        '
        'dgvIdAlmacen
        '
        Me.dgvIdAlmacen.Frozen = True
        Me.dgvIdAlmacen.HeaderText = "Id"
        Me.dgvIdAlmacen.Name = "dgvIdAlmacen"
        Me.dgvIdAlmacen.ReadOnly = True
        Me.dgvIdAlmacen.Width = 40
        '
        'dgvNombreAlmacen
        '
        Me.dgvNombreAlmacen.Frozen = True
        Me.dgvNombreAlmacen.HeaderText = "Nombre"
        Me.dgvNombreAlmacen.Name = "dgvNombreAlmacen"
        Me.dgvNombreAlmacen.ReadOnly = True
        Me.dgvNombreAlmacen.Width = 400
        '
        'dgvSeleccionarAlmacen
        '
        Me.dgvSeleccionarAlmacen.Frozen = True
        Me.dgvSeleccionarAlmacen.HeaderText = ""
        Me.dgvSeleccionarAlmacen.Name = "dgvSeleccionarAlmacen"
        Me.dgvSeleccionarAlmacen.Resizable = System.Windows.Forms.DataGridViewTriState.[True]
        Me.dgvSeleccionarAlmacen.Text = "Editar"
        '
        'dgvObjetoAlmacen
        '
        Me.dgvObjetoAlmacen.HeaderText = "ObjetoAlmacen"
        Me.dgvObjetoAlmacen.Name = "dgvObjetoAlmacen"
        Me.dgvObjetoAlmacen.Visible = False
        '
        'frmAlmacenes
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(800, 600)
        Me.Controls.Add(Me.Panel1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.Name = "frmAlmacenes"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "frmAlmacenes"
        Me.Panel1.ResumeLayout(False)
        CType(Me.dgvAlmacenes, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents dgvAlmacenes As System.Windows.Forms.DataGridView
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents lblSalir As System.Windows.Forms.Label
    Friend WithEvents label_Salir As System.Windows.Forms.Label
    Friend WithEvents dgvIdAlmacen As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents dgvNombreAlmacen As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents dgvSeleccionarAlmacen As System.Windows.Forms.DataGridViewButtonColumn
    Friend WithEvents dgvObjetoAlmacen As System.Windows.Forms.DataGridViewTextBoxColumn
End Class

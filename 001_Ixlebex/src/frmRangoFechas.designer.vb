<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class frmRangoFechas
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
        Me.dtpDesdeFecha = New System.Windows.Forms.DateTimePicker()
        Me.dtpHastaFecha = New System.Windows.Forms.DateTimePicker()
        Me.lblDesdeFecha = New System.Windows.Forms.Label()
        Me.lblHastaFecha = New System.Windows.Forms.Label()
        Me.cbVentas = New System.Windows.Forms.CheckBox()
        Me.cbCompras = New System.Windows.Forms.CheckBox()
        Me.lblSalir = New System.Windows.Forms.Label()
        Me.label_Salir = New System.Windows.Forms.Label()
        Me.lblProcesar = New System.Windows.Forms.Label()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.lblCompras = New System.Windows.Forms.Label()
        Me.lblVentas = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.lblAceptar = New System.Windows.Forms.Label()
        Me.Panel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'dtpDesdeFecha
        '
        Me.dtpDesdeFecha.Location = New System.Drawing.Point(169, 229)
        Me.dtpDesdeFecha.Name = "dtpDesdeFecha"
        Me.dtpDesdeFecha.Size = New System.Drawing.Size(224, 20)
        Me.dtpDesdeFecha.TabIndex = 0
        '
        'dtpHastaFecha
        '
        Me.dtpHastaFecha.Location = New System.Drawing.Point(169, 256)
        Me.dtpHastaFecha.Name = "dtpHastaFecha"
        Me.dtpHastaFecha.Size = New System.Drawing.Size(224, 20)
        Me.dtpHastaFecha.TabIndex = 1
        '
        'lblDesdeFecha
        '
        Me.lblDesdeFecha.Location = New System.Drawing.Point(18, 232)
        Me.lblDesdeFecha.Name = "lblDesdeFecha"
        Me.lblDesdeFecha.Size = New System.Drawing.Size(122, 15)
        Me.lblDesdeFecha.TabIndex = 4
        Me.lblDesdeFecha.Text = "Desde Fecha"
        Me.lblDesdeFecha.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblHastaFecha
        '
        Me.lblHastaFecha.Location = New System.Drawing.Point(18, 259)
        Me.lblHastaFecha.Name = "lblHastaFecha"
        Me.lblHastaFecha.Size = New System.Drawing.Size(122, 15)
        Me.lblHastaFecha.TabIndex = 5
        Me.lblHastaFecha.Text = "Hasta Fecha"
        Me.lblHastaFecha.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'cbVentas
        '
        Me.cbVentas.AutoSize = True
        Me.cbVentas.Checked = True
        Me.cbVentas.CheckState = System.Windows.Forms.CheckState.Checked
        Me.cbVentas.Location = New System.Drawing.Point(169, 286)
        Me.cbVentas.Name = "cbVentas"
        Me.cbVentas.Size = New System.Drawing.Size(15, 14)
        Me.cbVentas.TabIndex = 2
        Me.cbVentas.UseVisualStyleBackColor = True
        '
        'cbCompras
        '
        Me.cbCompras.AutoSize = True
        Me.cbCompras.Checked = True
        Me.cbCompras.CheckState = System.Windows.Forms.CheckState.Checked
        Me.cbCompras.Location = New System.Drawing.Point(169, 313)
        Me.cbCompras.Name = "cbCompras"
        Me.cbCompras.Size = New System.Drawing.Size(15, 14)
        Me.cbCompras.TabIndex = 3
        Me.cbCompras.UseVisualStyleBackColor = True
        '
        'lblSalir
        '
        Me.lblSalir.Location = New System.Drawing.Point(697, 448)
        Me.lblSalir.Name = "lblSalir"
        Me.lblSalir.Size = New System.Drawing.Size(65, 13)
        Me.lblSalir.TabIndex = 79
        Me.lblSalir.Text = "Salir"
        Me.lblSalir.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'label_Salir
        '
        Me.label_Salir.Cursor = System.Windows.Forms.Cursors.Hand
        Me.label_Salir.Image = My.Resources.Resources.Cerrar_44x441
        Me.label_Salir.Location = New System.Drawing.Point(697, 396)
        Me.label_Salir.Name = "label_Salir"
        Me.label_Salir.Size = New System.Drawing.Size(65, 46)
        Me.label_Salir.TabIndex = 78
        Me.label_Salir.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        '
        'lblProcesar
        '
        Me.lblProcesar.Location = New System.Drawing.Point(625, 448)
        Me.lblProcesar.Name = "lblProcesar"
        Me.lblProcesar.Size = New System.Drawing.Size(65, 13)
        Me.lblProcesar.TabIndex = 81
        Me.lblProcesar.Text = "Procesar"
        Me.lblProcesar.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.Label6)
        Me.Panel1.Controls.Add(Me.Label5)
        Me.Panel1.Controls.Add(Me.lblCompras)
        Me.Panel1.Controls.Add(Me.lblVentas)
        Me.Panel1.Controls.Add(Me.Label2)
        Me.Panel1.Controls.Add(Me.Label1)
        Me.Panel1.Controls.Add(Me.dtpDesdeFecha)
        Me.Panel1.Controls.Add(Me.lblProcesar)
        Me.Panel1.Controls.Add(Me.dtpHastaFecha)
        Me.Panel1.Controls.Add(Me.lblAceptar)
        Me.Panel1.Controls.Add(Me.lblSalir)
        Me.Panel1.Controls.Add(Me.lblDesdeFecha)
        Me.Panel1.Controls.Add(Me.label_Salir)
        Me.Panel1.Controls.Add(Me.lblHastaFecha)
        Me.Panel1.Controls.Add(Me.cbVentas)
        Me.Panel1.Controls.Add(Me.cbCompras)
        Me.Panel1.Location = New System.Drawing.Point(0, 0)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(800, 600)
        Me.Panel1.TabIndex = 82
        '
        'Label6
        '
        Me.Label6.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Label6.Location = New System.Drawing.Point(146, 313)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(15, 15)
        Me.Label6.TabIndex = 89
        '
        'Label5
        '
        Me.Label5.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Label5.Location = New System.Drawing.Point(146, 286)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(15, 15)
        Me.Label5.TabIndex = 87
        '
        'lblCompras
        '
        Me.lblCompras.Location = New System.Drawing.Point(18, 313)
        Me.lblCompras.Name = "lblCompras"
        Me.lblCompras.Size = New System.Drawing.Size(122, 15)
        Me.lblCompras.TabIndex = 85
        Me.lblCompras.Text = "Compras"
        Me.lblCompras.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblVentas
        '
        Me.lblVentas.Location = New System.Drawing.Point(18, 286)
        Me.lblVentas.Name = "lblVentas"
        Me.lblVentas.Size = New System.Drawing.Size(122, 15)
        Me.lblVentas.TabIndex = 84
        Me.lblVentas.Text = "Ventas"
        Me.lblVentas.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label2
        '
        Me.Label2.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Label2.Location = New System.Drawing.Point(146, 259)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(15, 15)
        Me.Label2.TabIndex = 83
        '
        'Label1
        '
        Me.Label1.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Label1.Location = New System.Drawing.Point(146, 232)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(15, 15)
        Me.Label1.TabIndex = 82
        '
        'lblAceptar
        '
        Me.lblAceptar.Cursor = System.Windows.Forms.Cursors.Hand
        Me.lblAceptar.Image = My.Resources.Resources.Play_44x441
        Me.lblAceptar.Location = New System.Drawing.Point(625, 396)
        Me.lblAceptar.Name = "lblAceptar"
        Me.lblAceptar.Size = New System.Drawing.Size(65, 46)
        Me.lblAceptar.TabIndex = 80
        Me.lblAceptar.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        '
        'frmRangoFechas
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.White
        Me.ClientSize = New System.Drawing.Size(800, 600)
        Me.ControlBox = False
        Me.Controls.Add(Me.Panel1)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.Name = "frmRangoFechas"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Generación manual"
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents dtpDesdeFecha As DateTimePicker
    Friend WithEvents dtpHastaFecha As DateTimePicker
    Friend WithEvents lblDesdeFecha As Label
    Friend WithEvents lblHastaFecha As Label
    Friend WithEvents cbVentas As CheckBox
    Friend WithEvents cbCompras As CheckBox
    Friend WithEvents lblSalir As Label
    Friend WithEvents label_Salir As Label
    Friend WithEvents lblProcesar As Label
    Friend WithEvents lblAceptar As Label
    Friend WithEvents Panel1 As Panel
    Friend WithEvents Label2 As Label
    Friend WithEvents Label1 As Label
    Friend WithEvents Label6 As Label
    Friend WithEvents Label5 As Label
    Friend WithEvents lblCompras As Label
    Friend WithEvents lblVentas As Label
End Class

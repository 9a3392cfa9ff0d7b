<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmPeriodicidad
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
        Me.gbPeriodicidad = New System.Windows.Forms.GroupBox()
        Me.rbTrimestral = New System.Windows.Forms.RadioButton()
        Me.rbMensual = New System.Windows.Forms.RadioButton()
        Me.rbSemanal = New System.Windows.Forms.RadioButton()
        Me.rbDiaria = New System.Windows.Forms.RadioButton()
        Me.dtpHoraEnvio = New System.Windows.Forms.DateTimePicker()
        Me.lblSalir = New System.Windows.Forms.Label()
        Me.label_Salir = New System.Windows.Forms.Label()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.PanelCambiaHora = New System.Windows.Forms.Panel()
        Me.lblHoraEnvio = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.label_HoraEnvio = New System.Windows.Forms.Label()
        Me.label_Periodicidad = New System.Windows.Forms.Label()
        Me.label_aceptar = New System.Windows.Forms.Label()
        Me.gbPeriodicidad.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.PanelCambiaHora.SuspendLayout()
        Me.SuspendLayout()
        '
        'gbPeriodicidad
        '
        Me.gbPeriodicidad.CausesValidation = False
        Me.gbPeriodicidad.Controls.Add(Me.rbTrimestral)
        Me.gbPeriodicidad.Controls.Add(Me.rbMensual)
        Me.gbPeriodicidad.Controls.Add(Me.rbSemanal)
        Me.gbPeriodicidad.Controls.Add(Me.rbDiaria)
        Me.gbPeriodicidad.Location = New System.Drawing.Point(187, 196)
        Me.gbPeriodicidad.Name = "gbPeriodicidad"
        Me.gbPeriodicidad.Size = New System.Drawing.Size(275, 30)
        Me.gbPeriodicidad.TabIndex = 10
        Me.gbPeriodicidad.TabStop = False
        '
        'rbTrimestral
        '
        Me.rbTrimestral.AutoSize = True
        Me.rbTrimestral.Location = New System.Drawing.Point(204, 9)
        Me.rbTrimestral.Name = "rbTrimestral"
        Me.rbTrimestral.Size = New System.Drawing.Size(70, 17)
        Me.rbTrimestral.TabIndex = 3
        Me.rbTrimestral.Text = "Trimestral"
        Me.rbTrimestral.UseVisualStyleBackColor = True
        '
        'rbMensual
        '
        Me.rbMensual.AutoSize = True
        Me.rbMensual.Location = New System.Drawing.Point(133, 9)
        Me.rbMensual.Name = "rbMensual"
        Me.rbMensual.Size = New System.Drawing.Size(65, 17)
        Me.rbMensual.TabIndex = 2
        Me.rbMensual.Text = "Mensual"
        Me.rbMensual.UseVisualStyleBackColor = True
        '
        'rbSemanal
        '
        Me.rbSemanal.AutoSize = True
        Me.rbSemanal.Location = New System.Drawing.Point(61, 9)
        Me.rbSemanal.Name = "rbSemanal"
        Me.rbSemanal.Size = New System.Drawing.Size(66, 17)
        Me.rbSemanal.TabIndex = 1
        Me.rbSemanal.Text = "Semanal"
        Me.rbSemanal.UseVisualStyleBackColor = True
        '
        'rbDiaria
        '
        Me.rbDiaria.AutoSize = True
        Me.rbDiaria.Location = New System.Drawing.Point(3, 9)
        Me.rbDiaria.Name = "rbDiaria"
        Me.rbDiaria.Size = New System.Drawing.Size(52, 17)
        Me.rbDiaria.TabIndex = 0
        Me.rbDiaria.Text = "Diaria"
        Me.rbDiaria.UseVisualStyleBackColor = True
        '
        'dtpHoraEnvio
        '
        Me.dtpHoraEnvio.CustomFormat = "HH:mm"
        Me.dtpHoraEnvio.Font = New System.Drawing.Font("Microsoft Sans Serif", 24.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.dtpHoraEnvio.Format = System.Windows.Forms.DateTimePickerFormat.Custom
        Me.dtpHoraEnvio.Location = New System.Drawing.Point(3, 3)
        Me.dtpHoraEnvio.MaxDate = New Date(9998, 6, 1, 0, 0, 0, 0)
        Me.dtpHoraEnvio.MinDate = New Date(2000, 6, 1, 0, 0, 0, 0)
        Me.dtpHoraEnvio.Name = "dtpHoraEnvio"
        Me.dtpHoraEnvio.ShowUpDown = True
        Me.dtpHoraEnvio.Size = New System.Drawing.Size(112, 44)
        Me.dtpHoraEnvio.TabIndex = 4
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
        Me.label_Salir.Image = My.Resources.Resources.Cerrar_44x44
        Me.label_Salir.Location = New System.Drawing.Point(697, 396)
        Me.label_Salir.Name = "label_Salir"
        Me.label_Salir.Size = New System.Drawing.Size(65, 46)
        Me.label_Salir.TabIndex = 78
        Me.label_Salir.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.PanelCambiaHora)
        Me.Panel1.Controls.Add(Me.lblHoraEnvio)
        Me.Panel1.Controls.Add(Me.Label2)
        Me.Panel1.Controls.Add(Me.Label3)
        Me.Panel1.Controls.Add(Me.label_HoraEnvio)
        Me.Panel1.Controls.Add(Me.label_Periodicidad)
        Me.Panel1.Controls.Add(Me.gbPeriodicidad)
        Me.Panel1.Controls.Add(Me.lblSalir)
        Me.Panel1.Controls.Add(Me.label_Salir)
        Me.Panel1.Location = New System.Drawing.Point(0, 0)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(800, 600)
        Me.Panel1.TabIndex = 80
        '
        'PanelCambiaHora
        '
        Me.PanelCambiaHora.Controls.Add(Me.label_aceptar)
        Me.PanelCambiaHora.Controls.Add(Me.dtpHoraEnvio)
        Me.PanelCambiaHora.Location = New System.Drawing.Point(187, 205)
        Me.PanelCambiaHora.Name = "PanelCambiaHora"
        Me.PanelCambiaHora.Size = New System.Drawing.Size(189, 50)
        Me.PanelCambiaHora.TabIndex = 86
        Me.PanelCambiaHora.Visible = False
        '
        'lblHoraEnvio
        '
        Me.lblHoraEnvio.AutoSize = True
        Me.lblHoraEnvio.Location = New System.Drawing.Point(187, 228)
        Me.lblHoraEnvio.Name = "lblHoraEnvio"
        Me.lblHoraEnvio.Size = New System.Drawing.Size(34, 13)
        Me.lblHoraEnvio.TabIndex = 85
        Me.lblHoraEnvio.Text = "00:00"
        '
        'Label2
        '
        Me.Label2.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Label2.Location = New System.Drawing.Point(162, 227)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(15, 15)
        Me.Label2.TabIndex = 84
        '
        'Label3
        '
        Me.Label3.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Label3.Location = New System.Drawing.Point(162, 207)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(15, 15)
        Me.Label3.TabIndex = 83
        '
        'label_HoraEnvio
        '
        Me.label_HoraEnvio.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.label_HoraEnvio.Location = New System.Drawing.Point(35, 227)
        Me.label_HoraEnvio.Name = "label_HoraEnvio"
        Me.label_HoraEnvio.Size = New System.Drawing.Size(122, 15)
        Me.label_HoraEnvio.TabIndex = 82
        Me.label_HoraEnvio.Text = "Hora de envío:"
        Me.label_HoraEnvio.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'label_Periodicidad
        '
        Me.label_Periodicidad.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.label_Periodicidad.Location = New System.Drawing.Point(35, 207)
        Me.label_Periodicidad.Name = "label_Periodicidad"
        Me.label_Periodicidad.Size = New System.Drawing.Size(122, 15)
        Me.label_Periodicidad.TabIndex = 81
        Me.label_Periodicidad.Text = "Periodicidad"
        Me.label_Periodicidad.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'label_aceptar
        '
        Me.label_aceptar.Cursor = System.Windows.Forms.Cursors.Hand
        Me.label_aceptar.Image = My.Resources.Resources.Aceptar_44x44
        Me.label_aceptar.Location = New System.Drawing.Point(121, 3)
        Me.label_aceptar.Name = "label_aceptar"
        Me.label_aceptar.Size = New System.Drawing.Size(65, 46)
        Me.label_aceptar.TabIndex = 79
        Me.label_aceptar.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        '
        'frmPeriodicidad
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.White
        Me.ClientSize = New System.Drawing.Size(800, 600)
        Me.Controls.Add(Me.Panel1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmPeriodicidad"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Periodicidad"
        Me.gbPeriodicidad.ResumeLayout(False)
        Me.gbPeriodicidad.PerformLayout()
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.PanelCambiaHora.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents gbPeriodicidad As System.Windows.Forms.GroupBox
    Friend WithEvents rbTrimestral As System.Windows.Forms.RadioButton
    Friend WithEvents rbMensual As System.Windows.Forms.RadioButton
    Friend WithEvents rbSemanal As System.Windows.Forms.RadioButton
    Friend WithEvents rbDiaria As System.Windows.Forms.RadioButton
    Friend WithEvents dtpHoraEnvio As System.Windows.Forms.DateTimePicker
    Friend WithEvents lblSalir As System.Windows.Forms.Label
    Friend WithEvents label_Salir As System.Windows.Forms.Label
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents lblHoraEnvio As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents label_HoraEnvio As System.Windows.Forms.Label
    Friend WithEvents label_Periodicidad As System.Windows.Forms.Label
    Friend WithEvents PanelCambiaHora As System.Windows.Forms.Panel
    Friend WithEvents label_aceptar As System.Windows.Forms.Label
End Class

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmCorreo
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmCorreo))
        Me.lblUsuario = New System.Windows.Forms.Label()
        Me.lblContrasena = New System.Windows.Forms.Label()
        Me.lblServidorSMTP = New System.Windows.Forms.Label()
        Me.lblPuerto = New System.Windows.Forms.Label()
        Me.mtbUsuario = New System.Windows.Forms.MaskedTextBox()
        Me.mtbContrasena = New System.Windows.Forms.MaskedTextBox()
        Me.mtbServidor = New System.Windows.Forms.MaskedTextBox()
        Me.mtbPuerto = New System.Windows.Forms.MaskedTextBox()
        Me.cbSSL = New System.Windows.Forms.CheckBox()
        Me.mtbCuentaEnvio = New System.Windows.Forms.MaskedTextBox()
        Me.lblCuentaDeEnvio = New System.Windows.Forms.Label()
        Me.lblCorreoDestino = New System.Windows.Forms.Label()
        Me.mtbCorreo = New System.Windows.Forms.MaskedTextBox()
        Me.mtbAsunto = New System.Windows.Forms.MaskedTextBox()
        Me.lblAsunto = New System.Windows.Forms.Label()
        Me.lblSalir = New System.Windows.Forms.Label()
        Me.label_Salir = New System.Windows.Forms.Label()
        Me.lblCorreo = New System.Windows.Forms.Label()
        Me.label_Correo = New System.Windows.Forms.Label()
        Me.lblEnvio = New System.Windows.Forms.Label()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.lblSSL = New System.Windows.Forms.Label()
        Me.Panel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'lblUsuario
        '
        Me.lblUsuario.Location = New System.Drawing.Point(35, 205)
        Me.lblUsuario.Name = "lblUsuario"
        Me.lblUsuario.Size = New System.Drawing.Size(122, 15)
        Me.lblUsuario.TabIndex = 2
        Me.lblUsuario.Text = "Usuario"
        Me.lblUsuario.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblContrasena
        '
        Me.lblContrasena.Location = New System.Drawing.Point(35, 231)
        Me.lblContrasena.Name = "lblContrasena"
        Me.lblContrasena.Size = New System.Drawing.Size(122, 15)
        Me.lblContrasena.TabIndex = 3
        Me.lblContrasena.Text = "Contraseña"
        Me.lblContrasena.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblServidorSMTP
        '
        Me.lblServidorSMTP.Location = New System.Drawing.Point(35, 257)
        Me.lblServidorSMTP.Name = "lblServidorSMTP"
        Me.lblServidorSMTP.Size = New System.Drawing.Size(122, 15)
        Me.lblServidorSMTP.TabIndex = 4
        Me.lblServidorSMTP.Text = "Servidor SMTP"
        Me.lblServidorSMTP.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblPuerto
        '
        Me.lblPuerto.Location = New System.Drawing.Point(35, 283)
        Me.lblPuerto.Name = "lblPuerto"
        Me.lblPuerto.Size = New System.Drawing.Size(122, 15)
        Me.lblPuerto.TabIndex = 5
        Me.lblPuerto.Text = "Puerto SMTP"
        Me.lblPuerto.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'mtbUsuario
        '
        Me.mtbUsuario.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.mtbUsuario.Location = New System.Drawing.Point(187, 202)
        Me.mtbUsuario.Name = "mtbUsuario"
        Me.mtbUsuario.Size = New System.Drawing.Size(368, 20)
        Me.mtbUsuario.TabIndex = 1
        '
        'mtbContrasena
        '
        Me.mtbContrasena.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.mtbContrasena.Location = New System.Drawing.Point(187, 228)
        Me.mtbContrasena.Name = "mtbContrasena"
        Me.mtbContrasena.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.mtbContrasena.Size = New System.Drawing.Size(124, 20)
        Me.mtbContrasena.TabIndex = 2
        Me.mtbContrasena.UseSystemPasswordChar = True
        '
        'mtbServidor
        '
        Me.mtbServidor.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.mtbServidor.Location = New System.Drawing.Point(187, 254)
        Me.mtbServidor.Name = "mtbServidor"
        Me.mtbServidor.Size = New System.Drawing.Size(368, 20)
        Me.mtbServidor.TabIndex = 3
        '
        'mtbPuerto
        '
        Me.mtbPuerto.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.mtbPuerto.Location = New System.Drawing.Point(187, 280)
        Me.mtbPuerto.Mask = "9999"
        Me.mtbPuerto.Name = "mtbPuerto"
        Me.mtbPuerto.Size = New System.Drawing.Size(33, 20)
        Me.mtbPuerto.TabIndex = 4
        '
        'cbSSL
        '
        Me.cbSSL.AutoSize = True
        Me.cbSSL.Location = New System.Drawing.Point(187, 308)
        Me.cbSSL.Name = "cbSSL"
        Me.cbSSL.Size = New System.Drawing.Size(15, 14)
        Me.cbSSL.TabIndex = 5
        Me.cbSSL.UseVisualStyleBackColor = True
        '
        'mtbCuentaEnvio
        '
        Me.mtbCuentaEnvio.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.mtbCuentaEnvio.Location = New System.Drawing.Point(187, 176)
        Me.mtbCuentaEnvio.Name = "mtbCuentaEnvio"
        Me.mtbCuentaEnvio.Size = New System.Drawing.Size(368, 20)
        Me.mtbCuentaEnvio.TabIndex = 0
        '
        'lblCuentaDeEnvio
        '
        Me.lblCuentaDeEnvio.Location = New System.Drawing.Point(35, 179)
        Me.lblCuentaDeEnvio.Name = "lblCuentaDeEnvio"
        Me.lblCuentaDeEnvio.Size = New System.Drawing.Size(122, 15)
        Me.lblCuentaDeEnvio.TabIndex = 13
        Me.lblCuentaDeEnvio.Text = "Cuenta de envío"
        Me.lblCuentaDeEnvio.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblCorreoDestino
        '
        Me.lblCorreoDestino.Location = New System.Drawing.Point(35, 335)
        Me.lblCorreoDestino.Name = "lblCorreoDestino"
        Me.lblCorreoDestino.Size = New System.Drawing.Size(122, 15)
        Me.lblCorreoDestino.TabIndex = 13
        Me.lblCorreoDestino.Text = "Correo de destino"
        Me.lblCorreoDestino.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'mtbCorreo
        '
        Me.mtbCorreo.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.mtbCorreo.Location = New System.Drawing.Point(187, 332)
        Me.mtbCorreo.Name = "mtbCorreo"
        Me.mtbCorreo.Size = New System.Drawing.Size(368, 20)
        Me.mtbCorreo.TabIndex = 6
        '
        'mtbAsunto
        '
        Me.mtbAsunto.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.mtbAsunto.Location = New System.Drawing.Point(187, 358)
        Me.mtbAsunto.Name = "mtbAsunto"
        Me.mtbAsunto.Size = New System.Drawing.Size(368, 20)
        Me.mtbAsunto.TabIndex = 7
        '
        'lblAsunto
        '
        Me.lblAsunto.Location = New System.Drawing.Point(35, 361)
        Me.lblAsunto.Name = "lblAsunto"
        Me.lblAsunto.Size = New System.Drawing.Size(122, 15)
        Me.lblAsunto.TabIndex = 15
        Me.lblAsunto.Text = "Asunto"
        Me.lblAsunto.TextAlign = System.Drawing.ContentAlignment.MiddleRight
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
        'lblCorreo
        '
        Me.lblCorreo.Location = New System.Drawing.Point(625, 448)
        Me.lblCorreo.Name = "lblCorreo"
        Me.lblCorreo.Size = New System.Drawing.Size(65, 13)
        Me.lblCorreo.TabIndex = 81
        Me.lblCorreo.Text = "Probar"
        Me.lblCorreo.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'label_Correo
        '
        Me.label_Correo.Cursor = System.Windows.Forms.Cursors.Hand
        Me.label_Correo.Image = My.Resources.Resources.Correo_44x44
        Me.label_Correo.Location = New System.Drawing.Point(625, 396)
        Me.label_Correo.Name = "label_Correo"
        Me.label_Correo.Size = New System.Drawing.Size(65, 46)
        Me.label_Correo.TabIndex = 80
        Me.label_Correo.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        '
        'lblEnvio
        '
        Me.lblEnvio.BackColor = System.Drawing.Color.White
        Me.lblEnvio.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblEnvio.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.lblEnvio.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblEnvio.ForeColor = System.Drawing.Color.Black
        Me.lblEnvio.Location = New System.Drawing.Point(219, 26)
        Me.lblEnvio.Name = "lblEnvio"
        Me.lblEnvio.Size = New System.Drawing.Size(383, 26)
        Me.lblEnvio.TabIndex = 82
        Me.lblEnvio.Text = "Enviando correo ..."
        Me.lblEnvio.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.lblEnvio.Visible = False
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.Label5)
        Me.Panel1.Controls.Add(Me.Label6)
        Me.Panel1.Controls.Add(Me.Label7)
        Me.Panel1.Controls.Add(Me.Label8)
        Me.Panel1.Controls.Add(Me.Label4)
        Me.Panel1.Controls.Add(Me.Label3)
        Me.Panel1.Controls.Add(Me.Label2)
        Me.Panel1.Controls.Add(Me.Label1)
        Me.Panel1.Controls.Add(Me.lblSSL)
        Me.Panel1.Controls.Add(Me.cbSSL)
        Me.Panel1.Controls.Add(Me.mtbCuentaEnvio)
        Me.Panel1.Controls.Add(Me.lblEnvio)
        Me.Panel1.Controls.Add(Me.lblCuentaDeEnvio)
        Me.Panel1.Controls.Add(Me.lblCorreoDestino)
        Me.Panel1.Controls.Add(Me.mtbUsuario)
        Me.Panel1.Controls.Add(Me.lblCorreo)
        Me.Panel1.Controls.Add(Me.mtbPuerto)
        Me.Panel1.Controls.Add(Me.mtbCorreo)
        Me.Panel1.Controls.Add(Me.lblUsuario)
        Me.Panel1.Controls.Add(Me.label_Correo)
        Me.Panel1.Controls.Add(Me.mtbServidor)
        Me.Panel1.Controls.Add(Me.lblAsunto)
        Me.Panel1.Controls.Add(Me.lblContrasena)
        Me.Panel1.Controls.Add(Me.lblSalir)
        Me.Panel1.Controls.Add(Me.mtbContrasena)
        Me.Panel1.Controls.Add(Me.mtbAsunto)
        Me.Panel1.Controls.Add(Me.lblServidorSMTP)
        Me.Panel1.Controls.Add(Me.label_Salir)
        Me.Panel1.Controls.Add(Me.lblPuerto)
        Me.Panel1.Location = New System.Drawing.Point(0, 0)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(800, 600)
        Me.Panel1.TabIndex = 83
        '
        'Label5
        '
        Me.Label5.Image = CType(resources.GetObject("Label5.Image"), System.Drawing.Image)
        Me.Label5.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Label5.Location = New System.Drawing.Point(162, 361)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(15, 15)
        Me.Label5.TabIndex = 91
        '
        'Label6
        '
        Me.Label6.Image = CType(resources.GetObject("Label6.Image"), System.Drawing.Image)
        Me.Label6.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Label6.Location = New System.Drawing.Point(162, 335)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(15, 15)
        Me.Label6.TabIndex = 90
        '
        'Label7
        '
        Me.Label7.Image = CType(resources.GetObject("Label7.Image"), System.Drawing.Image)
        Me.Label7.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Label7.Location = New System.Drawing.Point(162, 309)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(15, 15)
        Me.Label7.TabIndex = 89
        '
        'Label8
        '
        Me.Label8.Image = CType(resources.GetObject("Label8.Image"), System.Drawing.Image)
        Me.Label8.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Label8.Location = New System.Drawing.Point(162, 283)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(15, 15)
        Me.Label8.TabIndex = 88
        '
        'Label4
        '
        Me.Label4.Image = CType(resources.GetObject("Label4.Image"), System.Drawing.Image)
        Me.Label4.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Label4.Location = New System.Drawing.Point(162, 257)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(15, 15)
        Me.Label4.TabIndex = 87
        '
        'Label3
        '
        Me.Label3.Image = CType(resources.GetObject("Label3.Image"), System.Drawing.Image)
        Me.Label3.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Label3.Location = New System.Drawing.Point(162, 231)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(15, 15)
        Me.Label3.TabIndex = 86
        '
        'Label2
        '
        Me.Label2.Image = CType(resources.GetObject("Label2.Image"), System.Drawing.Image)
        Me.Label2.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Label2.Location = New System.Drawing.Point(162, 205)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(15, 15)
        Me.Label2.TabIndex = 85
        '
        'Label1
        '
        Me.Label1.Image = My.Resources.Resources.MayorQue_10x10
        Me.Label1.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Label1.Location = New System.Drawing.Point(162, 179)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(15, 15)
        Me.Label1.TabIndex = 84
        '
        'lblSSL
        '
        Me.lblSSL.Location = New System.Drawing.Point(35, 309)
        Me.lblSSL.Name = "lblSSL"
        Me.lblSSL.Size = New System.Drawing.Size(122, 15)
        Me.lblSSL.TabIndex = 83
        Me.lblSSL.Text = "Habilitar SSL"
        Me.lblSSL.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'FrmCorreo
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.White
        Me.ClientSize = New System.Drawing.Size(800, 600)
        Me.Controls.Add(Me.Panel1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.Name = "FrmCorreo"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Configuración de correo"
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents lblUsuario As System.Windows.Forms.Label
    Friend WithEvents lblContrasena As System.Windows.Forms.Label
    Friend WithEvents lblServidorSMTP As System.Windows.Forms.Label
    Friend WithEvents lblPuerto As System.Windows.Forms.Label
    Friend WithEvents mtbUsuario As System.Windows.Forms.MaskedTextBox
    Friend WithEvents mtbContrasena As System.Windows.Forms.MaskedTextBox
    Friend WithEvents mtbServidor As System.Windows.Forms.MaskedTextBox
    Friend WithEvents mtbPuerto As System.Windows.Forms.MaskedTextBox
    Friend WithEvents lblCorreoDestino As System.Windows.Forms.Label
    Friend WithEvents mtbCorreo As System.Windows.Forms.MaskedTextBox
    Friend WithEvents mtbCuentaEnvio As System.Windows.Forms.MaskedTextBox
    Friend WithEvents lblCuentaDeEnvio As System.Windows.Forms.Label
    Friend WithEvents mtbAsunto As System.Windows.Forms.MaskedTextBox
    Friend WithEvents lblAsunto As System.Windows.Forms.Label
    Friend WithEvents cbSSL As System.Windows.Forms.CheckBox
    Friend WithEvents lblSalir As System.Windows.Forms.Label
    Friend WithEvents label_Salir As System.Windows.Forms.Label
    Friend WithEvents lblCorreo As System.Windows.Forms.Label
    Friend WithEvents label_Correo As System.Windows.Forms.Label
    Friend WithEvents lblEnvio As System.Windows.Forms.Label
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents lblSSL As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents Label8 As System.Windows.Forms.Label
End Class

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmAplicaciones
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
        Me.gbConfigurarAplicaciones = New System.Windows.Forms.GroupBox()
        Me.tbCodigoEmpresa = New System.Windows.Forms.MaskedTextBox()
        Me.lblEmpresaContable = New System.Windows.Forms.Label()
        Me.gbModo = New System.Windows.Forms.GroupBox()
        Me.rdMultiplesSociedades = New System.Windows.Forms.RadioButton()
        Me.rbSociedadUnica = New System.Windows.Forms.RadioButton()
        Me.btnRutaAIS = New System.Windows.Forms.Button()
        Me.tbCarpetaDeTrabajo = New System.Windows.Forms.TextBox()
        Me.lblRutaAis = New System.Windows.Forms.Label()
        Me.gbAplicacionContable = New System.Windows.Forms.GroupBox()
        Me.rbA3con = New System.Windows.Forms.RadioButton()
        Me.rbContasol = New System.Windows.Forms.RadioButton()
        Me.rbContaplus = New System.Windows.Forms.RadioButton()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.btnRutaDeTrabajo = New System.Windows.Forms.Button()
        Me.tbRutaAis = New System.Windows.Forms.TextBox()
        Me.lblCarpetaDeTrabajo = New System.Windows.Forms.Label()
        Me.gbVersionAgora = New System.Windows.Forms.GroupBox()
        Me.lblTipoInstalacion = New System.Windows.Forms.Label()
        Me.BuscarCarpeta = New System.Windows.Forms.FolderBrowserDialog()
        Me.lblSalir = New System.Windows.Forms.Label()
        Me.label_Salir = New System.Windows.Forms.Label()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.gbConfigurarAplicaciones.SuspendLayout()
        Me.gbModo.SuspendLayout()
        Me.gbAplicacionContable.SuspendLayout()
        Me.gbVersionAgora.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'gbConfigurarAplicaciones
        '
        Me.gbConfigurarAplicaciones.Controls.Add(Me.tbCodigoEmpresa)
        Me.gbConfigurarAplicaciones.Controls.Add(Me.lblEmpresaContable)
        Me.gbConfigurarAplicaciones.Controls.Add(Me.gbModo)
        Me.gbConfigurarAplicaciones.Controls.Add(Me.btnRutaAIS)
        Me.gbConfigurarAplicaciones.Controls.Add(Me.tbCarpetaDeTrabajo)
        Me.gbConfigurarAplicaciones.Controls.Add(Me.lblRutaAis)
        Me.gbConfigurarAplicaciones.Controls.Add(Me.gbAplicacionContable)
        Me.gbConfigurarAplicaciones.Controls.Add(Me.Label10)
        Me.gbConfigurarAplicaciones.Controls.Add(Me.Label2)
        Me.gbConfigurarAplicaciones.Controls.Add(Me.btnRutaDeTrabajo)
        Me.gbConfigurarAplicaciones.Controls.Add(Me.tbRutaAis)
        Me.gbConfigurarAplicaciones.Controls.Add(Me.lblCarpetaDeTrabajo)
        Me.gbConfigurarAplicaciones.Location = New System.Drawing.Point(23, 171)
        Me.gbConfigurarAplicaciones.Name = "gbConfigurarAplicaciones"
        Me.gbConfigurarAplicaciones.Size = New System.Drawing.Size(732, 254)
        Me.gbConfigurarAplicaciones.TabIndex = 13
        Me.gbConfigurarAplicaciones.TabStop = False
        Me.gbConfigurarAplicaciones.Text = "Configurar aplicaciones"
        '
        'tbCodigoEmpresa
        '
        Me.tbCodigoEmpresa.Location = New System.Drawing.Point(405, 208)
        Me.tbCodigoEmpresa.Name = "tbCodigoEmpresa"
        Me.tbCodigoEmpresa.Size = New System.Drawing.Size(54, 20)
        Me.tbCodigoEmpresa.TabIndex = 9
        '
        'lblEmpresaContable
        '
        Me.lblEmpresaContable.AutoSize = True
        Me.lblEmpresaContable.Location = New System.Drawing.Point(306, 211)
        Me.lblEmpresaContable.Name = "lblEmpresaContable"
        Me.lblEmpresaContable.Size = New System.Drawing.Size(93, 13)
        Me.lblEmpresaContable.TabIndex = 19
        Me.lblEmpresaContable.Text = "Empresa Contable"
        '
        'gbModo
        '
        Me.gbModo.Controls.Add(Me.rdMultiplesSociedades)
        Me.gbModo.Controls.Add(Me.rbSociedadUnica)
        Me.gbModo.Location = New System.Drawing.Point(11, 190)
        Me.gbModo.Name = "gbModo"
        Me.gbModo.Size = New System.Drawing.Size(274, 42)
        Me.gbModo.TabIndex = 18
        Me.gbModo.TabStop = False
        Me.gbModo.Text = "Modo"
        '
        'rdMultiplesSociedades
        '
        Me.rdMultiplesSociedades.AutoSize = True
        Me.rdMultiplesSociedades.Location = New System.Drawing.Point(127, 19)
        Me.rdMultiplesSociedades.Name = "rdMultiplesSociedades"
        Me.rdMultiplesSociedades.Size = New System.Drawing.Size(123, 17)
        Me.rdMultiplesSociedades.TabIndex = 8
        Me.rdMultiplesSociedades.Text = "Múltiples sociedades"
        Me.rdMultiplesSociedades.UseVisualStyleBackColor = True
        '
        'rbSociedadUnica
        '
        Me.rbSociedadUnica.AutoSize = True
        Me.rbSociedadUnica.Checked = True
        Me.rbSociedadUnica.Location = New System.Drawing.Point(6, 19)
        Me.rbSociedadUnica.Name = "rbSociedadUnica"
        Me.rbSociedadUnica.Size = New System.Drawing.Size(99, 17)
        Me.rbSociedadUnica.TabIndex = 7
        Me.rbSociedadUnica.TabStop = True
        Me.rbSociedadUnica.Text = "Sociedad única"
        Me.rbSociedadUnica.UseVisualStyleBackColor = True
        '
        'btnRutaAIS
        '
        Me.btnRutaAIS.Location = New System.Drawing.Point(667, 70)
        Me.btnRutaAIS.Name = "btnRutaAIS"
        Me.btnRutaAIS.Size = New System.Drawing.Size(59, 23)
        Me.btnRutaAIS.TabIndex = 1
        Me.btnRutaAIS.Text = "&Examinar"
        Me.btnRutaAIS.UseVisualStyleBackColor = True
        '
        'tbCarpetaDeTrabajo
        '
        Me.tbCarpetaDeTrabajo.Location = New System.Drawing.Point(126, 107)
        Me.tbCarpetaDeTrabajo.Name = "tbCarpetaDeTrabajo"
        Me.tbCarpetaDeTrabajo.Size = New System.Drawing.Size(535, 20)
        Me.tbCarpetaDeTrabajo.TabIndex = 2
        '
        'lblRutaAis
        '
        Me.lblRutaAis.AutoSize = True
        Me.lblRutaAis.Location = New System.Drawing.Point(6, 75)
        Me.lblRutaAis.Name = "lblRutaAis"
        Me.lblRutaAis.Size = New System.Drawing.Size(114, 13)
        Me.lblRutaAis.TabIndex = 15
        Me.lblRutaAis.Text = "Ruta instalación Ágora"
        '
        'gbAplicacionContable
        '
        Me.gbAplicacionContable.Controls.Add(Me.rbA3con)
        Me.gbAplicacionContable.Controls.Add(Me.rbContasol)
        Me.gbAplicacionContable.Controls.Add(Me.rbContaplus)
        Me.gbAplicacionContable.Location = New System.Drawing.Point(11, 142)
        Me.gbAplicacionContable.Name = "gbAplicacionContable"
        Me.gbAplicacionContable.Size = New System.Drawing.Size(368, 42)
        Me.gbAplicacionContable.TabIndex = 17
        Me.gbAplicacionContable.TabStop = False
        Me.gbAplicacionContable.Text = "Aplicación contable"
        '
        'rbA3con
        '
        Me.rbA3con.AutoSize = True
        Me.rbA3con.Location = New System.Drawing.Point(298, 19)
        Me.rbA3con.Name = "rbA3con"
        Me.rbA3con.Size = New System.Drawing.Size(55, 17)
        Me.rbA3con.TabIndex = 6
        Me.rbA3con.TabStop = True
        Me.rbA3con.Text = "a3con"
        Me.rbA3con.UseVisualStyleBackColor = True
        '
        'rbContasol
        '
        Me.rbContasol.AutoSize = True
        Me.rbContasol.Location = New System.Drawing.Point(184, 19)
        Me.rbContasol.Name = "rbContasol"
        Me.rbContasol.Size = New System.Drawing.Size(66, 17)
        Me.rbContasol.TabIndex = 5
        Me.rbContasol.TabStop = True
        Me.rbContasol.Text = "Contasol"
        Me.rbContasol.UseVisualStyleBackColor = True
        '
        'rbContaplus
        '
        Me.rbContaplus.AutoSize = True
        Me.rbContaplus.Location = New System.Drawing.Point(15, 19)
        Me.rbContaplus.Name = "rbContaplus"
        Me.rbContaplus.Size = New System.Drawing.Size(114, 17)
        Me.rbContaplus.TabIndex = 4
        Me.rbContaplus.TabStop = True
        Me.rbContaplus.Text = "Contaplus/Sage50"
        Me.rbContaplus.UseVisualStyleBackColor = True
        '
        'Label10
        '
        Me.Label10.Location = New System.Drawing.Point(53, 29)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(608, 19)
        Me.Label10.TabIndex = 14
        Me.Label10.Text = "Indique la ruta donde está instalado Ágora y donde se generarán los ficheros de e" &
    "nlace contable."
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(30, 126)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(0, 13)
        Me.Label2.TabIndex = 12
        '
        'btnRutaDeTrabajo
        '
        Me.btnRutaDeTrabajo.Location = New System.Drawing.Point(667, 105)
        Me.btnRutaDeTrabajo.Name = "btnRutaDeTrabajo"
        Me.btnRutaDeTrabajo.Size = New System.Drawing.Size(59, 23)
        Me.btnRutaDeTrabajo.TabIndex = 3
        Me.btnRutaDeTrabajo.Text = "&Examinar"
        Me.btnRutaDeTrabajo.UseVisualStyleBackColor = True
        '
        'tbRutaAis
        '
        Me.tbRutaAis.Location = New System.Drawing.Point(126, 72)
        Me.tbRutaAis.Name = "tbRutaAis"
        Me.tbRutaAis.Size = New System.Drawing.Size(535, 20)
        Me.tbRutaAis.TabIndex = 0
        '
        'lblCarpetaDeTrabajo
        '
        Me.lblCarpetaDeTrabajo.AutoSize = True
        Me.lblCarpetaDeTrabajo.Location = New System.Drawing.Point(6, 110)
        Me.lblCarpetaDeTrabajo.Name = "lblCarpetaDeTrabajo"
        Me.lblCarpetaDeTrabajo.Size = New System.Drawing.Size(94, 13)
        Me.lblCarpetaDeTrabajo.TabIndex = 16
        Me.lblCarpetaDeTrabajo.Text = "Carpeta de trabajo"
        '
        'gbVersionAgora
        '
        Me.gbVersionAgora.Controls.Add(Me.lblTipoInstalacion)
        Me.gbVersionAgora.Location = New System.Drawing.Point(23, 102)
        Me.gbVersionAgora.Name = "gbVersionAgora"
        Me.gbVersionAgora.Size = New System.Drawing.Size(209, 42)
        Me.gbVersionAgora.TabIndex = 11
        Me.gbVersionAgora.TabStop = False
        Me.gbVersionAgora.Text = "Versión de Ágora"
        '
        'lblTipoInstalacion
        '
        Me.lblTipoInstalacion.Location = New System.Drawing.Point(6, 17)
        Me.lblTipoInstalacion.Name = "lblTipoInstalacion"
        Me.lblTipoInstalacion.Size = New System.Drawing.Size(197, 18)
        Me.lblTipoInstalacion.TabIndex = 12
        Me.lblTipoInstalacion.Text = "Sin datos"
        Me.lblTipoInstalacion.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblSalir
        '
        Me.lblSalir.AutoSize = True
        Me.lblSalir.Location = New System.Drawing.Point(709, 510)
        Me.lblSalir.Name = "lblSalir"
        Me.lblSalir.Size = New System.Drawing.Size(27, 13)
        Me.lblSalir.TabIndex = 20
        Me.lblSalir.Text = "Salir"
        Me.lblSalir.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'label_Salir
        '
        Me.label_Salir.Cursor = System.Windows.Forms.Cursors.Hand
        Me.label_Salir.Image = My.Resources.Resources.Cerrar_44x44
        Me.label_Salir.Location = New System.Drawing.Point(690, 458)
        Me.label_Salir.Name = "label_Salir"
        Me.label_Salir.Size = New System.Drawing.Size(65, 46)
        Me.label_Salir.TabIndex = 10
        Me.label_Salir.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.gbConfigurarAplicaciones)
        Me.Panel1.Controls.Add(Me.lblSalir)
        Me.Panel1.Controls.Add(Me.label_Salir)
        Me.Panel1.Controls.Add(Me.gbVersionAgora)
        Me.Panel1.Location = New System.Drawing.Point(0, 0)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(800, 600)
        Me.Panel1.TabIndex = 80
        '
        'frmAplicaciones
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.White
        Me.ClientSize = New System.Drawing.Size(800, 600)
        Me.Controls.Add(Me.Panel1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.ImeMode = System.Windows.Forms.ImeMode.Off
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmAplicaciones"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Configurar Aplicación"
        Me.gbConfigurarAplicaciones.ResumeLayout(False)
        Me.gbConfigurarAplicaciones.PerformLayout()
        Me.gbModo.ResumeLayout(False)
        Me.gbModo.PerformLayout()
        Me.gbAplicacionContable.ResumeLayout(False)
        Me.gbAplicacionContable.PerformLayout()
        Me.gbVersionAgora.ResumeLayout(False)
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents gbConfigurarAplicaciones As GroupBox
    Friend WithEvents btnRutaAIS As Button
    Friend WithEvents tbCarpetaDeTrabajo As TextBox
    Friend WithEvents lblRutaAis As Label
    Friend WithEvents gbAplicacionContable As GroupBox
    Friend WithEvents rbContasol As RadioButton
    Friend WithEvents rbContaplus As RadioButton
    Friend WithEvents Label10 As Label
    Friend WithEvents Label2 As Label
    Friend WithEvents btnRutaDeTrabajo As Button
    Friend WithEvents tbRutaAis As TextBox
    Friend WithEvents lblCarpetaDeTrabajo As Label
    Friend WithEvents BuscarCarpeta As FolderBrowserDialog
    Friend WithEvents gbVersionAgora As GroupBox
    Friend WithEvents rbA3con As RadioButton
    Friend WithEvents lblSalir As Label
    Friend WithEvents label_Salir As Label
    Friend WithEvents Panel1 As Panel
    Friend WithEvents gbModo As GroupBox
    Friend WithEvents rdMultiplesSociedades As RadioButton
    Friend WithEvents rbSociedadUnica As RadioButton
    Friend WithEvents lblEmpresaContable As Label
    Friend WithEvents lblTipoInstalacion As Label
    Friend WithEvents tbCodigoEmpresa As MaskedTextBox
End Class

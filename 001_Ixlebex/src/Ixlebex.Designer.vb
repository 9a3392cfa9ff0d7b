'''<summary>
'''Clase Principal que visibiliza las opciones de configuración y actuación.
'''</summary>
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Ixlebex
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Ixlebex))
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.btnCambiarFecha = New System.Windows.Forms.Button()
        Me.label_ReiniciarDatos = New System.Windows.Forms.Label()
        Me.lblEmpresas = New System.Windows.Forms.Label()
        Me.label_Empresas = New System.Windows.Forms.Label()
        Me.lblAlmacenes = New System.Windows.Forms.Label()
        Me.label_Almacenes = New System.Windows.Forms.Label()
        Me.PanelEstado = New System.Windows.Forms.Panel()
        Me.label_puntitos = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.logoEnlaceAgora = New System.Windows.Forms.PictureBox()
        Me.lblGeneracion = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.lblUltimoCierre = New System.Windows.Forms.Label()
        Me.label_ultimoCierre = New System.Windows.Forms.Label()
        Me.lblVersionDeAgora = New System.Windows.Forms.Label()
        Me.lblEstadoServicio = New System.Windows.Forms.Label()
        Me.label_EnlaceContable = New System.Windows.Forms.Label()
        Me.lblSalir = New System.Windows.Forms.Label()
        Me.lblGenerar = New System.Windows.Forms.Label()
        Me.lblAcercaDe = New System.Windows.Forms.Label()
        Me.lblLocales = New System.Windows.Forms.Label()
        Me.lblPeriodicidad = New System.Windows.Forms.Label()
        Me.lblCorreo = New System.Windows.Forms.Label()
        Me.lblAplicacion = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.label_AcercaDe = New System.Windows.Forms.Label()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.DtpUltimaFechaTraspasada = New System.Windows.Forms.DateTimePicker()
        Me.label_Salir = New System.Windows.Forms.Label()
        Me.label_UltimaEjecucion = New System.Windows.Forms.Label()
        Me.lblUltimoTraspaso = New System.Windows.Forms.Label()
        Me.label_generar = New System.Windows.Forms.Label()
        Me.label_UltimoTraspaso = New System.Windows.Forms.Label()
        Me.label_VersionDeAgora = New System.Windows.Forms.Label()
        Me.label_EstadoServicio = New System.Windows.Forms.Label()
        Me.label_Locales = New System.Windows.Forms.Label()
        Me.label_Periodicidad = New System.Windows.Forms.Label()
        Me.label_Correo = New System.Windows.Forms.Label()
        Me.label_Aplicacion = New System.Windows.Forms.Label()
        Me.CargaDatos = New System.ComponentModel.BackgroundWorker()
        Me.Apuntes = New System.ComponentModel.BackgroundWorker()
        Me.Panel1.SuspendLayout()
        Me.PanelEstado.SuspendLayout()
        CType(Me.logoEnlaceAgora, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.btnCambiarFecha)
        Me.Panel1.Controls.Add(Me.label_ReiniciarDatos)
        Me.Panel1.Controls.Add(Me.lblEmpresas)
        Me.Panel1.Controls.Add(Me.label_Empresas)
        Me.Panel1.Controls.Add(Me.lblAlmacenes)
        Me.Panel1.Controls.Add(Me.label_Almacenes)
        Me.Panel1.Controls.Add(Me.PanelEstado)
        Me.Panel1.Controls.Add(Me.Label6)
        Me.Panel1.Controls.Add(Me.lblUltimoCierre)
        Me.Panel1.Controls.Add(Me.label_ultimoCierre)
        Me.Panel1.Controls.Add(Me.lblVersionDeAgora)
        Me.Panel1.Controls.Add(Me.lblEstadoServicio)
        Me.Panel1.Controls.Add(Me.label_EnlaceContable)
        Me.Panel1.Controls.Add(Me.lblSalir)
        Me.Panel1.Controls.Add(Me.lblGenerar)
        Me.Panel1.Controls.Add(Me.lblAcercaDe)
        Me.Panel1.Controls.Add(Me.lblLocales)
        Me.Panel1.Controls.Add(Me.lblPeriodicidad)
        Me.Panel1.Controls.Add(Me.lblCorreo)
        Me.Panel1.Controls.Add(Me.lblAplicacion)
        Me.Panel1.Controls.Add(Me.Label4)
        Me.Panel1.Controls.Add(Me.Label3)
        Me.Panel1.Controls.Add(Me.Label2)
        Me.Panel1.Controls.Add(Me.Label1)
        Me.Panel1.Controls.Add(Me.label_AcercaDe)
        Me.Panel1.Controls.Add(Me.PictureBox1)
        Me.Panel1.Controls.Add(Me.DtpUltimaFechaTraspasada)
        Me.Panel1.Controls.Add(Me.label_Salir)
        Me.Panel1.Controls.Add(Me.label_UltimaEjecucion)
        Me.Panel1.Controls.Add(Me.lblUltimoTraspaso)
        Me.Panel1.Controls.Add(Me.label_generar)
        Me.Panel1.Controls.Add(Me.label_UltimoTraspaso)
        Me.Panel1.Controls.Add(Me.label_VersionDeAgora)
        Me.Panel1.Controls.Add(Me.label_EstadoServicio)
        Me.Panel1.Controls.Add(Me.label_Locales)
        Me.Panel1.Controls.Add(Me.label_Periodicidad)
        Me.Panel1.Controls.Add(Me.label_Correo)
        Me.Panel1.Controls.Add(Me.label_Aplicacion)
        Me.Panel1.Location = New System.Drawing.Point(0, 0)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(800, 600)
        Me.Panel1.TabIndex = 0
        Me.Panel1.Visible = False
        '
        'btnCambiarFecha
        '
        Me.btnCambiarFecha.BackColor = System.Drawing.Color.White
        Me.btnCambiarFecha.Location = New System.Drawing.Point(291, 291)
        Me.btnCambiarFecha.Name = "btnCambiarFecha"
        Me.btnCambiarFecha.Size = New System.Drawing.Size(20, 20)
        Me.btnCambiarFecha.TabIndex = 90
        Me.btnCambiarFecha.Text = "C"
        Me.btnCambiarFecha.UseVisualStyleBackColor = False
        '
        'label_ReiniciarDatos
        '
        Me.label_ReiniciarDatos.Cursor = System.Windows.Forms.Cursors.Hand
        Me.label_ReiniciarDatos.Image = My.Resources.Resources.Alarma44x44
        Me.label_ReiniciarDatos.Location = New System.Drawing.Point(697, 23)
        Me.label_ReiniciarDatos.Name = "label_ReiniciarDatos"
        Me.label_ReiniciarDatos.Size = New System.Drawing.Size(65, 52)
        Me.label_ReiniciarDatos.TabIndex = 89
        Me.label_ReiniciarDatos.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.label_ReiniciarDatos.Visible = False
        '
        'lblEmpresas
        '
        Me.lblEmpresas.Location = New System.Drawing.Point(376, 447)
        Me.lblEmpresas.Name = "lblEmpresas"
        Me.lblEmpresas.Size = New System.Drawing.Size(65, 30)
        Me.lblEmpresas.TabIndex = 88
        Me.lblEmpresas.Text = "Empresas" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "contables"
        Me.lblEmpresas.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'label_Empresas
        '
        Me.label_Empresas.Cursor = System.Windows.Forms.Cursors.Hand
        Me.label_Empresas.Image = My.Resources.Resources.Empresas_44x442
        Me.label_Empresas.Location = New System.Drawing.Point(376, 395)
        Me.label_Empresas.Name = "label_Empresas"
        Me.label_Empresas.Size = New System.Drawing.Size(65, 52)
        Me.label_Empresas.TabIndex = 87
        Me.label_Empresas.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        '
        'lblAlmacenes
        '
        Me.lblAlmacenes.Location = New System.Drawing.Point(502, 448)
        Me.lblAlmacenes.Name = "lblAlmacenes"
        Me.lblAlmacenes.Size = New System.Drawing.Size(65, 13)
        Me.lblAlmacenes.TabIndex = 86
        Me.lblAlmacenes.Text = "Compras"
        Me.lblAlmacenes.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'label_Almacenes
        '
        Me.label_Almacenes.Cursor = System.Windows.Forms.Cursors.Hand
        Me.label_Almacenes.Image = My.Resources.Resources.Compras_44x44
        Me.label_Almacenes.Location = New System.Drawing.Point(502, 395)
        Me.label_Almacenes.Name = "label_Almacenes"
        Me.label_Almacenes.Size = New System.Drawing.Size(65, 52)
        Me.label_Almacenes.TabIndex = 85
        Me.label_Almacenes.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        '
        'PanelEstado
        '
        Me.PanelEstado.BackColor = System.Drawing.Color.FromArgb(CType(CType(237, Byte), Integer), CType(CType(19, Byte), Integer), CType(CType(62, Byte), Integer))
        Me.PanelEstado.Controls.Add(Me.label_puntitos)
        Me.PanelEstado.Controls.Add(Me.Label5)
        Me.PanelEstado.Controls.Add(Me.logoEnlaceAgora)
        Me.PanelEstado.Controls.Add(Me.lblGeneracion)
        Me.PanelEstado.Location = New System.Drawing.Point(336, 54)
        Me.PanelEstado.Name = "PanelEstado"
        Me.PanelEstado.Size = New System.Drawing.Size(511, 322)
        Me.PanelEstado.TabIndex = 81
        Me.PanelEstado.Visible = False
        '
        'label_puntitos
        '
        Me.label_puntitos.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.label_puntitos.ForeColor = System.Drawing.Color.White
        Me.label_puntitos.Location = New System.Drawing.Point(328, 150)
        Me.label_puntitos.Name = "label_puntitos"
        Me.label_puntitos.Size = New System.Drawing.Size(166, 28)
        Me.label_puntitos.TabIndex = 55
        Me.label_puntitos.Text = "•......................"
        '
        'Label5
        '
        Me.Label5.BackColor = System.Drawing.Color.FromArgb(CType(CType(237, Byte), Integer), CType(CType(19, Byte), Integer), CType(CType(62, Byte), Integer))
        Me.Label5.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Label5.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label5.ForeColor = System.Drawing.Color.White
        Me.Label5.Location = New System.Drawing.Point(202, 284)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(292, 30)
        Me.Label5.TabIndex = 54
        Me.Label5.Text = "Ágora Enlace contable 3.5     Acme Soluciones Informáticas"
        Me.Label5.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'logoEnlaceAgora
        '
        Me.logoEnlaceAgora.Image = My.Resources.Resources._3_7_enlace_contable_122
        Me.logoEnlaceAgora.Location = New System.Drawing.Point(49, 118)
        Me.logoEnlaceAgora.Name = "logoEnlaceAgora"
        Me.logoEnlaceAgora.Size = New System.Drawing.Size(273, 71)
        Me.logoEnlaceAgora.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.logoEnlaceAgora.TabIndex = 53
        Me.logoEnlaceAgora.TabStop = False
        '
        'lblGeneracion
        '
        Me.lblGeneracion.BackColor = System.Drawing.Color.FromArgb(CType(CType(237, Byte), Integer), CType(CType(19, Byte), Integer), CType(CType(62, Byte), Integer))
        Me.lblGeneracion.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.lblGeneracion.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblGeneracion.ForeColor = System.Drawing.Color.White
        Me.lblGeneracion.Location = New System.Drawing.Point(329, 178)
        Me.lblGeneracion.Name = "lblGeneracion"
        Me.lblGeneracion.Size = New System.Drawing.Size(162, 50)
        Me.lblGeneracion.TabIndex = 52
        Me.lblGeneracion.Text = "Generando ..."
        '
        'Label6
        '
        Me.Label6.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Label6.Location = New System.Drawing.Point(162, 269)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(15, 15)
        Me.Label6.TabIndex = 84
        '
        'lblUltimoCierre
        '
        Me.lblUltimoCierre.AutoSize = True
        Me.lblUltimoCierre.Location = New System.Drawing.Point(187, 270)
        Me.lblUltimoCierre.Name = "lblUltimoCierre"
        Me.lblUltimoCierre.Size = New System.Drawing.Size(61, 13)
        Me.lblUltimoCierre.TabIndex = 83
        Me.lblUltimoCierre.Text = "01-01-2000"
        '
        'label_ultimoCierre
        '
        Me.label_ultimoCierre.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.label_ultimoCierre.Location = New System.Drawing.Point(12, 269)
        Me.label_ultimoCierre.Name = "label_ultimoCierre"
        Me.label_ultimoCierre.Size = New System.Drawing.Size(145, 15)
        Me.label_ultimoCierre.TabIndex = 82
        Me.label_ultimoCierre.Text = "Último cierre de sistema"
        Me.label_ultimoCierre.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblVersionDeAgora
        '
        Me.lblVersionDeAgora.AutoSize = True
        Me.lblVersionDeAgora.Location = New System.Drawing.Point(187, 228)
        Me.lblVersionDeAgora.Name = "lblVersionDeAgora"
        Me.lblVersionDeAgora.Size = New System.Drawing.Size(31, 13)
        Me.lblVersionDeAgora.TabIndex = 80
        Me.lblVersionDeAgora.Text = "4.7.1"
        '
        'lblEstadoServicio
        '
        Me.lblEstadoServicio.AutoSize = True
        Me.lblEstadoServicio.Location = New System.Drawing.Point(187, 208)
        Me.lblEstadoServicio.Name = "lblEstadoServicio"
        Me.lblEstadoServicio.Size = New System.Drawing.Size(50, 13)
        Me.lblEstadoServicio.TabIndex = 79
        Me.lblEstadoServicio.Text = "Detenido"
        '
        'label_EnlaceContable
        '
        Me.label_EnlaceContable.AutoSize = True
        Me.label_EnlaceContable.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.label_EnlaceContable.ForeColor = System.Drawing.Color.Gray
        Me.label_EnlaceContable.Location = New System.Drawing.Point(489, 324)
        Me.label_EnlaceContable.Name = "label_EnlaceContable"
        Me.label_EnlaceContable.Size = New System.Drawing.Size(144, 24)
        Me.label_EnlaceContable.TabIndex = 78
        Me.label_EnlaceContable.Text = "enlace contable"
        '
        'lblSalir
        '
        Me.lblSalir.Location = New System.Drawing.Point(697, 448)
        Me.lblSalir.Name = "lblSalir"
        Me.lblSalir.Size = New System.Drawing.Size(65, 13)
        Me.lblSalir.TabIndex = 77
        Me.lblSalir.Text = "Salir"
        Me.lblSalir.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'lblGenerar
        '
        Me.lblGenerar.Location = New System.Drawing.Point(632, 448)
        Me.lblGenerar.Name = "lblGenerar"
        Me.lblGenerar.Size = New System.Drawing.Size(65, 13)
        Me.lblGenerar.TabIndex = 76
        Me.lblGenerar.Text = "Generar"
        Me.lblGenerar.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'lblAcercaDe
        '
        Me.lblAcercaDe.Location = New System.Drawing.Point(567, 448)
        Me.lblAcercaDe.Name = "lblAcercaDe"
        Me.lblAcercaDe.Size = New System.Drawing.Size(65, 13)
        Me.lblAcercaDe.TabIndex = 75
        Me.lblAcercaDe.Text = "Acerca de"
        Me.lblAcercaDe.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'lblLocales
        '
        Me.lblLocales.Location = New System.Drawing.Point(437, 448)
        Me.lblLocales.Name = "lblLocales"
        Me.lblLocales.Size = New System.Drawing.Size(65, 13)
        Me.lblLocales.TabIndex = 73
        Me.lblLocales.Text = "Ventas"
        Me.lblLocales.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'lblPeriodicidad
        '
        Me.lblPeriodicidad.Location = New System.Drawing.Point(307, 448)
        Me.lblPeriodicidad.Name = "lblPeriodicidad"
        Me.lblPeriodicidad.Size = New System.Drawing.Size(65, 13)
        Me.lblPeriodicidad.TabIndex = 72
        Me.lblPeriodicidad.Text = "Periodicidad"
        Me.lblPeriodicidad.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'lblCorreo
        '
        Me.lblCorreo.Location = New System.Drawing.Point(242, 448)
        Me.lblCorreo.Name = "lblCorreo"
        Me.lblCorreo.Size = New System.Drawing.Size(65, 13)
        Me.lblCorreo.TabIndex = 71
        Me.lblCorreo.Text = "Correo"
        Me.lblCorreo.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'lblAplicacion
        '
        Me.lblAplicacion.Location = New System.Drawing.Point(177, 448)
        Me.lblAplicacion.Name = "lblAplicacion"
        Me.lblAplicacion.Size = New System.Drawing.Size(65, 13)
        Me.lblAplicacion.TabIndex = 70
        Me.lblAplicacion.Text = "Aplicacion"
        Me.lblAplicacion.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'Label4
        '
        Me.Label4.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Label4.Location = New System.Drawing.Point(162, 294)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(15, 15)
        Me.Label4.TabIndex = 69
        '
        'Label3
        '
        Me.Label3.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Label3.Location = New System.Drawing.Point(162, 248)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(15, 15)
        Me.Label3.TabIndex = 68
        '
        'Label2
        '
        Me.Label2.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Label2.Location = New System.Drawing.Point(162, 227)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(15, 15)
        Me.Label2.TabIndex = 67
        '
        'Label1
        '
        Me.Label1.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Label1.Location = New System.Drawing.Point(162, 207)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(15, 15)
        Me.Label1.TabIndex = 66
        '
        'label_AcercaDe
        '
        Me.label_AcercaDe.Cursor = System.Windows.Forms.Cursors.Hand
        Me.label_AcercaDe.Image = My.Resources.Resources.Ayuda_44x44
        Me.label_AcercaDe.Location = New System.Drawing.Point(567, 395)
        Me.label_AcercaDe.Name = "label_AcercaDe"
        Me.label_AcercaDe.Size = New System.Drawing.Size(65, 52)
        Me.label_AcercaDe.TabIndex = 65
        Me.label_AcercaDe.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        '
        'PictureBox1
        '
        Me.PictureBox1.Image = CType(resources.GetObject("PictureBox1.Image"), System.Drawing.Image)
        Me.PictureBox1.Location = New System.Drawing.Point(336, 190)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(337, 121)
        Me.PictureBox1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.PictureBox1.TabIndex = 64
        Me.PictureBox1.TabStop = False
        '
        'DtpUltimaFechaTraspasada
        '
        Me.DtpUltimaFechaTraspasada.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.DtpUltimaFechaTraspasada.Location = New System.Drawing.Point(187, 291)
        Me.DtpUltimaFechaTraspasada.Name = "DtpUltimaFechaTraspasada"
        Me.DtpUltimaFechaTraspasada.Size = New System.Drawing.Size(100, 20)
        Me.DtpUltimaFechaTraspasada.TabIndex = 3
        Me.DtpUltimaFechaTraspasada.TabStop = False
        Me.DtpUltimaFechaTraspasada.Value = New Date(1980, 1, 1, 0, 0, 0, 0)
        '
        'label_Salir
        '
        Me.label_Salir.Cursor = System.Windows.Forms.Cursors.Hand
        Me.label_Salir.Image = My.Resources.Resources.Cerrar_44x44
        Me.label_Salir.Location = New System.Drawing.Point(697, 395)
        Me.label_Salir.Name = "label_Salir"
        Me.label_Salir.Size = New System.Drawing.Size(65, 52)
        Me.label_Salir.TabIndex = 63
        Me.label_Salir.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        '
        'label_UltimaEjecucion
        '
        Me.label_UltimaEjecucion.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.label_UltimaEjecucion.Location = New System.Drawing.Point(12, 294)
        Me.label_UltimaEjecucion.Name = "label_UltimaEjecucion"
        Me.label_UltimaEjecucion.Size = New System.Drawing.Size(145, 15)
        Me.label_UltimaEjecucion.TabIndex = 39
        Me.label_UltimaEjecucion.Text = "Última fecha traspasada "
        Me.label_UltimaEjecucion.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblUltimoTraspaso
        '
        Me.lblUltimoTraspaso.AutoSize = True
        Me.lblUltimoTraspaso.Location = New System.Drawing.Point(187, 249)
        Me.lblUltimoTraspaso.Name = "lblUltimoTraspaso"
        Me.lblUltimoTraspaso.Size = New System.Drawing.Size(61, 13)
        Me.lblUltimoTraspaso.TabIndex = 42
        Me.lblUltimoTraspaso.Text = "01-01-2000"
        '
        'label_generar
        '
        Me.label_generar.Cursor = System.Windows.Forms.Cursors.Hand
        Me.label_generar.Image = My.Resources.Resources.Play_44x44
        Me.label_generar.Location = New System.Drawing.Point(632, 395)
        Me.label_generar.Name = "label_generar"
        Me.label_generar.Size = New System.Drawing.Size(65, 52)
        Me.label_generar.TabIndex = 62
        Me.label_generar.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        '
        'label_UltimoTraspaso
        '
        Me.label_UltimoTraspaso.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.label_UltimoTraspaso.Location = New System.Drawing.Point(12, 248)
        Me.label_UltimoTraspaso.Name = "label_UltimoTraspaso"
        Me.label_UltimoTraspaso.Size = New System.Drawing.Size(145, 15)
        Me.label_UltimoTraspaso.TabIndex = 41
        Me.label_UltimoTraspaso.Text = "Último traspaso"
        Me.label_UltimoTraspaso.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'label_VersionDeAgora
        '
        Me.label_VersionDeAgora.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.label_VersionDeAgora.Location = New System.Drawing.Point(12, 227)
        Me.label_VersionDeAgora.Name = "label_VersionDeAgora"
        Me.label_VersionDeAgora.Size = New System.Drawing.Size(145, 15)
        Me.label_VersionDeAgora.TabIndex = 61
        Me.label_VersionDeAgora.Text = "Version de Ágora"
        Me.label_VersionDeAgora.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'label_EstadoServicio
        '
        Me.label_EstadoServicio.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.label_EstadoServicio.Location = New System.Drawing.Point(12, 207)
        Me.label_EstadoServicio.Name = "label_EstadoServicio"
        Me.label_EstadoServicio.Size = New System.Drawing.Size(145, 15)
        Me.label_EstadoServicio.TabIndex = 60
        Me.label_EstadoServicio.Text = "Servicio "
        Me.label_EstadoServicio.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'label_Locales
        '
        Me.label_Locales.Cursor = System.Windows.Forms.Cursors.Hand
        Me.label_Locales.Image = My.Resources.Resources.Ventas_44x44
        Me.label_Locales.Location = New System.Drawing.Point(437, 395)
        Me.label_Locales.Name = "label_Locales"
        Me.label_Locales.Size = New System.Drawing.Size(65, 52)
        Me.label_Locales.TabIndex = 57
        Me.label_Locales.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        '
        'label_Periodicidad
        '
        Me.label_Periodicidad.Cursor = System.Windows.Forms.Cursors.Hand
        Me.label_Periodicidad.Image = My.Resources.Resources.Calendario_44x441
        Me.label_Periodicidad.Location = New System.Drawing.Point(307, 395)
        Me.label_Periodicidad.Name = "label_Periodicidad"
        Me.label_Periodicidad.Size = New System.Drawing.Size(65, 52)
        Me.label_Periodicidad.TabIndex = 56
        Me.label_Periodicidad.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        '
        'label_Correo
        '
        Me.label_Correo.Cursor = System.Windows.Forms.Cursors.Hand
        Me.label_Correo.Image = My.Resources.Resources.Correo_44x44
        Me.label_Correo.Location = New System.Drawing.Point(242, 395)
        Me.label_Correo.Name = "label_Correo"
        Me.label_Correo.Size = New System.Drawing.Size(65, 52)
        Me.label_Correo.TabIndex = 55
        Me.label_Correo.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        '
        'label_Aplicacion
        '
        Me.label_Aplicacion.Cursor = System.Windows.Forms.Cursors.Hand
        Me.label_Aplicacion.Image = My.Resources.Resources.Administracion_44x44
        Me.label_Aplicacion.Location = New System.Drawing.Point(177, 395)
        Me.label_Aplicacion.Name = "label_Aplicacion"
        Me.label_Aplicacion.Size = New System.Drawing.Size(65, 52)
        Me.label_Aplicacion.TabIndex = 54
        Me.label_Aplicacion.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        '
        'CargaDatos
        '
        Me.CargaDatos.WorkerSupportsCancellation = True
        '
        'Ixlebex
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.ClientSize = New System.Drawing.Size(805, 600)
        Me.Controls.Add(Me.Panel1)
        Me.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ForeColor = System.Drawing.Color.Black
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "Ixlebex"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Ágora - Consola de enlace contable"
        Me.TransparencyKey = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.PanelEstado.ResumeLayout(False)
        CType(Me.logoEnlaceAgora, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents label_Salir As System.Windows.Forms.Label
    Friend WithEvents label_generar As System.Windows.Forms.Label
    Friend WithEvents label_VersionDeAgora As System.Windows.Forms.Label
    Friend WithEvents label_EstadoServicio As System.Windows.Forms.Label
    Friend WithEvents label_Locales As System.Windows.Forms.Label
    Friend WithEvents label_Periodicidad As System.Windows.Forms.Label
    Friend WithEvents label_Correo As System.Windows.Forms.Label
    Friend WithEvents label_Aplicacion As System.Windows.Forms.Label
    Friend WithEvents DtpUltimaFechaTraspasada As System.Windows.Forms.DateTimePicker
    Friend WithEvents lblUltimoTraspaso As System.Windows.Forms.Label
    Friend WithEvents label_UltimoTraspaso As System.Windows.Forms.Label
    Friend WithEvents label_UltimaEjecucion As System.Windows.Forms.Label
    Friend WithEvents lblGeneracion As System.Windows.Forms.Label
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents label_AcercaDe As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents lblSalir As System.Windows.Forms.Label
    Friend WithEvents lblGenerar As System.Windows.Forms.Label
    Friend WithEvents lblAcercaDe As System.Windows.Forms.Label
    Friend WithEvents lblLocales As System.Windows.Forms.Label
    Friend WithEvents lblPeriodicidad As System.Windows.Forms.Label
    Friend WithEvents lblCorreo As System.Windows.Forms.Label
    Friend WithEvents lblAplicacion As System.Windows.Forms.Label
    Friend WithEvents label_EnlaceContable As System.Windows.Forms.Label
    Friend WithEvents lblEstadoServicio As System.Windows.Forms.Label
    Friend WithEvents lblVersionDeAgora As System.Windows.Forms.Label
    Friend WithEvents PanelEstado As System.Windows.Forms.Panel
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents logoEnlaceAgora As System.Windows.Forms.PictureBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents lblUltimoCierre As System.Windows.Forms.Label
    Friend WithEvents label_ultimoCierre As System.Windows.Forms.Label
    Friend WithEvents label_puntitos As System.Windows.Forms.Label
    Friend WithEvents Apuntes As System.ComponentModel.BackgroundWorker
    Public WithEvents CargaDatos As System.ComponentModel.BackgroundWorker
    Friend WithEvents lblAlmacenes As Label
    Friend WithEvents label_Almacenes As Label
    Friend WithEvents label_Empresas As Label
    Friend WithEvents lblEmpresas As Label
    Friend WithEvents label_ReiniciarDatos As Label
    Friend WithEvents btnCambiarFecha As Button
End Class

''' <summary>
''' Edits the accounting-link settings: the accounting program, single- or multi-company mode, the
''' install folder, the working folder and the single company code. The form loads from MySettings
''' and reads the install type. Each step then shows or checks values in the controls. Some handlers
''' write to MySettings at once: the program choice and the install folder when it loses focus. On
''' exit, VerificaDatosAplicaciones must pass before GuardaConfiguracionAplicaciones copies the
''' controls into MySettings, and only then is the config file written and the form closed.
''' </summary>
Public Class frmAplicaciones
    ''' <summary>
    ''' Install path as loaded from settings; set only when a saved path existed, so on a first run
    ''' it stays Nothing and the restart warning never fires.
    ''' </summary>
    Private rutaAisInicio As String
    Private Sub frmAplicaciones_Load(sender As Object, e As EventArgs) Handles Me.Load
        ' An unknown stored program falls back to Contaplus; an unknown company mode leaves both
        ' company options unchecked.
        Select Case MySettings.AplicacionContable
            Case AplicacionContable.Contaplus
                rbContaplus.Checked = True
            Case AplicacionContable.Contasol
                rbContasol.Checked = True
            Case AplicacionContable.A3con
                rbA3con.Checked = True
            Case Else
                rbContaplus.Checked = True
        End Select
        Select Case MySettings.ModoSociedad
            Case Modo.SociedadUnica
                rbSociedadUnica.Checked = True
            Case Modo.MultiplesSociedades
                rdMultiplesSociedades.Checked = True
        End Select
        If MySettings.RutaAis = "" Then
            tbRutaAis.Text = Application.StartupPath
        Else
            tbRutaAis.Text = MySettings.RutaAis
            ' Remembered so a later change of install folder can be detected and the restart
            ' warning shown.
            rutaAisInicio = tbRutaAis.Text
        End If
        ' Runs after the path box is filled because it tests that path and may force
        ' single-company mode.
        LeeDatosInstalacion()
        If MySettings.CarpetaDeTrabajo = "" Then
            tbCarpetaDeTrabajo.Text = "C:\Enlace contable"
        Else
            tbCarpetaDeTrabajo.Text = MySettings.CarpetaDeTrabajo
        End If
        tbCodigoEmpresa.Text = MySettings.CodigoEmpresaUnico & ""
    End Sub

    Private Sub btnRutaAIS_Click(sender As Object, e As EventArgs) Handles btnRutaAIS.Click
        BuscarCarpeta.SelectedPath = tbRutaAis.Text
        BuscarCarpeta.ShowDialog()
        tbRutaAis.Text = BuscarCarpeta.SelectedPath
        LeeDatosInstalacion()
    End Sub
    Private Sub btnRutaDeTrabajo_Click(sender As Object, e As EventArgs) Handles btnRutaDeTrabajo.Click
        BuscarCarpeta.SelectedPath = tbCarpetaDeTrabajo.Text
        BuscarCarpeta.ShowDialog()
        tbCarpetaDeTrabajo.Text = BuscarCarpeta.SelectedPath
    End Sub

    ''' <summary>
    ''' These three handlers write the program choice into MySettings as soon as it is picked,
    ''' before any validation or save.
    ''' </summary>
    Private Sub rbContasol_CheckedChanged(sender As Object, e As EventArgs) Handles rbContasol.CheckedChanged
        If rbContasol.Checked Then
            MySettings.AplicacionContable = AplicacionContable.Contasol
        End If
    End Sub
    Private Sub rbContaplus_CheckedChanged(sender As Object, e As EventArgs) Handles rbContaplus.CheckedChanged
        If rbContaplus.Checked Then
            MySettings.AplicacionContable = AplicacionContable.Contaplus
        End If
    End Sub
    Private Sub rbA3con_CheckedChanged(sender As Object, e As EventArgs) Handles rbA3con.CheckedChanged
        If rbA3con.Checked Then
            MySettings.AplicacionContable = AplicacionContable.A3con
        End If
    End Sub

    ''' <summary>
    ''' Copies every control into MySettings; the file is written separately by the caller.
    ''' </summary>
    Private Sub GuardaConfiguracionAplicaciones()
        If rbContaplus.Checked Then
            MySettings.AplicacionContable = AplicacionContable.Contaplus
        ElseIf rbContasol.Checked Then
            MySettings.AplicacionContable = AplicacionContable.Contasol
        ElseIf rbA3con.Checked Then
            MySettings.AplicacionContable = AplicacionContable.A3con
        Else
            ' Reached only when none of the three program options is checked.
            MySettings.AplicacionContable = AplicacionContable.SaecData
        End If

        If rbSociedadUnica.Checked Then
            MySettings.ModoSociedad = Modo.SociedadUnica
        Else
            MySettings.ModoSociedad = Modo.MultiplesSociedades
        End If
        MySettings.RutaAis = tbRutaAis.Text
        MySettings.CarpetaDeTrabajo = tbCarpetaDeTrabajo.Text
        MySettings.CodigoEmpresaUnico = tbCodigoEmpresa.Text

        ' Single-company mode collapses the company table to one entry whose id is the typed code,
        ' e.g. code "00012" gives NumeroDeEmpresas = 1 and ConfiguracionEmpresas(0).IdEmpresa =
        ' "00012".
        If MySettings.ModoSociedad = Modo.SociedadUnica Then
            NumeroDeEmpresas = 1
            ConfiguracionEmpresas(0).IdEmpresa = MySettings.CodigoEmpresaUnico
        End If
    End Sub
    Private Function VerificaDatosAplicaciones() As Boolean
        Dim datosCorrectos As Boolean
        datosCorrectos = True
        ' Checks run in order and stop at the first failure, which turns its label crimson and
        ' focuses its box; only the install-type and company-code failures show a message.
        If ControlLicencias.LeeTipoDeInstalacion(tbRutaAis.Text) = InstalacionTipo.ninguna Then
            MsgBox("La ruta indicada no se corresponde con una instalación de Ágora", MsgBoxStyle.Critical + MsgBoxStyle.OkOnly, "¡Atención!")
            lblRutaAis.ForeColor = Color.Crimson
            tbRutaAis.Select()
            Return False
        ElseIf Not IO.Directory.Exists(tbRutaAis.Text) Then
            lblRutaAis.ForeColor = Color.Crimson
            tbRutaAis.Select()
            Return False
        ElseIf Not IO.Directory.Exists(tbCarpetaDeTrabajo.Text) Then
            lblCarpetaDeTrabajo.ForeColor = Color.Crimson
            datosCorrectos = False
            tbCarpetaDeTrabajo.Select()
            Return False
        ElseIf rbSociedadUnica.Checked And (tbCodigoEmpresa.Text = "") Then
            MsgBox("Debe indicar el código de la empresa contable")
            datosCorrectos = False
            lblEmpresaContable.ForeColor = Color.Crimson
            tbCodigoEmpresa.Select()
            Return False
        Else
            ' Reached only when all four checks pass, so the result is True.
            Return datosCorrectos
        End If
    End Function
    ''' <summary>
    ''' Validates the working folder when the box loses focus and offers to create it if it is
    ''' missing; a failed creation reports the exception message.
    ''' </summary>
    Private Sub tbCarpetaDeTrabajo_LostFocus(sender As Object, e As EventArgs) Handles tbCarpetaDeTrabajo.LostFocus
        lblCarpetaDeTrabajo.ForeColor = Color.Black
        If tbCarpetaDeTrabajo.Text = "" Then
            lblCarpetaDeTrabajo.ForeColor = Color.Crimson
            MsgBox("La carpeta de trabajo no puede quedar en blanco", MsgBoxStyle.Critical)
            tbCarpetaDeTrabajo.Select()
        ElseIf Not IO.Directory.Exists(tbCarpetaDeTrabajo.Text) Then
            lblCarpetaDeTrabajo.ForeColor = Color.Crimson
            If MsgBox("La carpeta " & tbCarpetaDeTrabajo.Text & "No existe. ¿Desea crearla?", MsgBoxStyle.OkCancel) = MsgBoxResult.Ok Then
                Try
                    My.Computer.FileSystem.CreateDirectory(tbCarpetaDeTrabajo.Text)
                Catch ex As Exception
                    MsgBox("No se pudo crear la carpeta " & tbCarpetaDeTrabajo.Text & ". " & ex.Message, MsgBoxStyle.Critical)
                    tbCarpetaDeTrabajo.Select()
                End Try
            Else
                tbCarpetaDeTrabajo.Select()
            End If
        End If
        ' Resets the label after any message, so the crimson colour shows only while a message box
        ' is open.
        lblCarpetaDeTrabajo.ForeColor = Color.Black
    End Sub
    ''' <summary>
    ''' Validates the install folder on leaving the box, then saves it to MySettings and rereads
    ''' install data whether or not it passed.
    ''' </summary>
    Private Sub tbRutaAis_LostFocus(sender As Object, e As EventArgs) Handles tbRutaAis.LostFocus
        lblRutaAis.ForeColor = Color.Black
        If tbRutaAis.Text = "" Then
            lblRutaAis.ForeColor = Color.Crimson
            MsgBox("La carpeta de la ruta de instalación de Ágora no puede quedar en blanco", MsgBoxStyle.Critical)
            tbRutaAis.Select()
        ElseIf Not IO.Directory.Exists(tbRutaAis.Text) Then
            lblRutaAis.ForeColor = Color.Crimson
            MsgBox("La carpeta " & tbRutaAis.Text & "No existe.", MsgBoxStyle.Critical)
            tbRutaAis.Select()
        End If
        ' Warns only when a saved path existed at load and the text now differs from it.
        If rutaAisInicio <> tbRutaAis.Text And rutaAisInicio <> "" Then
            MsgBox("Deberá reiniciar la aplicación para que los cambios surtan efecto", MsgBoxStyle.Critical, "¡Atención!")
        End If
        MySettings.RutaAis = tbRutaAis.Text
        LeeDatosInstalacion()
        lblRutaAis.ForeColor = Color.Black
    End Sub

    Private Sub label_Salir_Click(sender As Object, e As EventArgs) Handles label_Salir.Click
        ' Nothing is saved or closed while any check fails, so the user stays on the form.
        If Not VerificaDatosAplicaciones() Then Exit Sub

        GuardaConfiguracionAplicaciones()
        ' Must follow GuardaConfiguracionAplicaciones so the written file holds the new values.
        GuardaConfiguracion(Application.StartupPath + "\Garnonor.config.xml")
        Close()
    End Sub

    Private Sub rdMultiplesSociedades_CheckedChanged(sender As Object,
        e As EventArgs) Handles rdMultiplesSociedades.CheckedChanged
        ' The company code box is editable only in single-company mode; both handlers keep that
        ' rule whichever option fires.
        tbCodigoEmpresa.Enabled = Not rdMultiplesSociedades.Checked
    End Sub

    Private Sub rbSociedadUnica_CheckedChanged(sender As Object,
                                               e As EventArgs) Handles rbSociedadUnica.CheckedChanged
        tbCodigoEmpresa.Enabled = rbSociedadUnica.Checked
    End Sub
    ''' <summary>
    ''' The path is only tested for being an install. The type and version shown come from
    ''' MySettings. The label is replaced, and given its version prefix, only when the path is an
    ''' install; otherwise it is left as it was.
    ''' </summary>
    Private Sub LeeDatosInstalacion()
        'ruta AIS
        If Not ControlLicencias.LeeTipoDeInstalacion(tbRutaAis.Text) = InstalacionTipo.ninguna Then
            ' A standalone install forces single-company mode and disables the multi-company
            ' option, so the user cannot pick it.
            If MySettings.TipoInstalacion = InstalacionTipo.Standalone Then
                rbSociedadUnica.Checked = True
                rdMultiplesSociedades.Enabled = False
                tbCodigoEmpresa.Enabled = True
                lblTipoInstalacion.Text = " Independiente"
            Else
                rdMultiplesSociedades.Enabled = True
                lblTipoInstalacion.Text = " Centralizada"
            End If
        Else
            ' On a non-install path the company options and the label are left untouched.
            Return
        End If
        ' A version other than these two leaves the label as " Independiente" or " Centralizada";
        ' e.g. Retail with Standalone gives "Agora Retail Independiente".
        If MySettings.VersionAgora = VersionAgora.Retail Then
            lblTipoInstalacion.Text = "Agora Retail" + lblTipoInstalacion.Text
        ElseIf MySettings.VersionAgora = VersionAgora.Restauracion Then
            lblTipoInstalacion.Text = "Agora Restaurant" + lblTipoInstalacion.Text
        End If
    End Sub

    Private Sub tbCodigoEmpresa_LostFocus(sender As Object, e As EventArgs) Handles tbCodigoEmpresa.LostFocus
        tbCodigoEmpresa.ForeColor = Color.Black
    End Sub

    Private Sub tbCodigoEmpresa_GotFocus(sender As Object, e As EventArgs) Handles tbCodigoEmpresa.GotFocus
        ' Bajo Mono asignar Mask borra el texto: se repone el código que había.
        Dim Codigo As String = tbCodigoEmpresa.Text
        ' The mask is chosen each time the box takes focus, so switching program changes it: A3con
        ' takes five required digits, the others five required letters or digits.
        If rbA3con.Checked Then
            tbCodigoEmpresa.Mask = "00000"
        Else
            tbCodigoEmpresa.Mask = "AAAAA"
        End If
        ' Restoring the saved text after setting the mask keeps the existing code visible.
        tbCodigoEmpresa.Text = Codigo
    End Sub
End Class

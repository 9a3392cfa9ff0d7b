' Lets the user edit outgoing SMTP mail settings held in MySettings, validate them, save them or
' send a test message. The load handler fills the form from MySettings. ComprobarDatosCorreo
' checks the fields before either action. Closing the form copies the fields into MySettings and
' writes the config file. The test button copies the same fields into MySettings and sends a
' message through Correo without writing the file.
Imports System.Windows.Forms
Imports MailKit.Net.Smtp
Imports MailKit
Imports MimeKit

Public Class FrmCorreo
    ''' <summary>
    ''' Appending an empty string turns a Nothing setting into "", so each text box gets a string;
    ''' the SSL box takes the stored flag directly.
    ''' </summary>
    Private Sub FrmCorreo_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        mtbCuentaEnvio.Text = MySettings.CuentaEnvio & ""
        mtbUsuario.Text = MySettings.Usuario & ""
        mtbContrasena.Text = MySettings.Contraseña & ""
        mtbServidor.Text = MySettings.Servidor & ""
        mtbPuerto.Text = MySettings.Puerto & ""
        mtbCorreo.Text = MySettings.Correo & ""
        mtbAsunto.Text = MySettings.Asunto & ""
        cbSSL.Checked = MySettings.SSl
    End Sub
    ''' <summary>
    ''' Runs all six checks without stopping early, so every invalid field's label turns crimson at
    ''' once and each valid one goes back to black. It returns True only if all six pass. The
    ''' subject is not checked, and the port only has to be non-empty.
    ''' </summary>
    Private Function ComprobarDatosCorreo() As Boolean
        Dim Ok As Boolean = True

        If Correo.IsValidEmail(mtbCuentaEnvio.Text) = False Then
            lblCuentaDeEnvio.ForeColor = Color.Crimson
            Ok = False
        Else
            lblCuentaDeEnvio.ForeColor = Color.Black
        End If
        If mtbUsuario.Text = "" Then
            lblUsuario.ForeColor = Color.Crimson
            Ok = False
        Else
            lblUsuario.ForeColor = Color.Black
        End If
        If mtbContrasena.Text = "" Then
            lblContrasena.ForeColor = Color.Crimson
            Ok = False
        Else
            lblContrasena.ForeColor = Color.Black
        End If
        If mtbServidor.Text = "" Then
            lblServidorSMTP.ForeColor = Color.Crimson
            Ok = False
        Else
            lblServidorSMTP.ForeColor = Color.Black
        End If
        If mtbPuerto.Text = "" Then
            lblPuerto.ForeColor = Color.Crimson
            Ok = False
        Else
            lblPuerto.ForeColor = Color.Black
        End If
        If Correo.IsValidEmail(mtbCorreo.Text) = False Then
            lblCorreoDestino.ForeColor = Color.Crimson
            Ok = False
        Else
            lblCorreoDestino.ForeColor = Color.Black
        End If

        Return Ok
    End Function
    Private Sub label_Salir_Click(sender As Object, e As EventArgs) Handles label_Salir.Click
        ' With invalid input, Yes closes the form and No leaves it open; either way nothing is
        ' saved.
        If ComprobarDatosCorreo() = False Then
            If MsgBox("Hay errores en la configuración. ¿Desea salir sin grabar?",
                       MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then
                Me.Close()
            End If

            Exit Sub
        End If

        ' With valid input the fields go into MySettings and are written to the config file in the
        ' startup folder before the form closes.
        MySettings.CuentaEnvio = mtbCuentaEnvio.Text
        MySettings.Usuario = mtbUsuario.Text
        MySettings.Contraseña = mtbContrasena.Text
        MySettings.Servidor = mtbServidor.Text
        MySettings.Puerto = mtbPuerto.Text
        MySettings.Correo = mtbCorreo.Text
        MySettings.Asunto = mtbAsunto.Text
        MySettings.SSl = cbSSL.Checked

        Configuraciones.GuardaConfiguracion(Application.StartupPath + "\Garnonor.config.xml")

        Me.Close()

    End Sub

    Private Sub label_Correo_Click(sender As Object, e As EventArgs) Handles label_Correo.Click
        If ComprobarDatosCorreo() = False Then
            Exit Sub
        End If

        ' The values reach MySettings in memory here, but this handler does not write the config
        ' file.
        MySettings.CuentaEnvio = mtbCuentaEnvio.Text
        MySettings.Usuario = mtbUsuario.Text
        MySettings.Contraseña = mtbContrasena.Text
        MySettings.Servidor = mtbServidor.Text
        MySettings.Puerto = mtbPuerto.Text
        MySettings.Correo = mtbCorreo.Text
        MySettings.Asunto = mtbAsunto.Text
        MySettings.SSl = cbSSL.Checked

        lblEnvio.Visible = True
        ' Refresh repaints the label at once, so it is visible while the send call blocks this
        ' handler.
        lblEnvio.Refresh()

        Dim Resultado As Boolean = Correo.Enviar_Correo("Mensaje de Prueba",
            "Mensaje de Prueba", False)
        ' A False result shows no message from this handler.
        If Resultado = True Then
            MsgBox("Correo enviado correctamente", MsgBoxStyle.Information)
        End If

        lblEnvio.Visible = False
    End Sub
End Class

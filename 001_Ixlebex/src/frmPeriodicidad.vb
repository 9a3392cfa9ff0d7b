''' <summary>
''' Lets the user choose a sending periodicity and a sending time, both kept in the shared
''' Declaraciones.MySettings. On show, the radio buttons and time picker are loaded from those
''' settings, and each radio button writes its choice back once checked. A picked time only updates
''' the label; clicking the exit label parses that text into HoraEnvio, saves the configuration file
''' and closes the form.
''' </summary>
Public Class frmPeriodicidad

    ''' <summary>
    ''' Fires on both check and uncheck, so only the newly checked button writes and the setting
    ''' follows the latest choice.
    ''' </summary>
    Private Sub rbDiaria_CheckedChanged(sender As Object, e As EventArgs) Handles rbDiaria.CheckedChanged
        If rbDiaria.Checked = True Then
            Declaraciones.MySettings.Periodicidad = Periodicidad.Diaria
        End If
    End Sub

    Private Sub rbSemanal_CheckedChanged(sender As Object, e As EventArgs) Handles rbSemanal.CheckedChanged
        If rbSemanal.Checked = True Then
            Declaraciones.MySettings.Periodicidad = Periodicidad.Semanal
        End If
    End Sub

    Private Sub rbMensual_CheckedChanged(sender As Object, e As EventArgs) Handles rbMensual.CheckedChanged
        If rbMensual.Checked = True Then
            Declaraciones.MySettings.Periodicidad = Periodicidad.Mensual
        End If
    End Sub

    Private Sub rbTrimestral_CheckedChanged(sender As Object, e As EventArgs) Handles rbTrimestral.CheckedChanged
        If rbTrimestral.Checked = True Then
            Declaraciones.MySettings.Periodicidad = Periodicidad.Trimestral
        End If
    End Sub

    Private Sub frmPeriodicidad_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        Select Case Declaraciones.MySettings.Periodicidad
            Case Periodicidad.Diaria
                rbDiaria.Checked = True
            Case Periodicidad.Semanal
                rbSemanal.Checked = True
            Case Periodicidad.Mensual
                rbMensual.Checked = True
            Case Periodicidad.Trimestral
                rbTrimestral.Checked = True
            ' An unrecognised stored value falls back to Diaria, and checking it fires
            ' rbDiaria_CheckedChanged, which overwrites the setting with Diaria.
            Case Else
                rbDiaria.Checked = True
        End Select
        lblHoraEnvio.Text = CStr(Declaraciones.MySettings.HoraEnvio)
        ' Keeps only hour and minute on a fixed day, e.g. 14:05:30 becomes "01/01/2019 14:5:00",
        ' so seconds are dropped.
        Dim nuevahorainicio As Date = CDate("01/01/2019" & " " & Declaraciones.MySettings.HoraEnvio.Hour & ":" & Declaraciones.MySettings.HoraEnvio.Minute & ":00")
        dtpHoraEnvio.Value = nuevahorainicio
    End Sub

    Private Sub label_Salir_Click(sender As Object, e As EventArgs) Handles label_Salir.Click
        If rbDiaria.Checked = True Then
            Declaraciones.MySettings.Periodicidad = Periodicidad.Diaria
        ElseIf rbSemanal.Checked = True Then
            Declaraciones.MySettings.Periodicidad = Periodicidad.Semanal
        ElseIf rbMensual.Checked = True Then
            Declaraciones.MySettings.Periodicidad = Periodicidad.Mensual
        Else
            Declaraciones.MySettings.Periodicidad = Periodicidad.Trimestral
        End If
        Declaraciones.MySettings.HoraEnvio = CDate(lblHoraEnvio.Text)
        Configuraciones.GuardaConfiguracion(Application.StartupPath + "\Garnonor.config.xml")
        Me.Close()
    End Sub

    Private Sub label_aceptar_Click(sender As Object, e As EventArgs) Handles label_aceptar.Click
        ' Zero-pads to HH:mm, e.g. 9:05 gives "09:05"; HoraEnvio itself changes only on exit.
        lblHoraEnvio.Text = dtpHoraEnvio.Value.Hour.ToString.PadLeft(2, "0"c) & ":" & dtpHoraEnvio.Value.Minute.ToString.PadLeft(2, "0"c)
        PanelCambiaHora.Visible = False
    End Sub

    Private Sub lblHoraEnvio_Click(sender As Object, e As EventArgs) Handles lblHoraEnvio.Click
        PanelCambiaHora.Visible = True
    End Sub
End Class

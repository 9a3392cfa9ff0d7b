' Drives the main window of the accounting link: when shown, it stops the external Windows
' service, runs a background load, and loops through setup dialogs until that load reports no
' error. The load covers configuration, server version, first sale, last close and licence. Long
' work runs on two BackgroundWorkers (CargaDatos and Apuntes). Proceso blocks the UI thread in a
' polling loop until a RunWorkerCompleted handler sets AcaboElProceso. The workers return their
' outcome only through the shared EstadoDeError and Mensaje values, which the UI thread reads
' after Proceso returns. Leaving through label_Salir_Click saves both XML files and starts the
' service again.
Imports System.ServiceProcess

Public Class Ixlebex
    ''' <summary>
    ''' Set from VerificaLicencia at the end of the load worker, and lowered to ModoDemo in the
    ''' Shown handler when the first sale is recent; label_generar_Click checks it before
    ''' generating.
    ''' </summary>
    Dim EstadoLicencia As ControlLicencia
    ''' <summary>
    ''' This is the only signal the wait loop in Proceso watches. Proceso sets it False before each
    ''' run, and only the two RunWorkerCompleted handlers set it True.
    ''' </summary>
    Dim AcaboElProceso As Boolean = False
    ''' <summary>
    ''' Written by the load worker and read by EstadoDelServidor to paint the status label; the
    ''' click handler's EstadoServidor call does not update it.
    ''' </summary>
    Dim Estado As ServiceProcess.ServiceControllerStatus
    Dim ReleaseAgora As FileVersionInfo
    ''' <summary>
    ''' Zero means no error. The load worker writes it, and the Do loop in the Shown handler decides
    ''' on it once Proceso returns.
    ''' </summary>
    Private EstadoDeError As Errores
    ''' <summary>
    ''' Both dates are kept as the strings frmRangoFechas returns and converted with CDate inside
    ''' Apuntes_DoWork, so they must parse in the current culture.
    ''' </summary>
    Private DesdeFecha As String
    Private HastaFecha As String
    ''' <summary>
    ''' No member is zero, because zero in EstadoDeError means success.
    ''' </summary>
    Private Enum Errores
        NoExisteConfig = 1
        NoSeGuardoConfiguracion = 2
        FicheroConfigDañado = 3
        CarpetaAgoraErronea = 4
        NoFuncionaServicioIntegracion = 5
        ServicioParado = 6
        FicheroCuentasNoexiste = 7
        FicheroCuentasDañado = 8
        NoHayTickets = 9
        NoHayCierres = 10
    End Enum
    ''' <summary>
    ''' Chooses which BackgroundWorker Proceso starts.
    ''' </summary>
    Private Enum TipoProceso
        Carga = 1
        Apuntes = 2
    End Enum

    Private Sub Ixlebex_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
        Dim pantalla = Screen.PrimaryScreen
        Me.StartPosition = FormStartPosition.CenterScreen
        Dim fichero As String

        ' The general configuration sits next to the executable; the same path is saved again on
        ' exit.
        fichero = System.Windows.Forms.Application.StartupPath & "\Garnonor.config.xml"
        ' Holds an account-file error after EstadoDeError is reset to zero, so the loop can end
        ' and the warning can be shown once the form is painted.
        Dim ErrorFicheroCuentas As Errores
        ' The Garnonor service is stopped while the console is open and started again in
        ' label_Salir_Click. A failure here is only logged.
        Try
            Dim ServiceControllerCierre As New ServiceProcess.ServiceController With {
                .ServiceName = "Garnonor"
            }
            ServiceControllerCierre.Stop()
        Catch ex As Exception
            Call Errores_Log(ex.ToString)
        End Try
        ' Each pass reruns the whole load. Branches that repair configuration through dialogs
        ' leave EstadoDeError non-zero, so the load runs again. Fatal branches close the form and
        ' End the process. The no-sales and no-close branches leave the loop with the error still
        ' set, and the account-file branches clear it to zero.
        Do
            EstadoDeError = 0
            Call Proceso(TipoProceso.Carga)
            Call EstadoServidor()
            ' Paints the service status from the Estado value the worker stored; the returned
            ' value of the line above is discarded.
            Call EstadoDelServidor()
            If EstadoDeError = Errores.NoExisteConfig Then
                MsgBox("No existe el fichero de configuración." & fichero)
                frmAplicaciones.ShowDialog()
                FrmCorreo.ShowDialog()
                frmPeriodicidad.ShowDialog()
                ' In single-company mode, entry 0 is preloaded with CodigoEmpresaUnico before its
                ' dialog opens.
                If MySettings.ModoSociedad = Modo.MultiplesSociedades Then
                    frmEmpresas.ShowDialog()
                Else
                    Dim FormEmpresa As New frmDatosEmpresa With {
                        .Empresa = 0
                    }
                    ConfiguracionEmpresas(FormEmpresa.Empresa).IdEmpresa = MySettings.CodigoEmpresaUnico
                    FormEmpresa.ShowDialog()
                End If
                ' End terminates at once, so label_Salir_Click never runs and this code does not
                ' restart the service it stopped.
                If Not GuardaConfiguracion(fichero) Then
                    MsgBox("No se pudo guardar la configuración. Verifique que tiene permisos de escritura en la carpeta de instalación")
                    Me.Close()
                    End
                End If
                ' If the account settings cannot be read, the locales dialog opens so they can be
                ' entered before the next pass.
                If Not LeeConfiguracionDeCuentas(fichero) Then
                    frmLocales.ShowDialog()
                End If
            ElseIf EstadoDeError = Errores.FicheroConfigDañado Then
                MsgBox("El fichero de configuración está dañado. " & fichero)
                frmAplicaciones.ShowDialog()
                FrmCorreo.ShowDialog()
                frmPeriodicidad.ShowDialog()
                If MySettings.ModoSociedad = Modo.MultiplesSociedades Then
                    frmEmpresas.ShowDialog()
                Else
                    Dim FormEmpresa As New frmDatosEmpresa With {
                        .Empresa = 0
                    }
                    ConfiguracionEmpresas(FormEmpresa.Empresa).IdEmpresa = MySettings.CodigoEmpresaUnico
                    FormEmpresa.ShowDialog()
                End If
                If Not GuardaConfiguracion(fichero) Then
                    MsgBox("No se pudo guardar la configuración. Verifique que tiene permisos de escritura en la carpeta de instalación")
                    Me.Close()
                    End
                End If
            ElseIf EstadoDeError = Errores.CarpetaAgoraErronea Then
                ' Answering yes reopens the folder dialog, and the next pass reads the server
                ' version from the new path.
                If MsgBox("La carpeta indicada no es donde está instalado Ágora. ¿Desea modificarla?",
                        vbYesNo) = vbYes Then
                    Call frmAplicaciones.ShowDialog()
                Else
                    MsgBox("Si no indica la carpeta de instalación de Ágora no podemos seguir")
                    Me.Close()
                    End
                End If
            ElseIf EstadoDeError = Errores.NoFuncionaServicioIntegracion Then
                MsgBox("Verifique el estado del servicio de integración")
                Me.Close()
                End
            ElseIf EstadoDeError = Errores.ServicioParado Then
                MessageBox.Show("Errores al acceder a la Base de datos")
                Me.Close()
                End
            ElseIf EstadoDeError = Errores.NoHayTickets Then
                MessageBox.Show("No hay ventas en Ágora", "Atencion", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Exit Do
            ElseIf EstadoDeError = Errores.NoHayCierres Then
                MessageBox.Show("Si no hay cierres en Ágora" & vbCrLf & "no se puede hacer el enlace", "Atencion", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Exit Do
            ElseIf EstadoDeError = Errores.FicheroCuentasNoexiste Then
                ' Clearing EstadoDeError ends the loop. ReiniciarDatos makes the end of this
                ' handler disable generation and show the reset option.
                ErrorFicheroCuentas = EstadoDeError
                EstadoDeError = 0
                ReiniciarDatos = True
            ElseIf EstadoDeError = Errores.FicheroCuentasDañado Then
                ErrorFicheroCuentas = EstadoDeError
                EstadoDeError = 0
                ReiniciarDatos = True
            End If
        Loop Until EstadoDeError = 0
        ' Mostramos versión y tipo de Aqora
        lblVersionDeAgora.Text = ReleaseAgora.ProductVersion
        ' A first-sale date not later than 1/1/1990 is treated as not loaded, and the picker
        ' limits are left alone.
        If FechaPrimerTicket > #1/1/1990# Then
            ' The worker marks "no close" by a last-close date one day before the first sale. For
            ' example, first sale 10 March and last close 9 March means no close exists.
            If FechaDelUltimoCierre = FechaPrimerTicket.AddDays(-1) Then
                lblUltimoCierre.Text = "No hay ningún cierre"
                DtpUltimaFechaTraspasada.Enabled = True
                DtpUltimaFechaTraspasada.Enabled = True
            Else
                lblUltimoCierre.Text = FechaDelUltimoCierre
                ' MinDate is set first. When the last close is earlier than the first sale,
                ' MaxDate falls back to the first sale, so the range never ends before it starts.
                DtpUltimaFechaTraspasada.MinDate = FechaPrimerTicket
                If FechaDelUltimoCierre >= DtpUltimaFechaTraspasada.MinDate Then
                    DtpUltimaFechaTraspasada.MaxDate = FechaDelUltimoCierre
                Else
                    DtpUltimaFechaTraspasada.MaxDate = FechaPrimerTicket
                End If
            End If
        End If

        ' Demo mode starts when the first sale is 30 days old or less. For example, a first sale
        ' 20 days ago gives 20 <= 30. A licence already in LicenciaOk keeps that state.
        If DateDiff(DateInterval.Day, FechaPrimerTicket, Now.Date) <= 30 Then
            ModoDemo = True
            If EstadoLicencia <> ControlLicencia.LicenciaOk Then EstadoLicencia = ControlLicencia.ModoDemo
        End If

        If EstadoLicencia <> ControlLicencia.LicenciaOk And EstadoLicencia <> ControlLicencia.ModoDemo Then
            label_generar.Enabled = True
            lblGeneracion.Enabled = True
            GenerarPermitido = True
        Else
            label_generar.Enabled = True
            lblGeneracion.Enabled = True
            GenerarPermitido = True
        End If

        lblUltimoTraspaso.Text = MySettings.UltimaEjecucion
        Try
            ' A stored date before 1/1/2018 counts as never set, and the picker starts at the
            ' first sale. A stored date outside the picker range is clamped to MaxDate.
            If MySettings.UltimaFechaTraspasada < #1/1/2018# Then
                DtpUltimaFechaTraspasada.Value = FechaPrimerTicket
            ElseIf MySettings.UltimaFechaTraspasada >= DtpUltimaFechaTraspasada.MinDate And MySettings.UltimaFechaTraspasada <= DtpUltimaFechaTraspasada.MaxDate Then
                DtpUltimaFechaTraspasada.Value = MySettings.UltimaFechaTraspasada
            Else
                DtpUltimaFechaTraspasada.Value = DtpUltimaFechaTraspasada.MaxDate
            End If
        Catch ex As Exception

        End Try

        Panel1.Visible = True
        Me.BackColor = Color.White
        ' The caption depends on the installation type.
        If MySettings.TipoInstalacion = InstalacionTipo.Hub Then label_EnlaceContable.Text = "enlace contable acms" Else label_EnlaceContable.Text = "enlace contable"
        Me.Refresh()
        ' These warnings appear only after the form is visible, because the loop cleared the error
        ' that would otherwise have repeated the load.
        If ErrorFicheroCuentas = Errores.FicheroCuentasNoexiste Then
            MsgBox("No existe el fichero de configuración de cuentas. Debe realizar la configuración de cuentas")
        ElseIf ErrorFicheroCuentas = Errores.FicheroCuentasDañado Then
            MsgBox("El fichero de configuración está dañado. Debe realizar la configuración de cuentas")
        End If
        ' With data to reset, both generate controls are disabled and only the reset option is
        ' offered.
        If ReiniciarDatos Then
            lblGenerar.Enabled = False
            label_generar.Enabled = False
            label_ReiniciarDatos.Visible = True
        End If
    End Sub

    ''' <summary>
    ''' Starts the service and queries its status, but the result is not stored, so the status label
    ''' is not repainted here.
    ''' </summary>
    Private Sub lblEstadoServidor_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lblEstadoServicio.Click
        Call IniciarServicio()
        Call EstadoServidor()
    End Sub

    ''' <summary>
    ''' If the service cannot be queried, the exception is logged and the enum's default of zero is
    ''' returned. Zero matches no ServiceControllerStatus member, so EstadoDelServidor leaves the
    ''' labels unchanged.
    ''' </summary>
    Private Function EstadoServidor() As ServiceProcess.ServiceControllerStatus
        Dim Estado As ServiceProcess.ServiceControllerStatus
        Try
            Dim ServiceControllerCierre As New ServiceProcess.ServiceController With {.ServiceName = "Garnonor"}
            Estado = ServiceControllerCierre.Status
        Catch ex As Exception
            Call Errores_Log(ex.ToString)
        End Try
        Return Estado

    End Function

    ''' <summary>
    ''' Each settings dialog is created fresh per click and disposed after it closes.
    ''' </summary>
    Private Sub label_Aplicacion_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles label_Aplicacion.Click
        Dim Form As New frmAplicaciones
        Form.ShowDialog()
        Form.Dispose()
    End Sub

    Private Sub label_Correo_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles label_Correo.Click
        Dim Form As New FrmCorreo
        Form.ShowDialog()
        Form.Dispose()
    End Sub

    Private Sub label_Periodicidad_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles label_Periodicidad.Click
        Dim Form As New frmPeriodicidad
        Form.ShowDialog()
        Form.Dispose()
    End Sub

    Private Sub label_Ventas_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles label_Locales.Click
        Dim NuevoForm As frmLocales
        ' With no company configured, the company dialog opens first. The accounts dialog still
        ' opens afterwards, whatever the user did.
        If NumeroDeEmpresas = 0 Then
            MsgBox("Debe configurar la empresa antes que las cuentas")
            ' This choice depends on TipoInstalacion, while label_Empresas_Click decides on
            ' ModoSociedad.
            If MySettings.TipoInstalacion = InstalacionTipo.Hub Then
                Dim Form As New frmEmpresas
                Form.ShowDialog()
                Form.Dispose()
            Else
                Dim Form As New frmDatosEmpresa With {
                .Empresa = 0
            }
                Form.ShowDialog()
                Form.Dispose()
            End If
        End If
        If MySettings.TipoInstalacion = InstalacionTipo.Hub Then
            NuevoForm = New frmLocales
            NuevoForm.ShowDialog()
            NuevoForm.Dispose()
        Else
            ' Outside a hub installation, the accounts of local 0 are edited directly.
            Dim Form As New frmCuentasLocal With {
                .local = 0
            }
            Form.ShowDialog()
            Form.Dispose()
        End If
    End Sub

    Private Sub label_AcercaDe_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles label_AcercaDe.Click
        Dim Form As New frmLicencia With {
            .EstadoLicencia = EstadoLicencia
        }
        Form.ShowDialog()
        Form.Dispose()
    End Sub


    Private Sub label_generar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles label_generar.Click

        ' This also catches the "no close" marker, since first sale minus one day is earlier than
        ' the first sale.
        If FechaDelUltimoCierre < FechaPrimerTicket Then
            MsgBox("No se pueden generar apuntes si no hay ningún cierre del sistema en Ágora")
            Return
        End If

        If EstadoLicencia = ControlLicencia.LicenciaOk Or EstadoLicencia = ControlLicencia.ModoDemo Then

            Dim form As frmRangoFechas
            AcaboElProceso = False
            ' The configuration path is built from the entry assembly's folder.
            Dim config As String = (IO.Path.GetDirectoryName(System.Reflection.Assembly.GetEntryAssembly.Location)) + "\Garnonor.config.xml"

            form = New frmRangoFechas()
            form.ShowDialog()
            If form.Aceptar Then
                BorrarFicheros = form.BorrarFicheros
                DesdeFecha = form.DesdeFecha
                HastaFecha = form.HastaFecha
                Mensaje = "Generando apuntes. Espere"
                ' Proceso returns only after the Apuntes worker completes, so the settings below
                ' are updated after generation has finished.
                Call Proceso(TipoProceso.Apuntes)
                MsgBox("Proceso concluido", MsgBoxStyle.Information)
                MySettings.UltimaEjecucion = Today
                ' The end date string from the dialog becomes the stored last transferred date and
                ' is saved to the configuration at once.
                MySettings.UltimaFechaTraspasada = form.HastaFecha
                GuardaConfiguracion(config)
                DtpUltimaFechaTraspasada.Value = MySettings.UltimaFechaTraspasada
                ' Drops the entry list built by Apuntes_DoWork; the worker creates a new list on
                ' each run.
                Asientos = Nothing
            End If
            form.Dispose()

        Else
            ' Each licence failure gets its own message; any other state is shown by its numeric
            ' value.
            Select Case EstadoLicencia
                Case ControlLicencia.ErrorAlLeerElFichero
                    MsgBox("El fichero de licencia está dañado. Póngase en contacto con el Servicio técnico")
                Case ControlLicencia.NoExisteElFichero
                    MsgBox("El fichero de licencia no existe. Póngase en contacto con el Servicio técnico")
                Case ControlLicencia.NoCoincideLaFirma
                    MsgBox("No coinciden las firmas. Póngase en contacto con el Servicio técnico")
                Case ControlLicencia.NoCoincideLaMaquina
                    MsgBox("No coinciden la máquinas. Póngase en contacto con el Servicio técnico")
                Case Else
                    MsgBox("Licencia en estado " & CStr(EstadoLicencia))
            End Select
            label_generar.Enabled = True
            lblGenerar.Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' Saves the account file and then the general file, starts the service stopped at startup, and
    ''' ends the process.
    ''' </summary>
    Private Sub label_Salir_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles label_Salir.Click

        GuardaConfiguracionDeCuentas(Application.StartupPath & "\Garnonor.accounts.xml")
        GuardaConfiguracion(Application.StartupPath & "\Garnonor.config.xml")
        ' Levantamos el servidor
        Try
            Dim ServiceControllerCierre As New ServiceProcess.ServiceController With {.ServiceName = "Garnonor"}
            ServiceControllerCierre.Start()
        Catch ex As Exception
            Call Errores_Log(ex.ToString)
        End Try
        Me.Close()
        End
    End Sub

    Private Sub PanelEstado_Click(sender As Object, e As EventArgs) Handles PanelEstado.Click
        PanelEstado.Visible = False
    End Sub
    ''' <summary>
    ''' Starts the chosen worker and keeps the caller waiting in a loop that sleeps 80 ms per turn.
    ''' Application.DoEvents pumps messages so the form repaints and the worker's
    ''' RunWorkerCompleted, which is raised on the UI thread, can run and set AcaboElProceso.
    ''' Without that pumping, the loop would not end.
    ''' </summary>
    Private Sub Proceso(Tipo As TipoProceso)
        ' The animation resumes from wherever the bullet was left by the previous run.
        Dim pos As Integer = label_puntitos.Text.IndexOf("•")

        CargaDatos.WorkerSupportsCancellation = True
        Apuntes.WorkerSupportsCancellation = True
        AcaboElProceso = False

        Me.UseWaitCursor = True
        PanelEstado.Parent = Me
        ' The status panel is taken out of Panel1 and put on the form at a fixed point, then
        ' returned to Panel1 when the wait ends.
        PanelEstado.Location = New Point(145, 139)
        PanelEstado.BringToFront()
        PanelEstado.Visible = True
        PanelEstado.Refresh()
        ' Disabling Panel1 keeps clicks handled during DoEvents from starting another action while
        ' the worker runs.
        Panel1.Enabled = False

        Select Case Tipo
            Case TipoProceso.Carga
                CargaDatos.RunWorkerAsync()
            Case TipoProceso.Apuntes
                Apuntes.RunWorkerAsync()
        End Select

        Do
            System.Threading.Thread.Sleep(80)
            If MySettings.TipoInstalacion = InstalacionTipo.Hub Then
                logoEnlaceAgora.Image = My.Resources._3_7_enlace_contable_1221
            Else
                logoEnlaceAgora.Image = My.Resources._3_7_enlace_contable_122
            End If
            lblGeneracion.Text = Mensaje
            pos = pos + 1
            ' Moves the bullet one place to the right. For a five-character label and pos 2, this
            ' gives one dot, the bullet, then three dots (".•..."). When pos reaches 5, the bullet
            ' is last, and pos wraps to 0 so the next turn puts it first.
            label_puntitos.Text = StrDup(pos - 1, ".") & "•" & StrDup(label_puntitos.Text.Length - (pos), ".")
            If (pos = label_puntitos.Text.Length) Then
                pos = 0
            End If
            lblGeneracion.Refresh()
            PanelEstado.Refresh()
            Me.Refresh()
            Application.DoEvents()
        Loop Until AcaboElProceso
        PanelEstado.Visible = False
        PanelEstado.Parent = Panel1
        Panel1.Enabled = True
        Me.UseWaitCursor = False

    End Sub

    ''' <summary>
    ''' A new entry list is built for each run. The e-mail is sent only when ProcesaFechas returns a
    ''' count above zero for the chosen range.
    ''' </summary>
    Private Sub Apuntes_DoWork(sender As Object, e As System.ComponentModel.DoWorkEventArgs) Handles Apuntes.DoWork
        Asientos = New List(Of Apuntes)
        If ProcesaFechas(CDate(DesdeFecha), CDate(HastaFecha), False) > 0 Then
            If Enviar_Correo(MySettings.Asunto, "Enlace contable desde: " & DesdeFecha & " hasta: " & HastaFecha, True) Then
                LineaLog("Correo enviado a " & MySettings.Correo)
            Else
                MsgBox("Error al enviar el correo.", MsgBoxStyle.Critical)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Both completion handlers only raise the flag. e.Error is not examined, so a failed worker
    ''' still ends the wait.
    ''' </summary>
    Private Sub Apuntes_RunWorkerCompleted(sender As Object, e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles Apuntes.RunWorkerCompleted
        AcaboElProceso = True
    End Sub
    Private Sub CargaDatos_RunWorkerCompleted(sender As Object, e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles CargaDatos.RunWorkerCompleted
        AcaboElProceso = True
    End Sub
    ''' <summary>
    ''' The load steps run in a fixed order, and each later step runs only while EstadoDeError is
    ''' still zero, so the first failure normally decides the outcome.
    ''' </summary>
    Private Sub CargarDatos_DoWork(sender As Object, e As System.ComponentModel.DoWorkEventArgs) Handles CargaDatos.DoWork
        Dim ficheroconfiguracion As String
        EstadoDeError = 0
        Mensaje = "Leyendo la configuración general"
        ficheroconfiguracion = System.Windows.Forms.Application.StartupPath & "\Garnonor.config.xml"
        If Not My.Computer.FileSystem.FileExists(ficheroconfiguracion) Then
            EstadoDeError = Errores.NoExisteConfig
        ElseIf Not LeeConfiguracion(ficheroconfiguracion) Then
            EstadoDeError = Errores.FicheroConfigDañado
        End If

        ' The service status is read even when the configuration failed, so EstadoDelServidor can
        ' still paint it.
        Mensaje = "Verificando servicio"
        Estado = EstadoServidor()
        If EstadoDeError = 0 Then
            Try
                ReleaseAgora = FileVersionInfo.GetVersionInfo(MySettings.RutaAis & "\AgoraServer.exe")
                ' The version dots are removed and the rest is read as an integer, so "4.1.23"
                ' gives 4123. A missing file or non-numeric text lands in the Catch and marks the
                ' folder as wrong.
                CompilacionAgora = CInt(ReleaseAgora.ProductVersion.Replace(".", ""))
            Catch ex As Exception
                Call Errores_Log(ex.ToString)
                EstadoDeError = Errores.CarpetaAgoraErronea
            End Try
        End If

        ' This text is replaced on the next line before the UI can show it.
        Mensaje = "Conectando con el servidor de SQL"
        If EstadoDeError = 0 Then
            Mensaje = "Leyendo datos generales de Ágora"
            If Not GeneraDatosGenerales() Then
                EstadoDeError = Errores.NoFuncionaServicioIntegracion
            End If
        End If

        If EstadoDeError = 0 Then
            Mensaje = "Leyendo la configuración de cuentas"
            ficheroconfiguracion = System.Windows.Forms.Application.StartupPath & "\Garnonor.accounts.xml"
            If Not My.Computer.FileSystem.FileExists(ficheroconfiguracion) Then
                EstadoDeError = Errores.FicheroCuentasNoexiste
            ElseIf Not LeeConfiguracionDeCuentas(ficheroconfiguracion) Then
                EstadoDeError = Errores.FicheroCuentasDañado
            End If
        End If

        If EstadoDeError = 0 Then
            If Not LeePrimerTicket() Then
                EstadoDeError = Errores.ServicioParado
            End If
            ' A first sale dated today is read as "no sales", and this overwrites ServicioParado
            ' if LeePrimerTicket also failed.
            If FechaPrimerTicket = Now.Date Then
                EstadoDeError = Errores.NoHayTickets
            End If
        End If

        ' Runs whatever the error state is, and its result is not checked.
        LeePrimeraCompra() 'Non afecta ás cousas que ocorran no Enlace

        If EstadoDeError = 0 Then
            If Not LeeUltimoCierre() Then
                EstadoDeError = Errores.ServicioParado
            End If
            ' A last close one day before the first sale is the "no close" marker, and it
            ' overwrites a failure of LeeUltimoCierre.
            If FechaDelUltimoCierre = FechaPrimerTicket.AddDays(-1) Then
                EstadoDeError = Errores.NoHayCierres
            End If
        End If
        Mensaje = "Verificando Licencia"
        ' The licence is checked last and always, even when earlier steps failed.
        EstadoLicencia = VerificaLicencia()

    End Sub

    ''' <summary>
    ''' Only the Running state enables the generate controls; every other listed state disables them
    ''' and shows the label in crimson.
    ''' </summary>
    Private Sub EstadoDelServidor()
        Select Case Me.Estado
            Case ServiceProcess.ServiceControllerStatus.Paused
                lblEstadoServicio.Text = "Paused"
                lblEstadoServicio.ForeColor = Color.Crimson
                label_generar.Enabled = False : lblGenerar.Enabled = False
            Case ServiceProcess.ServiceControllerStatus.PausePending
                lblEstadoServicio.Text = "Paused pending"
                lblEstadoServicio.ForeColor = Color.Crimson
                label_generar.Enabled = False : lblGenerar.Enabled = False
            Case ServiceProcess.ServiceControllerStatus.ContinuePending
                lblEstadoServicio.Text = "Continue Pending"
                lblEstadoServicio.ForeColor = Color.Crimson
                label_generar.Enabled = False : lblGenerar.Enabled = False
            Case ServiceProcess.ServiceControllerStatus.Running
                lblEstadoServicio.Text = "Iniciado"
                lblEstadoServicio.ForeColor = Color.Green
                label_generar.Enabled = True : lblGenerar.Enabled = True
            Case ServiceProcess.ServiceControllerStatus.StartPending
                lblEstadoServicio.Text = "Start pending"
                lblEstadoServicio.ForeColor = Color.Crimson
                label_generar.Enabled = False : lblGenerar.Enabled = False
            Case ServiceProcess.ServiceControllerStatus.Stopped
                lblEstadoServicio.Text = "Paused"
                lblEstadoServicio.ForeColor = Color.Crimson
                label_generar.Enabled = False : lblGenerar.Enabled = False
            Case ServiceProcess.ServiceControllerStatus.StopPending
                lblEstadoServicio.Text = "Stop pending"
                lblEstadoServicio.ForeColor = Color.Crimson
                label_generar.Enabled = False : lblGenerar.Enabled = False
        End Select
    End Sub

    ''' <summary>
    ''' Same order as the locales handler: company setup when none exists, then the warehouse
    ''' accounts dialog, or warehouse 0 directly outside a hub installation.
    ''' </summary>
    Private Sub label_Almacenes_Click(sender As Object, e As EventArgs) Handles label_Almacenes.Click

        If NumeroDeEmpresas = 0 Then
            MsgBox("Debe configurar la empresa antes que las cuentas")
            If MySettings.TipoInstalacion = InstalacionTipo.Hub Then
                Dim Form As New frmEmpresas
                Form.ShowDialog()
                Form.Dispose()
            Else
                Dim Form As New frmDatosEmpresa With {
                    .Empresa = 0
                }
                Form.ShowDialog()
                Form.Dispose()
            End If
        End If

        If MySettings.TipoInstalacion = InstalacionTipo.Hub Then
                Dim Form As New frmAlmacenes
                Form.ShowDialog()
                Form.Dispose()
        Else
            Dim Form As New frmCuentasAlmacen With {
                    .Almacen = 0
                }
            Form.ShowDialog()
            Form.Dispose()
        End If
    End Sub

    Private Sub label_Empresas_Click(sender As Object, e As EventArgs) Handles label_Empresas.Click
        If MySettings.ModoSociedad = Modo.MultiplesSociedades Then
            Dim Form As New frmEmpresas
            Form.ShowDialog()
            Form.Dispose()
        Else
            Dim Form As New frmDatosEmpresa With {
                .Empresa = 0
            }
            ' The single-company code is filled in only while entry 0 has no IdEmpresa, so an
            ' existing value is kept.
            If ConfiguracionEmpresas(Form.Empresa).IdEmpresa = "" Then
                ConfiguracionEmpresas(Form.Empresa).IdEmpresa = MySettings.CodigoEmpresaUnico
            End If
            Form.ShowDialog()
            Form.Dispose()
        End If
    End Sub

    Private Sub btnCambiarFecha_Click(sender As Object, e As EventArgs) Handles btnCambiarFecha.Click
        ' A last-close date equal to DateTime's default means the load never set it, and the
        ' picker value is not stored.
        If FechaDelUltimoCierre <> #1/1/0001# Then
            ' A date after the last close is rejected and reset to that close, except when the
            ' close is the "no close" marker.
            If DtpUltimaFechaTraspasada.Value.Date > FechaDelUltimoCierre And FechaDelUltimoCierre <> FechaPrimerTicket.AddDays(-1) Then
                MsgBox("La última fecha traspasada no puede ser mayor" & vbCrLf & "que la del último cierre del sistema en Ágora", MsgBoxStyle.Critical)
                DtpUltimaFechaTraspasada.Value = FechaDelUltimoCierre
                Return
            End If
            MySettings.UltimaFechaTraspasada = DtpUltimaFechaTraspasada.Value
        End If
    End Sub
End Class

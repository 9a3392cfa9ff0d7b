Imports System.Timers
Imports System.IO

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Public Class Garnonor
    Inherits System.ServiceProcess.ServiceBase

    ''' <summary>
    ''' Shared because the Shared event handlers use it.
    ''' </summary>
    Private Shared WithEvents Temporizador As System.Timers.Timer
    Private Shared WithEvents Watcher As New System.IO.FileSystemWatcher
    Protected ModeDebug As Boolean
    Public Sub New()
        MyBase.New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add initialization code after the call to InitializeComponent

    End Sub

    'UserService reemplaza a Dispose y limpia la lista de los
    'componentes de este UserService.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    ' Punto de entrada principal del proceso
    <MTAThread()>
    <System.Diagnostics.DebuggerNonUserCode()>
    Public Shared Sub Main()
        System.ServiceProcess.ServiceBase.Run(New System.ServiceProcess.ServiceBase() {New Garnonor})
    End Sub

    'Requerido por el Diseñador de componentes
    Private components As System.ComponentModel.IContainer

    ' NOTA: El Diseñador de componentes requiere el siguiente procedimiento
    ' Se puede modificar usando el Diseñador de componentes.  
    ' No lo modifique con el editor de código.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()

        ' 
        ' Garnonor
        ' 
        Me.ServiceName = "Garnonor"

    End Sub

    Protected Overrides Sub OnStart(ByVal args() As String)
        ' Agregue el código aquí para iniciar el servicio. Un método Start() debe establecer
        ' en ejecución las configuraciones para que el servicio funcione.

        Dim ficheroConfiguracion As String
        ficheroConfiguracion = Path.GetDirectoryName(Reflection.Assembly.GetEntryAssembly.Location) & "\Garnonor.config.xml"
        LineaLog("Servicio iniciado")

        ' A bad or missing configuration is only logged. The service keeps running, and the timer
        ' still starts.
        If Not LeeConfiguracion(ficheroConfiguracion) Then
            LineaLog("Fichero de Configuración erroneo o falta")
        End If

        'Aquí le indicamos el tiempo que pasará desde que se ejecuta el método OnStart
        'hasta comenzar a ejecutar el evento OnTimedEvent
        Temporizador = New Timers.Timer
        ' Ticks every 10 s in debug and every 60 s otherwise. HoraEnvio is therefore met within
        ' one interval.
        If ModoDebug Then
            Temporizador.Interval = 10000
        Else
            Temporizador.Interval = 60000
        End If
        Temporizador.Enabled = True
        'Aquí añadimos el evento que se ejecucará
        AddHandler Temporizador.Elapsed, AddressOf OnTimedEvent

        Watcher.Path = Path.GetDirectoryName(Reflection.Assembly.GetEntryAssembly.Location)
        ' Only writes are watched. Renames and creations raise no reload.
        Watcher.NotifyFilter = NotifyFilters.LastWrite
        ' This matches Garnonor.config.xml and Garnonor.accounts.xml, but any match reloads only
        ' Garnonor.config.xml.
        Watcher.Filter = "Garnonor.*.xml"
        AddHandler Watcher.Changed, AddressOf CambioConfiguracion
        Watcher.EnableRaisingEvents = True
    End Sub

    Protected Overrides Sub OnStop()
        ' Agregue el código aquí para realizar cualquier anulación necesaria para detener el servicio.

        LineaLog("Servicio detenido")

        Temporizador.Close()

        ' Removed on every stop if present.
        If File.Exists(Path.GetDirectoryName(Reflection.Assembly.GetEntryAssembly.Location) & "\Garnonor.ok") Then
            File.Delete(Path.GetDirectoryName(Reflection.Assembly.GetEntryAssembly.Location) & "\Garnonor.ok")
        End If
    End Sub

    ''' <summary>
    ''' This reloads the general data and the account mapping before every generation. Failures are
    ''' logged, and the run goes on.
    ''' </summary>
    Private Shared Sub ConfigurarServicio()
        If Not GeneraDatosGenerales() Then
            LineaLog("Error al leer datos generales")
        End If

        'Cargamos la configuración de las cuentas proporcionadas por la Gestoras.
        If Not LeeConfiguracionDeCuentas(Path.GetDirectoryName(Reflection.Assembly.GetEntryAssembly.Location) & "\Garnonor.accounts.xml") Then
            LineaLog("Error al leer la configuración de cuentas")
        End If
    End Sub

    ''' <summary>
    ''' One tick: it checks the licence, works out the period for the frequency, generates and mails
    ''' the entries, then saves progress to the configuration file.
    ''' </summary>
    Private Shared Sub OnTimedEvent(source As Object, e As ElapsedEventArgs)
        Dim ficheroConfiguracion As String
        Dim modoDepuracion As Boolean = ModoDebug

        ficheroConfiguracion = Path.GetDirectoryName(Reflection.Assembly.GetEntryAssembly.Location) & "\Garnonor.config.xml"
        '[09-10-2019]
        Temporizador.Stop()
        Temporizador.Enabled = False
        ' Watching is paused so that GuardaConfiguracion writing Garnonor.config.xml during this run
        ' does not trigger CambioConfiguracion.
        Watcher.EnableRaisingEvents = False
        '[14-11-2019]

        LeeUltimoCierre()
        ' Este lugar es sustituido por el programa el que el cliente activará por el periodo que se haya conmprado.
        ' El algoriltmo de cifrado estará directamente relacionado con la licencia.
        Dim estadoDeLaLicencia As ControlLicencia
        estadoDeLaLicencia = VerificaLicencia()

        Dim fechaActual As Date
        If modoDepuracion Then
            fechaActual = FechaDebug
        Else
            fechaActual = Today
        End If
        Dim desdeFecha, hastaFecha As Date
        Dim diasSinTraspaso As Long

        ' The period starts the day after the last transferred day. If the last transferred day
        ' was the 31st, it starts on the 1st.
        desdeFecha = DateAdd(DateInterval.Day, 1, MySettings.UltimaFechaTraspasada)
        hastaFecha = fechaActual
        ' Whole days from desdeFecha to today. From the 1st to the 8th gives 7. The week setting
        ' has no effect on a Day interval.
        diasSinTraspaso = DateDiff(DateInterval.Day, desdeFecha, hastaFecha, FirstDayOfWeek.Monday)

        If Not LeePrimerTicket() Then
            LineaLog("Garnonor - Lee primer ticket - Error al acceder a la base de datos")
        End If

        LeePrimeraCompra()

        If Not LeeUltimoCierre() Then
            LineaLog("Garnonor - Lee último cierre - Error al acceder a la base de datos")
        End If

        ' Demo mode holds for 30 days after the first ticket, counted from the real date and not
        ' fechaActual. After day 30 an Ok licence applies again.
        If DateDiff(DateInterval.Day, FechaPrimerTicket, Now.Date) <= 30 Then
            ModoDemo = True
            ' Si el control de la licencia marca "Licencia Ok", pero la fecha del prier ticket es inferior a 30 días, entra en Demo.
            If estadoDeLaLicencia Then
                estadoDeLaLicencia = ControlLicencia.ModoDemo
            End If
        End If

        If modoDepuracion Then
            Debug_log("================ " & Now & " =====================")
            Debug_log("Fecha de ultimo Cierre: " & FechaDelUltimoCierre)
            Debug_log("Estado de la licencia: " & estadoDeLaLicencia)
            Debug_log("Fecha límite: " & DateAdd(DateInterval.Day, -1, FechaDebug))
            Debug_log("Desde Fecha: " & desdeFecha)
            Debug_log("Hasta Fecha: " & hastaFecha)
            Debug_log("Dias sin traspaso: " & diasSinTraspaso)
            Debug_log("Primer Ticket: " & FechaPrimerTicket)
            Debug_log("-------------------------------------")

        End If

        ' Both a valid licence and demo mode generate entries. Any other state only logs a
        ' message.
        If estadoDeLaLicencia = ControlLicencia.LicenciaOk Or estadoDeLaLicencia = ControlLicencia.ModoDemo Then
            If modoDepuracion Then
                Debug_log("Ultima ejecucion: " & MySettings.UltimaEjecucion & " < Fecha del sistema: " & fechaActual & " YaEsHora: " & YaEsHora())
            End If
            ' UltimaEjecucion is set to fechaActual after a run, so at most one run happens per
            ' day, on the first tick after HoraEnvio.
            If MySettings.UltimaEjecucion < fechaActual And YaEsHora() Then

                If modoDepuracion Then
                    Debug_log("Select Periodicidad: " & MySettings.Periodicidad)
                End If

                Select Case True
                    Case MySettings.Periodicidad = Periodicidad.Diaria
                        hastaFecha = DateAdd(DateInterval.Day, -1, fechaActual)

                        If modoDepuracion Then
                            Debug_log("Diaria: ")
                        End If
                    Case MySettings.Periodicidad = Periodicidad.Semanal

                        ' Si han pasado más de una Semana desde la última regularización, tomamos la fecha del último inicio de la semana
                        If diasSinTraspaso > 6 Then
                            ' DayOfWeek counts Sunday as 0, so this goes back to the latest
                            ' Sunday. On a Wednesday (3) it goes back 3 days; on a Sunday it stays
                            ' on today. Under 7 pending days, hastaFecha stays today and nothing
                            ' runs.
                            hastaFecha = fechaActual.AddDays(-CType(fechaActual.DayOfWeek, Int32))
                        End If

                        If modoDepuracion Then
                            Debug_log("Semanal: " & hastaFecha)
                        End If

                    Case MySettings.Periodicidad = Periodicidad.Mensual
                        ' Si no han pasado 30 días desde la regularización.
                        If fechaActual.Day = 1 And diasSinTraspaso <= DateTime.DaysInMonth(desdeFecha.Year, desdeFecha.Month) Then
                            ' This gives the last day of desdeFecha's month: desdeFecha plus
                            ' (DaysInMonth - Day). Starting on the 1st of a 30-day month, adding
                            ' 29 gives the 30th.
                            hastaFecha = DateAdd(DateInterval.Day, DateTime.DaysInMonth(desdeFecha.Year, desdeFecha.Month) - desdeFecha.Day, desdeFecha)
                        End If

                        ' Si han pasado más de 30 días (seguro hasta el final del mes), tomamos la fecha del último día del mes.
                        If diasSinTraspaso > DateTime.DaysInMonth(desdeFecha.Year, desdeFecha.Month) And fechaActual.Day > 1 Then
                            hastaFecha = DateAdd(DateInterval.Day, DateTime.DaysInMonth(desdeFecha.Year, desdeFecha.Month) - desdeFecha.Day, desdeFecha)
                        End If

                        If fechaActual.Day <> 1 And diasSinTraspaso <= DateTime.DaysInMonth(desdeFecha.Year, desdeFecha.Month) Then
                            ' In mid-month with at most a month pending, hastaFecha is today, so
                            ' the test below fails and nothing is sent until the 1st.
                            hastaFecha = fechaActual
                        End If

                        If modoDepuracion Then
                            Debug_log("Mensual: ")
                        End If
                    Case MySettings.Periodicidad = Periodicidad.Trimestral
                        ' Si han pasado más de 30 días (seguro hasta el final del mes), tomamos la fecha del último día del mes.
                        If fechaActual.Day = 1 And (fechaActual.Month = 1 Or fechaActual.Month = 4 Or fechaActual.Month = 7 Or fechaActual.Month = 10) Then
                            ' On the first day of a quarter, the end is the last day of the
                            ' quarter holding desdeFecha.
                            If desdeFecha.Month < 4 Then
                                hastaFecha = desdeFecha.Year & "/03/31"
                            ElseIf desdeFecha.Month > 3 And desdeFecha.Month < 7 Then
                                hastaFecha = desdeFecha.Year & "/06/30"
                            ElseIf desdeFecha.Month > 6 And desdeFecha.Month < 10 Then
                                hastaFecha = desdeFecha.Year & "/09/30"
                            Else
                                hastaFecha = desdeFecha.Year & "/12/31"
                            End If
                        End If
                        ' Con más de 7 días de diferencia, el final es el último día del trimestre
                        ' de desdeFecha.
                        If DateDiff(DateInterval.Day, desdeFecha, hastaFecha, FirstDayOfWeek.Monday) > 7 Then
                            hastaFecha = DateSerial(desdeFecha.Year, ((desdeFecha.Month + 2) \ 3) * 3 + 1, 0)
                        End If
                        If modoDepuracion Then
                            Debug_log("Trimestral: ")
                        End If
                End Select

                If modoDepuracion Then
                    Debug_log("Dia de la semana: " & CType(fechaActual.DayOfWeek, Int32))
                    Debug_log("Dias sin traspaso: " & diasSinTraspaso)
                End If

                LineaLog("Verificación - " & MySettings.Periodicidad & " / " & desdeFecha & " - " & hastaFecha)
                ' The end must be strictly before today, so the day still in progress is never
                ' transferred.
                If hastaFecha < fechaActual Then
                    If modoDepuracion Then
                        Debug_log("Hasta Fecha: " & hastaFecha & " < Fecha del sistema: " & fechaActual)
                    End If
                    LineaLog("Configurar servicio")
                    ConfigurarServicio()

                    LineaLog("Generar asientos")
                    LineaLog("Correcto")

                    ' Capped at the last till closing, so days not yet closed are left for a later
                    ' run.
                    If hastaFecha > FechaDelUltimoCierre Then
                        hastaFecha = FechaDelUltimoCierre
                    End If


                    Asientos = New List(Of Apuntes)
                    If modoDepuracion Then
                        Debug_log("Procesa fechas: " & desdeFecha & " Hasta " & hastaFecha)
                    End If
                    If ProcesaFechas(desdeFecha, hastaFecha, modoDepuracion) > 0 Then
                        LineaLog("Esperando el envío del correo")

                        If Enviar_Correo(MySettings.Asunto, "Enlace contable desde: " & desdeFecha & " hasta: " & hastaFecha, True) Then
                            LineaLog("Correo enviado a " & MySettings.Correo)
                            System.Threading.Thread.Sleep(60000)
                            LineaLog("Reanudando")
                            ' Sólo con el correo enviado avanza la última fecha traspasada; la
                            ' siguiente ejecución empieza el día después.
                            MySettings.UltimaFechaTraspasada = hastaFecha
                        Else
                            If modoDepuracion Then
                                Debug_log("Error al enviar el correo.")
                            End If
                            LineaLog("Error al enviar el correo.")
                            ' Sin correo, el periodo se vuelve a traspasar en la siguiente ejecución.
                            MySettings.UltimaFechaTraspasada = DateAdd(DateInterval.Day, -1, desdeFecha)
                        End If

                        LineaLog("Fin del proceso - " & hastaFecha)

                    Else
                        If modoDepuracion Then
                            Debug_log("No hay Asientos")
                        End If
                        LineaLog("No hay asientos")
                    End If
                    Asientos = Nothing
                    ' This is set even when there were no entries, so a day with nothing to
                    ' transfer is not retried.
                    MySettings.UltimaEjecucion = fechaActual
                    GuardaConfiguracion(ficheroConfiguracion)
                Else
                    If modoDepuracion Then
                        Debug_log("Hasta Fecha: " & hastaFecha & " >Fecha del sistema: " & fechaActual)
                    End If
                    LineaLog("Hasta Fecha >= " & hastaFecha & " - " & fechaActual)
                End If
                If ModoDebug Then
                    Temporizador.Interval = 10000
                Else
                    Temporizador.Interval = 60000
                End If
            End If

        Else
            ' Mensajes en caso de que falle alguna de las condiciones de la licencia.
            Select Case True
                Case estadoDeLaLicencia = ControlLicencia.NoExisteElFichero
                    LineaLog("El fichero de licencia no existe. Póngase en contacto con el Servicio técnico")

                Case estadoDeLaLicencia = ControlLicencia.ErrorAlLeerElFichero
                    LineaLog("El fichero de licencia está dañado. Póngase en contacto con el Servicio técnico")

                Case estadoDeLaLicencia = ControlLicencia.NoCoincideLaFirma
                    LineaLog("No coinciden las firmas. Póngase en contacto con el Servicio técnico")

                Case estadoDeLaLicencia = ControlLicencia.NoCoincideLaMaquina
                    LineaLog("No coinciden la máquinas. Póngase en contacto con el Servicio técnico")

                Case estadoDeLaLicencia = ControlLicencia.LicenciaCaducada
                    LineaLog("La licencia ha caducado. Póngase en contacto con el Servicio técnico")

            End Select

        End If
        ' The timer and watcher are re-armed here on every path, licence failures included.
        Temporizador.Enabled = True
        Temporizador.Start()
        ' [14-11-2019] Cuando el Servicio ha parado el Watcher debe volver a activarse.
        Watcher.EnableRaisingEvents = True

    End Sub

    'Proceso que cambia los valores de configuración cuando se modifica el XML mientras está ejecutándose el servicio.
    Private Shared Sub CambioConfiguracion(source As Object, e As FileSystemEventArgs)
        Dim ficheroConfiguracion As String

        ficheroConfiguracion = Path.GetDirectoryName(Reflection.Assembly.GetEntryAssembly.Location) & "\Garnonor.config.xml"
        Watcher.EnableRaisingEvents = False
        Temporizador.Stop()
        Temporizador.Enabled = False

        ' One save can raise several Changed events, and the file may still be open. Watching is
        ' already off, so the extra events are dropped during this pause.
        System.Threading.Thread.Sleep(3000)
        If Not LeeConfiguracion(ficheroConfiguracion) Then
            LineaLog("Fichero de Configuración erroneo o falta")
        Else
            LineaLog("Cambio de configuración")
        End If

        If ModoDebug Then
            Temporizador.Interval = 10000
        Else
            Temporizador.Interval = 60000
        End If

        Temporizador.Enabled = True
        Watcher.EnableRaisingEvents = True
    End Sub
    ''' <summary>
    ''' Tells whether today's send time has passed. The date part of HoraEnvio is ignored.
    ''' </summary>
    Private Shared Function YaEsHora() As Boolean
        Dim dHoraEnvio As Date
        Dim tHoraEnvio, tDesdeHoraEnvio As TimeSpan

        ' The time is formatted and parsed back, which keeps only the time of day.
        dHoraEnvio = MySettings.HoraEnvio.ToString("HH:mm:ss")
        tHoraEnvio = dHoraEnvio.TimeOfDay
        tDesdeHoraEnvio = Now.TimeOfDay.Subtract(tHoraEnvio)
        ' True only strictly after HoraEnvio. With 08:00:00 it is false at 08:00:00 and true at
        ' 08:00:01.
        If tDesdeHoraEnvio.TotalMilliseconds > 0 Then
            YaEsHora = True
        Else
            YaEsHora = False
        End If

    End Function
End Class

' Pruebas del servicio Garnonor (arranque, temporizador, recarga de la configuración, parada) y de ProcesaFechas.
<Collection("Global")>
Public Class ServicioTests

    ''' <summary>
    ''' The entry assembly's folder is where the service's config file and daily log live, so both
    ''' tests depend on the test host's working layout.
    ''' </summary>
    Private Shared ReadOnly CarpetaBin As String = Path.GetDirectoryName(Reflection.Assembly.GetEntryAssembly.Location)
    Private Shared ReadOnly Datos As String = Path.Combine(CarpetaBin, "..", "Datos", "servicio")

    Private Shared Function Registro() As String
        ' The year, month and day are concatenated without zero padding, so 5 March 2024 gives
        ' Garnonor_202435.log. A missing log yields an empty string, which lets Substring(inicio)
        ' work with inicio 0.
        Dim fichero As String = Path.Combine(CarpetaBin, "Garnonor_" & Now.Year & Now.Month & Now.Day & ".log")
        If File.Exists(fichero) Then Return File.ReadAllText(fichero) Else Return ""
    End Function

    Private Shared Function Compartido(nombre As String) As Object
        ' Reads a non-public shared property of Garnonor by name, so the test can reach the timer
        ' and watcher that the service keeps.
        Return GetType(Garnonor).GetProperty(nombre, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static).GetValue(Nothing)
    End Function

    <Fact>
    Public Sub Servicio_ArrancaConUnSoloManejadorDelTickRecargaLaConfiguracionYSePara()
        Dim config As String = Path.Combine(CarpetaBin, "Garnonor.config.xml")
        ' Keeps any existing config so the Finally block can restore it exactly, or delete the
        ' test's copy if there was none.
        Dim anterior As String = If(File.Exists(config), File.ReadAllText(config), Nothing)
        ' Later assertions only look past this offset, so they ignore log lines written before
        ' this test.
        Dim inicio As Integer = Registro().Length
        File.WriteAllText(config, "<Config><DateDebug Value=""2024-03-05""/><Periodicidad Value=""1""/></Config>")
        Dim servicio As New Garnonor
        Dim watcher As FileSystemWatcher = Compartido("Watcher")
        Try
            ' OnStart is protected, so it is invoked by reflection. Its single string-array
            ' argument is passed as an empty array.
            GetType(Garnonor).GetMethod("OnStart", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(servicio, {New String() {}})
            Assert.Contains("Servicio iniciado", Registro().Substring(inicio))
            Assert.True(ModoDebug)
            Dim temporizador As Timers.Timer = Compartido("Temporizador")
            Assert.Equal(10000.0, temporizador.Interval)
            ' Finds the timer's private ElapsedEventHandler field. Single() requires exactly one
            ' such field, and one delegate in its invocation list proves that OnStart subscribed
            ' the tick only once.
            Dim manejadores = GetType(Timers.Timer).GetFields(Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).
                Where(Function(f) f.FieldType Is GetType(Timers.ElapsedEventHandler)).Select(Function(f) CType(f.GetValue(temporizador), [Delegate]))
            Assert.Equal(1, manejadores.Single().GetInvocationList().Length)
            ' El tick (OnTimedEvent) empieza por VerificaLicencia, que pide los sustitutos WMI y SQL: se sigue bajo mono-service.

            File.WriteAllText(config, "<Config><DateDebug Value=""2024-03-05""/><Periodicidad Value=""3""/></Config>")
            ' The watcher reloads the config asynchronously, so the log is polled every 200 ms for
            ' up to 15 seconds.
            Dim limite As Date = Now.AddSeconds(15)
            Do Until Registro().Substring(inicio).Contains("Cambio de configuración") Or Now > limite
                Threading.Thread.Sleep(200)
            Loop
            Assert.Contains("Cambio de configuración", Registro().Substring(inicio))
            ' Confirms that the reload applied the new Periodicidad of 3.
            Assert.Equal(3, CInt(MySettings.Periodicidad))

            GetType(Garnonor).GetMethod("OnStop", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(servicio, Nothing)
            Assert.Contains("Servicio detenido", Registro().Substring(inicio))
        Finally
            ' El vigilante y el temporizador son compartidos: que no sigan vivos para las demás pruebas.
            watcher.EnableRaisingEvents = False
            ' The timer may not exist if OnStart failed early, hence the null-conditional Close.
            CType(Compartido("Temporizador"), Timers.Timer)?.Close()
            If anterior Is Nothing Then File.Delete(config) Else File.WriteAllText(config, anterior)
        End Try
    End Sub

    <Fact>
    Public Sub ProcesaFechas_DevuelveCeroSinVentasYElNumeroDeAsientosConVentas()
        ' A fresh temp folder per run keeps the generated files apart from earlier runs.
        Dim carpeta As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(carpeta)
        File.Copy(Path.Combine(Datos, "garnonor.xml"), Path.Combine(carpeta, "garnonor.xml"))
        File.Copy(Path.Combine(Datos, "2024-03-04.xml"), Path.Combine(carpeta, "2024-03-04.xml"))
        ' 3 March is given an export with no invoices, to stand for a day without sales.
        File.WriteAllText(Path.Combine(carpeta, "2024-03-03.xml"), "<Export><Invoices/></Export>")
        MySettings = New Configuracion With {.CarpetaDeTrabajo = carpeta, .RutaAis = carpeta, .VersionAgora = 1,
            .AplicacionContable = AplicacionContable.Contaplus, .ModoSociedad = Modo.SociedadUnica}
        NumeroDeEmpresas = 1
        ConfiguracionEmpresas(0) = New ConfiguracionEmpresa With {.IdEmpresa = "EMP", .DigitosPlanContable = 8, .TraspasarVentas = True}
        ' Lo que la licencia permitiría: un local.
        ModoDemo = False
        NumeroDeLocalesConLicencia = 1
        Assert.True(XmlDatosGenerales(Path.Combine(carpeta, "garnonor.xml")))
        Assert.True(LeeConfiguracionDeCuentas(Path.Combine(Datos, "Garnonor.accounts.xml")))

        Asientos = New List(Of Apuntes)
        ' A range that only covers the empty day returns 0, and no entries or send files are
        ' produced.
        Assert.Equal(0, ProcesaFechas(#2024-03-03#, #2024-03-03#))
        Assert.Empty(Asientos)
        Assert.All(FicherosEnvio, Sub(f) Assert.Null(f))

        Asientos = New List(Of Apuntes)
        ' Only 4 March has sales, so exactly one entry number (1) is used, the last transferred
        ' date moves to 4 March, and the first send file is written.
        Assert.Equal(1, ProcesaFechas(#2024-03-03#, #2024-03-04#))
        Assert.Equal({1}, Asientos.Select(Function(a) a.NumeroDeAsiento).Distinct().ToArray())
        Assert.Equal(#2024-03-04#, MySettings.UltimaFechaTraspasada)
        Assert.True(File.Exists(FicherosEnvio(0)))
        Directory.Delete(carpeta, True)
    End Sub

End Class

' Pruebas del servicio Garnonor (arranque, temporizador, recarga de la configuración, parada) y de ProcesaFechas.
<Collection("Global")>
Public Class ServicioTests

    Private Shared ReadOnly CarpetaBin As String = Path.GetDirectoryName(Reflection.Assembly.GetEntryAssembly.Location)
    Private Shared ReadOnly Datos As String = Path.Combine(CarpetaBin, "..", "Datos", "servicio")

    Private Shared Function Registro() As String
        Dim fichero As String = Path.Combine(CarpetaBin, "Garnonor_" & Now.Year & Now.Month & Now.Day & ".log")
        If File.Exists(fichero) Then Return File.ReadAllText(fichero) Else Return ""
    End Function

    Private Shared Function Compartido(nombre As String) As Object
        Return GetType(Garnonor).GetProperty(nombre, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static).GetValue(Nothing)
    End Function

    <Fact>
    Public Sub Servicio_ArrancaConUnSoloManejadorDelTickRecargaLaConfiguracionYSePara()
        Dim config As String = Path.Combine(CarpetaBin, "Garnonor.config.xml")
        Dim anterior As String = If(File.Exists(config), File.ReadAllText(config), Nothing)
        Dim inicio As Integer = Registro().Length
        File.WriteAllText(config, "<Config><DateDebug Value=""2024-03-05""/><Periodicidad Value=""1""/></Config>")
        Dim servicio As New Garnonor
        Dim watcher As FileSystemWatcher = Compartido("Watcher")
        Try
            GetType(Garnonor).GetMethod("OnStart", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(servicio, {New String() {}})
            Assert.Contains("Servicio iniciado", Registro().Substring(inicio))
            Assert.True(ModoDebug)
            Dim temporizador As Timers.Timer = Compartido("Temporizador")
            Assert.Equal(10000.0, temporizador.Interval)
            Dim manejadores = GetType(Timers.Timer).GetFields(Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).
                Where(Function(f) f.FieldType Is GetType(Timers.ElapsedEventHandler)).Select(Function(f) CType(f.GetValue(temporizador), [Delegate]))
            Assert.Equal(1, manejadores.Single().GetInvocationList().Length)
            ' El tick (OnTimedEvent) empieza por VerificaLicencia, que pide los sustitutos WMI y SQL: se sigue bajo mono-service.

            File.WriteAllText(config, "<Config><DateDebug Value=""2024-03-05""/><Periodicidad Value=""3""/></Config>")
            Dim limite As Date = Now.AddSeconds(15)
            Do Until Registro().Substring(inicio).Contains("Cambio de configuración") Or Now > limite
                Threading.Thread.Sleep(200)
            Loop
            Assert.Contains("Cambio de configuración", Registro().Substring(inicio))
            Assert.Equal(3, CInt(MySettings.Periodicidad))

            GetType(Garnonor).GetMethod("OnStop", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(servicio, Nothing)
            Assert.Contains("Servicio detenido", Registro().Substring(inicio))
        Finally
            ' El vigilante y el temporizador son compartidos: que no sigan vivos para las demás pruebas.
            watcher.EnableRaisingEvents = False
            CType(Compartido("Temporizador"), Timers.Timer)?.Close()
            If anterior Is Nothing Then File.Delete(config) Else File.WriteAllText(config, anterior)
        End Try
    End Sub

    <Fact>
    Public Sub ProcesaFechas_DevuelveCeroSinVentasYElNumeroDeAsientosConVentas()
        Dim carpeta As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(carpeta)
        File.Copy(Path.Combine(Datos, "garnonor.xml"), Path.Combine(carpeta, "garnonor.xml"))
        File.Copy(Path.Combine(Datos, "2024-03-04.xml"), Path.Combine(carpeta, "2024-03-04.xml"))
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
        Assert.Equal(0, ProcesaFechas(#2024-03-03#, #2024-03-03#))
        Assert.Empty(Asientos)
        Assert.All(FicherosEnvio, Sub(f) Assert.Null(f))

        Asientos = New List(Of Apuntes)
        Assert.Equal(1, ProcesaFechas(#2024-03-03#, #2024-03-04#))
        Assert.Equal({1}, Asientos.Select(Function(a) a.NumeroDeAsiento).Distinct().ToArray())
        Assert.Equal(#2024-03-04#, MySettings.UltimaFechaTraspasada)
        Assert.True(File.Exists(FicherosEnvio(0)))
        Directory.Delete(carpeta, True)
    End Sub

    ' Un tick del servicio (OnTimedEvent) en modo depuración con `hoy` como fecha. La base "Servicio" del
    ' sustituto SQL tiene el primer ticket de hace 10 días (modo demo) y el último cierre en `cierre`; el
    ' día de cierre ya está exportado en la carpeta de trabajo (con las ventas del 2024-03-04 si es ese día).
    ' Devuelve lo que el tick añade al registro.
    Private Shared Function Tick(hoy As Date, periodicidad As Byte, ultimaFecha As Date, cierre As Date, servidor As String) As String
        Dim carpeta As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(carpeta)
        File.Copy(Path.Combine(Datos, "garnonor.xml"), Path.Combine(carpeta, "garnonor.xml"))
        Dim dia As String = Path.Combine(carpeta, cierre.ToString("yyyy-MM-dd") & ".xml")
        If cierre.Date = #2024-03-04# Then File.Copy(Path.Combine(Datos, "2024-03-04.xml"), dia) Else File.WriteAllText(dia, "<Export><Invoices/></Export>")
        MySettings = New Configuracion With {.CarpetaDeTrabajo = carpeta, .VersionAgora = 1, .AplicacionContable = AplicacionContable.Contaplus,
            .ModoSociedad = Modo.SociedadUnica, .Periodicidad = periodicidad, .Servidor = servidor, .Puerto = "2525",
            .Usuario = "usuario", .Contraseña = "secreta", .Correo = "gestor@example.com", .CuentaEnvio = "enlace@example.com"}
        AccesoSqlTests.ApuntaA("Servicio")
        MySettings.UltimaFechaTraspasada = ultimaFecha
        Assert.True(ConectaSqlServer())
        For Each sentencia In {"DELETE FROM Ticket", "INSERT INTO Ticket (BusinessDay) VALUES (@primero)",
                               "DELETE FROM SystemCloseOut", "INSERT INTO SystemCloseOut (BusinessDay, CloseDate) VALUES (@cierre, @cierre)"}
            Dim comando As Data.SqlClient.SqlCommand = myConn.CreateCommand()
            comando.CommandText = sentencia
            comando.Parameters.AddWithValue("@primero", Today.AddDays(-10).ToString("yyyy-MM-dd HH:mm:ss"))
            comando.Parameters.AddWithValue("@cierre", cierre.ToString("yyyy-MM-dd HH:mm:ss"))
            comando.ExecuteNonQuery()
        Next
        DesconectaSqlServer()
        NumeroDeEmpresas = 1
        ConfiguracionEmpresas(0) = New ConfiguracionEmpresa With {.IdEmpresa = "EMP", .DigitosPlanContable = 8, .TraspasarVentas = True}
        ModoDebug = True
        FechaDebug = hoy

        ' El tick vuelve a leer las cuentas y guarda la configuración junto al ejecutable.
        Dim config As String = Path.Combine(CarpetaBin, "Garnonor.config.xml"), cuentas As String = Path.Combine(CarpetaBin, "Garnonor.accounts.xml")
        Dim anteriores = {config, cuentas}.Select(Function(f) If(File.Exists(f), File.ReadAllText(f), Nothing)).ToArray()
        File.Copy(Path.Combine(Datos, "Garnonor.accounts.xml"), cuentas, True)
        Dim watcher As FileSystemWatcher = Compartido("Watcher")
        watcher.Path = carpeta
        GetType(Garnonor).GetProperty("Temporizador", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static).SetValue(Nothing, New Timers.Timer)
        Dim inicio As Integer = Registro().Length
        Try
            GetType(Garnonor).GetMethod("OnTimedEvent", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static).Invoke(Nothing, {Nothing, Nothing})
            Return Registro().Substring(inicio)
        Finally
            watcher.EnableRaisingEvents = False
            CType(Compartido("Temporizador"), Timers.Timer).Close()
            For Each f In {config, cuentas}.Zip(anteriores, Function(n, a) Tuple.Create(n, a))
                If f.Item2 Is Nothing Then File.Delete(f.Item1) Else File.WriteAllText(f.Item1, f.Item2)
            Next
            ModoDebug = False
            Directory.Delete(carpeta, True)
        End Try
    End Function

    ' Trimestral: el primer día del trimestre se traspasa el trimestre anterior entero; a mitad de
    ' trimestre se espera a su final.
    <Theory>
    <InlineData("2024-04-01", "2023-12-31", "01/01/2024 - 31/03/2024")>
    <InlineData("2024-05-15", "2024-03-31", "01/04/2024 - 30/06/2024")>
    Public Sub Tick_Trimestral_TomaElTrimestreEntero(hoy As String, ultimaFecha As String, periodo As String)
        Dim registro As String = Tick(CDate(hoy), 4, CDate(ultimaFecha), CDate(ultimaFecha).AddDays(1).AddHours(23), "127.0.0.1")

        Assert.Contains("Verificación - 4 / " & periodo, registro)
    End Sub

    ' Si el correo no sale, la última fecha traspasada no avanza y el periodo se vuelve a enviar.
    <Fact>
    Public Sub Tick_CorreoQueNoSale_NoAvanzaLaUltimaFechaTraspasada()
        Dim registro As String = Tick(#2024-03-05#, 1, #2024-03-03#, #2024-03-04 23:30#, "")

        Assert.Contains("Error al enviar el correo.", registro)
        Assert.Equal(#2024-03-03#, MySettings.UltimaFechaTraspasada)
        Assert.Equal(#2024-03-05#, MySettings.UltimaEjecucion)
    End Sub

End Class

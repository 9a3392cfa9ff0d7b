' Pruebas de la configuración general (Garnonor.config.xml): GuardaConfiguracion y LeeConfiguracion.
<Collection("Global")>
Public Class ConfiguracionTests

    <Fact>
    Public Sub GuardaYLeeConfiguracion_DevuelveCadaAjusteYLasEmpresas()
        ' A GUID file name, so runs never read a file left behind by another.
        Dim fichero As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".config.xml")
        MySettings = New Configuracion With {
            .RutaAis = "/opt/agora", .VersionAgora = 2, .AplicacionContable = AplicacionContable.Contasol,
            .Periodicidad = 3, .Agrupacion = 1, .CarpetaDeTrabajo = "/srv/enlace", .Usuario = "usuario",
            .Contraseña = "secreta", .Servidor = "127.0.0.1", .Puerto = "2525", .Correo = "gestor@example.com",
            .CuentaEnvio = "enlace@example.com", .Asunto = "Asunto", .Mensaje = "Mensaje", .SSl = True,
            .UltimaFechaTraspasada = #2024-03-01#, .UltimaEjecucion = #2024-03-02#, .HoraEnvio = #8:30:00 AM#,
            .ModoSociedad = Modo.MultiplesSociedades, .CodigoEmpresaUnico = "EMP", .TipoInstalacion = InstalacionTipo.Hub}
        NumeroDeEmpresas = 2
        ' Values differ by index (E0 with 8 digits, E1 with 9, only E0 transfers sales), so a
        ' swapped or repeated company would fail the check.
        For i = 0 To 1
            ConfiguracionEmpresas(i) = New ConfiguracionEmpresa With {
                .IdEmpresa = "E" & i, .NombreDeLaEmpresa = "Empresa " & i, .DigitosPlanContable = 8 + i,
                .DepartamentoProyecto = "D" & i, .TratamientoImpuesto = CType(i, TratamientoImpuesto), .LibroDeIva = 3 + i,
                .UltimoNumeroRegistroIvaRepercutido = 10 + i, .UltimoNumeroRegistroIvaSoportado = 20 + i,
                .TraspasarVentas = (i = 0), .TraspasarCompras = (i = 1)}
        Next
        ' Holds the saved settings; MySettings is replaced below, so the last checks compare what
        ' was written with what was read back.
        Dim guardada As Configuracion = MySettings
        ' ToArray takes a copy of the first two companies before ReDim replaces the array.
        Dim empresas = ConfiguracionEmpresas.Take(2).ToArray()

        Assert.True(GuardaConfiguracion(fichero))
        ' Settings, count and array are reset, so every value checked afterwards can only have
        ' come from the file.
        MySettings = New Configuracion
        NumeroDeEmpresas = 0
        ReDim ConfiguracionEmpresas(999)
        Assert.True(LeeConfiguracion(fichero))

        Assert.Equal(guardada, MySettings)
        Assert.Equal(2, NumeroDeEmpresas)
        ' The arrays are compared element by element, so order and every field of both companies
        ' must survive the round trip.
        Assert.Equal(empresas, ConfiguracionEmpresas.Take(2).ToArray())
        File.Delete(fichero)
    End Sub

End Class

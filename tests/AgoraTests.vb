' Pruebas con el sustituto del punto de venta (stubs/Agora): GeneraDatosGenerales y ProcesaFechas como las llama el programa.
<Collection("Global")>
Public Class AgoraTests

    ' Carpeta del sustituto compilado (RutaAis), que Tests.vbproj compila junto a las pruebas.
    Private ReadOnly RutaAis As String = Path.GetFullPath(Path.Combine(Path.GetDirectoryName(GetType(AgoraTests).Assembly.Location), "..", "..", "stubs", "Agora", "bin"))

    ''' <summary>
    ''' Each call makes a new GUID folder, so no test sees another's files; every test deletes its
    ''' folder at the end.
    ''' </summary>
    Private Function CarpetaDeTrabajo() As String
        Dim Carpeta As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(Carpeta)
        Return Carpeta
    End Function

    <Fact>
    Public Sub GeneraDatosGenerales_DaElLocalSuTpvLosIvaYLasFormasDePagoDelMaestro()
        ' A new Configuracion drops settings left by other tests; RutaAis and the working folder
        ' are all GeneraDatosGenerales needs here.
        MySettings = New Configuracion With {.RutaAis = RutaAis, .CarpetaDeTrabajo = CarpetaDeTrabajo()}

        Assert.True(GeneraDatosGenerales())

        Assert.True(File.Exists(Path.Combine(MySettings.CarpetaDeTrabajo, "garnonor.xml")))
        Assert.Equal(1, NumeroDeLocales)
        Assert.Equal({"1", "Local Uno"}, {ConfiguracionLocales(0).IdLocal, ConfiguracionLocales(0).NombreDelLocal})
        Assert.Equal({"1 TPV 1"}, ConfiguracionLocales(0).Tpvs.Select(Function(t) t.Id & " " & t.Name))
        ' The VAT entry with Id 0 is left out; only the two VAT rates from the master are
        ' compared.
        Assert.Equal({"1 General 21", "2 Reducido 10"}, ConfiguracionIvas.Where(Function(t) t.Id <> 0).Select(Function(t) t.Id & " " & t.Name & " " & t.Type))
        Assert.Equal({"1 Efectivo Efectivo", "2 Tarjeta No efectivo"}, ConfiguracionFormasDePago.Select(Function(f) f.Id & " " & f.Name & " " & f.Type))
        ' Only the first NumeroDeAlmacenes entries of the array are filled, so the rest are
        ' skipped.
        Assert.Equal({"1 Almacen 1"}, ConfiguracionAlmacenes.Take(NumeroDeAlmacenes).Select(Function(a) a.IdAlmacen & " " & a.NombreDelAlmacen))
        Directory.Delete(MySettings.CarpetaDeTrabajo, True)
    End Sub

    <Fact>
    Public Sub ProcesaFechas_UnDiaSinExportacionNoDetieneLosDemas()
        ' Lo que la licencia permitiría: modo demo.
        ModoDemo = True
        MySettings = New Configuracion With {.RutaAis = RutaAis, .CarpetaDeTrabajo = CarpetaDeTrabajo(),
            .AplicacionContable = AplicacionContable.Contaplus, .VersionAgora = 1}
        NumeroDeEmpresas = 1
        ' A single company with sales transfer on, so the day's tickets produce entries.
        ConfiguracionEmpresas(0) = New ConfiguracionEmpresa With {.IdEmpresa = "EMP", .DigitosPlanContable = 8, .LibroDeIva = 1, .TraspasarVentas = True}
        Dim Cuentas As String = Path.Combine(MySettings.CarpetaDeTrabajo, "Garnonor.accounts.xml")
        ' An accounts file with only local 1, which has sales transfer on, written into the
        ' working folder.
        File.WriteAllText(Cuentas, "<Cuentas><Locales><Local Id=""1"" Name=""Local Uno""><TraspasarVentas Value=""True""/></Local></Locales></Cuentas>")
        ' Master data is loaded before the accounts, the same order the other tests use.
        Assert.True(GeneraDatosGenerales())
        Assert.True(LeeConfiguracionDeCuentas(Cuentas))
        ' Emptied so the check below sees only entries from this run.
        Asientos = New List(Of Apuntes)

        ' El 2024-03-03 no tiene exportación (ais.exe sale con -2); el 2024-03-04 sí.
        ProcesaFechas(#2024-03-03#, #2024-03-04#)

        ' The failed day leaves no export file, yet the range goes on to the next day.
        Assert.False(File.Exists(Path.Combine(MySettings.CarpetaDeTrabajo, "2024-03-03.xml")))
        ' The last transferred date moves only as far as the day that succeeded.
        Assert.Equal(#2024-03-04#, MySettings.UltimaFechaTraspasada)
        ' FechaContable is text in yyyyMMdd form.
        Assert.Contains(Asientos, Function(a) a.FechaContable = "20240304")
        Directory.Delete(MySettings.CarpetaDeTrabajo, True)
    End Sub

End Class

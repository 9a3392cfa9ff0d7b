' Pruebas de la exportación a Contaplus (Diario.csv y Subcuentas.csv) con el día de ejemplo de tests/Datos/contaplus.
<Collection("Global")>
Public Class ContaplusTests

    <Fact>
    Public Sub ProcesaFechas_TicketsAgrupados_DiarioCuadraYSubcuentasCompletas()
        Dim carpeta As String = DiaDeEjemplo.Prepara(AplicacionContable.Contaplus)

        Assert.True(ProcesaFechas(#2024-03-05#, #2024-03-05#) > 0)

        Dim diario = DiaDeEjemplo.CompruebaFicheros(Path.Combine(carpeta, "Diario.csv"), Path.Combine(carpeta, "Subcuentas.csv"))
        ' La compra C1/P77 se pagó con tarjeta, la última forma de pago del maestro.
        Assert.Contains(diario, Function(f) f(2) = "57200001" And f(28) = "121.00" And f(5).StartsWith("Pago Fac."))
        Assert.Equal(Path.Combine(carpeta, "Diario.csv").Replace("/", "\"), FicherosEnvio(0).Replace("/", "\"))
        Directory.Delete(carpeta, True)
    End Sub

    <Fact>
    Public Sub ProcesaFechas_TicketsSinClienteNoAgrupados_DiarioAlineadoYSubcuentasCompletas()
        Dim carpeta As String = DiaDeEjemplo.Prepara(AplicacionContable.Contaplus)
        ConfiguracionLocales(0).TicketsAgrupados = False

        ProcesaFechas(#2024-03-05#, #2024-03-05#)

        Dim diario = DiaDeEjemplo.CompruebaFicheros(Path.Combine(carpeta, "Diario.csv"), Path.Combine(carpeta, "Subcuentas.csv"))
        ' La clave de factura "E" va en el campo 39 de todas las filas, también en las de rectificativas.
        Assert.All(diario, Sub(f) Assert.Equal("E", f(38)))
        Assert.Contains(diario, Function(f) f(32) = "R1T1/101" And f(37) = "20240305")
        Directory.Delete(carpeta, True)
    End Sub

    <Fact>
    Public Sub ProcesaFechas_LocalConDepartamentoYProyecto_LasComprasNoLosHeredan()
        Dim carpeta As String = DiaDeEjemplo.Prepara(AplicacionContable.Contaplus)
        ConfiguracionLocales(0).DepartamentoProyecto = "10,OBRA"

        ProcesaFechas(#2024-03-05#, #2024-03-05#)

        ' Departamento y proyecto (campos 13 y 14): los del local en sus ventas, vacíos en la compra (P, campo 58).
        Dim diario = DiaDeEjemplo.CompruebaFicheros(Path.Combine(carpeta, "Diario.csv"), Path.Combine(carpeta, "Subcuentas.csv"))
        Assert.Contains(diario, Function(f) f(12) = "10" And f(13) = "OBRA")
        Assert.All(diario.Where(Function(f) f(57) = "P"), Sub(f) Assert.Equal({"", ""}, {f(12), f(13)}))
        Assert.Contains(diario, Function(f) f(57) = "P")
        Directory.Delete(carpeta, True)
    End Sub

    <Fact>
    Public Sub ProcesaFechas_IvaConDecimales_SubcuentaConElTipoConPunto()
        Dim carpeta As String = DiaDeEjemplo.Prepara(AplicacionContable.Contaplus)
        ' El tipo reducido pasa a ser del 10,5 %.
        ConfiguracionLocales(0).CuentasDeIva(1).Type = "10,5"
        Dim dia As String = Path.Combine(carpeta, "2024-03-05.xml")
        File.WriteAllText(dia, File.ReadAllText(dia).Replace("VatRate=""0.10""", "VatRate=""0.105"""))

        ProcesaFechas(#2024-03-05#, #2024-03-05#)

        ' El tipo de IVA de la subcuenta (campo 18) lleva el punto decimal, como el del diario (campo 10).
        Dim subcuentas = File.ReadAllLines(Path.Combine(carpeta, "Subcuentas.csv")).Select(Function(l) l.Split(";"c))
        Assert.Equal("10.5", subcuentas.Single(Function(f) f(0) = "47700010")(17))
        Directory.Delete(carpeta, True)
    End Sub

End Class

' Preparación y comprobaciones compartidas por las pruebas de Contaplus y SaecData.
Friend Module DiaDeEjemplo

    ' El maestro de ejemplo del sustituto del punto de venta (stubs/Agora), el que escribe ais.exe --export-master.
    Friend ReadOnly MaestroDeEjemplo As String = Path.Combine(Path.GetDirectoryName(GetType(DiaDeEjemplo).Assembly.Location), "..", "..", "stubs", "Agora", "Datos", "Maestro.xml")

    ' Copia el maestro y el día 2024-03-05 a una carpeta de trabajo temporal (así no se llama a ais.exe),
    ' carga los datos generales y las cuentas, y fija lo que la licencia permitiría.
    Friend Function Prepara(Aplicacion As AplicacionContable, Optional ModoSociedad As Modo = Modo.SociedadUnica,
                            Optional Empresas As Integer = 1) As String
        Dim datos As String = Path.Combine(Path.GetDirectoryName(GetType(DiaDeEjemplo).Assembly.Location), "..", "Datos", "contaplus")
        Dim carpeta As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(carpeta)
        File.Copy(MaestroDeEjemplo, Path.Combine(carpeta, "garnonor.xml"))
        File.Copy(Path.Combine(datos, "2024-03-05.xml"), Path.Combine(carpeta, "2024-03-05.xml"))
        MySettings = New Configuracion With {.CarpetaDeTrabajo = carpeta, .AplicacionContable = Aplicacion, .ModoSociedad = ModoSociedad}
        NumeroDeEmpresas = Empresas
        For i = 0 To Empresas - 1
            ConfiguracionEmpresas(i) = New ConfiguracionEmpresa With {.IdEmpresa = "E" & i, .NombreDeLaEmpresa = "Empresa " & i, .DigitosPlanContable = 8}
        Next
        Assert.True(XmlDatosGenerales(Path.Combine(carpeta, "garnonor.xml")))
        Assert.True(LeeConfiguracionDeCuentas(Path.Combine(datos, "Garnonor.accounts.xml")))
        ModoDemo = True
        GenerarCompras = True
        TraspasoVentas = True
        TraspasoCompras = True
        BorrarFicheros = False
        Asientos = New List(Of Apuntes)
        Subcuentas = New SubCuenta(999) {}
        Return carpeta
    End Function

    ' Comprueba que todas las filas del diario tienen los mismos campos, que cada asiento cuadra
    ' (Debe, campo 28 = Haber, campo 29) y que cada cuenta usada está en el fichero de subcuentas.
    Friend Function CompruebaFicheros(Diario As String, Cuentas As String) As List(Of String())
        Dim filas = Lee(Diario)
        Assert.NotEmpty(filas)
        Assert.Single(filas.Select(Function(f) f.Length).Distinct())
        For Each asiento In filas.GroupBy(Function(f) f(0))
            Assert.Equal(asiento.Sum(Function(f) Importe(f(27))), asiento.Sum(Function(f) Importe(f(28))))
        Next
        Dim subcuentas = Lee(Cuentas).Select(Function(f) f(0)).ToList()
        Assert.Empty(filas.Select(Function(f) f(2)).Distinct().Except(subcuentas))
        Return filas
    End Function

    Private Function Lee(Fichero As String) As List(Of String())
        Return File.ReadAllLines(Fichero).Where(Function(l) l <> "").Select(Function(l) l.Split(";"c)).ToList()
    End Function

    Private Function Importe(Texto As String) As Decimal
        Return Decimal.Parse(Texto, Globalization.CultureInfo.InvariantCulture)
    End Function

End Module

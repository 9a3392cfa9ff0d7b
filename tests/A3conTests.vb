' Pruebas del enlace A3con: ProcesaFechas escribe suenlace.dat con registros de ancho fijo.
<Collection("Global")>
Public Class A3conTests

    Private Shared ReadOnly Datos As String = Path.Combine(Path.GetDirectoryName(GetType(A3conTests).Assembly.Location), "..", "Datos", "a3con")

    ' Escribe el maestro y el día en una carpeta de trabajo temporal (así no se llama a ais.exe),
    ' carga los datos generales y las cuentas, fija lo que la licencia permitiría y devuelve los
    ' registros de suenlace.dat. Dos empresas: el local es de la "1" y el almacén de la "2".
    Private Shared Function Genera(agrupar As Boolean, Optional dia As String = "2024-03-05.xml",
                                   Optional cambiaDia As Func(Of String, String) = Nothing,
                                   Optional ivasExtra As String = "") As String()
        Dim carpeta As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(carpeta)
        File.WriteAllText(Path.Combine(carpeta, "garnonor.xml"), File.ReadAllText(DiaDeEjemplo.MaestroDeEjemplo).Replace("</Vats>", ivasExtra & "</Vats>"))
        Dim texto As String = File.ReadAllText(Path.Combine(Datos, dia))
        File.WriteAllText(Path.Combine(carpeta, "2024-03-05.xml"), If(cambiaDia Is Nothing, texto, cambiaDia(texto)))

        MySettings = New Configuracion With {.AplicacionContable = AplicacionContable.A3con, .CarpetaDeTrabajo = carpeta,
            .RutaAis = carpeta, .ModoSociedad = Modo.MultiplesSociedades}
        NumeroDeEmpresas = 2
        ConfiguracionEmpresas(0) = New ConfiguracionEmpresa With {.IdEmpresa = "1", .DigitosPlanContable = 8}
        ConfiguracionEmpresas(1) = New ConfiguracionEmpresa With {.IdEmpresa = "2", .DigitosPlanContable = 8}
        Assert.True(XmlDatosGenerales(Path.Combine(carpeta, "garnonor.xml")))
        Assert.True(LeeConfiguracionDeCuentas(Path.Combine(Datos, "Garnonor.accounts.xml")))
        ConfiguracionLocales(0).TicketsAgrupados = agrupar
        ModoDemo = True
        NumeroDeLocalesConLicencia = 1
        GenerarCompras = True
        BorrarFicheros = False
        Asientos = New Collections.Generic.List(Of Apuntes)
        Subcuentas = New SubCuenta(999) {}

        ProcesaFechas(#2024-03-05#, #2024-03-05#)
        Dim registros As String() = File.ReadAllLines(Path.Combine(carpeta, "suenlace.dat"))
        Directory.Delete(carpeta, True)
        Return registros
    End Function

    ' Dónde empieza cada importe con signo (14 caracteres) según el tipo de registro (columna 15).
    Private Shared Function Importes(tipo As Char) As Integer()
        Select Case tipo
            Case "0"c, "1"c, "2"c : Return {99}
            Case "9"c : Return {101, 120}
            Case "4"c : Return {274}
            Case Else : Return {}
        End Select
    End Function

    <Theory>
    <InlineData(True)>
    <InlineData(False)>
    Public Sub ProcesaFechas_A3con_EscribeSuenlaceBienFormado(agrupar As Boolean)
        Dim registros As String() = Genera(agrupar)

        Assert.NotEmpty(registros)
        For Each r As String In registros
            Assert.Equal(510, r.Length)
            ' La compra (factura FP77, proveedor) es de la empresa de su almacén.
            Assert.Equal(If(r.Contains("FP77") Or r.Contains("PROVEEDOR"), "00002", "00001"), r.Substring(1, 5))
            For Each inicio As Integer In Importes(r(14))
                Assert.Matches("^[+-]\d{10}\.\d{2}$", r.Substring(inicio, 14))
            Next
        Next
        ' Un registro de IVA por cada tipo usado en cada documento.
        For Each esperado As String() In {({"T1", "10.00"}), ({"R1", "10.00"}), ({"F1", "21.00"}), ({"C1/FP77", "21.00"})}
            Assert.Contains(registros, Function(r) r(14) = "9"c AndAlso r.Substring(69, 30).Contains(esperado(0)) AndAlso r.Substring(115, 5) = esperado(1))
        Next
        Assert.Contains(registros, Function(r) r.Substring(69, 30).StartsWith("S/Fac.Nº: C1/FP77"))
        ' El pago con tarjeta de la compra (última forma de pago).
        Assert.Contains(registros, Function(r) r.Substring(14, 13) = "057200002    ")
        ' El efectivo devuelto va con signo en el registro de ampliación.
        Assert.Contains(registros, Function(r) r(14) = "4"c AndAlso r.Substring(274, 14) = "-0000000012.10")
    End Sub

    <Fact>
    Public Sub TicketsAgrupados_CuatroTiposUsados_DosAsientosConSuIvaYAmpliacion()
        Dim registros As String() = Genera(True, "cuatro-ivas.xml", Nothing,
            "<Vat Id=""3"" Name=""Super"" VatRate=""0.04"" Enabled=""true""/><Vat Id=""4"" Name=""Otro"" VatRate=""0.05"" Enabled=""true""/>")

        Assert.Equal({"21.00", "10.00", "04.00", "05.00"}, registros.Where(Function(r) r(14) = "9"c).Select(Function(r) r.Substring(115, 5)))
        Assert.Equal(2, registros.Count(Function(r) r(14) = "4"c))
    End Sub

    ' Un cobro con una forma de pago que no está en el enlace se anota en la posición 1 (la
    ' tarjeta aquí), igual que en los abonos: el fichero sale como si fuera la tarjeta.
    <Theory>
    <InlineData(True)>
    <InlineData(False)>
    Public Sub FormaDePagoDesconocida_SeAnotaEnLaPosicion1(agrupar As Boolean)
        Dim desconocida As Func(Of String, String) =
            Function(t) t.Substring(0, t.IndexOf("<PurchaseInvoices>")).Replace("MethodId=""2""", "MethodId=""9""") & t.Substring(t.IndexOf("<PurchaseInvoices>"))

        Assert.Equal(Genera(agrupar), Genera(agrupar, cambiaDia:=desconocida))
    End Sub

    ' El registro de ampliación (tipo 4) marca el cobro en efectivo (columna 273) y lleva el importe
    ' en efectivo de su documento, o de todo el resumen si los tickets van agrupados. Un documento
    ' sin cobros no es efectivo aunque el anterior lo fuera; la compra C1/7 tiene dos albaranes.
    <Theory>
    <InlineData(False)>
    <InlineData(True)>
    Public Sub CobrosEnEfectivo_MarcaEImporteEnLaAmpliacion(agrupar As Boolean)
        Dim ventas As String() = If(agrupar, {"S+0000000033.00", "S-0000000024.20"},
            {"S+0000000011.00", "S+0000000022.00", "N+0000000000.00", "S-0000000012.10", "S-0000000012.10", "N+0000000000.00"})
        Dim resto As String() = {"S+0000000121.00", "N+0000000000.00", "S-0000000121.00", "N+0000000000.00", "S+0000000060.50", "N+0000000000.00"}

        Assert.Equal(ventas.Concat(resto), Genera(agrupar, "efectivo.xml").Where(Function(r) r(14) = "4"c).Select(Function(r) r.Substring(273, 15)))
    End Sub

    ' Una forma de pago de compras que no está en el almacén se anota en la posición 1 (la
    ' tarjeta), como en las ventas, en lugar de parar la generación.
    <Fact>
    Public Sub FormaDePagoDesconocidaEnCompras_SeAnotaEnLaPosicion1()
        Dim desconocida As Func(Of String, String) =
            Function(t) t.Substring(0, t.IndexOf("<PurchaseInvoices>")) & t.Substring(t.IndexOf("<PurchaseInvoices>")).Replace("MethodId=""2""", "MethodId=""9""")

        Assert.Equal(Genera(False), Genera(False, cambiaDia:=desconocida))
    End Sub

End Class

' Pruebas de la exportación a SaecData (Sage50: Diario y Subcuentas por empresa) con el día de ejemplo de tests/Datos/contaplus.
<Collection("Global")>
Public Class SaecDataTests

    <Fact>
    Public Sub ProcesaFechas_Multiempresa_EscribeDiarioYSubcuentasPorEmpresa()
        Dim carpeta As String = DiaDeEjemplo.Prepara(AplicacionContable.SaecData, Modo.MultiplesSociedades, 2)
        ' Las ventas del local van a la empresa E0 y las compras del almacén a la E1.
        ConfiguracionAlmacenes(0).IndiceEmpresa = 1

        Assert.True(ProcesaFechas(#2024-03-05#, #2024-03-05#) > 0)

        For Each empresa In {"E0", "E1"}
            DiaDeEjemplo.CompruebaFicheros(Path.Combine(carpeta, "Diario_" & empresa & ".csv"), Path.Combine(carpeta, "Subcuentas_" & empresa & ".csv"))
        Next
        Directory.Delete(carpeta, True)
    End Sub

    <Fact>
    Public Sub ProcesaFechas_TicketsSinClienteNoAgrupados_EscribeDiarioYSubcuentas()
        Dim carpeta As String = DiaDeEjemplo.Prepara(AplicacionContable.SaecData)
        ConfiguracionLocales(0).TicketsAgrupados = False

        ProcesaFechas(#2024-03-05#, #2024-03-05#)

        DiaDeEjemplo.CompruebaFicheros(Path.Combine(carpeta, "Diario.csv"), Path.Combine(carpeta, "Subcuentas.csv"))
        Directory.Delete(carpeta, True)
    End Sub

    <Fact>
    Public Sub ProcesaFechas_LocalConDepartamentoYProyecto_LasComprasNoLosHeredan()
        Dim carpeta As String = DiaDeEjemplo.Prepara(AplicacionContable.SaecData)
        ConfiguracionLocales(0).DepartamentoProyecto = "10,OBRA"

        ProcesaFechas(#2024-03-05#, #2024-03-05#)

        ' Departamento y proyecto (campos 13 y 14): los del local en sus ventas, vacíos en la compra (P, campo 57).
        Dim diario = DiaDeEjemplo.CompruebaFicheros(Path.Combine(carpeta, "Diario.csv"), Path.Combine(carpeta, "Subcuentas.csv"))
        Assert.Contains(diario, Function(f) f(12) = "10" And f(13) = "OBRA")
        Assert.All(diario.Where(Function(f) f(56) = "P"), Sub(f) Assert.Equal({"", ""}, {f(12), f(13)}))
        Assert.Contains(diario, Function(f) f(56) = "P")
        Directory.Delete(carpeta, True)
    End Sub

End Class

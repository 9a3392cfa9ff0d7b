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

    ' Procesa el día de ejemplo con el maestro y el día cambiados por cambia y devuelve el diario comprobado.
    Private Shared Function DiarioCambiado(agrupar As Boolean, cambia As Func(Of String, String), Optional ajusta As Action = Nothing) As List(Of String())
        Dim carpeta As String = DiaDeEjemplo.Prepara(AplicacionContable.Contaplus)
        For Each fichero In {"garnonor.xml", "2024-03-05.xml"}
            File.WriteAllText(Path.Combine(carpeta, fichero), cambia(File.ReadAllText(Path.Combine(carpeta, fichero))))
        Next
        Assert.True(XmlDatosGenerales(Path.Combine(carpeta, "garnonor.xml")))
        Assert.True(LeeConfiguracionDeCuentas(Path.Combine(Path.GetDirectoryName(GetType(ContaplusTests).Assembly.Location), "..", "Datos", "contaplus", "Garnonor.accounts.xml")))
        ConfiguracionLocales(0).TicketsAgrupados = agrupar
        If ajusta IsNot Nothing Then ajusta()
        ProcesaFechas(#2024-03-05#, #2024-03-05#)
        Dim diario = DiaDeEjemplo.CompruebaFicheros(Path.Combine(carpeta, "Diario.csv"), Path.Combine(carpeta, "Subcuentas.csv"))
        Directory.Delete(carpeta, True)
        Return diario
    End Function

    ' Con el IVA general al 7 %, cada documento lleva su línea de IVA del 7 % en la cuenta de ese IVA.
    <Theory>
    <InlineData(True)>
    <InlineData(False)>
    Public Sub IvaDelSiete_CadaDocumentoEnSuCuenta(agrupar As Boolean)
        Dim diario = DiarioCambiado(agrupar, Function(t) t.Replace("VatRate=""0.21""", "VatRate=""0.07"""))

        Dim siete = diario.Where(Function(f) f(9) = "7").Select(Function(f) f(2)).ToList()
        Assert.Equal(If(agrupar, 5, 6), siete.Count)
        Assert.All(siete, Sub(c) Assert.EndsWith("00021", c))
    End Sub

    ' Un cobro o un pago con una forma de pago que no está en el enlace se anota en la posición 1 (la
    ' tarjeta). La compra C1/P77 ya se pagó con tarjeta.
    <Theory>
    <InlineData(True)>
    <InlineData(False)>
    Public Sub FormaDePagoDesconocida_SeAnotaEnLaPosicion1(agrupar As Boolean)
        Dim ventas = Function(t As String, cambia As Func(Of String, String)) cambia(t.Substring(0, t.IndexOf("<PurchaseInvoices>"))) & t.Substring(t.IndexOf("<PurchaseInvoices>"))
        Dim tarjeta = DiarioCambiado(agrupar, Function(t) If(t.Contains("<PurchaseInvoices>"), ventas(t, Function(v) v.Replace("MethodId=""1""", "MethodId=""2""")), t))
        Dim desconocida = DiarioCambiado(agrupar, Function(t) If(t.Contains("<PurchaseInvoices>"), ventas(t, Function(v) v.Replace("MethodId=""1""", "MethodId=""9""").Replace("MethodId=""2""", "MethodId=""9""")), t))
        Dim compras = Function(t As String) t.Substring(0, t.IndexOf("<PurchaseInvoices>")) & t.Substring(t.IndexOf("<PurchaseInvoices>")).Replace("MethodId=""2""", "MethodId=""9""")

        Assert.Equal(tarjeta, desconocida)
        Assert.Equal(DiarioCambiado(agrupar, Function(t) t), DiarioCambiado(agrupar, Function(t) If(t.Contains("<PurchaseInvoices>"), compras(t), t)))
    End Sub

    ' Con dos TPV, los cobros en un punto de venta desconocido van al segundo (posición 1) y cada
    ' documento sin pagos al primero, no al del documento anterior.
    <Theory>
    <InlineData(True)>
    <InlineData(False)>
    Public Sub DocumentosSinPagosYPuntoDeVentaDesconocido_VentasAlTpvQueToca(agrupar As Boolean)
        Dim cambia = Function(t As String) As String
                         If Not t.Contains("<Invoices>") Then Return t.Replace("<PointOfSale Id=""1"" Name=""TPV 1""/>", "<PointOfSale Id=""1"" Name=""TPV 1""/><PointOfSale Id=""2"" Name=""TPV 2""/>")
                         Dim dia As New XmlDocument
                         dia.LoadXml(t.Replace("PosId=""1""", "PosId=""5"""))
                         Dim facturas = dia.SelectSingleNode("//Invoices")
                         For Each factura As XmlNode In facturas.SelectNodes("Invoice").Cast(Of XmlNode).ToList()
                             Dim copia = factura.CloneNode(True)
                             copia.RemoveChild(copia.SelectSingleNode("Payments"))
                             facturas.AppendChild(copia)
                         Next
                         Return dia.OuterXml
                     End Function
        Dim diario = DiarioCambiado(agrupar, cambia)

        ' Ventas de los documentos sin pagos (TPV 1, sufijo 01): tickets y devoluciones agrupados o uno por documento.
        Assert.Equal(If(agrupar, 4, 5), diario.Where(Function(f) f(2).StartsWith("70") And f(2).EndsWith("01")).Count())
        Assert.Equal(If(agrupar, 4, 5), diario.Where(Function(f) f(2).StartsWith("70") And f(2).EndsWith("02")).Count())
    End Sub

    ' La devolución agrupada lleva como factura rectificada el número de su RelatedInvoice, o nada sin ella.
    <Theory>
    <InlineData(True, "01010101")>
    <InlineData(False, "")>
    Public Sub DevolucionesAgrupadas_FacturaRectificadaDeLaRelatedInvoice(relacionada As Boolean, esperada As String)
        DiarioCambiado(True, Function(t) If(relacionada, t, t.Replace("<RelatedInvoice Serie=""T1"" Number=""101""/>", "")))

        Assert.Equal(esperada, Asientos.Single(Function(a) a.TipoDeOperacion = Apuntes.TiposDeOperacion.ResumenDeRectificativas And a.TipoDeApunte = Apuntes.TiposDeApunte.Cliente).FacturaRectificada)
    End Sub

    ' Dos compras del proveedor con un código de cuenta de un carácter: cuenta generada (o la genérica
    ' del almacén) en todas sus líneas y base 0 en cada línea del proveedor.
    <Theory>
    <InlineData(False, "40001007")>
    <InlineData(True, "40000099")>
    Public Sub DosCompras_CuentaDelProveedorYBaseDeSuLinea(generica As Boolean, cuenta As String)
        Dim cambia = Function(t As String) As String
                         Dim i = t.IndexOf("<PurchaseInvoice ")
                         If i < 0 Then Return t
                         Dim compra = t.Substring(i, t.IndexOf("</PurchaseInvoices>") - i).Replace("<Supplier Id=""7""", "<Supplier AccountCode=""4"" Id=""7""")
                         Return t.Substring(0, i) & compra & compra.Replace("P77", "P78") & t.Substring(t.IndexOf("</PurchaseInvoices>"))
                     End Function
        Dim diario = DiarioCambiado(True, cambia, Sub()
                                                      ConfiguracionAlmacenes(0).ModoCuentaGenericaProveedores = generica
                                                      ConfiguracionAlmacenes(0).CuentaGenericaProveedores = "40000099"
                                                  End Sub)

        Dim proveedor = diario.Where(Function(f) f(5).StartsWith("S/Fac.")).ToList()
        Assert.Equal(2, proveedor.Count)
        Assert.All(proveedor, Sub(f) Assert.Equal(cuenta & " 0.00", f(2) & " " & f(29)))
        Assert.Equal(2, diario.Where(Function(f) f(5).StartsWith("Pago S/Fac.") And f(2) = cuenta).Count())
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

' Pruebas de la exportación a Contasol: ProcesaFechas escribe los libros .xlsx de cada empresa.
<Collection("Global")>
Public Class ContasolTests

    Private Shared ReadOnly Datos As String = Path.Combine(Path.GetDirectoryName(GetType(ContasolTests).Assembly.Location), "..", "Datos", "contasol")

    ' Deja el maestro y el día en una carpeta de trabajo nueva (así no se llama a ais.exe), carga
    ' datos generales y cuentas, fija lo que permitiría la licencia y procesa el 2024-03-05.
    Private Shared Function Procesa(maestro As String, cuentas As String, dia As String, multiples As Boolean) As String
        Dim carpeta As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(carpeta)
        File.Copy(maestro, Path.Combine(carpeta, "garnonor.xml"))
        File.Copy(Path.Combine(Datos, dia), Path.Combine(carpeta, "2024-03-05.xml"))
        MySettings = New Configuracion With {.AplicacionContable = AplicacionContable.Contasol, .CarpetaDeTrabajo = carpeta,
            .ModoSociedad = If(multiples, Modo.MultiplesSociedades, Modo.SociedadUnica)}
        NumeroDeEmpresas = If(multiples, 2, 1)
        For i = 0 To 1
            ConfiguracionEmpresas(i) = New ConfiguracionEmpresa With {.IdEmpresa = "E" & i, .DigitosPlanContable = 8, .LibroDeIva = i + 1}
        Next
        Assert.True(XmlDatosGenerales(Path.Combine(carpeta, "garnonor.xml")))
        Assert.True(LeeConfiguracionDeCuentas(Path.Combine(Datos, cuentas)))
        ModoDemo = True : NumeroDeLocalesConLicencia = NumeroDeLocales : GenerarCompras = True
        BorrarFicheros = False
        Asientos = New List(Of Apuntes)
        Subcuentas = New SubCuenta(999) {}
        ProcesaFechas(#2024-03-05#, #2024-03-05#)
        Return carpeta
    End Function

    ' Texto de cada celda de la primera hoja, una matriz por fila.
    Private Shared Function LeeHoja(fichero As String) As List(Of String())
        Using libro = DocumentFormat.OpenXml.Packaging.SpreadsheetDocument.Open(fichero, False)
            Return libro.WorkbookPart.WorksheetParts.First().Worksheet.Descendants(Of DocumentFormat.OpenXml.Spreadsheet.Row)().
                Select(Function(f) f.Elements(Of DocumentFormat.OpenXml.Spreadsheet.Cell)().Select(Function(c) c.InnerText).ToArray()).ToList()
        End Using
    End Function

    ' En Apu.xlsx cada asiento empieza donde Orden (D) vuelve a 1; su Debe (I) debe igualar su Haber (J).
    Private Shared Sub CompruebaQueCuadran(apu As List(Of String()))
        Dim asientos As New List(Of List(Of String()))
        For Each registro As String() In apu
            If registro(3) = "1" Then asientos.Add(New List(Of String()))
            asientos.Last().Add(registro)
        Next
        Assert.NotEmpty(asientos)
        For Each asiento In asientos
            Dim debe As Decimal = asiento.Sum(Function(f) CDec(f(8))), haber As Decimal = asiento.Sum(Function(f) CDec(f(9)))
            Assert.True(debe = haber, asiento(0)(6) & ": Debe " & debe & ", Haber " & haber)
        Next
    End Sub

    <Fact>
    Public Sub ProcesaFechas_EscribeLosSeisLibrosYCadaAsientoCuadra()
        Dim carpeta As String = Procesa(DiaDeEjemplo.MaestroDeEjemplo, "cuentas.xml", "dia.xml", False)

        For Each libro In {"Ivr", "Ivs", "Apu", "Mae", "Cli", "Pro"}
            Assert.NotEmpty(LeeHoja(Path.Combine(carpeta, libro & ".xlsx")))
        Next
        CompruebaQueCuadran(LeeHoja(Path.Combine(carpeta, "Apu.xlsx")))
        ' Cada devolución (clave de operación 4, columna AX) lleva su IVA en Base1 (I), nada en Base2 (J).
        Dim devoluciones = LeeHoja(Path.Combine(carpeta, "Ivr.xlsx")).Where(Function(f) f(49) = "4").
            Select(Function(f) f(4) & " " & f(8) & " " & f(17) & "|" & f(9) & f(18))
        Assert.Equal({"1 10 2,1|", "2 5 0,5|", "1 10 2,1|", "2 10 1|"}, devoluciones)
        Directory.Delete(carpeta, True)
    End Sub

    <Fact>
    Public Sub ProcesaFechas_VariasEmpresas_ExportaLasComprasDelSegundoAlmacenYConRedondeo()
        ' E0: el local y el segundo almacén (libro 1); E1: el primer almacén (libro 2). La compra 2
        ' lleva un IVA del 10 % que no tiene cuenta, así que su importe va a una línea de redondeo.
        Dim carpeta As String = Procesa(Path.Combine(Datos, "maestro2.xml"), "cuentas2.xml", "dia2.xml", True)

        ' Código, libro y factura de cada registro de IVA.
        Dim Registros = Function(empresa As String, libro As String) LeeHoja(Path.Combine(carpeta, empresa, libro & ".xlsx")).Select(Function(f) f(0) & " " & f(1) & " " & f(4))
        Assert.Equal({"1 1 00001-00001"}, Registros("E0", "Ivr"))
        Assert.Equal({"1 1 1"}, Registros("E0", "Ivs"))
        Assert.Equal({"1 2 2"}, Registros("E1", "Ivs"))
        CompruebaQueCuadran(LeeHoja(Path.Combine(carpeta, "E0", "Apu.xlsx")))
        CompruebaQueCuadran(LeeHoja(Path.Combine(carpeta, "E1", "Apu.xlsx")))
        Directory.Delete(carpeta, True)
    End Sub

    <Fact>
    Public Sub ProcesaFechas_Devoluciones_FechaDeLaFacturaRectificadaComoLasDemas()
        Dim carpeta As String = Procesa(DiaDeEjemplo.MaestroDeEjemplo, "cuentas.xml", "dia.xml", False)

        ' En Ivr.xlsx la fecha de la factura rectificada (Z) se escribe como la fecha (C): dd/MM/yyyy.
        Dim rectificativas = LeeHoja(Path.Combine(carpeta, "Ivr.xlsx")).Where(Function(f) f(24) <> "").ToList()
        Assert.NotEmpty(rectificativas)
        Assert.All(rectificativas, Sub(f) Assert.Equal(f(2), f(25)))
        Directory.Delete(carpeta, True)
    End Sub

    <Fact>
    Public Sub ProcesaFechas_OchentaClientesYProveedoresMas_TodasLasCuentasEnMaeCliYPro()
        ' El día de ejemplo con 80 facturas y 80 compras más, cada una de un cliente o proveedor
        ' distinto (Id 101 a 180).
        Dim dia As New XmlDocument
        dia.Load(Path.Combine(Datos, "dia.xml"))
        For Each documento In {"//Invoice[@DocumentType='StandardInvoice']/Customer", "//PurchaseInvoice/Supplier"}
            Dim tercero = CType(dia.SelectSingleNode(documento), XmlElement)
            For n = 2 To 81
                Dim copia = CType(tercero.ParentNode.CloneNode(True), XmlElement)
                copia.SetAttribute("Number", n)
                CType(copia.SelectSingleNode(tercero.Name), XmlElement).SetAttribute("Id", 99 + n)
                tercero.ParentNode.ParentNode.AppendChild(copia)
            Next
        Next
        Dim fichero As String = Path.GetTempFileName()
        dia.Save(fichero)
        Dim carpeta As String = Procesa(DiaDeEjemplo.MaestroDeEjemplo, "cuentas.xml", fichero, False)

        ' Cada cuenta de Apu.xlsx (E) está en Mae.xlsx (A); en Cli.xlsx, Contados, el cliente 25 y
        ' los 80 nuevos; en Pro.xlsx, el proveedor 7 y los 80 nuevos.
        Dim cuentas = LeeHoja(Path.Combine(carpeta, "Mae.xlsx")).Select(Function(f) f(0))
        Assert.Empty(LeeHoja(Path.Combine(carpeta, "Apu.xlsx")).Select(Function(f) f(4)).Distinct().Except(cuentas))
        Assert.Equal(82, LeeHoja(Path.Combine(carpeta, "Cli.xlsx")).Count)
        Assert.Equal(81, LeeHoja(Path.Combine(carpeta, "Pro.xlsx")).Count)
        File.Delete(fichero)
        Directory.Delete(carpeta, True)
    End Sub

    ' Como el anterior con los almacenes de las compras cambiados: la compra con redondeo es ahora del
    ' segundo almacén, que es de E0, y su redondeo va a E0.
    <Fact>
    Public Sub VariasEmpresas_CompraConRedondeoDelSegundoAlmacenEnSuEmpresa()
        Dim dia As String = Path.GetTempFileName()
        File.WriteAllText(dia, File.ReadAllText(Path.Combine(Datos, "dia2.xml")).Replace("<Warehouse Id=""2""/>", "<Warehouse Id=""x""/>").
            Replace("<Warehouse Id=""1""/>", "<Warehouse Id=""2""/>").Replace("<Warehouse Id=""x""/>", "<Warehouse Id=""1""/>"))
        Dim carpeta As String = Procesa(Path.Combine(Datos, "maestro2.xml"), "cuentas2.xml", dia, True)

        CompruebaQueCuadran(LeeHoja(Path.Combine(carpeta, "E0", "Apu.xlsx")))
        CompruebaQueCuadran(LeeHoja(Path.Combine(carpeta, "E1", "Apu.xlsx")))
        Directory.Delete(carpeta, True)
        File.Delete(dia)
    End Sub

End Class

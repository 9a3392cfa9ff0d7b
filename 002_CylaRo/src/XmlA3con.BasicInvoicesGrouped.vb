' Reads an invoice XML file, keeps only the basic invoices that belong to one configured location,
' and turns their totals into one grouped set of accounting lines appended to the shared Asientos
' list. Tax amounts from each invoice are summed into a grid of POS rows by VAT account columns.
' The grid is then collapsed into per-rate totals and posted as a customer debit with up to three
' sales and VAT lines per entry, followed by a debit and credit pair for each payment method used.
' Entry numbering starts from the ByRef argument, and the next free number is written back so
' successive calls chain their numbering. The class fields ImporteEnMetalico and EnMetalico are
' reset here and filled across the whole summary.
Imports System.Xml

Partial Public Class XmlA3con

#Region "Facturas sin desglosar"

    ''' <summary>
    ''' Returns False when the file has no Invoice nodes or when none of them is a BasicInvoice for
    ''' this location, and True once the lines are added. Local indexes ConfiguracionLocales, and
    ''' NumeroAsientoInicial is read as the first entry number and overwritten with the next unused
    ''' one.
    ''' </summary>
    Public Function XML_BasicInvoicesGrouped(Fichero As String, ByRef NumeroAsientoInicial As Integer, Local As Integer) As Boolean

        Dim SumaBasesImponibles As Double
        Dim ObjCliente As Clientes
        Dim PaymentMethod(NumeroDeFormasDePago - 1) As Declaraciones.PaymentMethod
        Dim CuentasDeIvaArray(NumeroDeTiposDeIva - 1) As Declaraciones.Tax
        ' Indexed as (POS row, VAT account column), with columns in the same order as the
        ' location's VAT accounts. It keeps the global dimensions, so rows and columns beyond this
        ' location's own counts stay at their defaults.
        Dim Tpv(NumeroDeTpvs - 1, NumeroDeTiposDeIva - 1) As XmlA3con.Pos

        ' A ReDim upper bound equal to the count gives count + 1 slots. The scans below run to the
        ' count inclusive, so they reach that extra slot as well.
        ReDim CuentasDeIvaArray(ConfiguracionLocales(Local).NumeroDeCuentasDeIva)
        Array.Copy(ConfiguracionLocales(Local).CuentasDeIva, CuentasDeIvaArray, ConfiguracionLocales(Local).CuentasDeIva.Length)

        ReDim PaymentMethod(ConfiguracionLocales(Local).CountPaymentMethod)
        ' SumAmount on these slots collects the per-method totals that the payment lines at the
        ' end post.
        Array.Copy(ConfiguracionLocales(Local).PaymentMethod, PaymentMethod, ConfiguracionLocales(Local).PaymentMethod.Length)

        ' Every cell used by this location is prefilled with its POS identity and the VAT account
        ' of its column, and its amounts are zeroed. Later code then only has to add numbers into
        ' the cells.
        For IndiceTpv = 0 To ConfiguracionLocales(Local).NumeroDeTpvs - 1
            For ColIva = 0 To ConfiguracionLocales(Local).NumeroDeCuentasDeIva - 1
                Tpv(IndiceTpv, ColIva).Id = ConfiguracionLocales(Local).Tpvs(IndiceTpv).Id
                Tpv(IndiceTpv, ColIva).Name = ConfiguracionLocales(Local).Tpvs(IndiceTpv).Name
                Tpv(IndiceTpv, ColIva).TotalImporte = 0
                Tpv(IndiceTpv, ColIva).BaseImponible = 0
                Tpv(IndiceTpv, ColIva).TipoDeIva = ConfiguracionLocales(Local).CuentasDeIva(ColIva).Type
                Tpv(IndiceTpv, ColIva).CuotaDeIva = 0
                Tpv(IndiceTpv, ColIva).CuentaDeIvaVentas = ConfiguracionLocales(Local).CuentasDeIva(ColIva).Account
                Tpv(IndiceTpv, ColIva).CuentaDeIvaCompras = ConfiguracionLocales(Local).CuentasDeIva(ColIva).AccountForPurchase
                Tpv(IndiceTpv, ColIva).Suffix = ConfiguracionLocales(Local).Tpvs(IndiceTpv).Suffix
            Next
        Next

        Dim TipoDeDocumento As String = ""
        Dim Serie As String
        ' These strings are compared against the Integer invoice number, so the implicit
        ' conversion makes the test numeric. For example, invoices 105, 103 and 110 leave "103"
        ' and "110". The "9999999" start value also serves to detect that nothing matched.
        Dim PrimeraFactura As String = "9999999"
        Dim UltimaFactura As String = "0"

        Dim tipoIva As Double
        Dim indiceArray As Integer
        Dim CodTpv As Integer
        Dim posTpv As Integer
        Dim BaseImponible As Decimal
        Dim Total As Decimal
        Dim ImporteIva As Decimal
        Dim Idformapago As Integer
        Dim Importe As Double
        Dim IndiceFormaPago As Integer
        Dim CodigoEmpresa As String = ""
        Dim NumeroDeAsiento As Integer
        Dim SerieFacturaTotales As String = ""
        Dim NumeroDeFactura As Integer
        Dim FechaDeVentasTickets As String = ""

        Dim XmlDoc As XmlDocument
        Dim FacturaNodeList As XmlNodeList
        Dim FacturaNode As XmlNode
        Dim PaymentsNodeList As XmlNodeList
        Dim PaymentNode As XmlNode
        Dim TaxesNodeList As XmlNodeList
        Dim TaxNode As XmlNode

        XmlDoc = New XmlDocument

        ' A missing or malformed file throws from Load; this method does not catch it.
        XmlDoc.Load(Fichero)

        FacturaNodeList = XmlDoc.SelectNodes("//Invoices/Invoice")

        ' This return comes before the cash fields are reset, so they keep whatever values they
        ' held before.
        If FacturaNodeList.Count = 0 Then
            Return False
        End If

        NumeroDeAsiento = NumeroAsientoInicial
        ' El efectivo y su marca son de todas las facturas del resumen.
        ImporteEnMetalico = 0.0
        EnMetalico = False
        Dim ContadorCobrosEnMetalico As Integer = 0
        Dim ContadorCobrosNOMetalico As Integer = 0

        For Each FacturaNode In FacturaNodeList
            SerieFacturaTotales = FacturaNode.Attributes.GetNamedItem("Serie").Value
            ' GetNamedItem gives Nothing for a missing attribute, so .Value throws and the catch
            ' looks the type up by the invoice series instead.
            Try
                TipoDeDocumento = FacturaNode.Attributes.GetNamedItem("DocumentType").Value
            Catch ex As Exception
                TipoDeDocumento = AccesoSql.ObtenerTipoDeDocumento(SerieFacturaTotales)
            End Try
            NumeroDeFactura = FacturaNode.Attributes.GetNamedItem("Number").Value
            Dim fecha As String = FacturaNode.Attributes.GetNamedItem("BusinessDay").Value
            ' This date and CodigoEmpresa are set for every invoice, before the filter below. The
            ' posting date is therefore that of the last invoice in the file.
            FechaDeVentasTickets = CDate(fecha).ToString("yyyyMMdd")
            Dim DayFormated As String = CDate(fecha).ToString("dd-MM-yy")
            Dim IdLocalDocumento As Integer = CInt(FacturaNode.SelectSingleNode("Workplace").Attributes.GetNamedItem("Id").Value)
            Dim IdLocal As Integer = ConfiguracionLocales(Local).IdLocal
            CodigoEmpresa = ConfiguracionEmpresas(ConfiguracionLocales(Local).IndiceEmpresa).IdEmpresa
            ' Only basic invoices whose Workplace Id equals this location's IdLocal are added up;
            ' all other invoices are read and skipped.
            If TipoDeDocumento = "BasicInvoice" And IdLocal = IdLocalDocumento Then
                ' Serie ends up holding the series of the last matching invoice, and that value is
                ' used in every line's concept.
                Serie = SerieFacturaTotales
                If NumeroDeFactura < PrimeraFactura Then
                    PrimeraFactura = NumeroDeFactura
                End If
                If NumeroDeFactura > UltimaFactura Then
                    UltimaFactura = NumeroDeFactura
                End If
                Dim FacturaTotales = FacturaNode.SelectSingleNode("Totals")
                Dim TotalAmount As Decimal
                Dim BaseAmount As Decimal
                Dim VatAMount As Decimal
                Dim VatRate As Decimal
                ' The dot is swapped for a comma before the implicit conversion, which parses with
                ' the current culture. The code therefore expects a comma decimal separator; for
                ' example, "12.50" becomes "12,50", which is 12.5.
                TotalAmount = FacturaTotales.Attributes.GetNamedItem("GrossAmount").Value.Replace(".", ",")
                BaseAmount = FacturaTotales.Attributes.GetNamedItem("NetAmount").Value.Replace(".", ",")
                VatAMount = FacturaTotales.Attributes.GetNamedItem("VatAmount").Value.Replace(".", ",")
                PaymentsNodeList = FacturaNode.SelectNodes("Payments/Payment")
                ' The POS row for this invoice's taxes comes from its payments. With no payments
                ' the row stays 0, and with several payments the PosId of the last one decides the
                ' row.
                posTpv = 0
                For Each PaymentNode In PaymentsNodeList
                    If PaymentNode Is Nothing Then
                        GoTo SaltarPagos
                    End If
                    Idformapago = PaymentNode.Attributes.GetNamedItem("MethodId").Value
                    Importe = PaymentNode.Attributes.GetNamedItem("Amount").Value.Replace(".", ",")
                    IndiceFormaPago = -1
                    ' The search covers slots 0 to CountPaymentMethod inclusive, and the first
                    ' slot whose Id matches wins.
                    For Ind = 0 To ConfiguracionLocales(Local).CountPaymentMethod
                        If PaymentMethod(Ind).Id = Idformapago Then
                            IndiceFormaPago = Ind
                            Exit For
                        End If
                    Next
                    If IndiceFormaPago = -1 Then
                        Libreria.LineaLog("La tabla de formas de pago no se corresponde con la definida en el enlace para las ventas")
                        ' An unknown method is logged and its amount goes to slot 1. The same fall
                        ' back to index 1 is used below for unknown POS ids and VAT rates.
                        IndiceFormaPago = 1
                    End If
                    PaymentMethod(IndiceFormaPago).SumAmount += Importe
                    ' A method whose Type is "Efectivo" counts as cash; its amount is added to the
                    ' summary-wide cash total.
                    If PaymentMethod(IndiceFormaPago).Type = "Efectivo" Then
                        ImporteEnMetalico += Importe
                        ContadorCobrosEnMetalico += 1
                    Else
                        ContadorCobrosNOMetalico += 1
                    End If
                    CodTpv = PaymentNode.Attributes.GetNamedItem("PosId").Value
                    posTpv = -1
                    For IndiceTpv = 0 To ConfiguracionLocales(Local).NumeroDeTpvs - 1
                        If ConfiguracionLocales(Local).Tpvs(IndiceTpv).Id = CodTpv Then
                            posTpv = IndiceTpv
                            Exit For
                        End If
                    Next
                    If posTpv = -1 Then
                        Libreria.LineaLog("La tabla de Puntos de venta no se corresponde con la definida en el enlace")
                        posTpv = 1
                    End If
                Next
SaltarPagos:
                ' Un cobro que no es en efectivo en el resumen lo quita; sólo cobros en efectivo
                ' lo ponen.
                If ContadorCobrosNOMetalico > 0 Then
                    EnMetalico = False
                ElseIf ContadorCobrosEnMetalico > 0 Then
                    EnMetalico = True
                End If
                ' Each Tax node carries the amounts of one VAT rate within the invoice.
                TaxesNodeList = FacturaNode.SelectNodes("Totals/Taxes/Tax")
                For Each TaxNode In TaxesNodeList
                    If IsNothing(TaxNode) Then
                        GoTo SaltarIVAs
                    End If
                    Total = TaxNode.Attributes.GetNamedItem("GrossAmount").Value.Replace(".", ",")
                    VatRate = TaxNode.Attributes.GetNamedItem("VatRate").Value.Replace(".", ",")
                    BaseImponible = TaxNode.Attributes.GetNamedItem("NetAmount").Value.Replace(".", ",")
                    ImporteIva = TaxNode.Attributes.GetNamedItem("VatAmount").Value.Replace(".", ",")
                    ' VatRate is a fraction, while the account Type is a percentage. For example,
                    ' "0.21" becomes 0.21, then 21, which matches an account whose Type is 21.
                    tipoIva = VatRate * 100
                    indiceArray = -1
                    For Ind = 0 To ConfiguracionLocales(Local).NumeroDeCuentasDeIva - 1
                        If CuentasDeIvaArray(Ind).Type = tipoIva Then
                            indiceArray = Ind
                            Exit For
                        End If
                    Next
                    If indiceArray = -1 Then
                        Libreria.LineaLog("La tabla de Ivas no se corresponde con la definida en el enlace")
                        indiceArray = 1
                    End If
                    ' The amounts are added into the cell for the POS row chosen from the payments
                    ' and the column of the matched VAT account.
                    Tpv(posTpv, indiceArray).BaseImponible += BaseImponible.ToString
                    Tpv(posTpv, indiceArray).TotalImporte += Total.ToString
                    Tpv(posTpv, indiceArray).CuotaDeIva += ImporteIva.ToString
SaltarIVAs:
                Next


                SumaBasesImponibles += BaseAmount
                ObjCliente.Id = 0
                ObjCliente.Tax = 0
                ObjCliente.SumGrossAmount += TotalAmount
            End If
        Next

        ' The sentinel is unchanged only when no invoice passed the type and location filter, so
        ' nothing is posted.
        If PrimeraFactura = "9999999" Then
            Return False
        End If

        'Reserva la longitud de las cuentas del array
        Dim Pos_VO As XmlA3con.Pos()
        ' This holds one slot per VAT account plus one extra, and at least the six slots the two
        ' entries below read. It collects the per-rate totals summed over all POS.
        ReDim Pos_VO(Math.Max(ConfiguracionLocales(Local).NumeroDeCuentasDeIva, 5))

        'Calcula el total de cada TPV 
        For TpvId_VO = 0 To ConfiguracionLocales(Local).NumeroDeTpvs - 1
            ' Amounts are summed down each VAT column across all POS rows. For example, POS 0 with
            ' base 100 and POS 1 with base 50 in column 2 give Pos_VO(2).BaseImponible = 150.
            ' Cells with zero base are skipped, so the suffix, account and rate come from the last
            ' POS that has a base for that column.
            For CuentaIva_VO = 0 To ConfiguracionLocales(Local).NumeroDeCuentasDeIva - 1
                If Tpv(TpvId_VO, CuentaIva_VO).BaseImponible <> 0 Then
                    Pos_VO(CuentaIva_VO).BaseImponible += Tpv(TpvId_VO, CuentaIva_VO).BaseImponible
                    Pos_VO(CuentaIva_VO).CuotaDeIva += Tpv(TpvId_VO, CuentaIva_VO).CuotaDeIva
                    Pos_VO(CuentaIva_VO).TotalImporte += Tpv(TpvId_VO, CuentaIva_VO).TotalImporte
                    Pos_VO(CuentaIva_VO).Suffix = Tpv(TpvId_VO, CuentaIva_VO).Suffix
                    Pos_VO(CuentaIva_VO).CuentaDeIvaVentas = Tpv(TpvId_VO, CuentaIva_VO).CuentaDeIvaVentas
                    Pos_VO(CuentaIva_VO).TipoDeIva = Tpv(TpvId_VO, CuentaIva_VO).TipoDeIva
                End If
            Next
        Next

        '->Cuenta el numero de cuentas IVA que han sido utilizadas...
        Dim Cuentas_Iva_VO As Integer = 0
        ' The extra slot from the ReDim is never filled, so it stays zero and is never counted.
        ' The used slots are moved to the front in order, so slots 0 to Cuentas_Iva_VO - 1 hold
        ' the used rates and the rest are empty.
        For ctaIva_VO = 0 To ConfiguracionLocales(Local).NumeroDeCuentasDeIva
            If Pos_VO(ctaIva_VO).BaseImponible <> 0 Then
                Dim Usado As XmlA3con.Pos = Pos_VO(ctaIva_VO)
                ' The slot is cleared before the write so that a slot moving onto itself is
                ' rewritten and keeps its data, while a slot moving down is left empty. For
                ' example, if columns 1 and 3 are used, column 1 moves to slot 0, column 3 moves
                ' to slot 1, and the count is 2.
                Pos_VO(ctaIva_VO) = Nothing
                Pos_VO(Cuentas_Iva_VO) = Usado
                Cuentas_Iva_VO += 1
            End If
        Next

        '->Se cuenta el numero de cuentas de cobro utilizadas
        Dim Cuentas_Pagos_VO As Integer = 0
        For ctaPago_VO = 0 To ConfiguracionLocales(Local).CountPaymentMethod
            ' This count of methods with both an amount and an account becomes NumeroLineasPago on
            ' every payment line.
            If PaymentMethod(ctaPago_VO).SumAmount <> 0 And PaymentMethod(ctaPago_VO).Account <> "" Then
                Cuentas_Pagos_VO += 1
            End If
        Next

        ' For example, series A with invoices 103 to 110 gives "A: 103-110".
        Dim Concepto_VO As String = Serie & ": " & PrimeraFactura & "-" & UltimaFactura
        Dim Apunte_VO As Apuntes
        Dim NumeroDeApunte_VO = 1

        Apunte_VO = New Apuntes

        '->Cuenta de Clientes:
        NumeroDeApunte_VO = 1

        Apunte_VO.Local = Local
        Apunte_VO.EmpresaContable = CodigoEmpresa
        Apunte_VO.TipoDeApunte = Apuntes.TiposDeApunte.Cliente
        Apunte_VO.TipoDeOperacion = Apuntes.TiposDeOperacion.ResumenDeTickets
        Apunte_VO.NumeroDeAsiento = NumeroDeAsiento
        Apunte_VO.NumeroDeApunte = NumeroDeApunte_VO
        Apunte_VO.FechaContable = FechaDeVentasTickets
        Apunte_VO.Cuenta = ConfiguracionLocales(Local).CuentaClientes
        Apunte_VO.TituloCuenta = "Contados " & ConfiguracionLocales(Local).NombreDelLocal

        Apunte_VO.Concepto = "Vtas." & Concepto_VO
        ' The debit is the gross total of the first three compacted rates only. Rates in slots 3
        ' to 5 are debited in the second entry below.
        Apunte_VO.ImporteDebe = Pos_VO(0).TotalImporte + Pos_VO(1).TotalImporte + Pos_VO(2).TotalImporte
        Apunte_VO.ImporteHaber = 0
        Apunte_VO.BaseImponible = 0
        Apunte_VO.TipoDeIva = ""
        Apunte_VO.CuotaDeIva = 0
        Apunte_VO.Serie = Serie
        Apunte_VO.ContrapartidaDeIva = ""
        Apunte_VO.Documento = PrimeraFactura & "-" & UltimaFactura
        Apunte_VO.DesdeNumero = PrimeraFactura
        Apunte_VO.HastaNumero = UltimaFactura
        Apunte_VO.Proyecto = ""
        Apunte_VO.AccountCode = ""
        Apunte_VO.FiscalName = ""
        Apunte_VO.Cif = ""
        Apunte_VO.Street = ""
        Apunte_VO.City = ""
        Apunte_VO.Region = ""
        Apunte_VO.ZipCode = ""
        Apunte_VO.CobroEnMetalico = EnMetalico
        Apunte_VO.importeEnMetalico = ImporteEnMetalico

        Asientos.Add(Apunte_VO)
        Apunte_VO = Nothing
        '<- Fin de INSERT CUENTA CLIENTES

        '->Cuenta de Ventas e IVA

        '->Pasivo
        Dim Cont_VO As Integer = 0
        Dim Apunte_VO_Pasivo As Apuntes
        ' The body runs once before the test. With no used rates, slot 0 is empty, so no line is
        ' added. The loop stops after at most three slots, to match the three-rate debit above.
        Do
            If Not Pos_VO(Cont_VO).BaseImponible = 0 Then
                Apunte_VO_Pasivo = New Apuntes
                NumeroDeApunte_VO = NumeroDeApunte_VO + 1

                With Apunte_VO_Pasivo
                    .Local = Local
                    .EmpresaContable = CodigoEmpresa
                    .TipoDeApunte = Apuntes.TiposDeApunte.IvaVentas
                    .TipoDeOperacion = Apuntes.TiposDeOperacion.ResumenDeTickets
                    .NumeroDeAsiento = NumeroDeAsiento
                    .NumeroDeApunte = NumeroDeApunte_VO
                    .FechaContable = FechaDeVentasTickets
                    ' The sales account is the basic-invoice series prefix followed by the suffix
                    ' taken from the POS that supplied this rate.
                    .Cuenta = ConfiguracionLocales(Local).Series(TipoDoc.BasicInvoice).Prefix & Pos_VO(Cont_VO).Suffix
                    ' Row 0 of Tpv has the same name in every column, so this title always shows
                    ' the first configured POS's name.
                    .TituloCuenta = "Ventas " & Tpv(0, Cont_VO).Name
                    .Concepto = "Vtas." & Concepto_VO
                    .ImporteDebe = 0
                    .ImporteHaber = 0
                    .LineaIva = Cont_VO + 1
                    If Cuentas_Iva_VO > 3 Then
                        .NumeroLineasIva = 3
                    Else
                        .NumeroLineasIva = Cuentas_Iva_VO
                    End If
                    .BaseImponible = Pos_VO(Cont_VO).BaseImponible
                    .TipoDeIva = Pos_VO(Cont_VO).TipoDeIva
                    .CuotaDeIva = Pos_VO(Cont_VO).CuotaDeIva
                    .Serie = Serie
                    .ContrapartidaDeIva = ConfiguracionLocales(Local).CuentaClientes
                    .DesdeNumero = PrimeraFactura
                    .HastaNumero = UltimaFactura
                    .Proyecto = ""
                    .AccountCode = Pos_VO(Cont_VO).CuentaDeIvaVentas
                    .FiscalName = "Contados " & ConfiguracionLocales(Local).NombreDelLocal
                    .Cif = ""
                    .Street = ""
                    .City = ""
                    .Region = ""
                    .ZipCode = ""
                    .CobroEnMetalico = EnMetalico
                    .importeEnMetalico = ImporteEnMetalico
                End With

                Asientos.Add(Apunte_VO_Pasivo)
                Apunte_VO_Pasivo = Nothing

            End If
            Cont_VO = Cont_VO + 1
        Loop While Cont_VO < Cuentas_Iva_VO And Cont_VO < 3

        '->Si hay mas de tres cuentas de Iva:
        If Cuentas_Iva_VO > 3 Then

            ' Rates four to six go into a new entry, so the number moves on before its customer
            ' line is built.
            NumeroDeAsiento += 1

            '->Insert de la cuenta de clientes nueva
            NumeroDeApunte_VO = 1

            Apunte_VO = New Apuntes

            Apunte_VO.Local = Local
            Apunte_VO.EmpresaContable = CodigoEmpresa
            Apunte_VO.TipoDeApunte = Apuntes.TiposDeApunte.Cliente
            Apunte_VO.TipoDeOperacion = Apuntes.TiposDeOperacion.ResumenDeTickets
            Apunte_VO.NumeroDeAsiento = NumeroDeAsiento
            Apunte_VO.NumeroDeApunte = NumeroDeApunte_VO
            Apunte_VO.FechaContable = FechaDeVentasTickets
            Apunte_VO.Cuenta = ConfiguracionLocales(Local).CuentaClientes
            Apunte_VO.TituloCuenta = "Contados " & ConfiguracionLocales(Local).NombreDelLocal
            Apunte_VO.Concepto = "Vtas." & Concepto_VO
            ' The Math.Max sizing of Pos_VO makes slots 3 to 5 exist even when the location has
            ' fewer VAT accounts; such unused slots are empty and add zero.
            Apunte_VO.ImporteDebe = Pos_VO(3).TotalImporte + Pos_VO(4).TotalImporte + Pos_VO(5).TotalImporte
            Apunte_VO.ImporteHaber = 0
            Apunte_VO.BaseImponible = 0
            Apunte_VO.TipoDeIva = ""
            Apunte_VO.CuotaDeIva = 0
            Apunte_VO.Serie = Serie
            Apunte_VO.ContrapartidaDeIva = ""
            Apunte_VO.Documento = PrimeraFactura & "-" & UltimaFactura
            Apunte_VO.DesdeNumero = PrimeraFactura
            Apunte_VO.HastaNumero = UltimaFactura
            Apunte_VO.Proyecto = ""
            Apunte_VO.AccountCode = ""
            Apunte_VO.FiscalName = ""
            Apunte_VO.Cif = ""
            Apunte_VO.Street = ""
            Apunte_VO.City = ""
            Apunte_VO.Region = ""
            Apunte_VO.ZipCode = ""
            Apunte_VO.CobroEnMetalico = EnMetalico
            Apunte_VO.importeEnMetalico = ImporteEnMetalico

            Asientos.Add(Apunte_VO)
            Apunte_VO = Nothing
            '<- Fin de INSERT CUENTA CLIENTES

            Dim LineaIva_VO As Integer = 0
            Dim Apunte_VO_Pasivo_Nuevo As Apuntes
            ' Empty slots are skipped. LineaIva restarts at 1 because these lines belong to the
            ' second entry.
            For Indice_VO_Pasivo = 3 To 5
                If Not Pos_VO(Indice_VO_Pasivo).BaseImponible = 0 Then

                    LineaIva_VO += 1
                    Apunte_VO_Pasivo_Nuevo = New Apuntes
                    NumeroDeApunte_VO = NumeroDeApunte_VO + 1

                    With Apunte_VO_Pasivo_Nuevo
                        .Local = Local
                        .EmpresaContable = CodigoEmpresa
                        .TipoDeApunte = Apuntes.TiposDeApunte.IvaVentas
                        .TipoDeOperacion = Apuntes.TiposDeOperacion.ResumenDeTickets
                        .NumeroDeAsiento = NumeroDeAsiento
                        .NumeroDeApunte = NumeroDeApunte_VO
                        .FechaContable = FechaDeVentasTickets
                        .Cuenta = ConfiguracionLocales(Local).Series(TipoDoc.BasicInvoice).Prefix & Pos_VO(Indice_VO_Pasivo).Suffix
                        .TituloCuenta = "Ventas " & Tpv(0, Indice_VO_Pasivo).Name
                        .Concepto = "Vtas." & Concepto_VO
                        .ImporteDebe = 0
                        .ImporteHaber = 0
                        .LineaIva = LineaIva_VO
                        ' Because this block runs only when Cuentas_Iva_VO is above 3, this count
                        ' is at least 1.
                        .NumeroLineasIva = Cuentas_Iva_VO - 3
                        .BaseImponible = Pos_VO(Indice_VO_Pasivo).BaseImponible
                        .TipoDeIva = Pos_VO(Indice_VO_Pasivo).TipoDeIva
                        .CuotaDeIva = Pos_VO(Indice_VO_Pasivo).CuotaDeIva
                        .Serie = Serie
                        .ContrapartidaDeIva = ConfiguracionLocales(Local).CuentaClientes
                        .DesdeNumero = PrimeraFactura
                        .HastaNumero = UltimaFactura
                        .Proyecto = ""
                        .AccountCode = Pos_VO(Indice_VO_Pasivo).CuentaDeIvaVentas
                        .FiscalName = "Contados " & ConfiguracionLocales(Local).NombreDelLocal
                        .Cif = ""
                        .Street = ""
                        .City = ""
                        .Region = ""
                        .ZipCode = ""
                        .CobroEnMetalico = EnMetalico
                        .importeEnMetalico = ImporteEnMetalico
                    End With

                    Asientos.Add(Apunte_VO_Pasivo_Nuevo)
                    Apunte_VO_Pasivo_Nuevo = Nothing
                End If

            Next
            ' This increment gives the payment lines their own entry number. Without more than
            ' three rates, the payment lines share the first entry's number.
            NumeroDeAsiento += 1
        End If

        Dim NumeroPagos As Integer = 0

        ' Each qualifying method gets two lines. A Cobro line debits the method's account and a
        ' ClienteCobro line credits the customer account with the same amount, so each pair
        ' balances. Line numbers continue from the last sales line rather than restarting.
        For pago = 0 To ConfiguracionLocales(Local).CountPaymentMethod
            If PaymentMethod(pago).Name <> "" And PaymentMethod(pago).SumAmount <> 0 And PaymentMethod(pago).Account <> "" Then
                Apunte_VO = New Apuntes
                NumeroDeApunte_VO = NumeroDeApunte_VO + 1
                NumeroPagos = NumeroPagos + 1

                With Apunte_VO
                    .Local = Local
                    .EmpresaContable = CodigoEmpresa
                    .TipoDeApunte = Apuntes.TiposDeApunte.Cobro
                    .TipoDeOperacion = Apuntes.TiposDeOperacion.ResumenDeTickets
                    .NumeroDeAsiento = NumeroDeAsiento
                    .NumeroDeApunte = NumeroDeApunte_VO
                    .FechaContable = FechaDeVentasTickets
                    .Cuenta = PaymentMethod(pago).Account
                    .TituloCuenta = PaymentMethod(pago).Name
                    .Concepto = "Cob." & Concepto_VO
                    .ImporteDebe = PaymentMethod(pago).SumAmount
                    .ImporteHaber = 0
                    .BaseImponible = 0
                    .TipoDeIva = ""
                    .CuotaDeIva = 0
                    .Lineapago = NumeroPagos
                    .NumeroLineasPago = Cuentas_Pagos_VO
                    .Serie = Serie
                    .ContrapartidaDeIva = ""
                    .DesdeNumero = PrimeraFactura
                    .HastaNumero = UltimaFactura
                    .Proyecto = ""
                    .AccountCode = ConfiguracionLocales(Local).CuentaClientes
                    .FiscalName = ""
                    .Cif = ""
                    .Street = ""
                    .City = ""
                    .Region = ""
                    .ZipCode = ""
                    ' The cash flag here follows the method's own type, while the ClienteCobro
                    ' line below carries the flag for the whole summary.
                    If PaymentMethod(pago).Type = "Efectivo" Then
                        .CobroEnMetalico = True
                    Else
                        .CobroEnMetalico = False
                    End If
                End With

                Asientos.Add(Apunte_VO)
                Apunte_VO = Nothing

                Apunte_VO = New Apuntes
                NumeroDeApunte_VO = NumeroDeApunte_VO + 1

                With Apunte_VO
                    .Local = Local
                    .EmpresaContable = CodigoEmpresa
                    .TipoDeApunte = Apuntes.TiposDeApunte.ClienteCobro
                    .TipoDeOperacion = Apuntes.TiposDeOperacion.ResumenDeTickets
                    .NumeroDeAsiento = NumeroDeAsiento
                    .NumeroDeApunte = NumeroDeApunte_VO
                    .FechaContable = FechaDeVentasTickets
                    .Cuenta = ConfiguracionLocales(Local).CuentaClientes
                    .TituloCuenta = "Contados " & ConfiguracionLocales(Local).NombreDelLocal
                    ' The method name is joined directly to the concept, with no separator between
                    ' them.
                    .Concepto = "Cob. " & PaymentMethod(pago).Name & Concepto_VO
                    .Lineapago = NumeroPagos
                    .NumeroLineasPago = Cuentas_Pagos_VO
                    .ImporteDebe = 0
                    .ImporteHaber = PaymentMethod(pago).SumAmount
                    .BaseImponible = 0
                    .TipoDeIva = ""
                    .CuotaDeIva = 0
                    .Serie = Serie
                    .ContrapartidaDeIva = ""
                    .DesdeNumero = PrimeraFactura
                    .HastaNumero = UltimaFactura
                    .Proyecto = ""
                    .AccountCode = ""
                    .FiscalName = ""
                    .Cif = ""
                    .Street = ""
                    .City = ""
                    .Region = ""
                    .ZipCode = ""
                    .CobroEnMetalico = EnMetalico
                    .importeEnMetalico = ImporteEnMetalico
                End With

                Asientos.Add(Apunte_VO)
                Apunte_VO = Nothing

            End If
        Next

        NumeroDeAsiento = NumeroDeAsiento + 1
        ' For example, starting at 10 with two rates, every line uses entry 10 and the argument
        ' becomes 11. With five rates, entries 10, 11 and 12 are used and the argument becomes 13.
        NumeroAsientoInicial = NumeroDeAsiento


        Return True
    End Function
#End Region
End Class

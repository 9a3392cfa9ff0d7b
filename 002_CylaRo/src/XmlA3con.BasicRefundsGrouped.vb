' Turns the BasicRefund invoices of one venue, read from an XML invoices file, into a single
' grouped accounting entry. It keeps only BasicRefund invoices whose Workplace Id equals the
' venue's IdLocal, and adds up their totals, the amount per payment method, and net, gross and VAT
' amounts per POS and VAT account. It then appends lines to Asientos, all under one entry number:
' a customer line, a VAT line for each POS and rate with a nonzero base, and two lines for each
' payment method that was used. The entry number passed by reference moves forward by one only
' when at least one refund was posted.
Imports SpreadsheetLight
Imports System.IO
Imports System.Xml

Partial Public Class XmlA3con
    ''' <summary>
    ''' Returns False, without adding lines or changing NumeroAsientoInicial, when the file has no
    ''' Invoice nodes or when no BasicRefund for this venue is found. Local indexes
    ''' ConfiguracionLocales and is also copied onto every line.
    ''' </summary>
    Public Function XML_BasicRefundsGrouped(ByVal Fichero As String, ByRef NumeroAsientoInicial As Integer, ByVal Local As Integer) As Boolean


        Dim Nodes As XmlNodeList
        Dim PaymentMethodNodes As XmlNodeList
        Dim VatNodes As XmlNodeList
        Dim Node As XmlNode
        Dim FilaTpv As Integer
        Dim IndiceCtaIva As Integer
        Dim SumaBase As Decimal
        Dim SumaIva As Decimal
        Dim Sumabruto As Decimal
        Dim PaymentMethodNode As XmlNode
        Dim VatNode As XmlNode
        Dim SerieFra As String
        Dim importe As Decimal
        Dim NumeroDeApunte As Integer

        Dim FormasDePagoTmp(NumeroDeFormasDePago - 1) As Declaraciones.PaymentMethod
        Dim CtasIvaTmp(NumeroDeTiposDeIva - 1) As Declaraciones.Tax
        Dim IvasPorTpv(NumeroDeTpvs - 1, NumeroDeTiposDeIva - 1) As Pos



        ' The working tables are resized from the venue's own configuration, replacing the sizes
        ' declared above. The payment-method table gets CountPaymentMethod + 1 slots, which
        ' matches the inclusive 0 To CountPaymentMethod loops further down.
        ReDim CtasIvaTmp(ConfiguracionLocales(Local).NumeroDeCuentasDeIva)
        Array.Copy(ConfiguracionLocales(Local).CuentasDeIva, CtasIvaTmp, ConfiguracionLocales(Local).CuentasDeIva.Length)
        ReDim FormasDePagoTmp(ConfiguracionLocales(Local).CountPaymentMethod)
        Array.Copy(ConfiguracionLocales(Local).PaymentMethod, FormasDePagoTmp, ConfiguracionLocales(Local).PaymentMethod.Length)
        ' Fills the POS by VAT-account grid. Each cell takes the POS identity and suffix from its
        ' row and the rate and sales/purchase VAT accounts from its column, with all amounts
        ' starting at zero, so the cells can be summed into directly.
        For i As Integer = 0 To ConfiguracionLocales(Local).NumeroDeTpvs - 1
            For j As Integer = 0 To ConfiguracionLocales(Local).NumeroDeCuentasDeIva - 1
                IvasPorTpv(i, j).Id = ConfiguracionLocales(Local).Tpvs(i).Id
                IvasPorTpv(i, j).name = ConfiguracionLocales(Local).Tpvs(i).name
                IvasPorTpv(i, j).TotalImporte = 0
                IvasPorTpv(i, j).BaseImponible = 0
                IvasPorTpv(i, j).TipoDeIva = ConfiguracionLocales(Local).CuentasDeIva(j).Type
                IvasPorTpv(i, j).CuotaDeIva = 0
                IvasPorTpv(i, j).CuentaDeIvaVentas = ConfiguracionLocales(Local).CuentasDeIva(j).Account
                IvasPorTpv(i, j).CuentaDeIvaCompras = ConfiguracionLocales(Local).CuentasDeIva(j).AccountForPurchase
                IvasPorTpv(i, j).Suffix = ConfiguracionLocales(Local).Tpvs(i).Suffix
            Next
        Next


        Dim DocumentType As String = ""

        Dim SerieFactura = ""


        ' Tomamos el fichero de factura
        Dim fr As System.IO.StreamReader
        Dim nombre As String
        Dim FicheroXmlTmp As New XmlDocument

        Dim NumeroDeFactura As Integer
        Dim fechacontable As String = ""
        Dim periodo As String

        Dim Descripcion As String

        Dim serie As String
        Dim BodyNode As XmlNode
        Dim SumaBasesImponibles As Double

        Dim VentasTotales As Double


        Dim numeroinicial As String
        Dim UltimaFactura As String
        Dim NumeroFinal As String

        Dim accountTercero As Declaraciones.Clientes

        ' "9999999" marks that no refund has matched yet, and the check after the loop depends on
        ' it. When an Integer is compared with these strings, VB compares them as numbers.
        ' UltimaFactura holds the highest matched invoice number.
        numeroinicial = "9999999"
        UltimaFactura = "0"

        Dim EmpresaContable As String = ""

        Dim AsientoInicial As Integer
        Dim AsientoFinal As Integer

        Dim documento As String


        ' Load throws if the file cannot be read or is not well-formed XML. That exception is not
        ' caught here.
        FicheroXmlTmp.Load(Fichero)
        Nodes = FicheroXmlTmp.SelectNodes("//Invoices/Invoice")

        If Nodes.Count = 0 Then Return False

        NumeroDeApunte = 1

        AsientoInicial = NumeroAsientoInicial
        ' El efectivo y su marca son de todos los abonos del resumen.
        ImporteEnMetalico = 0
        EnMetalico = False
        Dim ContadorDeFormasEnMeTalico As Integer = 0
        Dim ContadorDeFormasNOMetalico As Integer = 0

        For Each n As XmlNode In Nodes

            ' A missing Serie, Number, BusinessDay or Workplace Id makes GetNamedItem return
            ' Nothing, and reading .Value then throws.
            SerieFactura = n.Attributes.GetNamedItem("Serie").Value
            ' When the DocumentType attribute is absent, reading its Value throws. The Catch then
            ' derives the type from the invoice series instead.
            Try
                DocumentType = n.Attributes.GetNamedItem("DocumentType").Value
            Catch ex As Exception
                DocumentType = ObtenerTipoDeDocumento(SerieFactura)
            End Try

            ' Number and BusinessDay are converted implicitly, using the current culture.
            ' fechacontable is set for every Invoice node, matched or not, so the posting date is
            ' the one from the last Invoice in the file.
            NumeroDeFactura = n.Attributes.GetNamedItem("Number").Value
            fechacontable = CDate(n.Attributes.GetNamedItem("BusinessDay").Value).ToString("yyyyMMdd")
            Dim fechatrabajoticket = CDate(n.Attributes.GetNamedItem("BusinessDay").Value).ToString("dd-MM-yy")

            Dim IdLocalDocumento As Integer = n.SelectSingleNode("Workplace").Attributes.GetNamedItem("Id").Value
            Dim IdLocal As Integer = ConfiguracionLocales(Local).IdLocal
            EmpresaContable = ConfiguracionEmpresas(ConfiguracionLocales(Local).IndiceEmpresa).IdEmpresa

            ' Documents of other types, or from another venue, are skipped completely and add
            ' nothing to the ranges or totals.
            If DocumentType = "BasicRefund" And IdLocal = IdLocalDocumento Then

                serie = SerieFactura
                ' Example: refunds numbered 105, 103 and 110 leave numeroinicial at "103" and
                ' UltimaFactura at "110", so documento becomes "<serie>: 103-110".
                If NumeroDeFactura < numeroinicial Then numeroinicial = NumeroDeFactura
                If NumeroDeFactura > UltimaFactura Then UltimaFactura = NumeroDeFactura



                Dim Totales = n.SelectSingleNode("Totals")
                ' The dot is swapped for a comma before the implicit conversion. The numbers
                ' therefore parse as intended under a culture whose decimal separator is a comma:
                ' "12.10" becomes "12,10", which is 12.10.
                Sumabruto = Totales.Attributes.GetNamedItem("GrossAmount").Value.Replace(".", ",")
                SumaBase = Totales.Attributes.GetNamedItem("NetAmount").Value.Replace(".", ",")
                SumaIva = Totales.Attributes.GetNamedItem("VatAmount").Value.Replace(".", ",")
                PaymentMethodNodes = n.SelectNodes("Payments/Payment")
                ' FilaTpv is reset for each refund, so a refund with no payments sends its VAT to
                ' row 0.
                FilaTpv = 0
                For Each PaymentMethodNode In PaymentMethodNodes
                    If PaymentMethodNode Is Nothing Then Exit For
                    ' MethodId is matched against the configured Id values. If none matches, the
                    ' amount is booked to slot 1 and a log line is written.
                    Dim idFormaPago As Integer = PaymentMethodNode.Attributes.GetNamedItem("MethodId").Value

                    Dim ImportePago As Double = PaymentMethodNode.Attributes.GetNamedItem("Amount").Value.Replace(".", ",")
                    Dim IndiceFormaPago As Integer = -1
                    For i As Integer = 0 To ConfiguracionLocales(Local).CountPaymentMethod
                        If FormasDePagoTmp(i).Id = idFormaPago Then
                            IndiceFormaPago = i
                            Exit For
                        End If
                    Next
                    If IndiceFormaPago = -1 Then
                        LineaLog("La tabla de formas de pago no se corresponde con la definida en el enlace para las ventas")
                        IndiceFormaPago = 1
                    End If
                    ' SumAmount keeps adding up across every matched refund, so each slot ends
                    ' with the grouped total for that payment method.
                    FormasDePagoTmp(IndiceFormaPago).SumAmount += ImportePago
                    ' Only methods whose configured Type is "Efectivo" count toward the cash total
                    ' and the cash counter. Every other type counts as non-cash.
                    If FormasDePagoTmp(IndiceFormaPago).Type = "Efectivo" Then
                        ImporteEnMetalico += ImportePago
                        ContadorDeFormasEnMeTalico += 1
                    Else
                        ContadorDeFormasNOMetalico += 1
                    End If
                    ' El PosId de cada cobro elige la fila del TPV. Tras el bucle FilaTpv
                    ' es el TPV del último cobro y todo el IVA del abono va a esa fila; sin
                    ' cobros, a la fila 0.
                    Dim PosId As Integer = PaymentMethodNode.Attributes.GetNamedItem("PosId").Value
                    FilaTpv = -1
                    For i As Integer = 0 To ConfiguracionLocales(Local).NumeroDeTpvs - 1
                        If ConfiguracionLocales(Local).Tpvs(i).Id = PosId Then
                            FilaTpv = i
                            Exit For
                        End If
                    Next
                    ' If the POS is not found, the VAT goes to row 1 after a log line, in the same
                    ' way as the payment-method fallback.
                    If FilaTpv = -1 Then
                        LineaLog("La tabla de Puntos de venta no se corresponde con la definida en el enlace")
                        FilaTpv = 1
                    End If

                Next
                ' Un cobro que no es en efectivo en el resumen lo quita; sólo cobros en efectivo
                ' lo ponen.
                If ContadorDeFormasNOMetalico > 0 Then
                    EnMetalico = False
                ElseIf ContadorDeFormasEnMeTalico > 0 Then
                    EnMetalico = True
                End If
                VatNodes = n.SelectNodes("Totals/Taxes/Tax")
                For Each VatNode In VatNodes
                    If IsNothing(VatNode) Then Continue For
                    Dim ImporteBruto As Decimal = VatNode.Attributes.GetNamedItem("GrossAmount").Value.Replace(".", ",")
                    ' VatRate is a fraction, and it is scaled to a percentage to match the
                    ' configured Type. For example, "0.21" becomes 0.21 * 100 = 21, which matches
                    ' the account whose Type is 21. If no rate matches, column 1 is used.
                    Dim FactorIva As Double = VatNode.Attributes.GetNamedItem("VatRate").Value.Replace(".", ",")
                    Dim BaseIva As Decimal = VatNode.Attributes.GetNamedItem("NetAmount").Value.Replace(".", ",")
                    Dim CuotaIva As Decimal = VatNode.Attributes.GetNamedItem("VatAmount").Value.Replace(".", ",")
                    Dim PorcentajeIva As Double = FactorIva * 100
                    Dim Indice As Integer = -1
                    For i As Integer = 0 To ConfiguracionLocales(Local).NumeroDeCuentasDeIva - 1
                        If CtasIvaTmp(i).Type = PorcentajeIva Then
                            Indice = i
                            Exit For
                        End If
                    Next
                    If Indice = -1 Then
                        LineaLog("La tabla de Ivas no se corresponde con la definida en el enlace")
                        Indice = 1
                    End If
                    ' Amounts of every refund land in the cell for the chosen POS row and matched
                    ' rate column, so refunds that share a POS and rate are merged into one VAT
                    ' line.
                    IvasPorTpv(FilaTpv, Indice).BaseImponible += BaseIva
                    IvasPorTpv(FilaTpv, Indice).TotalImporte += ImporteBruto
                    IvasPorTpv(FilaTpv, Indice).CuotaDeIva += CuotaIva
                Next


                SumaBasesImponibles += SumaBase

                ' accountTercero acts only as an accumulator for the gross, net and VAT totals of
                ' all matched refunds. Id and Tax are simply zeroed.
                accountTercero.Id = 0
                accountTercero.Tax = 0
                accountTercero.SumGrossAmount += Sumabruto
                accountTercero.SumNetAmount += SumaBase
                accountTercero.SumVatAmount += SumaIva
            End If
        Next

        ' documento is built before the emptiness check, but it is used only after that check
        ' passes.
        documento = serie & ": " & numeroinicial & "-" & UltimaFactura

        If numeroinicial = "9999999" Then Return False

        ' Counts the grid cells with a nonzero base, so that each VAT line can carry the total
        ' number of VAT lines next to its own position.
        Dim NumerodeApuntesDeIva = 0

        For i = 0 To ConfiguracionLocales(Local).NumeroDeTpvs - 1
            For j = 0 To ConfiguracionLocales(Local).NumeroDeCuentasDeIva - 1
                If IvasPorTpv(i, j).BaseImponible <> 0 Then
                    NumerodeApuntesDeIva += 1
                End If
            Next
        Next

        ' Counts methods with both an amount and an account. This count is stamped on the payment
        ' lines as NumeroLineasPago.
        Dim numerodepagos As Integer = 0
        For i = 0 To ConfiguracionLocales(Local).CountPaymentMethod
            If FormasDePagoTmp(i).SumAmount <> 0 And FormasDePagoTmp(i).Account <> "" Then
                numerodepagos += 1

            End If
        Next
        Dim apunte As New Apuntes
        Dim LineaIva As Integer

        ' Line numbering starts at 1 with the customer line. Each later line increments it, and
        ' all lines share AsientoInicial as the entry number.
        NumeroDeApunte = 1

        apunte.Local = Local
        apunte.EmpresaContable = EmpresaContable

        apunte.TipoDeApunte = Apuntes.TiposDeApunte.Cliente
        apunte.TipoDeOperacion = Apuntes.TiposDeOperacion.FacturaRectificativa
        apunte.NumeroDeAsiento = AsientoInicial
        apunte.NumeroDeApunte = NumeroDeApunte
        apunte.FechaContable = fechacontable
        apunte.Cuenta = ConfiguracionLocales(Local).CuentaClientes
        apunte.TituloCuenta = "Contados " & ConfiguracionLocales(Local).NombreDelLocal
        apunte.Concepto = "Abo.: " & documento


        ' The customer line debits the negated gross total of the refunds. For example, a grouped
        ' gross total of 121,00 gives ImporteDebe = -121,00.
        apunte.ImporteDebe = -accountTercero.SumGrossAmount
        apunte.ImporteHaber = 0

        apunte.BaseImponible = 0
        apunte.TipoDeIva = ""
        apunte.CuotaDeIva = 0


        apunte.Serie = serie
        apunte.ContrapartidaDeIva = ""
        apunte.DesdeNumero = numeroinicial
        apunte.HastaNumero = UltimaFactura
        apunte.Documento = numeroinicial & "-" & UltimaFactura
        apunte.Proyecto = ""

        apunte.AccountCode = ""
        apunte.FiscalName = ""
        apunte.Cif = ""
        apunte.Street = ""
        apunte.City = ""
        apunte.Region = ""
        apunte.ZipCode = ""
        ' The cash flag and cash amount cover the whole summary, not a single refund, and are
        ' copied onto this line and the VAT lines.
        apunte.CobroEnMetalico = EnMetalico
        apunte.importeEnMetalico = ImporteEnMetalico
        Asientos.Add(apunte)

        For d = 0 To ConfiguracionLocales(Local).NumeroDeTpvs - 1
            ' A POS row is emitted only when its first cell carries a name. Inside the row, only
            ' rates with a nonzero base produce a line.
            If IvasPorTpv(d, 0).name <> "" Then
                For e = 0 To ConfiguracionLocales(Local).NumeroDeCuentasDeIva - 1
                    If IvasPorTpv(d, e).BaseImponible <> 0 Then
                        LineaIva += 1
                        apunte = New Apuntes
                        NumeroDeApunte += 1
                        apunte.Local = Local
                        apunte.EmpresaContable = EmpresaContable
                        apunte.TipoDeApunte = Apuntes.TiposDeApunte.IvaVentas
                        apunte.TipoDeOperacion = Apuntes.TiposDeOperacion.FacturaRectificativa
                        apunte.NumeroDeAsiento = AsientoInicial
                        apunte.NumeroDeApunte = NumeroDeApunte
                        apunte.FechaContable = fechacontable
                        ' The VAT line account is the prefix of the venue's BasicRefund series
                        ' joined with the POS suffix. The sales VAT account goes in AccountCode,
                        ' and the customer account is the counterpart.
                        apunte.Cuenta = ConfiguracionLocales(Local).Series(TipoDoc.BasicRefund).Prefix & IvasPorTpv(d, e).Suffix
                        apunte.TituloCuenta = "Abonos " & IvasPorTpv(d, e).name
                        apunte.Concepto = "Abonos " & documento
                        apunte.LineaIva = LineaIva
                        apunte.NumeroLineasIva = NumerodeApuntesDeIva
                        ' Base and quota are negated, in the same way as the customer debit, so
                        ' that the refund is posted with the opposite sign to a sale.
                        apunte.BaseImponible = IvasPorTpv(d, e).BaseImponible * -1
                        apunte.TipoDeIva = IvasPorTpv(d, e).TipoDeIva
                        apunte.CuotaDeIva = IvasPorTpv(d, e).CuotaDeIva * -1
                        apunte.Serie = serie
                        apunte.ContrapartidaDeIva = ConfiguracionLocales(Local).CuentaClientes
                        apunte.DesdeNumero = numeroinicial
                        apunte.HastaNumero = UltimaFactura
                        apunte.Proyecto = ""
                        apunte.AccountCode = IvasPorTpv(d, e).CuentaDeIvaVentas
                        apunte.FiscalName = "Contados " & ConfiguracionLocales(Local).NombreDelLocal
                        apunte.Cif = ""
                        apunte.Street = ""
                        apunte.City = ""
                        apunte.Region = ""
                        apunte.ZipCode = ""
                        apunte.CobroEnMetalico = EnMetalico
                        apunte.importeEnMetalico = ImporteEnMetalico
                        Asientos.Add(apunte)
                    End If
                Next
            End If
        Next
        Dim LineaPago As Integer = 0
        For i = 0 To ConfiguracionLocales(Local).CountPaymentMethod
            ' Each used method produces two lines. The first is a Cobro line crediting the
            ' method's account, and the second is a ClienteCobro line debiting the customer
            ' account. Both carry the negated total and the same LineaPago.
            If FormasDePagoTmp(i).Name <> "" And FormasDePagoTmp(i).SumAmount <> 0 And FormasDePagoTmp(i).Account <> "" Then
                apunte = New Apuntes
                LineaPago += 1
                NumeroDeApunte += 1

                With apunte
                    .Local = Local
                    .EmpresaContable = EmpresaContable
                    .TipoDeApunte = Apuntes.TiposDeApunte.Cobro

                    .TipoDeOperacion = Apuntes.TiposDeOperacion.FacturaRectificativa
                    .NumeroDeAsiento = AsientoInicial
                    .NumeroDeApunte = NumeroDeApunte
                    .FechaContable = fechacontable
                    .Cuenta = FormasDePagoTmp(i).Account
                    .TituloCuenta = FormasDePagoTmp(i).Name
                    .Concepto = "Dev. " & documento
                    .Lineapago = LineaPago
                    .NumeroLineasPago = numerodepagos
                    .ImporteDebe = 0
                    ' For example, a method total of 50,00 gives ImporteHaber = -50,00 here and
                    ' ImporteDebe = -50,00 on the paired customer line.
                    .ImporteHaber = -FormasDePagoTmp(i).SumAmount
                    .BaseImponible = 0
                    .TipoDeIva = ""
                    .CuotaDeIva = 0
                    .Serie = serie
                    .ContrapartidaDeIva = ""
                    .DesdeNumero = numeroinicial
                    .HastaNumero = UltimaFactura
                    .Proyecto = ""
                    .AccountCode = ConfiguracionLocales(Local).CuentaClientes
                    .FiscalName = ""
                    .Cif = ""
                    .Street = ""
                    .City = ""
                    .Region = ""
                    .ZipCode = ""
                    ' The cash flag on the Cobro line depends only on this method's type, unlike
                    ' the other lines, which carry the summary-wide EnMetalico.
                    If FormasDePagoTmp(i).Type = "Efectivo" Then
                        .CobroEnMetalico = True
                    Else
                        .CobroEnMetalico = False
                    End If
                End With
                Asientos.Add(apunte)
                apunte = Nothing
                apunte = New Apuntes
                NumeroDeApunte += 1
                apunte.Local = Local
                apunte.EmpresaContable = EmpresaContable
                apunte.TipoDeApunte = Apuntes.TiposDeApunte.ClienteCobro
                apunte.TipoDeOperacion = Apuntes.TiposDeOperacion.FacturaRectificativa
                apunte.NumeroDeAsiento = AsientoInicial
                apunte.NumeroDeApunte = NumeroDeApunte
                apunte.FechaContable = fechacontable
                apunte.Cuenta = ConfiguracionLocales(Local).CuentaClientes
                apunte.TituloCuenta = "Contados " & ConfiguracionLocales(Local).NombreDelLocal
                ' Concepto joins the method name directly to documento, so for example "Dev. " &
                ' "Tarjeta" & "A: 1-5" gives "Dev. TarjetaA: 1-5".
                apunte.Concepto = "Dev. " & FormasDePagoTmp(i).Name & documento
                apunte.Lineapago = LineaPago
                apunte.NumeroLineasPago = numerodepagos
                apunte.ImporteDebe = -FormasDePagoTmp(i).SumAmount
                apunte.ImporteHaber = 0
                apunte.BaseImponible = 0
                apunte.TipoDeIva = ""
                apunte.CuotaDeIva = 0
                apunte.Serie = serie
                apunte.ContrapartidaDeIva = ""
                apunte.DesdeNumero = numeroinicial
                apunte.HastaNumero = UltimaFactura
                apunte.Proyecto = ""
                apunte.AccountCode = ""
                apunte.FiscalName = ""
                apunte.Cif = ""
                apunte.Street = ""
                apunte.City = ""
                apunte.Region = ""
                apunte.ZipCode = ""
                apunte.CobroEnMetalico = EnMetalico
                apunte.importeEnMetalico = ImporteEnMetalico
                Asientos.Add(apunte)
                apunte = Nothing
            End If
        Next

        ' The whole summary used one entry number. The next free one is handed back to the caller
        ' through the ByRef parameter, ready for the next grouped import.
        AsientoInicial += 1
        NumeroAsientoInicial = AsientoInicial
        Return True
    End Function

End Class

' Turns basic refund documents from a point-of-sale XML export into accounting lines (Apuntes) and
' appends them to the shared Asientos collection. For each Invoice element whose document type is
' BasicRefund and whose Workplace Id equals the configured local's Id, it resolves a customer
' account and totals the refund per VAT rate, per payment method and per terminal. The totals go
' into working copies of the local's configuration tables. It then writes the lines in a fixed
' order: customer, sales per terminal, VAT per rate, an optional rounding line, and then paired
' payment and customer-payment lines. Every line of one refund shares one entry number taken from
' the ByRef counter, and the counter advances after each refund so the caller can keep numbering
' from where this leaves off.
Imports System.Xml
Imports CylaRo.Declaraciones

Partial Public Class XmlGeneral

    ''' <summary>
    ''' Returns False only when the file holds no Invoice elements; otherwise it returns True, even
    ''' when no invoice matched. NumeroAsientoInicial goes up by one for each refund written, and
    ''' Local indexes ConfiguracionLocales and selects the local's accounts, tables and settings.
    ''' </summary>
    Function XML_BasicRefunds(ByVal Fichero As String, ByRef NumeroAsientoInicial As Integer, Local As Integer) As Boolean
        Dim xmlDoc As New XmlDocument, XmlNodoInvoices As XmlNodeList, XmlNodoPayments As XmlNodeList, XmlNodoTaxes As XmlNodeList
        Dim XmlNodoInvoice As XmlNode, XmlNodoPayment As XmlNode, XmlNodoTax As XmlNode, XmlNodoCustomer As XmlNode, XmlNodoRelatedInvoice As XmlNode
        ' These initial array sizes do not last, because each invoice re-dimensions the arrays
        ' from the local's configuration before use.
        Dim Asiento As Apuntes, NumeroApunte As Integer, FormasdePago(NumeroDeFormasDePago - 1) As Declaraciones.PaymentMethod, TiposdeIva(NumeroDeTiposDeIva - 1) As Declaraciones.Tax
        Dim Tpvs(NumeroDeTpvs - 1) As Declaraciones.Pos, Cliente As Declaraciones.Clientes
        Dim SerieFactura As String = "", ClientePlaceHolder As Double
        Dim DocSerie As String, FacturaRectificada As String
        Dim IdPuestoDeTrabajo As Integer
        Dim TotalDocumento As Double
        Dim BaseImponibleDelIva As Decimal, LineaIva As Integer, Tax As Decimal
        Dim LineaPago As Integer, IndicePaymentMethod As Integer, ImportePago As Double
        Dim IdFormapago As Integer, IndiceTpv As Integer, IdLocal As Integer, IdTpv As Integer
        Dim TaxRate As Double, DocType As String, LineaIva1 As Integer
        Dim CuotaCalculada As Decimal = 0
        Dim DiferenciaIva As Decimal
        Dim DiferenciasPorRedondeo As Decimal
        Dim CodigoInterno As String
        Dim GrossAmount As Decimal, PrimerNumeroDeFactura As String
        Dim IvaTax As Decimal
        Dim NumeroDeLineasIva As Integer, NumeroDeLineasFormasDePago As Integer
        Dim BasicTax As Decimal
        Dim ImporteBi As Decimal

        Dim ImporteTotales As Decimal = 0
        Dim EmpresaContable As String = "", NumeroDeFactura As Integer, FechaEntrada As String, fechadocumento As String

        ' Holds the entry number shared by every line of the refund being written, and it is kept
        ' equal to NumeroAsientoInicial after each refund.
        Dim NumeroDeAsiento1 As Integer = NumeroAsientoInicial

        ' A missing file or malformed XML makes Load throw, and nothing in this method catches
        ' that.
        xmlDoc.Load(Fichero)

        ' The leading "//" matches an Invoices element at any depth, so Invoice elements outside
        ' an Invoices parent are ignored.
        XmlNodoInvoices = xmlDoc.SelectNodes("//Invoices/Invoice")

        XML_BasicRefunds = True

        If XmlNodoInvoices.Count = 0 Then
            Return False
        End If

        Dim PrimeraFacturaLeida As Boolean = False

        For Each XmlNodoInvoice In XmlNodoInvoices
            ' The upper bound given to ReDim equals the configured count, so indices 0 to the
            ' count all exist. The payment-method loops below run to CountPaymentMethod inclusive,
            ' and the VAT and terminal loops stop at count minus one.
            ReDim TiposdeIva(ConfiguracionLocales(Local).NumeroDeCuentasDeIva)
            Array.Copy(ConfiguracionLocales(Local).CuentasDeIva, TiposdeIva, ConfiguracionLocales(Local).CuentasDeIva.Length)
            ReDim FormasdePago(ConfiguracionLocales(Local).CountPaymentMethod)
            Array.Copy(ConfiguracionLocales(Local).PaymentMethod, FormasdePago, ConfiguracionLocales(Local).PaymentMethod.Length)
            ReDim Tpvs(ConfiguracionLocales(Local).NumeroDeTpvs)
            Array.Copy(ConfiguracionLocales(Local).Tpvs, Tpvs, ConfiguracionLocales(Local).Tpvs.Length)
            SerieFactura = XmlNodoInvoice.Attributes.GetNamedItem("Serie").Value
            Try
                ' GetNamedItem returns Nothing for a missing attribute, so reading .Value throws,
                ' and the Catch falls back to deriving the type from the series.
                DocType = XmlNodoInvoice.Attributes.GetNamedItem("DocumentType").Value
            Catch ex As Exception
                DocType = ObtenerTipoDeDocumento(SerieFactura)
            End Try

            ' NumeroDeFactura is an Integer, so a non-numeric Number attribute throws at this
            ' assignment, outside any Try.
            NumeroDeFactura = XmlNodoInvoice.Attributes.GetNamedItem("Number").Value
            ' Keeps the number of the first invoice read from the file. PrimeraFacturaLeida stops
            ' later invoices from overwriting it.
            If PrimeraFacturaLeida = False Then PrimeraFacturaLeida = True : PrimerNumeroDeFactura = NumeroDeFactura
            Dim DocDate As String = XmlNodoInvoice.Attributes.GetNamedItem("BusinessDay").Value
            ' CDate parses BusinessDay with the current culture, and the year-month-day form
            ' becomes FechaContable on every line.
            FechaEntrada = CDate(DocDate).ToString("yyyyMMdd")
            fechadocumento = CDate(DocDate).ToString("dd-MM-yy")
            ' The Workplace element and its Id attribute must exist, or this line throws.
            IdPuestoDeTrabajo = CInt(XmlNodoInvoice.SelectSingleNode("Workplace").Attributes.GetNamedItem("Id").Value)
            IdLocal = CInt(ConfiguracionLocales(Local).IdLocal)
            EmpresaContable = ConfiguracionEmpresas(ConfiguracionLocales(Local).IndiceEmpresa).IdEmpresa


            ' Invoices of another type or from another workplace are passed over without any
            ' output, but they still count toward the file not being empty.
            If DocType = "BasicRefund" And IdLocal = IdPuestoDeTrabajo Then
                DocSerie = SerieFactura
                ' Resetting the customer per refund stops the running sums and fields of a
                ' previous refund from carrying into this one.
                Cliente = Nothing
                XmlNodoRelatedInvoice = XmlNodoInvoice.SelectSingleNode("RelatedInvoice")
                ' Builds the corrected invoice reference as "Serie/Number" from RelatedInvoice, or
                ' an empty string when the element is absent.
                If Not IsNothing(XmlNodoRelatedInvoice) Then FacturaRectificada = XmlNodoRelatedInvoice.Attributes.GetNamedItem("Serie").Value & "/" & XmlNodoRelatedInvoice.Attributes.GetNamedItem("Number").Value Else FacturaRectificada = ""
                XmlNodoCustomer = XmlNodoInvoice.SelectSingleNode("Customer")

                If Not IsNothing(XmlNodoCustomer) Then
                    ' Every attribute read here except AccountCode must be present on Customer, or
                    ' the read throws out of the method.
                    Cliente.Id = XmlNodoCustomer.Attributes.GetNamedItem("Id").Value
                    Cliente.FiscalName = XmlNodoCustomer.Attributes.GetNamedItem("FiscalName").Value.ToUpper
                    Cliente.Cif = XmlNodoCustomer.Attributes.GetNamedItem("Cif").Value.ToUpper
                    Cliente.Street = XmlNodoCustomer.Attributes.GetNamedItem("Street").Value.ToUpper
                    Cliente.City = XmlNodoCustomer.Attributes.GetNamedItem("City").Value.ToUpper
                    Cliente.Region = XmlNodoCustomer.Attributes.GetNamedItem("Region").Value.ToUpper
                    Cliente.ZipCode = XmlNodoCustomer.Attributes.GetNamedItem("ZipCode").Value
                    Cliente.ApplySurcharge = XmlNodoCustomer.Attributes.GetNamedItem("ApplySurcharge").Value
                    ' In generic-account mode all identified customers post to the one configured
                    ' account, and any AccountCode in the file is ignored.
                    If ConfiguracionLocales(Local).ModoCuentaGenerica Then
                        Cliente.AccountCode = ConfiguracionLocales(Local).CuentaGenerica
                    Else
                        Cliente.AccountCode = ""
                        If Not IsNothing(XmlNodoCustomer.Attributes.GetNamedItem("AccountCode")) Then Cliente.AccountCode = XmlNodoCustomer.Attributes.GetNamedItem("AccountCode").Value
                        If Not Cliente.AccountCode = "" Then
                            ' A supplied code is kept only when Val gives a nonzero number and the
                            ' text contains "43" somewhere. For example, "4300012" is kept, while
                            ' "ABC" (Val 0) and "5700001" (no "43") are replaced by a generated
                            ' account.
                            If Val(Cliente.AccountCode) = 0 Or Not Cliente.AccountCode.Contains("43") Then
                                ClientePlaceHolder = Val(ConfiguracionLocales(Local).PrefijoCuentaClientes)
                                Dim ClientesPlaceHolderLen As Integer = ClientePlaceHolder.ToString.Length
                                ' Builds the account from the local's Id, the customer prefix, the
                                ' company's chart-of-accounts digit count and the customer Id.
                                CodigoInterno = GeneraCuentaContable(ConfiguracionLocales(Local).IdLocal, ConfiguracionLocales(Local).PrefijoCuentaClientes, ConfiguracionEmpresas(ConfiguracionLocales(Local).IndiceEmpresa).DigitosPlanContable, Cliente.Id)
                                Cliente.AccountCode = CodigoInterno
                            End If
                        Else
                            ' The same generation applies when the file gives no AccountCode or an
                            ' empty one.
                            ClientePlaceHolder = Val(ConfiguracionLocales(Local).PrefijoCuentaClientes)
                            Dim ClientesPlaceHolderLen As Integer = ClientePlaceHolder.ToString.Length
                            CodigoInterno = GeneraCuentaContable(ConfiguracionLocales(Local).IdLocal, ConfiguracionLocales(Local).PrefijoCuentaClientes, ConfiguracionEmpresas(ConfiguracionLocales(Local).IndiceEmpresa).DigitosPlanContable, Cliente.Id)
                            Cliente.AccountCode = CodigoInterno
                        End If
                    End If
                Else
                    ' A refund without a Customer element posts to the local's default customer
                    ' account.
                    Cliente.AccountCode = ConfiguracionLocales(Local).CuentaClientes
                End If

                Dim XmlNodoTotals As XmlNode = XmlNodoInvoice.SelectSingleNode("Totals")

                ' The dot is swapped for a comma because CType follows the current culture, so
                ' these parses expect a culture whose decimal separator is a comma. Totals and its
                ' three attributes must be present.
                GrossAmount = CType(XmlNodoTotals.Attributes.GetNamedItem("GrossAmount").Value.Replace(".", ","), Decimal)
                BaseImponibleDelIva = CType(XmlNodoTotals.Attributes.GetNamedItem("NetAmount").Value.Replace(".", ","), Decimal)
                IvaTax = CType(XmlNodoTotals.Attributes.GetNamedItem("VatAmount").Value.Replace(".", ","), Decimal)

                ' Each Tax node is one VAT rate's share of the refund, and these nodes feed the
                ' per-rate VAT lines written later.
                XmlNodoTaxes = XmlNodoInvoice.SelectNodes("Totals/Taxes/Tax")

                For Each XmlNodoTax In XmlNodoTaxes
                    If Not IsNothing(XmlNodoTax) Then
                        ImportePago = XmlNodoTax.Attributes.GetNamedItem("GrossAmount").Value.Replace(".", ",")
                        BasicTax = XmlNodoTax.Attributes.GetNamedItem("VatRate").Value.Replace(".", ",")
                        ImporteBi = CType(XmlNodoTax.Attributes.GetNamedItem("NetAmount").Value.Replace(".", ","), Decimal)
                        Tax = CType(XmlNodoTax.Attributes.GetNamedItem("VatAmount").Value.Replace(".", ","), Decimal)
                        ' VatRate arrives as a fraction and is scaled to a percentage to match the
                        ' configured Type. For example, 0.21 becomes 21, which is compared against
                        ' Type converted to Double.
                        TaxRate = BasicTax * 100
                        LineaIva = -1
                        For I = 0 To ConfiguracionLocales(Local).NumeroDeCuentasDeIva - 1
                            If CType(TiposdeIva(I).Type, Double) = TaxRate Then LineaIva = I : Exit For
                        Next
                        ' An unmatched rate is logged and its amounts are added to entry 1 of the
                        ' table, so the refund still posts.
                        If LineaIva = -1 Then LineaLog("La tabla de Ivas no se corresponde con la definida en el enlace") : LineaIva = 1
                        ' These sums build up in the working copy and later drive both the skip
                        ' test and the amounts of the VAT lines.
                        TiposdeIva(LineaIva).SumGrossAmount += Convert.ToDouble(ImportePago)
                        TiposdeIva(LineaIva).sumNetAmount += Convert.ToDouble(ImporteBi)
                        TiposdeIva(LineaIva).SumVatAmount += Convert.ToDouble(Tax)
                    End If
                Next

                ' Payments decide both the payment-method sums and which terminal receives the
                ' refund.
                XmlNodoPayments = XmlNodoInvoice.SelectNodes("Payments/Payment")
                ' Sin pagos, el abono va al primer terminal.
                IndiceTpv = 0

                Try
                    ' One Try covers the whole loop, so an error on one payment skips the
                    ' remaining payments. The refund is still posted with whatever sums were
                    ' already added.
                    For Each XmlNodoPayment In XmlNodoPayments
                        If XmlNodoPayment Is Nothing Then
                            Exit For
                        Else
                            IdFormapago = XmlNodoPayment.Attributes.GetNamedItem("MethodId").Value
                            ImportePago = XmlNodoPayment.Attributes.GetNamedItem("Amount").Value.Replace(".", ",")
                            IndicePaymentMethod = -1
                            ' The bound is inclusive, matching the ReDim upper bound
                            ' CountPaymentMethod.
                            For I = 0 To ConfiguracionLocales(Local).CountPaymentMethod
                                If FormasdePago(I).Id = IdFormapago Then IndicePaymentMethod = I : Exit For
                            Next
                            ' Una forma de pago que no está en el enlace se registra y se anota en
                            ' la posición 1.
                            If IndicePaymentMethod = -1 Then LineaLog("La tabla de formas de pago no se corresponde con la definida en el enlace para las ventas") : IndicePaymentMethod = 1
                            ' Amount also passes through the Double ImportePago with comma
                            ' conversion before being added to the method's running sum.
                            FormasdePago(IndicePaymentMethod).SumAmount += ImportePago
                            ' Each payment overwrites IndiceTpv, so with several payments the
                            ' terminal of the last one receives the whole refund.
                            IdTpv = CInt(XmlNodoPayment.Attributes.GetNamedItem("PosId").Value)
                            IndiceTpv = -1
                            For I = 0 To ConfiguracionLocales(Local).NumeroDeTpvs - 1
                                If ConfiguracionLocales(Local).Tpvs(I).Id = IdTpv Then IndiceTpv = I : Exit For
                            Next
                            ' An unknown terminal is logged and falls back to entry 1, like the
                            ' VAT and payment-method lookups.
                            If IndiceTpv = -1 Then LineaLog("La tabla de Puntos de venta no se corresponde con la definida en el enlace") : IndiceTpv = 1
                        End If
                    Next
                Catch ex As Exception
                    MsgBox(ex.ToString, , "Error al Contabilizar el documento")
                    Errores_Log(ex.ToString & " Documento: " & SerieFactura & "-" & NumeroDeFactura)
                End Try

                TotalDocumento += BaseImponibleDelIva
                ' The terminal gets the net amount, not the gross. SumAmmount sets the sales line
                ' amount, and SumStandardRefund drives the skip test and the rounding calculation.
                Tpvs(IndiceTpv).SumAmmount += BaseImponibleDelIva
                Tpvs(IndiceTpv).SumStandardRefund += BaseImponibleDelIva
                Cliente.Id = 0 : Cliente.Tax = 0


                ' The customer sums hold the document totals from Totals, not the per-rate sums,
                ' and the gross one sets the customer line.
                Cliente.SumGrossAmount += GrossAmount
                Cliente.SumNetAmount += BaseImponibleDelIva
                Cliente.SumVatAmount += IvaTax

                ' The count is passed as NumeroLineasIva on every VAT line written below.
                NumeroDeLineasIva = 0

                For I = 0 To ConfiguracionLocales(Local).NumeroDeCuentasDeIva - 1
                    If Not IsNothing(TiposdeIva(I).SumGrossAmount) Then
                        NumeroDeLineasIva += 1
                    End If
                Next

                NumeroDeLineasFormasDePago = 0


                For I = 0 To ConfiguracionLocales(Local).CountPaymentMethod
                    If Not IsNothing(FormasdePago(I).SumAmount) Then NumeroDeLineasFormasDePago += 1
                Next

                'Agrega Apuntes

                Asiento = New Apuntes

                NumeroApunte = 1

                With Asiento

                    .Local = Local
                    .EmpresaContable = EmpresaContable
                    .TipoDeApunte = Apuntes.TiposDeApunte.Cliente
                    .TipoDeOperacion = Apuntes.TiposDeOperacion.FacturaRectificativa
                    .NumeroDeAsiento = NumeroDeAsiento1
                    .NumeroDeApunte = NumeroApunte
                    .FechaContable = FechaEntrada
                    .Cuenta = Cliente.AccountCode
                    .TituloCuenta = Cliente.AccountCode
                    .Concepto = "N/Abo. nº: " & DocSerie & "/" & NumeroDeFactura
                    ' Contaplus and SaecData get the negated amount on the credit side, while
                    ' Contasol gets the plain amount on the debit side. The same mirror pattern
                    ' repeats on every line below.
                    If MySettings.AplicacionContable = AplicacionContable.Contaplus Or MySettings.AplicacionContable = AplicacionContable.SaecData Then .ImporteDebe = 0 : .ImporteHaber = -Cliente.SumGrossAmount
                    If MySettings.AplicacionContable = AplicacionContable.Contasol Then .ImporteDebe = Cliente.SumGrossAmount : .ImporteHaber = 0
                    .BaseImponible = 0
                    .TipoDeIva = ""
                    .CuotaDeIva = 0
                    .Serie = DocSerie
                    .ContrapartidaDeIva = ""
                    .Documento = NumeroDeFactura
                    .DesdeNumero = NumeroDeFactura
                    .HastaNumero = 0
                    .Proyecto = ConfiguracionLocales(Local).DepartamentoProyecto
                    .AccountCode = Cliente.AccountCode
                    .FiscalName = Cliente.FiscalName
                    .Cif = Cliente.Cif
                    .Street = Cliente.Street
                    .City = Cliente.City
                    .Region = Cliente.Region
                    .ZipCode = Cliente.ZipCode
                    .FacturaRectificada = FacturaRectificada
                    .DepartamentoProyecto = ConfiguracionLocales(Local).DepartamentoProyecto
                End With

                Asientos.Add(Asiento)

                ' The customer gross total is the reference that the terminal and VAT lines are
                ' checked against in the rounding step.
                ImporteTotales = CDec(Cliente.SumGrossAmount)

                Dim SumaTotalesTpvs As Decimal = 0

                For I = 0 To ConfiguracionLocales(Local).NumeroDeTpvs - 1
                    ' GoTo Tpv1 works as a continue and skips terminals without a name or without
                    ' refunded net amount.
                    If Tpvs(I).Name = "" Or Tpvs(I).SumStandardRefund = 0 Then GoTo Tpv1
                    Asiento = New Apuntes
                    NumeroApunte += 1
                    With Asiento
                        .Local = Local
                        .EmpresaContable = EmpresaContable
                        .TipoDeApunte = Apuntes.TiposDeApunte.Ventas
                        .TipoDeOperacion = Apuntes.TiposDeOperacion.FacturaRectificativa
                        .NumeroDeAsiento = NumeroDeAsiento1
                        .NumeroDeApunte = NumeroApunte
                        .FechaContable = FechaEntrada
                        ' The sales account is the prefix of configured series 3 followed by the
                        ' terminal's suffix.
                        .Cuenta = ConfiguracionLocales(Local).Series(3).Prefix & Tpvs(I).Suffix
                        .TituloCuenta = "Vtas. " & Tpvs(I).Name
                        .Concepto = "N/Abo.Nº: " & DocSerie & "/" & NumeroDeFactura
                        If MySettings.AplicacionContable = AplicacionContable.Contaplus Or MySettings.AplicacionContable = AplicacionContable.SaecData Then .ImporteDebe = -Tpvs(I).SumAmmount : .ImporteHaber = 0
                        If MySettings.AplicacionContable = AplicacionContable.Contasol Then .ImporteDebe = 0 : .ImporteHaber = Tpvs(I).SumAmmount
                        .BaseImponible = 0
                        .TipoDeIva = ""
                        .CuotaDeIva = 0
                        .Serie = DocSerie
                        .ContrapartidaDeIva = ""
                        .Documento = NumeroDeFactura
                        .DesdeNumero = NumeroDeFactura
                        .HastaNumero = 0
                        .Proyecto = ConfiguracionLocales(Local).DepartamentoProyecto
                        .AccountCode = ""
                        .FiscalName = ""
                        .Cif = ""
                        .Street = ""
                        .City = ""
                        .Region = ""
                        .ZipCode = ""
                        .FacturaRectificada = FacturaRectificada
                        .DepartamentoProyecto = ConfiguracionLocales(Local).DepartamentoProyecto
                    End With
                    Asientos.Add(Asiento)
                    ' Only terminals that actually got a line add to this sum, which feeds the
                    ' rounding difference.
                    SumaTotalesTpvs += Tpvs(I).SumStandardRefund
Tpv1:

                Next

                Dim SumaLineasIva As Decimal = 0
                LineaIva1 = 0

                For I = 0 To ConfiguracionLocales(Local).NumeroDeCuentasDeIva - 1

                    ' Rates without a name or without refunded gross amount get no VAT line.
                    If TiposdeIva(I).Name = "" Or TiposdeIva(I).SumGrossAmount = 0 Then GoTo TaxAccount1

                    ' Takes the VAT out of a VAT-inclusive gross. For example, a gross of 121 at
                    ' Type 21 gives 121 / 121 * 21 = 21.00.
                    CuotaCalculada = Math.Round(TiposdeIva(I).SumGrossAmount / (100 + TiposdeIva(I).Type) * TiposdeIva(I).Type, 2)

                    DiferenciaIva = Math.Round(CuotaCalculada - TiposdeIva(I).SumVatAmount, 2)

                    ' The computed quota replaces the file's VAT only when recalculation is on and
                    ' the two differ by at least 0.04 either way. For example, a computed 2.10
                    ' against a reported 2.05 gives 0.05, so 2.10 is used, while 2.08 would keep
                    ' the reported value.
                    If (ConfiguracionLocales(Local).RecalcularIva And DiferenciaIva >= 4.0E-02) Or (ConfiguracionLocales(Local).RecalcularIva And DiferenciaIva <= -4.0E-02) Then ImporteBi = CuotaCalculada Else ImporteBi = CDec(TiposdeIva(I).SumVatAmount)

                    ' LineaIva1 counts only the VAT lines actually written, starting at 1.
                    LineaIva1 = LineaIva1 + 1

                    Asiento = New Apuntes

                    NumeroApunte += 1

                    With Asiento
                        .Local = Local
                        .EmpresaContable = EmpresaContable
                        .TipoDeApunte = Apuntes.TiposDeApunte.IvaVentas
                        .TipoDeOperacion = Apuntes.TiposDeOperacion.FacturaRectificativa
                        .NumeroDeAsiento = NumeroDeAsiento1
                        .NumeroDeApunte = NumeroApunte
                        .FechaContable = FechaEntrada
                        .Cuenta = TiposdeIva(I).Account
                        .TituloCuenta = "H.P. Iva Repercutido " & TiposdeIva(I).Type
                        .Concepto = "N/Abo.Nº: " & DocSerie & "/" & NumeroDeFactura

                        If MySettings.AplicacionContable = AplicacionContable.Contaplus Or MySettings.AplicacionContable = AplicacionContable.SaecData Then .ImporteDebe = -ImporteBi : .ImporteHaber = 0
                        If MySettings.AplicacionContable = AplicacionContable.Contasol Then .ImporteDebe = 0 : .ImporteHaber = ImporteBi

                        ' The base and the quota are negated on this line, whatever the accounting
                        ' application.
                        .BaseImponible = -TiposdeIva(I).sumNetAmount
                        .LineaIva = LineaIva1
                        .NumeroLineasIva = NumeroDeLineasIva
                        .TipoDeIva = TiposdeIva(I).Type
                        .CuotaDeIva = -ImporteBi
                        .Serie = DocSerie
                        ' The VAT line is tied back to the customer account as its counterpart.
                        .ContrapartidaDeIva = Cliente.AccountCode
                        .Documento = NumeroDeFactura
                        .DesdeNumero = NumeroDeFactura
                        .HastaNumero = 0
                        .Proyecto = ConfiguracionLocales(Local).DepartamentoProyecto
                        .AccountCode = Cliente.AccountCode
                        .FiscalName = Cliente.FiscalName
                        .Cif = Cliente.Cif
                        .Street = Cliente.Street
                        .City = Cliente.City
                        .Region = Cliente.Region
                        .ZipCode = Cliente.ZipCode
                        .FacturaRectificada = FacturaRectificada
                        .DepartamentoProyecto = ConfiguracionLocales(Local).DepartamentoProyecto
                    End With
                    Asientos.Add(Asiento)
                    ' The sum holds the VAT amount actually posted, whether computed or reported,
                    ' so the rounding step balances against it.
                    SumaLineasIva += ImporteBi
TaxAccount1:

                Next

                ' The difference is whatever gross is not covered by the net posted to terminals
                ' plus the posted VAT. For example, 12.10 - 10.00 - 2.10 = 0 writes no line, while
                ' a reported VAT of 2.11 kept without recalculation gives -0.01.
                DiferenciasPorRedondeo = (ImporteTotales - SumaTotalesTpvs) - SumaLineasIva

                ' The label skips the rounding line when everything already balances.
                If DiferenciasPorRedondeo = 0 Then GoTo Redondeo

                Asiento = New Apuntes

                NumeroApunte += 1

                With Asiento
                    .Local = Local
                    .EmpresaContable = EmpresaContable
                    .TipoDeApunte = Apuntes.TiposDeApunte.Redondeo
                    .TipoDeOperacion = Apuntes.TiposDeOperacion.FacturaRectificativa
                    .NumeroDeAsiento = NumeroDeAsiento1
                    .NumeroDeApunte = NumeroApunte
                    .FechaContable = FechaEntrada
                    .Cuenta = ConfiguracionLocales(Local).CuentaDiferenciasPorRedondeo
                    .TituloCuenta = "Diferencias por redondeo"
                    .Concepto = "Aj.Red. N/Abo.Nº: " & DocSerie & "/" & NumeroDeFactura
                    ' For both accounting applications the difference goes on the credit side with
                    ' its own sign.
                    If MySettings.AplicacionContable = AplicacionContable.Contaplus Or MySettings.AplicacionContable = AplicacionContable.SaecData Then .ImporteDebe = 0 : .ImporteHaber = DiferenciasPorRedondeo
                    If MySettings.AplicacionContable = AplicacionContable.Contasol Then .ImporteDebe = 0 : .ImporteHaber = DiferenciasPorRedondeo
                    .BaseImponible = 0
                    .TipoDeIva = ""
                    .CuotaDeIva = 0
                    .Serie = DocSerie
                    .ContrapartidaDeIva = ""
                    .Documento = NumeroDeFactura
                    .DesdeNumero = NumeroDeFactura
                    .HastaNumero = 0
                    .Proyecto = ConfiguracionLocales(Local).DepartamentoProyecto
                    .AccountCode = ""
                    .FiscalName = ""
                    .Cif = ""
                    .Street = ""
                    .City = ""
                    .Region = ""
                    .ZipCode = ""
                    .FacturaRectificada = FacturaRectificada
                    .DepartamentoProyecto = ConfiguracionLocales(Local).DepartamentoProyecto
                End With
                Asientos.Add(Asiento)
Redondeo:

                LineaPago = 0

                ' One collection line per payment method with a name, a nonzero sum and an
                ' account.
                For I = 0 To ConfiguracionLocales(Local).CountPaymentMethod
                    If FormasdePago(I).Name = "" Or FormasdePago(I).SumAmount = 0 Or FormasdePago(I).Account = "" Then GoTo Cobro
                    Asiento = New Apuntes
                    NumeroApunte += 1
                    With Asiento
                        .Local = Local
                        .EmpresaContable = EmpresaContable
                        .TipoDeApunte = Apuntes.TiposDeApunte.Cobro
                        .TipoDeOperacion = Apuntes.TiposDeOperacion.FacturaRectificativa
                        .NumeroDeAsiento = NumeroDeAsiento1
                        .NumeroDeApunte = NumeroApunte
                        .FechaContable = FechaEntrada
                        .Cuenta = FormasdePago(I).Account
                        .TituloCuenta = FormasdePago(I).Name
                        .Concepto = "Dev. N/Abo.Nº: " & DocSerie & "/" & NumeroDeFactura
                        .Lineapago = LineaPago
                        .NumeroLineasPago = NumeroDeLineasFormasDePago
                        If MySettings.AplicacionContable = AplicacionContable.Contaplus Or MySettings.AplicacionContable = AplicacionContable.SaecData Then .ImporteDebe = 0 : .ImporteHaber = -FormasdePago(I).SumAmount
                        If MySettings.AplicacionContable = AplicacionContable.Contasol Then .ImporteDebe = FormasdePago(I).SumAmount : .ImporteHaber = 0
                        .BaseImponible = 0
                        .TipoDeIva = ""
                        .CuotaDeIva = 0
                        .Serie = DocSerie
                        .ContrapartidaDeIva = ""
                        .Documento = NumeroDeFactura
                        .DesdeNumero = NumeroDeFactura
                        .HastaNumero = 0
                        .Proyecto = ConfiguracionLocales(Local).DepartamentoProyecto
                        .AccountCode = Cliente.AccountCode
                        .FiscalName = ""
                        .Cif = ""
                        .Street = ""
                        .City = ""
                        .Region = ""
                        .ZipCode = ""
                        .DepartamentoProyecto = ConfiguracionLocales(Local).DepartamentoProyecto
                        .FacturaRectificada = FacturaRectificada
                        ' Only a method whose Type is exactly "Efectivo" is marked as cash.
                        If FormasdePago(I).Type = "Efectivo" Then .CobroEnMetalico = True Else .CobroEnMetalico = False

                    End With
                    Asientos.Add(Asiento)
Cobro:
                Next

                ' Mirrors each payment-method line against the customer account on the opposite
                ' side, using the same skip rule so the two loops write matching pairs.
                For I = 0 To ConfiguracionLocales(Local).CountPaymentMethod
                    If FormasdePago(I).Name = "" Or FormasdePago(I).SumAmount = 0 Or FormasdePago(I).Account = "" Then GoTo Cobro1
                    Asiento = New Apuntes
                    NumeroApunte += 1
                    With Asiento
                        .Local = Local
                        .EmpresaContable = EmpresaContable
                        .TipoDeApunte = Apuntes.TiposDeApunte.ClienteCobro
                        .TipoDeOperacion = Apuntes.TiposDeOperacion.FacturaRectificativa
                        .NumeroDeAsiento = NumeroDeAsiento1
                        .NumeroDeApunte = NumeroApunte
                        .FechaContable = FechaEntrada
                        .Cuenta = Cliente.AccountCode
                        .TituloCuenta = Cliente.FiscalName
                        .Concepto = "Dev. N/Abo.Nº: " & DocSerie & "/" & NumeroDeFactura
                        .Lineapago = LineaPago
                        .NumeroLineasPago = NumeroDeLineasFormasDePago
                        ' The sides are the reverse of the matching payment line, so each pair
                        ' cancels out.
                        If MySettings.AplicacionContable = AplicacionContable.Contaplus Or MySettings.AplicacionContable = AplicacionContable.SaecData Then .ImporteDebe = -FormasdePago(I).SumAmount : .ImporteHaber = 0
                        If MySettings.AplicacionContable = AplicacionContable.Contasol Then .ImporteDebe = 0 : .ImporteHaber = FormasdePago(I).SumAmount
                        .BaseImponible = 0
                        .TipoDeIva = ""
                        .CuotaDeIva = 0
                        .Serie = DocSerie
                        .ContrapartidaDeIva = ""
                        .Documento = NumeroDeFactura
                        .DesdeNumero = NumeroDeFactura
                        .HastaNumero = 0
                        .Proyecto = ConfiguracionLocales(Local).DepartamentoProyecto
                        .AccountCode = ""
                        .FiscalName = ""
                        .Cif = ""
                        .Street = ""
                        .City = ""
                        .Region = ""
                        .ZipCode = ""
                        .DepartamentoProyecto = ConfiguracionLocales(Local).DepartamentoProyecto

                        .FacturaRectificada = FacturaRectificada

                    End With
                    Asientos.Add(Asiento)
Cobro1:
                Next

                ' Each refund written uses one entry number, and the ByRef counter returns the
                ' next free number to the caller.
                NumeroAsientoInicial = NumeroAsientoInicial + 1

                NumeroDeAsiento1 = NumeroAsientoInicial

            End If

        Next

        ' Reached once the file had at least one Invoice, whether or not any refund was written.
        Return True

    End Function

End Class

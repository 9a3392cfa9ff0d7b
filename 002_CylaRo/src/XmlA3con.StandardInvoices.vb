' Reads an invoice export XML file and turns each standard invoice that belongs to the selected
' local into accounting lines appended to the shared Asientos list. For every Invoice node it
' resolves the customer's account and totals the payments per configured payment method. It also
' spreads the VAT breakdown over a TPV-by-VAT-account grid built from ConfiguracionLocales(Local).
' It then writes one customer debit line, one VAT line per non-empty grid cell and a pair of lines
' per paid payment method, all under one entry number. The shared ImporteEnMetalico and EnMetalico
' values are reset for each invoice, and NumeroAsientoInicial is passed ByRef and advanced once
' per processed invoice, so the caller gets the next free entry number back.
Imports CylaRo.Declaraciones
Imports System.Xml

Partial Public Class XmlA3con

    ''' <summary>
    ''' Returns False only when the file has no Invoice nodes at all; once any exist it returns
    ''' True, even if none passes the document type and workplace filter. Local is an index into
    ''' ConfiguracionLocales, not the local's Id.
    ''' </summary>
    Public Function XML_StandardInvoices(ByVal Fichero As String, ByRef NumeroAsientoInicial As Integer, ByVal Local As Integer) As Boolean

        ' Both lookup arrays get their first size from the global counts, but each invoice
        ' reallocates them and refills them from the local's configuration.
        Dim paymentMethodsA3(NumeroDeFormasDePago - 1) As PaymentMethod
        Dim taxesA3(NumeroDeTiposDeIva - 1) As Tax
        ' Grid indexed by (TPV, VAT account) that collects base, gross amount and VAT per cell for
        ' the current invoice; it is reset at the start of each invoice.
        Dim PosPorLocal(NumeroDeTpvs - 1, NumeroDeTiposDeIva - 1) As Pos
        Dim TipoDeDocumento As String = ""

        Dim xmlDoc As New XmlDocument()
        Dim xnList, xnLista, xnListaa As XmlNodeList
        Dim xn As XmlNode
        Dim pago As XmlNode
        Dim impuesto As XmlNode
        Dim SumaBasesImponibles, Cli As Double

        ' A missing file or malformed XML is not caught here, so the exception leaves the method
        ' before any line is added.
        xmlDoc.Load(Fichero)
        xnList = xmlDoc.SelectNodes("//Invoices/Invoice")
        If xnList.Count = 0 Then
            XML_StandardInvoices = False
            Exit Function
        End If

        Dim posIndex As Integer
        Dim SerieFactura As String
        Dim NumeroFactura As Integer
        Dim PrimeraFacturaLeida As Boolean = False
        Dim NumeroFacturaInicial, CuentaContable As String
        Dim FechaCorta As String
        Dim FechaLarga As String
        Dim MultiTax As Boolean = False
        Dim IdEmpresa As String = ""

        ' para cada documento
        For Each xn2 As XmlNode In xnList

            ' A missing Serie attribute makes GetNamedItem return Nothing, and the resulting
            ' exception is not caught.
            SerieFactura = xn2.Attributes.GetNamedItem("Serie").Value

            ' When DocumentType is absent, reading .Value on Nothing throws, and the catch derives
            ' the type from the series instead.
            Try
                TipoDeDocumento = xn2.Attributes.GetNamedItem("DocumentType").Value
            Catch ex As Exception
                TipoDeDocumento = ObtenerTipoDeDocumento(SerieFactura)
            End Try

            ' The string attribute is converted implicitly to Integer, so a non-numeric number
            ' ends the call with a cast exception.
            NumeroFactura = xn2.Attributes.GetNamedItem("Number").Value
            ' Set only from the first invoice read. The customer account generated below goes
            ' to CuentaContable.
            If Not PrimeraFacturaLeida Then
                PrimeraFacturaLeida = True
                NumeroFacturaInicial = CStr(NumeroFactura)
            End If

            ' CDate parses BusinessDay with the current culture; FechaCorta is the date that goes
            ' on every line of the entry.
            FechaCorta = CDate(xn2.Attributes.GetNamedItem("BusinessDay").Value).ToString("yyyyMMdd")
            FechaLarga = CDate(xn2.Attributes.GetNamedItem("BusinessDay").Value).ToString("dd-MM-yy")

            ' Compared with the configured local Id below, so invoices from other workplaces in
            ' the same file are skipped.
            Dim IdLocalDocumento As Integer = xn2.SelectSingleNode("Workplace").Attributes.GetNamedItem("Id").Value

            Dim IdLocal As Integer = CInt(ConfiguracionLocales(Local).IdLocal)
            IdEmpresa = ConfiguracionEmpresas(ConfiguracionLocales(Local).IndiceEmpresa).IdEmpresa

            ' Each cell takes its TPV identity and its VAT account data from configuration and has
            ' its amounts zeroed, so totals never carry over from the previous invoice.
            For k As Integer = 0 To ConfiguracionLocales(Local).NumeroDeTpvs - 1
                For J As Integer = 0 To ConfiguracionLocales(Local).NumeroDeCuentasDeIva - 1
                    PosPorLocal(k, J).Id = ConfiguracionLocales(Local).Tpvs(k).Id
                    PosPorLocal(k, J).Name = ConfiguracionLocales(Local).Tpvs(k).Name
                    PosPorLocal(k, J).TotalImporte = 0
                    PosPorLocal(k, J).BaseImponible = 0
                    PosPorLocal(k, J).TipoDeIva = ConfiguracionLocales(Local).CuentasDeIva(J).Type
                    PosPorLocal(k, J).CuotaDeIva = 0
                    PosPorLocal(k, J).CuentaDeIvaVentas = ConfiguracionLocales(Local).CuentasDeIva(J).Account
                    PosPorLocal(k, J).CuentaDeIvaCompras = ConfiguracionLocales(Local).CuentasDeIva(J).AccountForPurchase

                    PosPorLocal(k, J).Suffix = ConfiguracionLocales(Local).Tpvs(k).Suffix

                Next
            Next


            'decalramos un nuevo grupo con mas espacios 
            ReDim taxesA3(ConfiguracionLocales(Local).NumeroDeCuentasDeIva)
            ' ReDim with upper bound NumeroDeCuentasDeIva gives one slot more than the configured
            ' count; Array.Copy throws if CuentasDeIva is longer than that.
            Array.Copy(ConfiguracionLocales(Local).CuentasDeIva, taxesA3, ConfiguracionLocales(Local).CuentasDeIva.Length)


            ReDim paymentMethodsA3(ConfiguracionLocales(Local).CountPaymentMethod)
            ' The same upper-bound sizing applies here, which is why the payment loops below run
            ' from 0 to CountPaymentMethod inclusive.
            Array.Copy(ConfiguracionLocales(Local).PaymentMethod, paymentMethodsA3, ConfiguracionLocales(Local).PaymentMethod.Length)

            ' Only this branch produces lines and advances the entry number; any other document
            ' type or workplace passes through the loop with no effect beyond the resets above.
            If TipoDeDocumento = "StandardInvoice" And ((IdLocal = (IdLocalDocumento))) Then

                Dim SerieFacturaLimpia As String = SerieFactura

                Dim cliente As New Clientes
                xn = xn2.SelectSingleNode("Customer")
                cliente.Id = xn.Attributes.GetNamedItem("Id").Value
                cliente.FiscalName = xn.Attributes.GetNamedItem("FiscalName").Value.ToUpper
                cliente.Cif = xn.Attributes.GetNamedItem("Cif").Value.ToUpper
                cliente.Street = xn.Attributes.GetNamedItem("Street").Value.ToUpper
                cliente.City = xn.Attributes.GetNamedItem("City").Value.ToUpper
                cliente.Region = xn.Attributes.GetNamedItem("Region").Value.ToUpper
                cliente.ZipCode = xn.Attributes.GetNamedItem("ZipCode").Value
                cliente.ApplySurcharge = xn.Attributes.GetNamedItem("ApplySurcharge").Value

                ' In generic mode every customer is posted to the local's single generic account
                ' and the invoice's AccountCode attribute is ignored.
                If ConfiguracionLocales(Local).ModoCuentaGenerica Then
                    cliente.AccountCode = ConfiguracionLocales(Local).CuentaGenerica
                Else

                    cliente.AccountCode = ""
                    ' A missing AccountCode attribute leaves the code empty, which sends it to the
                    ' generated-account branch below.
                    If Not IsNothing(xn.Attributes.GetNamedItem("AccountCode")) Then
                        cliente.AccountCode = xn.Attributes.GetNamedItem("AccountCode").Value
                    End If


                    ' Empty codes and rejected codes end in the same GeneraCuentaContable call,
                    ' keyed by the local Id, the customer prefix, the company's chart digit count
                    ' and the customer Id.
                    If cliente.AccountCode <> "" Then
                        ' Se cambia por una cuenta generada si Val lo lee como 0 o no empieza por
                        ' "43": "ABC", "5700001" y "7043" se regeneran; "4300012" se conserva.
                        If Val(cliente.AccountCode) = 0 Or (Not cliente.AccountCode.StartsWith("43")) Then
                            Dim Lon As Double = Val(ConfiguracionLocales(Local).PrefijoCuentaClientes)
                            Dim LonDespuesaDeCalculo As Integer = Lon.ToString.Length
                            CuentaContable = GeneraCuentaContable(CInt(ConfiguracionLocales(Local).IdLocal), ConfiguracionLocales(Local).PrefijoCuentaClientes, ConfiguracionEmpresas(ConfiguracionLocales(Local).IndiceEmpresa).DigitosPlanContable, cliente.Id)
                            cliente.AccountCode = CuentaContable
                        End If
                    Else
                        Dim Lon As Double = Val(ConfiguracionLocales(Local).PrefijoCuentaClientes)
                        Dim LonDespuesaDeCalculo As Integer = Lon.ToString.Length
                        CuentaContable = GeneraCuentaContable(CInt(ConfiguracionLocales(Local).IdLocal), ConfiguracionLocales(Local).PrefijoCuentaClientes, ConfiguracionEmpresas(ConfiguracionLocales(Local).IndiceEmpresa).DigitosPlanContable, cliente.Id)
                        cliente.AccountCode = CuentaContable
                    End If


                End If

                Dim TotalBruto, TotalNeto, TotalIva As Decimal
                Dim ImporteBruto, BaseIva, CuotaIva As Decimal
                Dim FactorIva As Double
                Dim xnTotales As XmlNode = xn2.SelectSingleNode("Totals")
                ' The dot is swapped for a comma before CDec, which parses with the current
                ' culture, so "12.50" reads as 12.5 only under a comma-decimal culture.
                TotalBruto = CDec(xnTotales.Attributes.GetNamedItem("GrossAmount").Value.Replace(".", ","))
                TotalNeto = CDec(xnTotales.Attributes.GetNamedItem("NetAmount").Value.Replace(".", ","))
                TotalIva = CDec(xnTotales.Attributes.GetNamedItem("VatAmount").Value.Replace(".", ","))

                ' These are shared fields rather than locals, so they must be cleared here or cash
                ' from the previous invoice would leak into this one.
                ImporteEnMetalico = 0
                EnMetalico = False
                posIndex = 0
                Dim PagosEnEfectivo As Integer = 0
                Dim OtrosPagos As Integer = 0
                xnLista = xn2.SelectNodes("Payments/Payment")
                For Each pago In xnLista
                    If Not pago Is Nothing Then

                        ' The MethodId is matched against the configured payment method Ids, not
                        ' against array positions.
                        Dim paymentMethodId As Integer = CInt(pago.Attributes.GetNamedItem("MethodId").Value)
                        Dim paymentAmount As Double = pago.Attributes.GetNamedItem("Amount").Value.Replace(".", ",")
                        Dim paymentIndex As Integer = -1
                        ' The inclusive bound also checks the extra slot left by the ReDim above.
                        For k As Integer = 0 To ConfiguracionLocales(Local).CountPaymentMethod
                            If paymentMethodsA3(k).Id = paymentMethodId Then
                                paymentIndex = k
                                Exit For
                            End If
                        Next
                        ' An unknown method is logged and its amount still goes into slot 1, so
                        ' the totals stay balanced against the customer line.
                        If paymentIndex = -1 Then
                            LineaLog("La tabla de formas de pago no se corresponde con la definida en el enlace para las ventas")
                            paymentIndex = 1
                        End If

                        'El importe lo cargamos ahora y luego lo sumamos para cada documento
                        paymentMethodsA3(paymentIndex).SumAmount += paymentAmount

                        ' Cash is recognised only by the exact Type text "Efectivo"; any other
                        ' type counts as a non-cash payment.
                        If paymentMethodsA3(paymentIndex).Type = "Efectivo" Then
                            ImporteEnMetalico += paymentAmount
                            PagosEnEfectivo += 1
                        Else
                            OtrosPagos += 1
                        End If

                        'Recuperamos los datos del TPV
                        Dim posID As Integer = CInt(pago.Attributes.GetNamedItem("PosId").Value)

                        ' posIndex is reset for each payment, so after the loop it holds the TPV
                        ' of the last payment read, which the VAT loop then uses.
                        posIndex = -1

                        For k As Integer = 0 To ConfiguracionLocales(Local).NumeroDeTpvs - 1
                            If ConfiguracionLocales(Local).Tpvs(k).Id = posID Then
                                posIndex = k
                                Exit For
                            End If
                        Next
                        ' An unknown PosId is logged and falls back to TPV slot 1.
                        If posIndex = -1 Then
                            LineaLog("La tabla de Puntos de venta no se corresponde con la definida en el enlace")
                            posIndex = 1

                        End If
                    Else
                        Exit For
                    End If
                Next
                ' Un cobro con tarjeta la marca como no efectivo y sólo cobros en efectivo la
                ' marcan como efectivo. Sin cobros queda en False.
                If OtrosPagos > 0 Then
                    EnMetalico = False
                ElseIf PagosEnEfectivo > 0 Then
                    EnMetalico = True
                End If


                'Taxes
                xnListaa = xn2.SelectNodes("Totals/Taxes/Tax")
                ' More than one Tax node marks the invoice as multi-rate, which switches the
                ' operation type of the customer and payment lines.
                If xnListaa.Count > 1 Then
                    MultiTax = True
                Else
                    MultiTax = False
                End If
                For Each impuesto In xnListaa
                    If Not IsNothing(impuesto) Then

                        ImporteBruto = CDec(impuesto.Attributes.GetNamedItem("GrossAmount").Value.Replace(".", ","))
                        FactorIva = CDbl(impuesto.Attributes.GetNamedItem("VatRate").Value.Replace(".", ","))
                        BaseIva = CDec(impuesto.Attributes.GetNamedItem("NetAmount").Value.Replace(".", ","))
                        CuotaIva = CDec(impuesto.Attributes.GetNamedItem("VatAmount").Value.Replace(".", ","))


                        ' VatRate arrives as a fraction and the VAT accounts store a percentage,
                        ' so a rate of 0.1 becomes 10 and is matched against Type.
                        Dim PorcentajeIva As Double = FactorIva * 100

                        Dim taxIndex As Integer = -1
                        For k As Integer = 0 To ConfiguracionLocales(Local).NumeroDeCuentasDeIva - 1
                            If taxesA3(k).Type = PorcentajeIva Then
                                taxIndex = k
                                Exit For
                            End If
                        Next
                        ' An unmatched rate is logged and booked to VAT account slot 1, so the
                        ' amount is still posted.
                        If taxIndex = -1 Then
                            LineaLog("La tabla de Ivas no se corresponde con la definida en el enlace")
                            taxIndex = 1
                        End If

                        ' El IVA va al TPV del último cobro leído. Sin cobros, posIndex se queda
                        ' en 0.
                        PosPorLocal(posIndex, taxIndex).BaseImponible += BaseIva
                        PosPorLocal(posIndex, taxIndex).TotalImporte += ImporteBruto
                        PosPorLocal(posIndex, taxIndex).CuotaDeIva += CuotaIva

                    End If
                Next
                SumaBasesImponibles += TotalNeto

                ' cliente is a new object for each invoice, so the sums hold this invoice's
                ' totals.
                cliente.Id = 0
                cliente.Tax = 0
                cliente.SumGrossAmount += TotalBruto
                cliente.SumNetAmount += TotalNeto
                cliente.SumVatAmount += TotalIva

                'Cuenta las lineas de Iva para posteriormente ordenarlas
                Dim lineas As Integer = 0
                ' lineas counts the non-zero grid cells; it is stored on every VAT line as
                ' NumeroLineasIva next to that line's own position number.
                For k As Integer = 0 To ConfiguracionLocales(Local).NumeroDeTpvs - 1

                    For J As Integer = 0 To ConfiguracionLocales(Local).NumeroDeCuentasDeIva - 1
                        If PosPorLocal(k, J).BaseImponible <> 0 Then
                            lineas += 1
                        End If
                    Next
                Next

                'Cuenta las lineas de Tarjetas
                Dim lineaspago As Integer = 0


                ' Uses the same three conditions as the payment-line loop below, so
                ' NumeroLineasPago equals the number of payment pairs actually written.
                For k As Integer = 0 To ConfiguracionLocales(Local).CountPaymentMethod
                    If paymentMethodsA3(k).Name <> "" And paymentMethodsA3(k).SumAmount <> 0 And paymentMethodsA3(k).Account <> "" Then
                        lineaspago += 1
                    End If
                Next

                'Ventas cliente
                Dim Apunte As New Apuntes
                ' NumeroLinea numbers the lines inside the entry: 1 for the customer line, then
                ' one more for each VAT line and each payment line.
                Dim NumeroLinea As Integer
                NumeroLinea = 1
                With Apunte
                    .Local = CStr(Local)
                    .EmpresaContable = IdEmpresa
                    .TipoDeApunte = Apuntes.TiposDeApunte.Cliente
                    If MultiTax Then
                        .TipoDeOperacion = Apuntes.TiposDeOperacion.FacturaConVariosIvas
                    Else
                        .TipoDeOperacion = Apuntes.TiposDeOperacion.OperacionHabitual
                    End If
                    .NumeroDeAsiento = NumeroAsientoInicial
                    .NumeroDeApunte = NumeroLinea
                    .FechaContable = FechaCorta

                    .Cuenta = cliente.AccountCode

                    .TituloCuenta = cliente.FiscalName
                    .Concepto = "N/Fact. nº: " & SerieFacturaLimpia & "/" & CStr(NumeroFactura)
                    ' The customer account is debited with the invoice's gross total, which the
                    ' VAT credits and the payment pairs then balance against.
                    .ImporteDebe = cliente.SumGrossAmount
                    .ImporteHaber = 0
                    .BaseImponible = 0
                    .TipoDeIva = ""
                    .CuotaDeIva = 0
                    .Serie = SerieFacturaLimpia
                    .ContrapartidaDeIva = ""
                    .DesdeNumero = 0
                    .HastaNumero = 0
                    .Documento = CStr(NumeroFactura)
                    .Proyecto = ""
                    .AccountCode = cliente.AccountCode
                    .FiscalName = cliente.FiscalName
                    .Cif = cliente.Cif
                    .Street = cliente.Street
                    .City = cliente.City
                    .Region = cliente.Region
                    .ZipCode = cliente.ZipCode
                    .CobroEnMetalico = EnMetalico
                    .importeEnMetalico = ImporteEnMetalico

                End With
                Asientos.Add(Apunte)


                Dim LineaIva As Integer = 0
                'Ventas Iva
                For k As Integer = 0 To ConfiguracionLocales(Local).NumeroDeTpvs - 1
                    ' TPVs whose configured name is empty are skipped entirely, whatever amounts
                    ' their cells hold.
                    If PosPorLocal(k, 0).Name <> "" Then
                        For J As Integer = 0 To ConfiguracionLocales(Local).NumeroDeCuentasDeIva - 1

                            If PosPorLocal(k, J).BaseImponible <> 0 Then
                                LineaIva += 1
                                Apunte = New Apuntes
                                NumeroLinea += 1
                                With Apunte
                                    .Local = CStr(Local)
                                    .EmpresaContable = IdEmpresa
                                    .TipoDeApunte = Apuntes.TiposDeApunte.IvaVentas
                                    .TipoDeOperacion = Apuntes.TiposDeOperacion.OperacionHabitual
                                    .NumeroDeAsiento = NumeroAsientoInicial
                                    .NumeroDeApunte = NumeroLinea
                                    .FechaContable = FechaCorta
                                    ' The sales account is the local's StandardInvoice series
                                    ' prefix followed by the TPV suffix, so each TPV posts to its
                                    ' own sales account.
                                    .Cuenta = ConfiguracionLocales(Local).Series(TipoDoc.StandardInvoice).Prefix & PosPorLocal(k, J).Suffix
                                    .TituloCuenta = "Ventas " & PosPorLocal(k, J).Name
                                    .Concepto = "N/Fact. nº: " & SerieFacturaLimpia & "/" & CStr(NumeroFactura)
                                    .ImporteDebe = 0
                                    ' Only the VAT amount is posted as credit here; the base
                                    ' travels in BaseImponible along with the rate and the
                                    ' customer counterpart account.
                                    .ImporteHaber = PosPorLocal(k, J).CuotaDeIva
                                    .LineaIva = LineaIva
                                    .NumeroLineasIva = lineas
                                    .BaseImponible = PosPorLocal(k, J).BaseImponible
                                    .TipoDeIva = PosPorLocal(k, J).TipoDeIva
                                    .CuotaDeIva = PosPorLocal(k, J).CuotaDeIva
                                    .Serie = SerieFacturaLimpia
                                    .ContrapartidaDeIva = ConfiguracionLocales(Local).CuentaClientes
                                    .DesdeNumero = 0
                                    .HastaNumero = 0
                                    .Proyecto = ""
                                    .AccountCode = PosPorLocal(k, J).CuentaDeIvaVentas
                                    .FiscalName = ""
                                    .Cif = ""
                                    .Street = ""
                                    .City = ""
                                    .Region = ""
                                    .ZipCode = ""
                                    .CobroEnMetalico = EnMetalico
                                    .importeEnMetalico = ImporteEnMetalico
                                End With

                                Asientos.Add(Apunte)
                            End If
                        Next
                    End If
                Next

                Dim LineaPago As Integer = 0
                For k As Integer = 0 To ConfiguracionLocales(Local).CountPaymentMethod
                    If paymentMethodsA3(k).Name <> "" And paymentMethodsA3(k).SumAmount <> 0 And paymentMethodsA3(k).Account <> "" Then

                        LineaPago += 1
                        Dim Apunte1 As New Apuntes
                        NumeroLinea += 1
                        With Apunte1
                            .Local = CStr(Local)
                            .EmpresaContable = IdEmpresa
                            .TipoDeApunte = Apuntes.TiposDeApunte.Cobro
                            If MultiTax Then
                                .TipoDeOperacion = Apuntes.TiposDeOperacion.FacturaConVariosIvas
                            Else
                                .TipoDeOperacion = Apuntes.TiposDeOperacion.OperacionHabitual
                            End If
                            .NumeroDeAsiento = NumeroAsientoInicial
                            .NumeroDeApunte = NumeroLinea
                            .FechaContable = FechaCorta
                            .Cuenta = paymentMethodsA3(k).Account
                            .TituloCuenta = paymentMethodsA3(k).Name
                            .Concepto = "Cobro N/Fact. nº: " & SerieFacturaLimpia & "/" & CStr(NumeroFactura)
                            .ImporteDebe = paymentMethodsA3(k).SumAmount
                            .ImporteHaber = 0
                            .Lineapago = LineaPago
                            .NumeroLineasPago = lineaspago
                            .BaseImponible = 0
                            .TipoDeIva = ""
                            .CuotaDeIva = 0
                            .Serie = SerieFacturaLimpia
                            .ContrapartidaDeIva = ""
                            .DesdeNumero = NumeroFactura
                            .HastaNumero = 0
                            .Proyecto = ""
                            .AccountCode = cliente.AccountCode
                            .FiscalName = cliente.FiscalName
                            .Cif = cliente.Cif
                            .Street = cliente.Street
                            .City = cliente.City
                            .Region = cliente.Region
                            .ZipCode = cliente.ZipCode
                            ' CobroEnMetalico on the payment line reflects this method's type,
                            ' while the settlement line below carries the whole invoice's
                            ' EnMetalico flag.
                            If paymentMethodsA3(k).Type = "Efectivo" Then
                                .CobroEnMetalico = True
                            Else
                                .CobroEnMetalico = False
                            End If

                        End With
                        Asientos.Add(Apunte1)

                        Dim Apunte2 As New Apuntes
                        NumeroLinea += 1
                        With Apunte2
                            .Local = CStr(Local)
                            .EmpresaContable = IdEmpresa
                            .TipoDeApunte = Apuntes.TiposDeApunte.ClienteCobro
                            If MultiTax Then
                                .TipoDeOperacion = Apuntes.TiposDeOperacion.FacturaConVariosIvas
                            Else
                                .TipoDeOperacion = Apuntes.TiposDeOperacion.OperacionHabitual
                            End If
                            .NumeroDeAsiento = NumeroAsientoInicial
                            .NumeroDeApunte = NumeroLinea
                            .FechaContable = FechaCorta

                            .Cuenta = cliente.AccountCode

                            .TituloCuenta = cliente.FiscalName
                            .Concepto = "Cobro N/Fact. nº: " & SerieFacturaLimpia & "/" & CStr(NumeroFactura)
                            .Lineapago = LineaPago
                            .NumeroLineasPago = lineaspago
                            .ImporteDebe = 0
                            .ImporteHaber = paymentMethodsA3(k).SumAmount

                            .BaseImponible = 0
                            .TipoDeIva = ""
                            .CuotaDeIva = 0
                            .Serie = SerieFacturaLimpia
                            .ContrapartidaDeIva = ""
                            .DesdeNumero = NumeroFactura
                            .HastaNumero = 0
                            .Proyecto = ""
                            .AccountCode = cliente.AccountCode
                            .FiscalName = cliente.FiscalName
                            .Cif = cliente.Cif
                            .Street = cliente.Street
                            .City = cliente.City
                            .Region = cliente.Region
                            .ZipCode = cliente.ZipCode

                            .CobroEnMetalico = EnMetalico
                            .importeEnMetalico = ImporteEnMetalico
                        End With
                        Asientos.Add(Apunte2)
                    End If
                Next
                ' All lines of this invoice shared the current number; advancing it here gives the
                ' next invoice its own entry, so 100 becomes 101 after one invoice.
                NumeroAsientoInicial += 1

            End If
        Next
        ' Reached even when every invoice was filtered out, in which case Asientos and
        ' NumeroAsientoInicial are left as they were.
        XML_StandardInvoices = True
    End Function


End Class

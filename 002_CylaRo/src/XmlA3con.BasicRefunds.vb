' Turns the refund documents of a sales XML export into accounting entries for one configured
' local and appends them to the shared Asientos list. XML_BasicRefunds walks every Invoice node
' and keeps only those whose document type is BasicRefund and whose Workplace matches the local.
' For each of these it resolves the customer account, totals the payments by method and point of
' sale, and totals the taxes per point of sale and VAT rate. It then writes one entry per refund:
' a customer line, one VAT line per nonzero point-of-sale and rate cell, and two lines per used
' payment method, all with negated amounts. Entry numbers start at the caller's
' NumeroAsientoInicial, which is written back so the next call continues the sequence.
Imports System.Xml

Partial Public Class XmlA3con



    ''' <summary>
    ''' Returns False only when the file has no Invoice nodes at all, and True otherwise, even if no
    ''' refund matched. Local indexes ConfiguracionLocales, and through its IndiceEmpresa also
    ''' ConfiguracionEmpresas. NumeroAsientoInicial is read as the first entry number and
    ''' overwritten with the next free number after each posted refund, so a start of 100 with three
    ''' matching refunds comes back as 103. Only a missing DocumentType is caught; any other missing
    ''' attribute or load failure raises out of the method.
    ''' </summary>
    Function XML_BasicRefunds(ByVal Fichero As String, ByRef NumeroAsientoInicial As Integer, ByVal Local As Integer) As Boolean

        ' Working copies of the local's payment methods and VAT accounts. Both are re-dimensioned
        ' and refilled from configuration for each invoice, so the sizes declared here matter only
        ' until the first invoice.
        Dim MedioPago(NumeroDeFormasDePago - 1) As Declaraciones.PaymentMethod, Iva(NumeroDeTiposDeIva - 1) As Declaraciones.Tax
        ' Grid of totals with the point of sale as row and the VAT account as column. Each refund
        ' adds its tax lines into one row, and the posting loops read the grid back cell by cell.
        Dim ElPos(NumeroDeTpvs - 1, NumeroDeTiposDeIva - 1) As Pos
        Dim PrimeraFacturaLeida As Boolean
        'Siguiendo convenio con internet se renombran las variables. De esta manera la comprensión del código es mucho mas evidente
        Dim TipoDeDocumento As String = "", Fecha, FechaFormateada As String, CuentaContable As String, NumeroAsiento As Integer
        Dim Invoices, Payments, Taxes As System.Xml.XmlNodeList
        Dim reference, Invoice, Payment, Customer, Totals, Tax As XmlNode
        Dim Serie, SerieFactura, Uid As String, NodoLocal As XmlNode, IdLocalDocumento As Integer, Posicion As Integer
        Dim IdFormaPago, LineaPago, IdPos, FilaTpv, NumeroDeIva, ContadorEfectivo, ContadorOtrosPagos As Integer
        Dim i, j, k As Integer, l As Double
        Dim ImporteFormadepago As Double, SumaBasesImponibles As Double
        Dim FactorIva, TasaIva As Double
        Dim ImporteLinea As Decimal, Base As Decimal, Cuota As Decimal
        Dim NumeroDeLineas As Integer, ImporteTotal, BaseTotal, IvaTotal As Decimal
        Dim ContadorLinea As Integer, Numerofactura As Integer
        Dim FechaContableCorta As String, Prefijo As Double, ContadorFormasDePago As Integer
        Dim LineaAsiento As Apuntes, ContadorApunte As Integer
        Dim NumeroFacturaInicial As String, NumeroIva As Integer, IdLocal As Integer, ID_Empresa As String = ""
        Dim xmlBase As XmlDocument = New XmlDocument()
        ' Load throws on a missing file or malformed XML, and nothing here catches it, so the
        ' exception reaches the caller.
        xmlBase.Load(Fichero)
        ' The double slash finds Invoices elements at any depth, so every document type comes back
        ' here and is filtered per node below.
        Invoices = xmlBase.SelectNodes("//Invoices/Invoice") 'Lista de facturas
        'Verificación de que hay ventas en el período
        If Invoices.Count = 0 Then
            XML_BasicRefunds = False
        Else

            'Inicio de valores
            PrimeraFacturaLeida = False

            ContadorApunte = 1
            ' NumeroAsiento is the running entry number; it advances only when a refund is
            ' actually posted.
            NumeroAsiento = NumeroAsientoInicial
            For Each Invoice In Invoices
                ' Serie is read without a null check, so an Invoice without this attribute throws
                ' out of the method.
                Serie = Invoice.Attributes.GetNamedItem("Serie").Value
                Try
                    ' When DocumentType is absent, GetNamedItem returns Nothing and reading Value
                    ' throws; the catch then derives the type from the series instead.
                    TipoDeDocumento = Invoice.Attributes.GetNamedItem("DocumentType").Value
                Catch ex As Exception
                    TipoDeDocumento = ObtenerTipoDeDocumento(Serie)
                End Try
                ' The Number attribute string is converted implicitly to Integer, so a non-numeric
                ' number throws.
                Numerofactura = Invoice.Attributes.GetNamedItem("Number").Value
                ' PrimeraFacturaLeida is the first-invoice flag, so NumeroFacturaInicial
                ' keeps the number of the first invoice in the file.
                If Not PrimeraFacturaLeida Then
                    PrimeraFacturaLeida = True
                    NumeroFacturaInicial = Numerofactura
                End If
                Fecha = Invoice.Attributes.GetNamedItem("BusinessDay").Value
                ' CDate parses BusinessDay with the current culture, and the entry date is kept as
                ' an eight-digit year, month, day string.
                FechaFormateada = CDate(Fecha).ToString("yyyyMMdd")
                FechaContableCorta = CDate(Fecha).ToString("dd-MM-yy")
                NodoLocal = Invoice.SelectSingleNode("Workplace")
                ' Workplace Id of the document, compared below with the configured local Id so
                ' that documents from other locals are skipped.
                IdLocalDocumento = NodoLocal.Attributes.GetNamedItem("Id").Value
                IdLocal = ConfiguracionLocales(Local).IdLocal
                ' Company code of the local, looked up through the local's company index; it is
                ' stamped on every line of the entry.
                ID_Empresa = ConfiguracionEmpresas(ConfiguracionLocales(Local).IndiceEmpresa).IdEmpresa


                ' ReDim takes the count itself as upper bound, so the array has count plus one
                ' slots. Array.Copy fills it from the start, and the rate lookup below scans only
                ' indexes 0 to count minus one.
                ReDim Iva(ConfiguracionLocales(Local).NumeroDeCuentasDeIva)
                Array.Copy(ConfiguracionLocales(Local).CuentasDeIva, Iva, ConfiguracionLocales(Local).CuentasDeIva.Length)

                ' Same sizing as the VAT table, but the payment loops here run 0 To
                ' CountPaymentMethod inclusive, so they also visit the last slot.
                ReDim MedioPago(ConfiguracionLocales(Local).CountPaymentMethod)
                Array.Copy(ConfiguracionLocales(Local).PaymentMethod, MedioPago, ConfiguracionLocales(Local).PaymentMethod.Length)

                ' Resets every point-of-sale and VAT cell for this invoice. It copies the POS
                ' identity and suffix, the rate, and the sales and purchase VAT accounts, and sets
                ' the amounts to zero, so totals do not carry from one refund to the next.
                For i = 0 To ConfiguracionLocales(Local).NumeroDeTpvs - 1
                    For j = 0 To ConfiguracionLocales(Local).NumeroDeCuentasDeIva - 1
                        ElPos(i, j).Id = ConfiguracionLocales(Local).Tpvs(i).Id
                        ElPos(i, j).Name = ConfiguracionLocales(Local).Tpvs(i).Name
                        ElPos(i, j).TotalImporte = 0
                        ElPos(i, j).BaseImponible = 0
                        ElPos(i, j).TipoDeIva = ConfiguracionLocales(Local).CuentasDeIva(j).Type
                        ElPos(i, j).CuotaDeIva = 0
                        ElPos(i, j).CuentaDeIvaVentas = ConfiguracionLocales(Local).CuentasDeIva(j).Account
                        ElPos(i, j).CuentaDeIvaCompras = ConfiguracionLocales(Local).CuentasDeIva(j).AccountForPurchase
                        ElPos(i, j).Suffix = ConfiguracionLocales(Local).Tpvs(i).Suffix
                    Next
                Next


                ' Only refunds of this local are posted. Any other document type or workplace
                ' moves on to the next invoice without touching the entry number.
                If TipoDeDocumento = "BasicRefund" And IdLocal = IdLocalDocumento Then

                    'Inicio de cuatro variables necesarias para recuperar datos de las facturas rectificativas
                    Uid = ""
                    SerieFactura = Serie
                    'Informacion del CLiente
                    Dim Cliente As Clientes
                    Cliente = New Declaraciones.Clientes
                    reference = Invoice.SelectSingleNode("RelatedInvoice")
                    If Not IsNothing(reference) Then
                        ' Uid joins the referenced invoice's series and number with a slash, e.g.
                        ' series A and number 120 give A/120. It stays empty when there is no
                        ' RelatedInvoice node.
                        Uid = reference.Attributes.GetNamedItem("Serie").Value & "/" & reference.Attributes.GetNamedItem("Number").Value
                    End If
                    Customer = Invoice.SelectSingleNode("Customer")
                    If Not IsNothing(Customer) Then


                        'Carga de datos personales del cliente
                        Cliente.Id = Customer.Attributes.GetNamedItem("Id").Value
                        ' Customer fields are upper-cased before they go onto the entry. A missing
                        ' attribute among these throws, because Value is read directly.
                        Cliente.FiscalName = Customer.Attributes.GetNamedItem("FiscalName").Value.ToUpper
                        Cliente.Cif = Customer.Attributes.GetNamedItem("Cif").Value.ToUpper
                        Cliente.Street = Customer.Attributes.GetNamedItem("Street").Value.ToUpper
                        Cliente.City = Customer.Attributes.GetNamedItem("City").Value.ToUpper
                        Cliente.Region = Customer.Attributes.GetNamedItem("Region").Value.ToUpper
                        Cliente.ZipCode = Customer.Attributes.GetNamedItem("ZipCode").Value
                        Cliente.ApplySurcharge = Customer.Attributes.GetNamedItem("ApplySurcharge").Value
                        ' In generic-account mode every customer is posted to one configured
                        ' account, and the account code in the XML is ignored.
                        If ConfiguracionLocales(Local).ModoCuentaGenerica Then
                            Cliente.AccountCode = ConfiguracionLocales(Local).CuentaGenerica
                        Else
                            Cliente.AccountCode = ""
                            ' AccountCode is optional in the XML; when it is missing the code
                            ' stays empty and falls through to the generated account below.
                            If Not IsNothing(Customer.Attributes.GetNamedItem("AccountCode")) Then

                                Cliente.AccountCode = Customer.Attributes.GetNamedItem("AccountCode").Value
                            End If

                            If Cliente.AccountCode <> "" Then
                                ' El código del cliente se conserva sólo si es numérico,
                                ' distinto de cero y empieza por "43": "430000012" se conserva;
                                ' "ABC" o "5720043" se cambian por una cuenta hecha con el
                                ' prefijo de clientes, los dígitos del plan y el Id del cliente.
                                If (Val(Cliente.AccountCode) = 0 Or Not Cliente.AccountCode.StartsWith("43")) Then
                                    Prefijo = Val(ConfiguracionLocales(Local).PrefijoCuentaClientes)
                                    Dim LongitudPrefijo As Integer = Prefijo.ToString().Length
                                    ' The generated account is built from the local Id, the
                                    ' customer prefix, the company's chart digit count and the
                                    ' customer Id.
                                    CuentaContable = GeneraCuentaContable(ConfiguracionLocales(Local).IdLocal, ConfiguracionLocales(Local).PrefijoCuentaClientes, ConfiguracionEmpresas(ConfiguracionLocales(Local).IndiceEmpresa).DigitosPlanContable, Cliente.Id)
                                    Cliente.AccountCode = CuentaContable
                                End If
                            Else
                                Prefijo = Val(ConfiguracionLocales(Local).PrefijoCuentaClientes)
                                Dim LongitudPrefijo As Integer = Prefijo.ToString().Length
                                ' Same generation, used when the customer has no account code at
                                ' all.
                                CuentaContable = GeneraCuentaContable(ConfiguracionLocales(Local).IdLocal, ConfiguracionLocales(Local).PrefijoCuentaClientes, ConfiguracionEmpresas(ConfiguracionLocales(Local).IndiceEmpresa).DigitosPlanContable, Cliente.Id)
                                Cliente.AccountCode = CuentaContable

                            End If
                        End If
                    Else
                        ' Documents without a Customer node use the local's general customer
                        ' account; the name, tax id and address fields keep their defaults.
                        Cliente.AccountCode = ConfiguracionLocales(Local).CuentaClientes
                    End If

                    'Importe totales del asiento
                    'Carga de los totales del documento


                    Totals = Invoice.SelectSingleNode("Totals")
                    ' The XML uses a dot as decimal separator. Replacing it with a comma before
                    ' the implicit conversion to Decimal relies on the current culture reading a
                    ' comma as the decimal mark, so "121.50" becomes 121,50.
                    ImporteTotal = Totals.Attributes.GetNamedItem("GrossAmount").Value.Replace(".", ",")
                    BaseTotal = Totals.Attributes.GetNamedItem("NetAmount").Value.Replace(".", ",")
                    IvaTotal = Totals.Attributes.GetNamedItem("VatAmount").Value.Replace(".", ",")

                    'Carga de los totales de Pagos

                    ImporteEnMetalico = 0
                    ' EnMetalico and ImporteEnMetalico are declared outside this method, and they
                    ' are reset here for each refund.
                    EnMetalico = False
                    FilaTpv = 0

                    ContadorEfectivo = 0
                    ContadorOtrosPagos = 0
                    ' The path is relative to this invoice, so only its own Payment nodes are
                    ' summed.
                    Payments = Invoice.SelectNodes("Payments/Payment")
                    For Each Payment In Payments
                        If Payment Is Nothing Then GoTo NoHayPagos
                        IdFormaPago = Payment.Attributes.GetNamedItem("MethodId").Value
                        ImporteFormadepago = Payment.Attributes.GetNamedItem("Amount").Value.Replace(".", ",")
                        'Que no existan ponemos 1
                        Posicion = -1
                        ' Linear search for the payment method by MethodId; the loop bound
                        ' includes CountPaymentMethod itself.
                        For i = 0 To ConfiguracionLocales(Local).CountPaymentMethod
                            If MedioPago(i).Id = IdFormaPago Then
                                Posicion = i
                                Exit For
                            End If
                        Next
                        If Posicion = -1 Then
                            LineaLog("La tabla de formas de pago no se corresponde con la definida en el enlace para las ventas")
                            ' Unknown methods are logged, and their amount is booked to slot 1 of
                            ' the table.
                            Posicion = 1
                        End If
                        ' SumAmount accumulates per method across all payments of the refund, so
                        ' two payments of 10 and 5 with the same method give a single line of 15
                        ' later.
                        MedioPago(Posicion).SumAmount += ImporteFormadepago

                        ' Cash is recognised by the literal type name Efectivo; every other type
                        ' counts as a non-cash payment.
                        If MedioPago(Posicion).Type = "Efectivo" Then
                            ImporteEnMetalico += ImporteFormadepago
                            ContadorEfectivo = ContadorEfectivo + 1
                        Else
                            ContadorOtrosPagos = ContadorOtrosPagos + 1
                        End If
                        IdPos = Payment.Attributes.GetNamedItem("PosId").Value
                        ' FilaTpv is overwritten by each payment, so after the loop it holds the
                        ' row of the last payment's point of sale.
                        FilaTpv = -1

                        For j = 0 To ConfiguracionLocales(Local).NumeroDeTpvs - 1
                            If ConfiguracionLocales(Local).Tpvs(j).Id = IdPos Then
                                FilaTpv = j
                                Exit For
                            End If
                        Next
                        If FilaTpv = -1 Then
                            LineaLog("La tabla de Puntos de venta no se corresponde con la definida en el enlace")
                            ' An unknown PosId is logged and mapped to row 1.
                            FilaTpv = 1
                        End If

                    Next

' Target of the jump out of the payment loop; it is also reached normally once all payments have
' been read.
NoHayPagos:
                    ' Un cobro que no es en efectivo lo quita; sólo cobros en efectivo lo
                    ' ponen. Sin cobros queda en False.
                    If ContadorOtrosPagos > 0 Then
                        EnMetalico = False
                    ElseIf ContadorEfectivo > 0 Then
                        EnMetalico = True
                    End If
                    'Carga lineas 
                    Taxes = Invoice.SelectNodes("Totals/Taxes/Tax")
                    ' This count of Tax nodes is recomputed below before it is used.
                    NumeroDeLineas = Taxes.Count
                    For Each Tax In Taxes


                        If Not IsNothing(Tax) Then
                            ImporteLinea = Tax.Attributes.GetNamedItem("GrossAmount").Value.Replace(".", ",")
                            ' VatRate arrives as a fraction, so 0.21 becomes 21 after the
                            ' multiplication and then matches the configured Type of a VAT
                            ' account.
                            FactorIva = Tax.Attributes.GetNamedItem("VatRate").Value.Replace(".", ",")
                            Base = Tax.Attributes.GetNamedItem("NetAmount").Value.Replace(".", ",")
                            Cuota = Tax.Attributes.GetNamedItem("VatAmount").Value.Replace(".", ",")

                            TasaIva = FactorIva * 100


                            NumeroDeIva = -1
                            For NumeroIva = 0 To ConfiguracionLocales(Local).NumeroDeCuentasDeIva - 1
                                ' Type is compared numerically with the percentage. A rate with no
                                ' matching account is logged and mapped to column 1.
                                If Iva(NumeroIva).Type = TasaIva Then
                                    NumeroDeIva = NumeroIva
                                    Exit For
                                End If
                            Next
                            If NumeroDeIva = -1 Then
                                LineaLog("La tabla de Ivas no se corresponde con la definida en el enlace")
                                NumeroDeIva = 1
                            End If
                            ' Todos los impuestos del abono van al TPV del último cobro leído
                            ' arriba. Sin cobros, FilaTpv se queda en 0.
                            ElPos(FilaTpv, NumeroDeIva).BaseImponible += Base
                            ElPos(FilaTpv, NumeroDeIva).TotalImporte += ImporteLinea
                            ElPos(FilaTpv, NumeroDeIva).CuotaDeIva += Cuota
                        End If

                    Next
                    ' SumaBasesImponibles adds the net total of every posted refund and is not
                    ' reset between invoices.
                    SumaBasesImponibles += BaseTotal
                    ' Cliente is created anew for each refund, so its sums start at zero and end
                    ' up equal to this document's totals. The Id and Tax are cleared after the
                    ' account code has been resolved.
                    With Cliente
                        .Id = 0
                        .Tax = 0
                        .SumGrossAmount += ImporteTotal
                        .SumNetAmount += BaseTotal
                        .SumVatAmount += IvaTotal
                    End With


                    'Línea de cabeceras
                    NumeroDeLineas = 0
                    ' Counts the cells with a nonzero base; the result becomes NumeroLineasIva on
                    ' every VAT line. For example, one POS with both its 21 and 10 percent cells
                    ' filled gives 2.
                    For k = 0 To ConfiguracionLocales(Local).NumeroDeTpvs - 1
                        For j = 0 To ConfiguracionLocales(Local).NumeroDeCuentasDeIva - 1
                            If ElPos(k, j).BaseImponible <> 0 Then NumeroDeLineas = NumeroDeLineas + 1
                        Next
                    Next
                    ContadorFormasDePago = 0
                    ' Cuenta las formas de pago con nombre, cuenta e importe, como las líneas
                    ' de cobro de abajo; es el NumeroLineasPago de cada línea de cobro.
                    For k = 0 To ConfiguracionLocales(Local).CountPaymentMethod
                        If MedioPago(k).Name <> "" And MedioPago(k).SumAmount <> 0 And MedioPago(k).Account <> "" Then ContadorFormasDePago = ContadorFormasDePago + 1
                    Next
                    ' Customer line, apunte 1 of the entry. The gross total goes to the credit
                    ' column with its sign flipped, so a refund of 121 is posted as a credit of
                    ' -121.
                    LineaAsiento = New Apuntes

                    ' ContadorApunte restarts at 1 for each refund, because each refund is its own
                    ' entry.
                    ContadorApunte = 1

                    LineaAsiento.Local = Local
                    LineaAsiento.EmpresaContable = ID_Empresa
                    LineaAsiento.TipoDeApunte = Apuntes.TiposDeApunte.Cliente
                    LineaAsiento.TipoDeOperacion = Apuntes.TiposDeOperacion.FacturaRectificativa
                    LineaAsiento.NumeroDeAsiento = NumeroAsiento
                    LineaAsiento.NumeroDeApunte = ContadorApunte
                    LineaAsiento.FechaContable = FechaFormateada
                    LineaAsiento.Cuenta = Cliente.AccountCode
                    LineaAsiento.TituloCuenta = Cliente.FiscalName
                    LineaAsiento.Concepto = "N/Abo.Nº: " & SerieFactura & "/" & Numerofactura
                    LineaAsiento.ImporteDebe = 0
                    LineaAsiento.ImporteHaber = -Cliente.SumGrossAmount
                    LineaAsiento.BaseImponible = 0
                    LineaAsiento.TipoDeIva = ""
                    LineaAsiento.CuotaDeIva = 0
                    LineaAsiento.Serie = SerieFactura
                    LineaAsiento.ContrapartidaDeIva = ""
                    LineaAsiento.DesdeNumero = 0
                    LineaAsiento.HastaNumero = 0
                    LineaAsiento.Documento = Numerofactura
                    LineaAsiento.Proyecto = ""
                    LineaAsiento.AccountCode = Cliente.AccountCode
                    LineaAsiento.FiscalName = Cliente.FiscalName
                    LineaAsiento.Cif = Cliente.Cif
                    LineaAsiento.Street = Cliente.Street
                    LineaAsiento.City = Cliente.City
                    LineaAsiento.Region = Cliente.Region
                    LineaAsiento.ZipCode = Cliente.ZipCode
                    ' The cash flag and cash amount from the payment pass are copied onto the
                    ' customer line.
                    LineaAsiento.CobroEnMetalico = EnMetalico
                    LineaAsiento.importeEnMetalico = ImporteEnMetalico
                    Asientos.Add(LineaAsiento)


                    ' ContadorLinea numbers the VAT lines from 1 upward within this entry.
                    ContadorLinea = 0

                    For k = 0 To ConfiguracionLocales(Local).NumeroDeTpvs - 1
                        ' Rows whose first cell has no POS name are skipped.
                        If ElPos(k, 0).Name <> "" Then
                            ' l is a Double used as an array index; implicit conversion to Integer
                            ' makes it work for the whole-number loop values.
                            For l = 0 To ConfiguracionLocales(Local).NumeroDeCuentasDeIva - 1
                                If ElPos(k, l).BaseImponible <> 0 Then
                                    ContadorLinea = ContadorLinea + 1
                                    LineaAsiento = New Apuntes
                                    ContadorApunte = ContadorApunte + 1

                                    LineaAsiento.Local = Local
                                    LineaAsiento.EmpresaContable = ID_Empresa
                                    LineaAsiento.TipoDeApunte = Apuntes.TiposDeApunte.IvaVentas
                                    LineaAsiento.TipoDeOperacion = Apuntes.TiposDeOperacion.FacturaRectificativa
                                    LineaAsiento.NumeroDeAsiento = NumeroAsiento
                                    LineaAsiento.NumeroDeApunte = ContadorApunte
                                    LineaAsiento.FechaContable = FechaFormateada
                                    ' The sales account is the prefix of configuration series
                                    ' index 3 followed by the POS suffix, so each point of sale
                                    ' posts to its own sales account.
                                    LineaAsiento.Cuenta = ConfiguracionLocales(Local).Series(3).Prefix & ElPos(k, l).Suffix
                                    LineaAsiento.TituloCuenta = "Ventas " & ElPos(k, l).Name
                                    LineaAsiento.Concepto = "N/Abo.nº: " & SerieFactura & "/" & Numerofactura
                                    ' The VAT line puts the negated quota in the debit column and
                                    ' repeats the negated base and quota as the VAT record. A cell
                                    ' with base 100 and quota 21 gives debit -21, base -100 and
                                    ' quota -21.
                                    LineaAsiento.ImporteDebe = -ElPos(k, l).CuotaDeIva
                                    LineaAsiento.ImporteHaber = 0
                                    LineaAsiento.LineaIva = ContadorLinea
                                    LineaAsiento.NumeroLineasIva = NumeroDeLineas
                                    LineaAsiento.BaseImponible = -ElPos(k, l).BaseImponible
                                    LineaAsiento.TipoDeIva = ElPos(k, l).TipoDeIva
                                    LineaAsiento.CuotaDeIva = -ElPos(k, l).CuotaDeIva
                                    LineaAsiento.Serie = SerieFactura
                                    ' The counterpart is the local's general customer account, not
                                    ' the per-customer account resolved above.
                                    LineaAsiento.ContrapartidaDeIva = ConfiguracionLocales(Local).CuentaClientes
                                    LineaAsiento.DesdeNumero = 0
                                    LineaAsiento.HastaNumero = 0
                                    LineaAsiento.Proyecto = ""
                                    LineaAsiento.AccountCode = ElPos(k, l).CuentaDeIvaVentas
                                    LineaAsiento.FiscalName = ""
                                    LineaAsiento.Cif = ""
                                    LineaAsiento.Street = ""
                                    LineaAsiento.City = ""
                                    LineaAsiento.Region = ""
                                    LineaAsiento.ZipCode = ""
                                    LineaAsiento.CobroEnMetalico = EnMetalico
                                    LineaAsiento.importeEnMetalico = ImporteEnMetalico

                                    Asientos.Add(LineaAsiento)
                                End If

                            Next l
                        End If

                    Next k

                    '-------------Modificacion para dar de alta los movimientos- deudas y cobros-------------'

                    LineaPago = 0
                    ' Each payment method used by the refund yields two lines: a Cobro line
                    ' crediting the method's account and a ClienteCobro line debiting the
                    ' customer, both with the negated method total. Methods lacking a name, an
                    ' amount or an account are skipped here and in the count above, so LineaPago
                    ' ends at ContadorFormasDePago.
                    For k = 0 To ConfiguracionLocales(Local).CountPaymentMethod

                        If MedioPago(k).Name <> "" And MedioPago(k).SumAmount <> 0 And MedioPago(k).Account <> "" Then
                            LineaPago = LineaPago + 1
                            LineaAsiento = New Apuntes
                            ContadorApunte = ContadorApunte + 1
                            With LineaAsiento
                                .Local = Local
                                .EmpresaContable = ID_Empresa
                                .TipoDeApunte = Apuntes.TiposDeApunte.Cobro
                                .TipoDeOperacion = Apuntes.TiposDeOperacion.FacturaRectificativa
                                .NumeroDeAsiento = NumeroAsiento
                                .NumeroDeApunte = ContadorApunte
                                .FechaContable = FechaFormateada
                                .Cuenta = MedioPago(k).Account
                                .TituloCuenta = MedioPago(k).Name
                                .Concepto = "Dev.N/Abo.nº: " & SerieFactura & "/" & Numerofactura
                                .ImporteDebe = 0
                                ' For 50 refunded in cash, this gives a credit of -50 on the cash
                                ' account.
                                .ImporteHaber = -MedioPago(k).SumAmount
                                .Lineapago = LineaPago
                                .NumeroLineasPago = ContadorFormasDePago
                                .BaseImponible = 0
                                .TipoDeIva = ""
                                .CuotaDeIva = 0
                                .Serie = SerieFactura
                                .ContrapartidaDeIva = ""
                                ' DesdeNumero carries the refund number on the payment lines,
                                ' while the customer and VAT lines leave it at 0.
                                .DesdeNumero = Numerofactura
                                .HastaNumero = 0
                                .Proyecto = ""
                                .AccountCode = Cliente.AccountCode
                                .FiscalName = ""
                                .Cif = ""
                                .Street = ""
                                .City = ""
                                .Region = ""
                                .ZipCode = ""

                                ' The cash flag of this line follows the method's own type, unlike
                                ' the other lines, which take the refund-wide flag.
                                If MedioPago(k).Type = "Efectivo" Then .CobroEnMetalico = True Else .CobroEnMetalico = False

                            End With

                            Asientos.Add(LineaAsiento)

                            LineaAsiento = New Apuntes
                            ContadorApunte = ContadorApunte + 1
                            LineaAsiento.Local = Local
                            LineaAsiento.EmpresaContable = ID_Empresa
                            LineaAsiento.TipoDeApunte = Apuntes.TiposDeApunte.ClienteCobro
                            LineaAsiento.TipoDeOperacion = Apuntes.TiposDeOperacion.FacturaRectificativa
                            LineaAsiento.NumeroDeAsiento = NumeroAsiento
                            LineaAsiento.NumeroDeApunte = ContadorApunte
                            LineaAsiento.FechaContable = FechaFormateada
                            LineaAsiento.Cuenta = Cliente.AccountCode
                            LineaAsiento.TituloCuenta = Cliente.FiscalName
                            LineaAsiento.Concepto = "Dev.N/Abo.nº: " & SerieFactura & "/" & Numerofactura
                            LineaAsiento.Lineapago = LineaPago
                            LineaAsiento.NumeroLineasPago = ContadorFormasDePago
                            ' Debit of the same negated amount on the customer account, so the two
                            ' lines of each method balance each other.
                            LineaAsiento.ImporteDebe = -MedioPago(k).SumAmount
                            LineaAsiento.ImporteHaber = 0
                            LineaAsiento.BaseImponible = 0
                            LineaAsiento.TipoDeIva = ""
                            LineaAsiento.CuotaDeIva = 0
                            LineaAsiento.Serie = SerieFactura
                            LineaAsiento.ContrapartidaDeIva = ""
                            LineaAsiento.DesdeNumero = Numerofactura
                            LineaAsiento.HastaNumero = 0
                            LineaAsiento.Proyecto = ""
                            LineaAsiento.AccountCode = ""
                            LineaAsiento.FiscalName = ""
                            LineaAsiento.Cif = ""
                            LineaAsiento.Street = ""
                            LineaAsiento.City = ""
                            LineaAsiento.Region = ""
                            LineaAsiento.ZipCode = ""
                            LineaAsiento.CobroEnMetalico = EnMetalico
                            LineaAsiento.importeEnMetalico = ImporteEnMetalico

                            Asientos.Add(LineaAsiento)
                        End If

                    Next

                    ' One entry per posted refund. Writing the number back to the ByRef parameter
                    ' hands the next free entry number to the caller.
                    NumeroAsiento += 1

                    NumeroAsientoInicial = NumeroAsiento
                End If


            Next
            ' True means the file had invoices, not that any refund was posted.
            XML_BasicRefunds = True

        End If


    End Function




End Class

' Turns an XML export of sales invoices into double-entry accounting lines for one configured site
' and appends them, as Apuntes objects, to the shared Asientos collection. XML_BasicInvoices walks
' each Invoice node and resolves the customer's ledger account. It totals the invoice's payments
' per configured payment method and adds its VAT amounts into a grid of POS terminals by VAT type.
' It then emits one numbered entry per posted invoice: a customer debit, one VAT credit per
' non-zero grid cell, and a debit/credit pair per payment method used. The site tables in
' ConfiguracionLocales and ConfiguracionEmpresas must be loaded before the call, and
' NumeroAsientoInicial carries the entry number in and out.
Imports SpreadsheetLight
Imports System.Drawing
Imports MySql.Data.MySqlClient
Imports MailKit.Net.Smtp
Imports MailKit
Imports MimeKit
Imports System.Xml
Imports SpreadsheetLight.Drawing

Partial Public Class XmlA3con
    ''' <summary>
    ''' Set for each posted invoice: True only when it had at least one cash payment and no payment
    ''' of another type. It is copied onto that invoice's customer, VAT and customer-side collection
    ''' lines.
    ''' </summary>
    Dim EnMetalico As Boolean

    ''' <summary>
    ''' Sum of the invoice's payments whose method Type is "Efectivo". It is reset to 0 before each
    ''' invoice's payments are read.
    ''' </summary>
    Dim ImporteEnMetalico As Decimal

    ''' <summary>
    ''' Returns False only when the file has no Invoice nodes; otherwise it returns True, even if no
    ''' invoice passed the type and site filter. Apart from DocumentType, an exception from a
    ''' missing required attribute or node reaches the caller.
    ''' </summary>
    Function XML_BasicInvoices(ByVal Fichero As String, ByRef NumeroAsientoInicial As Integer, ByVal Local As Integer) As Boolean
        ' Working entry number for this call. It is incremented once per posted invoice and
        ' written back through the ByRef parameter. Example: a caller passes 10 and two invoices
        ' are posted, so they use entries 10 and 11 and the caller ends with 12.
        Dim NumeroDeAsiento As Integer = NumeroAsientoInicial
        Dim FormasDePago() As Declaraciones.PaymentMethod
        Dim ArrayIva() As Declaraciones.Tax
        ' Rows are the site's POS terminals and columns its VAT accounts, in configuration order.
        ' The bounds come from Declaraciones, so the site's terminal and VAT account counts must
        ' not exceed those constants.
        Dim Tpv(Declaraciones.NumeroDeTpvs - 1, Declaraciones.NumeroDeTiposDeIva - 1) As Pos
        Dim NodoDeserie As String
        Dim Serie As String
        Dim Numero As Integer
        Dim Fecha As String
        Dim FechaDeNegocio As String
        Dim IdLocalDocumento As Integer
        Dim IvaPorcentaje As Double
        Dim TotalImporte As Decimal
        Dim BaseImponible As Decimal
        Dim CuotaDeiva As Decimal
        Dim Vatrate As Double
        Dim ColumnaIva As Integer
        Dim FilaTpv As Integer
        Dim IdLocal As Integer
        Dim Empresa As String
        Dim NumeroLineasIva As Integer
        Dim contador As Integer
        Dim SumaBasesImponibles As Double
        Dim MultiplesIvas As Boolean
        Dim Cont As Integer

        ReDim FormasDePago(Declaraciones.NumeroDeFormasDePago - 1)

        ' Loads the whole file into memory; a missing or malformed file throws from Load.
        Dim xdoc As New Xml.XmlDocument
        xdoc.Load(Fichero)

        ' Selects every Invoice element under any Invoices element in the file. An invoice whose
        ' type or site does not match is still read but produces no lines.
        Dim Invoicelist As XmlNodeList = xdoc.SelectNodes("//Invoices/Invoice")

        If Invoicelist.Count = 0 Then
            Return False
        End If

        Dim FirstInvoice As Boolean = False

        Dim NumeroDeApunte As Integer = 1
        Dim CuentaContable As String


        For Each Invoice As XmlNode In Invoicelist
            Dim typeNumber As String

            NodoDeserie = Invoice.Attributes.GetNamedItem("Serie").Value
            ' GetNamedItem returns Nothing for a missing attribute, so .Value throws here. The
            ' catch then derives the type from the series through ObtenerTipoDeDocumento.
            Try
                typeNumber = Invoice.Attributes.GetNamedItem("DocumentType").Value

            Catch ex As Exception
                typeNumber = ObtenerTipoDeDocumento(NodoDeserie)

            End Try

            ' The attribute string is converted to Integer implicitly, so a non-numeric number
            ' throws.
            Numero = Invoice.Attributes.GetNamedItem("Number").Value


            If FirstInvoice = False Then
                FirstInvoice = True

                Dim NFactura1 As String = Numero

            End If


            FechaDeNegocio = Invoice.Attributes.GetNamedItem("BusinessDay").Value
            ' CDate parses BusinessDay with the current culture, and the entry date is stored as
            ' yyyyMMdd text.
            Fecha = CDate(FechaDeNegocio).ToString("yyyyMMdd")
            Dim FechaNoConfig As String = CDate(FechaDeNegocio).ToString("dd-MM-yy")

            ' Site id taken from the invoice's Workplace element. It is compared below with the
            ' configured site to decide whether the invoice is posted.
            IdLocalDocumento = Invoice.SelectSingleNode("Workplace").Attributes.GetNamedItem("Id").Value
            IdLocal = ConfiguracionLocales(Local).IdLocal

            Empresa = ConfiguracionEmpresas(ConfiguracionLocales(Local).IndiceEmpresa).IdEmpresa

            ' Rebuilds the grid for every invoice, so amounts never carry from one invoice to the
            ' next. Each cell takes its id, name and suffix from its row's terminal, and its VAT
            ' type and sales/purchase accounts from its column's VAT account.
            For i As Integer = 0 To ConfiguracionLocales(Local).NumeroDeTpvs - 1

                For k As Integer = 0 To ConfiguracionLocales(Local).NumeroDeCuentasDeIva - 1

                    Tpv(i, k).Id = ConfiguracionLocales(Local).Tpvs(i).Id
                    Tpv(i, k).Name = ConfiguracionLocales(Local).Tpvs(i).Name
                    Tpv(i, k).TotalImporte = 0
                    Tpv(i, k).BaseImponible = 0
                    Tpv(i, k).TipoDeIva = ConfiguracionLocales(Local).CuentasDeIva(k).Type
                    Tpv(i, k).CuotaDeIva = 0
                    Tpv(i, k).CuentaDeIvaVentas = ConfiguracionLocales(Local).CuentasDeIva(k).Account
                    Tpv(i, k).CuentaDeIvaCompras = ConfiguracionLocales(Local).CuentasDeIva(k).AccountForPurchase
                    Tpv(i, k).Suffix = ConfiguracionLocales(Local).Tpvs(i).Suffix

                Next

            Next

            ' Holds the site's VAT accounts for the rate lookup below. ReDim gives one slot more
            ' than the account count, and the configured array must fit in it for Array.Copy.
            ReDim ArrayIva(ConfiguracionLocales(Local).NumeroDeCuentasDeIva)
            Array.Copy(ConfiguracionLocales(Local).CuentasDeIva, ArrayIva, ConfiguracionLocales(Local).CuentasDeIva.Length)


            ' Re-copied for each invoice, and SumAmount on these elements gathers this invoice's
            ' payments per method. The array has CountPaymentMethod + 1 slots, which is why the
            ' payment loops run 0 To CountPaymentMethod inclusive.
            ReDim FormasDePago(ConfiguracionLocales(Local).CountPaymentMethod)
            Array.Copy(ConfiguracionLocales(Local).PaymentMethod, FormasDePago, ConfiguracionLocales(Local).PaymentMethod.Length)

            ' Only documents typed BasicInvoice whose Workplace id equals the configured site's
            ' IdLocal are posted. All other documents still pass through the setup steps above.
            If typeNumber = "BasicInvoice" And IdLocal = IdLocalDocumento Then

                Serie = NodoDeserie
                Dim Clientes As New Clientes
                'recuperamos el cliente

                Dim CustomerNode As XmlNode

                ' The customer account comes from one of three sources. With no Customer node, the
                ' site's CuentaClientes is used. In generic mode, the site's CuentaGenerica is
                ' used. Otherwise the XML AccountCode is kept or a new account is generated.
                CustomerNode = Invoice.SelectSingleNode("Customer")

                If Not IsNothing(CustomerNode) Then
                    Clientes.Id = CustomerNode.Attributes.GetNamedItem("Id").Value
                    Clientes.FiscalName = CustomerNode.Attributes.GetNamedItem("FiscalName").Value.ToUpper
                    Clientes.Cif = CustomerNode.Attributes.GetNamedItem("Cif").Value.ToUpper
                    Clientes.Street = CustomerNode.Attributes.GetNamedItem("Street").Value.ToUpper
                    Clientes.City = CustomerNode.Attributes.GetNamedItem("City").Value.ToUpper
                    Clientes.Region = CustomerNode.Attributes.GetNamedItem("Region").Value.ToUpper
                    Clientes.ZipCode = CustomerNode.Attributes.GetNamedItem("ZipCode").Value
                    Clientes.ApplySurcharge = CustomerNode.Attributes.GetNamedItem("ApplySurcharge").Value

                    If ConfiguracionLocales(Local).ModoCuentaGenerica = True Then
                        Clientes.AccountCode = ConfiguracionLocales(Local).CuentaGenerica
                    Else
                        Clientes.AccountCode = ""
                        If Not IsNothing(CustomerNode.Attributes.GetNamedItem("AccountCode")) Then
                            Clientes.AccountCode = CustomerNode.Attributes.GetNamedItem("AccountCode").Value
                        End If
                        ' An empty or absent AccountCode takes the Else branch and always gets an
                        ' account from GeneraCuentaContable, built from the site id, the customer
                        ' prefix, the company's chart digits and the customer Id.
                        If Clientes.AccountCode <> "" Then


                            ' Un código se conserva sólo si Val da un número distinto de cero y
                            ' empieza por "43": "4300012" se conserva; "5720043" o "ABC" reciben
                            ' una cuenta generada.
                            If Val(Clientes.AccountCode) = 0 Or Not Clientes.AccountCode.StartsWith("43") Then

                                'Datos de cliente nuevo. Generar la cuenta contable
                                Dim Prefix As Double = Val(ConfiguracionLocales(Local).PrefijoCuentaClientes)
                                Dim PrefixLength As Integer = Prefix.ToString.Length

                                ' Same call as in the empty-code branch, so a rejected code and a
                                ' missing code end up with the same kind of generated account.
                                CuentaContable = GeneraCuentaContable(ConfiguracionLocales(Local).IdLocal, ConfiguracionLocales(Local).PrefijoCuentaClientes, ConfiguracionEmpresas(ConfiguracionLocales(Local).IndiceEmpresa).DigitosPlanContable, Clientes.Id)
                                Clientes.AccountCode = CuentaContable

                            End If

                        Else

                            'Generar la cuenta contable.

                            Dim Prefix As Double = Val(ConfiguracionLocales(Local).PrefijoCuentaClientes)
                            Dim PrefixLength As Integer = Prefix.ToString.Length

                            CuentaContable = GeneraCuentaContable(ConfiguracionLocales(Local).IdLocal, ConfiguracionLocales(Local).PrefijoCuentaClientes, ConfiguracionEmpresas(ConfiguracionLocales(Local).IndiceEmpresa).DigitosPlanContable, Clientes.Id)
                            Clientes.AccountCode = CuentaContable
                        End If
                    End If
                Else
                    Clientes.AccountCode = ConfiguracionLocales(Local).CuentaClientes
                End If

                'Recuperamos los totales.

                Dim TotalesNode As XmlNode = Invoice.SelectSingleNode("Totals")
                ' The implicit conversion to Decimal uses the current culture, so replacing '.'
                ' with ',' expects a comma decimal separator: "121.00" becomes "121,00" and reads
                ' as 121. Payment and tax amounts below are converted the same way.
                Dim GrossAmount As Decimal = TotalesNode.Attributes.GetNamedItem("GrossAmount").Value.Replace(".", ",")
                Dim NetAmount As Decimal = TotalesNode.Attributes.GetNamedItem("NetAmount").Value.Replace(".", ",")
                Dim VatAmount As Decimal = TotalesNode.Attributes.GetNamedItem("VatAmount").Value.Replace(".", ",")


                ' Per-invoice payment state is reset here. Because FilaTpv starts at 0, an invoice
                ' with no payments books its taxes on the first POS row.
                ImporteEnMetalico = 0
                EnMetalico = False
                FilaTpv = 0

                Dim OtrosPagos As Integer = 0
                Dim PagosEnEfectivo As Integer = 0
                'pagos.
                Dim paymentslist As XmlNodeList = Invoice.SelectNodes("Payments/Payment")
                ' For each payment, the loop finds the configured method by MethodId and adds the
                ' amount to its SumAmount. It counts the payment as cash or other, and points
                ' FilaTpv at the terminal matching PosId.
                For Each Payment As XmlNode In paymentslist

                    If Payment Is Nothing Then Exit For
                    Dim FormaDePagoId As Integer
                    Dim ImportePago As Double
                    Dim PuntoDeVentaId As Integer
                    Dim CountPayment As Integer
                    Dim PaymentPosition As Integer

                    FormaDePagoId = Payment.Attributes.GetNamedItem("MethodId").Value
                    ImportePago = Payment.Attributes.GetNamedItem("Amount").Value.Replace(".", ",")
                    PaymentPosition = -1

                    For cont = 0 To ConfiguracionLocales(Local).CountPaymentMethod
                        If FormasDePago(cont).Id = FormaDePagoId Then
                            PaymentPosition = cont
                            Exit For
                        End If

                    Next

                    ' An unknown MethodId is logged, and its amount is booked to the method at
                    ' index 1 rather than dropped.
                    If PaymentPosition = -1 Then
                        LineaLog("La tabla de formas de pago no se corresponde con la definida en el enlace para las ventas")
                        PaymentPosition = 1

                    End If

                    FormasDePago(PaymentPosition).SumAmount += ImportePago

                    ' Type "Efectivo" marks cash. ImporteEnMetalico and the cash count feed the
                    ' EnMetalico decision after the loop.
                    If FormasDePago(PaymentPosition).Type = "Efectivo" Then
                        ImporteEnMetalico += ImportePago
                        PagosEnEfectivo += 1
                    Else
                        OtrosPagos += 1
                    End If


                    PuntoDeVentaId = Payment.Attributes.GetNamedItem("PosId").Value
                    ' FilaTpv queda en el TPV del último cobro y todos los impuestos de la
                    ' factura van a esa fila. Sin cobros se queda en 0.
                    FilaTpv = -1

                    ' Searches the site's terminals by Id; the index found is the grid row that
                    ' the taxes are added to.
                    For CountPayment = 0 To ConfiguracionLocales(Local).NumeroDeTpvs - 1
                        If ConfiguracionLocales(Local).Tpvs(CountPayment).Id = PuntoDeVentaId Then
                            FilaTpv = CountPayment
                            Exit For
                        End If

                    Next

                    ' An unknown PosId is logged and falls back to row 1, like the other unmatched
                    ' lookups in this method.
                    If FilaTpv = -1 Then
                        LineaLog("La tabla de Puntos de venta no se corresponde con la definida en el enlace")
                        FilaTpv = 1
                    End If

                Next
                'Recuperamos los diferentes Ivas con sus bases e importes parciales.

                If OtrosPagos > 0 Then
                    ' Example: one cash payment plus one card payment gives OtrosPagos 1, so
                    ' EnMetalico stays False. Two cash payments give True. No payments at all
                    ' leave the False set earlier.
                    EnMetalico = False
                Else
                    If PagosEnEfectivo > 0 Then
                        EnMetalico = True

                    End If
                End If

                ' More than one Tax node marks the invoice as multi-VAT. This changes
                ' TipoDeOperacion on the customer and collection lines, while the VAT lines always
                ' stay OperacionHabitual.
                Dim TaxesList As XmlNodeList = Invoice.SelectNodes("Totals/Taxes/Tax")
                If TaxesList.Count > 1 Then
                    MultiplesIvas = True
                Else
                    MultiplesIvas = False
                End If

                For Each TaxNode As XmlNode In TaxesList
                    If Not IsNothing(TaxNode) Then

                        TotalImporte = TaxNode.Attributes.GetNamedItem("GrossAmount").Value.Replace(".", ",")
                        Vatrate = TaxNode.Attributes.GetNamedItem("VatRate").Value.Replace(".", ",")
                        BaseImponible = TaxNode.Attributes.GetNamedItem("NetAmount").Value.Replace(".", ",")
                        CuotaDeiva = TaxNode.Attributes.GetNamedItem("VatAmount").Value.Replace(".", ",")

                        ' The XML gives the rate as a fraction and the configuration gives it as a
                        ' percentage. For example, "0.21" reads as 0.21 and becomes 21, which is
                        ' then matched by exact equality against each VAT account's Type.
                        IvaPorcentaje = Vatrate * 100

                        ColumnaIva = -1

                        For contador = 0 To ConfiguracionLocales(Local).NumeroDeCuentasDeIva - 1
                            If ArrayIva(contador).Type = IvaPorcentaje Then
                                ColumnaIva = contador
                                Exit For
                            End If

                        Next

                        ' An unmatched rate is logged and its amounts are added to column 1.
                        If ColumnaIva = -1 Then
                            LineaLog("La tabla de Ivas no se corresponde con la definida en el enlace")
                            ColumnaIva = 1
                        End If

                        ' Amounts are added rather than assigned, so two Tax nodes with the same
                        ' rate on one invoice merge into a single VAT line.
                        Tpv(FilaTpv, ColumnaIva).BaseImponible += BaseImponible
                        Tpv(FilaTpv, ColumnaIva).TotalImporte += TotalImporte
                        Tpv(FilaTpv, ColumnaIva).CuotaDeIva += CuotaDeiva

                    End If


                Next
                'Calculamos el total de facturas.
                SumaBasesImponibles += NetAmount

                Clientes.Id = 0
                Clientes.Tax = 0

                ' These sums come from the invoice's Totals node, not from the Tax nodes.
                ' SumGrossAmount becomes the customer debit below.
                Clientes.SumGrossAmount += GrossAmount
                Clientes.SumNetAmount += NetAmount
                Clientes.SumVatAmount += VatAmount

                'Cuenta los Ivas diferentes

                NumeroLineasIva = 0
                ' This count is written to every VAT line as NumeroLineasIva, together with its own
                ' position in LineaIva.
                For g = 0 To ConfiguracionLocales(Local).NumeroDeTpvs - 1
                    ' A cell counts when its base is non-zero, which is the same test that decides
                    ' whether a VAT line is emitted below.
                    For f = 0 To ConfiguracionLocales(Local).NumeroDeCuentasDeIva - 1
                        If Tpv(g, f).BaseImponible <> 0 Then NumeroLineasIva += 1
                    Next
                Next

                ' Cuenta las formas de Pago que no están a 0

                Dim NumeroLineasPago As Integer = 0
                ' Cuenta las formas de pago con nombre, cuenta e importe, las mismas que
                ' llevan líneas de cobro abajo.
                For CountPayment = 0 To ConfiguracionLocales(Local).CountPaymentMethod
                    If FormasDePago(CountPayment).Name <> "" And FormasDePago(CountPayment).SumAmount <> 0 And FormasDePago(CountPayment).Account <> "" Then
                        NumeroLineasPago += 1
                    End If
                Next
                'Creamos el objeto apunte y lo guardamos en el array Asientos así como los diferentes apuntes

                Dim ApuntesContables As New Apuntes

                NumeroDeApunte = 1
                With ApuntesContables
                    .Local = Local
                    .EmpresaContable = Empresa
                    .TipoDeApunte = Apuntes.TiposDeApunte.Cliente
                    If MultiplesIvas = True Then
                        .TipoDeOperacion = Apuntes.TiposDeOperacion.FacturaConVariosIvas
                    Else
                        .TipoDeOperacion = Apuntes.TiposDeOperacion.OperacionHabitual
                    End If

                    .NumeroDeAsiento = NumeroDeAsiento
                    .NumeroDeApunte = NumeroDeApunte
                    .FechaContable = Fecha
                    .Cuenta = Clientes.AccountCode
                    .TituloCuenta = Clientes.FiscalName
                    .Concepto = "N/Fact. nº: " & Serie & "/" & Numero
                    ' Debit of the gross amount taken from Totals; the credit column stays 0 on
                    ' this line.
                    .ImporteDebe = Clientes.SumGrossAmount
                    .ImporteHaber = 0
                    .BaseImponible = 0
                    .TipoDeIva = ""
                    .CuotaDeIva = 0
                    .Serie = Serie
                    .ContrapartidaDeIva = ""
                    .DesdeNumero = 0
                    .HastaNumero = 0
                    .Documento = Numero
                    .Proyecto = ""
                    .AccountCode = Clientes.AccountCode
                    .FiscalName = Clientes.FiscalName
                    .Cif = Clientes.Cif
                    .Street = Clientes.Street
                    .City = Clientes.City
                    .Region = Clientes.Region
                    .ZipCode = Clientes.ZipCode
                    .CobroEnMetalico = EnMetalico
                    .importeEnMetalico = ImporteEnMetalico
                End With

                ' Asientos is only appended to. Each invoice's lines are added in order: the
                ' customer line, then the VAT lines, then the payment pairs.
                Asientos.Add(ApuntesContables)
                Dim LineaIva As Integer = 0


                ' A terminal row whose first cell has an empty name emits no VAT lines, even if
                ' its cells hold amounts. Every cell in a row takes its name from the same
                ' terminal.
                For f = 0 To ConfiguracionLocales(Local).NumeroDeTpvs - 1
                    'Generamos el Objeto apunte por las lineas de IVA  y lo guardamos en el array Asientos
                    If Tpv(f, 0).Name <> "" Then

                        For b = 0 To ConfiguracionLocales(Local).NumeroDeCuentasDeIva - 1

                            If Tpv(f, b).BaseImponible <> 0 Then
                                LineaIva += 1
                                ApuntesContables = New Apuntes

                                NumeroDeApunte += 1

                                With ApuntesContables
                                    .Local = Local
                                    .EmpresaContable = Empresa
                                    .TipoDeApunte = Apuntes.TiposDeApunte.IvaVentas
                                    .TipoDeOperacion = Apuntes.TiposDeOperacion.OperacionHabitual
                                    .NumeroDeAsiento = NumeroDeAsiento
                                    .NumeroDeApunte = NumeroDeApunte
                                    .FechaContable = Fecha
                                    ' The ledger account joins the prefix of the site's series at
                                    ' index 1 with the terminal's suffix, whatever series the
                                    ' invoice itself carries.
                                    .Cuenta = ConfiguracionLocales(Local).Series(1).Prefix & Tpv(f, b).Suffix
                                    .TituloCuenta = "Ventas " & Tpv(f, b).Name
                                    .Concepto = "N/Fact. nº: " & Serie & "/" & Numero
                                    .ImporteDebe = 0
                                    ' Only the VAT quota goes to the credit column; the base
                                    ' travels in BaseImponible. ContrapartidaDeIva on these lines
                                    ' is always the site's CuentaClientes.
                                    .ImporteHaber = Tpv(f, b).CuotaDeIva
                                    .LineaIva = LineaIva
                                    .NumeroLineasIva = NumeroLineasIva
                                    .BaseImponible = Tpv(f, b).BaseImponible
                                    .TipoDeIva = Tpv(f, b).TipoDeIva
                                    .CuotaDeIva = Tpv(f, b).CuotaDeIva
                                    .Serie = Serie
                                    .ContrapartidaDeIva = ConfiguracionLocales(Local).CuentaClientes
                                    .DesdeNumero = 0
                                    .HastaNumero = 0
                                    .Proyecto = ""
                                    .AccountCode = Tpv(f, b).CuentaDeIvaVentas
                                    .FiscalName = ""
                                    .Cif = ""
                                    .Street = ""
                                    .City = ""
                                    .Region = ""
                                    .ZipCode = ""
                                    .CobroEnMetalico = EnMetalico
                                    .importeEnMetalico = ImporteEnMetalico
                                End With

                                Asientos.Add(ApuntesContables)

                            End If
                        Next
                    End If
                Next
                ' Numbers the payment pairs 1, 2 and so on as Lineapago; both lines of a pair
                ' share the same number.
                Dim CountPagos As Integer = 0


                For p = 0 To ConfiguracionLocales(Local).CountPaymentMethod
                    If FormasDePago(p).Name <> "" And Not FormasDePago(p).SumAmount = 0 And Not FormasDePago(p).Account = "" Then

                        CountPagos += 1
                        'crear objeto apunte y añadirlo al array de objetos Asientos
                        ApuntesContables = New Apuntes
                        NumeroDeApunte += 1

                        With ApuntesContables
                            .Local = Local
                            .EmpresaContable = Empresa
                            .TipoDeApunte = Apuntes.TiposDeApunte.Cobro
                            If MultiplesIvas = True Then
                                .TipoDeOperacion = Apuntes.TiposDeOperacion.FacturaConVariosIvas
                            Else
                                .TipoDeOperacion = Apuntes.TiposDeOperacion.OperacionHabitual
                            End If
                            .NumeroDeAsiento = NumeroDeAsiento
                            .NumeroDeApunte = NumeroDeApunte
                            .FechaContable = Fecha
                            .Cuenta = FormasDePago(p).Account
                            .TituloCuenta = FormasDePago(p).Name
                            .Concepto = "Cobro N/Fact. nº: " & Serie & "/" & Numero
                            ' Debit to the method's account for SumAmount, so all of this
                            ' invoice's payments with that method become one line.
                            .ImporteDebe = FormasDePago(p).SumAmount
                            .ImporteHaber = 0
                            .Lineapago = CountPagos
                            .NumeroLineasPago = NumeroLineasPago
                            .BaseImponible = 0
                            .TipoDeIva = ""
                            .CuotaDeIva = 0
                            .Serie = Serie
                            .ContrapartidaDeIva = ""
                            .DesdeNumero = Numero
                            .HastaNumero = 0
                            .Proyecto = ""
                            .AccountCode = Clientes.AccountCode
                            .FiscalName = Clientes.FiscalName
                            .Cif = Clientes.Cif
                            .Street = Clientes.Street
                            .City = Clientes.City
                            .Region = Clientes.Region
                            .ZipCode = Clientes.ZipCode
                            ' Here the cash flag follows the method itself, while the matching
                            ' customer line carries the invoice-wide EnMetalico. This debit line
                            ' leaves importeEnMetalico unset.
                            If FormasDePago(p).Type = "Efectivo" Then
                                .CobroEnMetalico = True
                            Else
                                .CobroEnMetalico = False
                            End If
                        End With
                        Asientos.Add(ApuntesContables)

                        ' Matching credit to the customer account for the same amount, so each
                        ' pair balances itself.
                        ApuntesContables = New Apuntes
                        NumeroDeApunte += 1
                        With ApuntesContables
                            .Local = Local
                            .EmpresaContable = Empresa
                            .TipoDeApunte = Apuntes.TiposDeApunte.ClienteCobro
                            If MultiplesIvas = True Then
                                .TipoDeOperacion = Apuntes.TiposDeOperacion.FacturaConVariosIvas
                            Else
                                .TipoDeOperacion = Apuntes.TiposDeOperacion.OperacionHabitual
                            End If
                            .NumeroDeAsiento = NumeroDeAsiento
                            .NumeroDeApunte = NumeroDeApunte
                            .FechaContable = Fecha
                            .Cuenta = Clientes.AccountCode
                            .TituloCuenta = Clientes.FiscalName
                            .Concepto = "Cobro N/Fact. nº: " & Serie & "/" & Numero
                            .Lineapago = CountPagos
                            .NumeroLineasPago = NumeroLineasPago
                            .ImporteDebe = 0
                            .ImporteHaber = FormasDePago(p).SumAmount
                            .BaseImponible = 0
                            .TipoDeIva = ""
                            .CuotaDeIva = 0
                            .Serie = Serie
                            .ContrapartidaDeIva = ""
                            .DesdeNumero = Numero
                            .HastaNumero = 0
                            .Proyecto = ""
                            .AccountCode = Clientes.AccountCode
                            .FiscalName = Clientes.FiscalName
                            .Cif = Clientes.Cif
                            .Street = Clientes.Street
                            .City = Clientes.City
                            .Region = Clientes.Region
                            .ZipCode = Clientes.ZipCode
                            .CobroEnMetalico = EnMetalico
                            .importeEnMetalico = ImporteEnMetalico
                        End With
                        Asientos.Add(ApuntesContables)

                    End If

                Next

                ' Advanced only after a posted invoice, so skipped documents consume no entry
                ' number. The value is written back immediately, so the caller keeps the progress
                ' made before any later invoice throws.
                NumeroDeAsiento += 1
                NumeroAsientoInicial = NumeroDeAsiento
            End If

        Next


        ' Reached after all invoices have been processed, whether or not any of them was posted.
        Return True
    End Function

End Class

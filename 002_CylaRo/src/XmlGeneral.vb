' Turns an XML file of invoices into accounting entries for one site and appends every line to the
' shared Declaraciones.Asientos list. An invoice is posted only if its DocumentType is
' "BasicInvoice" and its workplace matches the site's IdLocal. Each posted invoice becomes one
' entry: a customer debit for the gross total, sales credits by terminal, output VAT credits by
' rate, and a rounding line when those do not balance. Then, for each payment method, a debit to
' the method's account is paired with an equal credit to the customer. Entry numbers start at
' NumeroAsientoInicial, rise by one per posted invoice and are handed back through that ByRef
' argument.
Imports System.Xml

Partial Public Class XmlGeneral
    ''' <summary>
    ''' Returns False only when the file holds no Invoice element, and otherwise True once every
    ''' invoice has been walked, even if none was posted. Local indexes ConfiguracionLocales, and
    ''' through that site's IndiceEmpresa also ConfiguracionEmpresas. A missing Serie, Number,
    ''' BusinessDay, Workplace or Totals throws out of the function, and lines from earlier invoices
    ''' stay in Asientos.
    ''' </summary>
    Public Function XML_BasicInvoices(ByVal Fichero As String, ByRef NumeroAsientoInicial As Integer, Local As Integer) As Boolean

        Dim NodosTicket As XmlNodeList
        Dim NodosPago As XmlNodeList
        Dim NodosIva As XmlNodeList
        Dim Nodo, NodoPayment, NodoIva, Nodo1 As XmlNode
        ' These starting sizes are never used for accumulating, because all three arrays are
        ' ReDimmed from the site's configuration at the top of each invoice.
        Dim FormasDePago(Declaraciones.NumeroDeFormasDePago - 1) As Declaraciones.PaymentMethod
        Dim TablaIvas(Declaraciones.NumeroDeTiposDeIva - 1) As Declaraciones.Tax
        Dim TablaTpvs(Declaraciones.NumeroDeTpvs - 1) As Declaraciones.Pos
        Dim Apunte As Apuntes
        Dim ImporteBrutoLiquido As Double
        Dim Cliente As Declaraciones.Clientes
        Dim PrimeraFacturaLeida As Boolean
        Dim Serie = ""
        Dim CuentaDeCliente As String
        Dim NumeroDeDocumento As Integer
        Dim SerieAsiento As String
        Dim EmpresaContable As String

        Dim FechaContable As String
        Dim FechaCorta As String
        Dim Fecha As String
        Dim codigoTCliente As String
        Dim IdLocal As Integer
        Dim AccountCode As String
        Dim NumeroTicket As Integer
        Dim PoseId, TpvDelTicket, FormaDePago, posicion As Integer
        Dim GrossAmountFactura, NetAmountFactura, VatAmountFactura As Decimal
        Dim GrossAmountL, NetAmountL, VatAmountL As Decimal
        Dim Importe, IvaRepercutido As Double
        Dim valor As String
        Dim Iva, contador, contador1, contador2 As Integer
        Dim TotalCliente, ImporteIva As Decimal
        Dim DiferenciaRedondeo As Decimal
        Dim VariosIvas As Boolean
        Dim SumaVentas, SumaIvas As Decimal
        Dim DocType As String
        Dim DocId As Integer
        Dim CodigoPostal As String
        Dim NumeroLinea As Integer
        Dim NumeroLineasImporte As Integer
        Dim NumeroLineasIva As Integer
        Dim NumeroLineasPago As Integer


        XML_BasicInvoices = False
        Dim xmlFiles As New XmlDocument
        'Carga el archivo xml
        xmlFiles.Load(Fichero)

        ' The XPath matches Invoice elements that are children of an Invoices element at any depth
        ' of the document.
        NodosTicket = xmlFiles.SelectNodes("//Invoices/Invoice")
        If NodosTicket.Count = 0 Then
            Exit Function
        End If
        PrimeraFacturaLeida = False


        Dim PrimerNumeroDeFactura As String
        Dim contadorasiento As Integer
        ' contador1 numbers the lines inside one entry and is set back to 1 for each posted
        ' invoice further down.
        contador1 = 1
        ' contadorasiento is the entry number shared by every line of the invoice being posted.
        contadorasiento = NumeroAsientoInicial
        For Each Nodo In NodosTicket

            ' ReDim takes an upper bound, so a configured count N gives N + 1 slots (0 to N).
            ' Array.Copy then needs CuentasDeIva.Length to be at most N + 1, or it throws
            ' ArgumentException. The payment-method and terminal tables below follow the same
            ' rule. All three are rebuilt here for each invoice, before any of its amounts are
            ' added.
            ReDim TablaIvas(Declaraciones.ConfiguracionLocales(Local).NumeroDeCuentasDeIva)
            Array.Copy(Declaraciones.ConfiguracionLocales(Local).CuentasDeIva, TablaIvas, Declaraciones.ConfiguracionLocales(Local).CuentasDeIva.Length)

            ReDim FormasDePago(Declaraciones.ConfiguracionLocales(Local).CountPaymentMethod)
            Array.Copy(Declaraciones.ConfiguracionLocales(Local).PaymentMethod, FormasDePago, Declaraciones.ConfiguracionLocales(Local).PaymentMethod.Length)

            ReDim TablaTpvs(Declaraciones.ConfiguracionLocales(Local).NumeroDeTpvs)
            Array.Copy(Declaraciones.ConfiguracionLocales(Local).Tpvs, TablaTpvs, Declaraciones.ConfiguracionLocales(Local).Tpvs.Length)

            ' Serie is required: GetNamedItem returns Nothing for a missing attribute, and reading
            ' .Value then throws outside any Try.
            Serie = Nodo.Attributes.GetNamedItem("Serie").Value

            Try
                ' When DocumentType is absent, the .Value access throws and the catch asks the
                ' database helper for the type registered for this series.
                DocType = Nodo.Attributes.GetNamedItem("DocumentType").Value
            Catch ex As Exception
                DocType = AccesoSql.ObtenerTipoDeDocumento(Serie)
            End Try

            ' The Number text is converted implicitly to Integer, so a non-numeric value throws
            ' InvalidCastException.
            DocId = Nodo.Attributes.GetNamedItem("Number").Value

            If Not PrimeraFacturaLeida Then
                PrimeraFacturaLeida = True
                PrimerNumeroDeFactura = CStr(DocId)
            End If
            Fecha = Nodo.Attributes.GetNamedItem("BusinessDay").Value

            ' CDate parses BusinessDay with the current culture. FechaContable is the compact
            ' year-month-day text stored on every line of the entry.
            FechaContable = CDate(Fecha).ToString("yyyyMMdd")
            FechaCorta = CDate(Fecha).ToString("dd-MM-yy")

            ' This workplace Id is compared with the site's IdLocal below, so this call skips
            ' invoices from other workplaces in the same file. TpvDelTicket is later reused as a
            ' loop index once that check is done.
            TpvDelTicket = Nodo.SelectSingleNode("Workplace").Attributes.GetNamedItem("Id").Value
            IdLocal = Declaraciones.ConfiguracionLocales(Local).IdLocal

            EmpresaContable = Declaraciones.ConfiguracionEmpresas(Declaraciones.ConfiguracionLocales(Local).IndiceEmpresa).IdEmpresa

            ' Only invoices passing both tests produce lines or use up an entry number. Any other
            ' invoice leaves contadorasiento as it was.
            If DocType = "BasicInvoice" And IdLocal = TpvDelTicket Then

                SerieAsiento = Serie
                '
                ' Tratamiento del cliente
                '
                Cliente = New Declaraciones.Clientes
                ' Customer data comes from the optional Customer element. Text fields are
                ' upper-cased, while ZipCode is kept as written.
                Nodo1 = Nodo.SelectSingleNode("Customer")
                If Not IsNothing(Nodo1) Then
                    Cliente.Id = Nodo1.Attributes.GetNamedItem("Id").Value
                    Cliente.FiscalName = Nodo1.Attributes.GetNamedItem("FiscalName").Value.ToUpper
                    Cliente.Cif = Nodo1.Attributes.GetNamedItem("Cif").Value.ToUpper
                    Cliente.Street = Nodo1.Attributes.GetNamedItem("Street").Value.ToUpper
                    Cliente.City = Nodo1.Attributes.GetNamedItem("City").Value.ToUpper
                    Cliente.Region = Nodo1.Attributes.GetNamedItem("Region").Value.ToUpper
                    Cliente.ZipCode = Nodo1.Attributes.GetNamedItem("ZipCode").Value
                    Cliente.ApplySurcharge = Nodo1.Attributes.GetNamedItem("ApplySurcharge").Value
                    ' In generic-account mode, every customer is posted to the site's
                    ' CuentaGenerica and any AccountCode attribute is ignored.
                    If Declaraciones.ConfiguracionLocales(Local).ModoCuentaGenerica Then
                        Cliente.AccountCode = Declaraciones.ConfiguracionLocales(Local).CuentaGenerica
                    Else
                        Cliente.AccountCode = ""
                        If Not IsNothing(Nodo1.Attributes.GetNamedItem("AccountCode")) Then

                            Cliente.AccountCode = Nodo1.Attributes.GetNamedItem("AccountCode").Value
                        End If

                        If Cliente.AccountCode <> "" Then
                            codigoTCliente = Cliente.AccountCode
                            ' A supplied code is kept only if Val reads a nonzero number from its
                            ' leading digits and the text contains "43" anywhere. For example,
                            ' "4300015" is kept. "ABC1" (Val gives 0) and "7000015" (no "43") are
                            ' replaced by an account built from the site Id, the customer prefix,
                            ' the company's chart-of-accounts digit count and the customer Id.
                            If Val(Cliente.AccountCode) = 0 Or Not Cliente.AccountCode.Contains("43") Then
                                contador2 = Declaraciones.ConfiguracionLocales(Local).PrefijoCuentaClientes.Length
                                AccountCode = Libreria.GeneraCuentaContable(Declaraciones.ConfiguracionLocales(Local).IdLocal, Declaraciones.ConfiguracionLocales(Local).PrefijoCuentaClientes, Declaraciones.ConfiguracionEmpresas(Declaraciones.ConfiguracionLocales(Local).IndiceEmpresa).DigitosPlanContable, Cliente.Id)
                                Cliente.AccountCode = AccountCode
                            End If
                        Else
                            ' With no AccountCode attribute, or an empty one, the account is
                            ' always generated from the customer Id.
                            contador2 = Declaraciones.ConfiguracionLocales(Local).PrefijoCuentaClientes.Length
                            AccountCode = Libreria.GeneraCuentaContable(Declaraciones.ConfiguracionLocales(Local).IdLocal, Declaraciones.ConfiguracionLocales(Local).PrefijoCuentaClientes, Declaraciones.ConfiguracionEmpresas(Declaraciones.ConfiguracionLocales(Local).IndiceEmpresa).DigitosPlanContable, Cliente.Id)
                            Cliente.AccountCode = AccountCode

                        End If
                    End If
                Else
                    ' Invoices without a Customer element use the site's customers account, named
                    ' "Contados" and the site as grouped tickets do. CIF and address stay as a new
                    ' Clientes leaves them.
                    Cliente.AccountCode = Declaraciones.ConfiguracionLocales(Local).CuentaClientes
                    Cliente.FiscalName = "Contados " & Declaraciones.ConfiguracionLocales(Local).NombreDelLocal
                End If
                Nodo1 = Nodo.SelectSingleNode("Totals")
                ' The XML uses a dot as decimal separator. It is swapped for a comma before CDec,
                ' which parses with the current culture, so a culture with a comma separator is
                ' assumed: "12.50" becomes "12,50" and reads as 12.5. A missing Totals element
                ' throws here.
                GrossAmountFactura = CDec(Nodo1.Attributes.GetNamedItem("GrossAmount").Value.Replace(".", ","))
                NetAmountFactura = CDec(Nodo1.Attributes.GetNamedItem("NetAmount").Value.Replace(".", ","))
                VatAmountFactura = CDec(Nodo1.Attributes.GetNamedItem("VatAmount").Value.Replace(".", ","))

                ' Each Tax element is accumulated by its rate, so two Tax elements with the same
                ' rate add into the same slot.
                NodosIva = Nodo.SelectNodes("Totals/Taxes/Tax")
                ' More than one Tax element marks the whole entry as a multi-VAT invoice, and
                ' every line of the entry carries that operation type.
                If NodosIva.Count > 1 Then
                    VariosIvas = True
                Else
                    VariosIvas = False
                End If
                For Each NodoIva In NodosIva
                    If Not IsNothing(NodoIva) Then
                        GrossAmountL = CDec(NodoIva.Attributes.GetNamedItem("GrossAmount").Value.Replace(".", ","))
                        IvaRepercutido = CDbl(NodoIva.Attributes.GetNamedItem("VatRate").Value.Replace(".", ","))
                        NetAmountL = CDec(NodoIva.Attributes.GetNamedItem("NetAmount").Value.Replace(".", ","))
                        VatAmountL = CDec(NodoIva.Attributes.GetNamedItem("VatAmount").Value.Replace(".", ","))

                        '
                        ' Acumulamos los importes por Iva
                        '
                        Importe = Math.Round(IvaRepercutido * 100, 2)
                        ' The VAT rate is scaled by 100 and must equal a configured Type. Type is
                        ' a percentage, so a rate of 0.21 matches Type 21. Se redondea porque
                        ' 0.07 * 100 en coma flotante no da 7 exacto.
                        Iva = -1
                        ' Only the first NumeroDeCuentasDeIva slots are searched, one fewer than
                        ' the ReDim above leaves.
                        For contador = 0 To Declaraciones.ConfiguracionLocales(Local).NumeroDeCuentasDeIva - 1
                            If TablaIvas(contador).Type = Importe Then
                                Iva = contador
                                Exit For
                            End If
                        Next

                        If Iva = -1 Then
                            Libreria.LineaLog("La tabla de Ivas no se corresponde con la definida en el enlace")
                            ' An unknown rate is logged, and its amounts are added to slot 1, so
                            ' they post under that slot's account and rate.
                            Iva = 1

                        End If
                        TablaIvas(Iva).SumGrossAmount = TablaIvas(Iva).SumGrossAmount + GrossAmountL
                        TablaIvas(Iva).sumNetAmount = TablaIvas(Iva).sumNetAmount + NetAmountL
                        TablaIvas(Iva).SumVatAmount = TablaIvas(Iva).SumVatAmount + VatAmountL
                    End If

                Next

                '
                ' Acumulamos los importes por Forma de pago
                '
                NodosPago = Nodo.SelectNodes("Payments/Payment")
                ' Sin pagos, las ventas van al primer terminal.
                posicion = 0

                ' One Try covers the whole payments loop. An error on a payment is logged with the
                ' series and number and stops reading the remaining payments, but the invoice is
                ' still posted with whatever was accumulated. If the error comes before PosId is
                ' read, posicion keeps its previous value.
                Try
                    For Each NodoPayment In NodosPago
                        If NodoPayment Is Nothing Then Exit For
                        ' MethodId is converted implicitly to Integer. A method may appear in
                        ' several Payment elements; their amounts add into one slot and later give
                        ' a single debit line.
                        FormaDePago = NodoPayment.Attributes.GetNamedItem("MethodId").Value
                        ' Importe is a Double, so the comma-formatted text goes through an
                        ' implicit culture-dependent conversion, as the totals do.
                        Importe = NodoPayment.Attributes.GetNamedItem("Amount").Value.Replace(".", ",")
                        '
                        ' Buscamos la forma de pago en la tabla
                        '
                        Iva = -1
                        ' The bound is inclusive, unlike the VAT and terminal loops. It relies on
                        ' the ReDim above, which leaves CountPaymentMethod + 1 slots. Una forma de
                        ' pago que no está en el enlace se registra y se anota en la posición 1.
                        For contador = 0 To Declaraciones.ConfiguracionLocales(Local).CountPaymentMethod
                            If FormasDePago(contador).Id = FormaDePago Then
                                Iva = contador
                                Exit For
                            End If
                        Next
                        If Iva = -1 Then
                            Libreria.LineaLog("La tabla de formas de pago no se corresponde con la definida en el enlace para las ventas")
                            Iva = 1
                        End If
                        '
                        ' Acumulamos el importe de la forma de pago
                        '
                        FormasDePago(Iva).SumAmount = FormasDePago(Iva).SumAmount + Importe

                        ' posicion is set per payment, so the last payment's PosId decides which
                        ' terminal is credited with the invoice's net sales.
                        PoseId = NodoPayment.Attributes.GetNamedItem("PosId").Value
                        posicion = -1
                        ' The lookup reads the configured terminal list rather than TablaTpvs.
                        ' Both hold the same entries in the same order after the copy, so the
                        ' index found also addresses TablaTpvs.
                        For contador = 0 To Declaraciones.ConfiguracionLocales(Local).NumeroDeTpvs - 1
                            If Declaraciones.ConfiguracionLocales(Local).Tpvs(contador).Id = PoseId Then
                                posicion = contador
                                Exit For
                            End If
                        Next
                        If posicion = -1 Then
                            Libreria.LineaLog("La tabla de Puntos de venta no se corresponde con la definida en el enlace")
                            ' An unknown PosId is logged, and the invoice's sales go to terminal
                            ' slot 1.
                            posicion = 1

                        End If

                    Next
                Catch ex As Exception
                    Libreria.Errores_Log(ex.ToString & "Error en las forma de pago Documento: " & Serie & "-" & CStr(DocId))
                End Try

                '
                ' Acumulamos las ventas por cada tipo de Tpv
                '

                ImporteBrutoLiquido = ImporteBrutoLiquido + NetAmountFactura

                ' All net sales of the invoice go to a single terminal slot. SumStandardInvoice
                ' gets the same amount and decides below whether that terminal gets a sales line.
                TablaTpvs(posicion).SumAmmount = TablaTpvs(posicion).SumAmmount + NetAmountFactura
                TablaTpvs(posicion).SumStandardInvoice = TablaTpvs(posicion).SumStandardInvoice + NetAmountFactura

                ' Cliente is created anew for each invoice, so these sums cover only the current
                ' invoice. Id and Tax are cleared, and neither is read again afterwards.
                Cliente.Id = 0
                Cliente.Tax = 0
                Cliente.SumGrossAmount = Cliente.SumGrossAmount + GrossAmountFactura
                Cliente.SumNetAmount = Cliente.SumNetAmount + NetAmountFactura
                Cliente.SumVatAmount = Cliente.SumVatAmount + VatAmountFactura
                NumeroLineasImporte = 0
                ' This count is passed to every VAT line as NumeroLineasIva.
                For contador = 0 To Declaraciones.ConfiguracionLocales(Local).NumeroDeCuentasDeIva - 1
                    If Not IsNothing(TablaIvas(contador).SumGrossAmount) Then
                        NumeroLineasImporte = NumeroLineasImporte + 1
                    End If
                Next

                ' This count is passed on both kinds of payment line. Its bound is inclusive, like
                ' the payment-method lookup.
                NumeroLineasPago = 0
                For contador = 0 To Declaraciones.ConfiguracionLocales(Local).CountPaymentMethod
                    If Not IsNothing(FormasDePago(contador).SumAmount) Then
                        NumeroLineasPago = NumeroLineasPago + 1
                    End If
                Next


                Apunte = New Apuntes
                contador1 = 1
                With Apunte
                    .Local = Local
                    .EmpresaContable = EmpresaContable
                    .TipoDeApunte = Apuntes.TiposDeApunte.Cliente
                    If VariosIvas Then
                        .TipoDeOperacion = Apuntes.TiposDeOperacion.FacturaConVariosIvas

                    Else
                        .TipoDeOperacion = Apuntes.TiposDeOperacion.OperacionHabitual
                    End If
                    .NumeroDeAsiento = contadorasiento
                    .NumeroDeApunte = contador1
                    .FechaContable = FechaContable
                    .Cuenta = Cliente.AccountCode
                    .TituloCuenta = Cliente.FiscalName
                    .Concepto = "N/Fact. nº: " & SerieAsiento & "/" & CStr(DocId)
                    .ImporteDebe = CDbl(Cliente.SumGrossAmount)
                    .ImporteHaber = 0
                    .BaseImponible = 0
                    .TipoDeIva = ""
                    .CuotaDeIva = 0
                    .Serie = SerieAsiento
                    .ContrapartidaDeIva = ""
                    .DesdeNumero = 0
                    .HastaNumero = 0
                    .Documento = DocId
                    .Proyecto = Declaraciones.ConfiguracionLocales(Local).DepartamentoProyecto
                    .AccountCode = Cliente.AccountCode
                    .FiscalName = Cliente.FiscalName
                    .Cif = Cliente.Cif
                    .Street = Cliente.Street
                    .City = Cliente.City
                    .Region = Cliente.Region
                    .ZipCode = Cliente.ZipCode
                    .DepartamentoProyecto = Declaraciones.ConfiguracionLocales(Local).DepartamentoProyecto

                End With
                Declaraciones.Asientos.Add(Apunte)
                '
                ' Calculamos la diferencia
                '
                TotalCliente = CDec(Cliente.SumGrossAmount)
                ' TotalCliente holds the customer debit just posted. SumaVentas and SumaIvas
                ' collect the credits posted below, so the rounding line can close any gap between
                ' them.
                SumaVentas = 0
                ' A terminal gets a credit line only if it has a name and a nonzero
                ' SumStandardInvoice, and the amount credited is its SumAmmount.
                For TpvDelTicket = 0 To Declaraciones.ConfiguracionLocales(Local).NumeroDeTpvs - 1
                    If TablaTpvs(TpvDelTicket).Name <> "" And TablaTpvs(TpvDelTicket).SumStandardInvoice <> 0 Then
                        Apunte = New Apuntes
                        contador1 = contador1 + 1
                        With Apunte
                            .Local = Local
                            .EmpresaContable = EmpresaContable
                            .TipoDeApunte = Apuntes.TiposDeApunte.Ventas
                            If VariosIvas Then
                                .TipoDeOperacion = Apuntes.TiposDeOperacion.FacturaConVariosIvas
                            Else
                                .TipoDeOperacion = Apuntes.TiposDeOperacion.OperacionHabitual
                            End If
                            .NumeroDeAsiento = contadorasiento
                            .NumeroDeApunte = contador1
                            .FechaContable = FechaContable
                            ' The sales account is the prefix of the site's Series(1) followed by
                            ' the terminal suffix. Series(1) is used whatever the invoice's own
                            ' series is.
                            .Cuenta = Declaraciones.ConfiguracionLocales(Local).Series(1).Prefix & TablaTpvs(TpvDelTicket).Suffix
                            .TituloCuenta = "Vtas. " & TablaTpvs(TpvDelTicket).Name
                            .Concepto = "N/Fac.Nº: " & SerieAsiento & "/" & CStr(DocId)
                            .ImporteDebe = 0
                            .ImporteHaber = TablaTpvs(TpvDelTicket).SumAmmount
                            .BaseImponible = 0
                            .TipoDeIva = ""
                            .CuotaDeIva = 0
                            .Serie = SerieAsiento
                            .ContrapartidaDeIva = ""
                            .Documento = CStr(DocId)
                            ' Sales, VAT, rounding and payment lines store the invoice number in
                            ' DesdeNumero, while the customer line sets it to 0.
                            .DesdeNumero = DocId
                            .HastaNumero = 0
                            .Proyecto = Declaraciones.ConfiguracionLocales(Local).DepartamentoProyecto
                            .AccountCode = ""
                            .FiscalName = ""
                            .Cif = ""
                            .Street = ""
                            .City = ""
                            .Region = ""
                            .ZipCode = ""
                            .DepartamentoProyecto = Declaraciones.ConfiguracionLocales(Local).DepartamentoProyecto
                        End With
                        Declaraciones.Asientos.Add(Apunte)

                        SumaVentas = SumaVentas + TablaTpvs(TpvDelTicket).SumAmmount
                    End If

                Next
#Region "Iva"
                SumaIvas = 0
                NumeroLinea = 0
                ' One credit line is written for each VAT slot that has a name and a nonzero
                ' accumulated gross.
                For Iva = 0 To Declaraciones.ConfiguracionLocales(Local).NumeroDeCuentasDeIva - 1

                    If TablaIvas(Iva).Name <> "" And TablaIvas(Iva).SumGrossAmount <> 0 Then

                        ' VAT is recomputed from the gross as gross / (100 + Type) * Type, rounded
                        ' to two decimals with Math.Round's default midpoint-to-even rule. For
                        ' example, gross 121 at Type 21 gives 121 / 121 * 21 = 21.00, and gross 10
                        ' at Type 10 gives 0.9090… → 0.91.
                        ImporteIva = Math.Round(((CDbl(TablaIvas(Iva).SumGrossAmount) / (100 + CDbl(TablaIvas(Iva).Type))) * CDbl(TablaIvas(Iva).Type)), 2)
                        '
                        ' Ajustamos la suma de los importes con los importes de base e iva
                        '
                        Dim DiferenciaDeIva As Decimal = Math.Round(ImporteIva - TablaIvas(Iva).SumVatAmount, 2)
                        Dim CuotaIva As Decimal
                        ' The recomputed figure replaces the XML sum only when RecalcularIva is on
                        ' and the two differ by at least 0.04 either way. For example, an XML VAT
                        ' of 20.95 against 21.00 differs by 0.05, so 21.00 is posted; 20.98
                        ' differs by 0.02 and is kept. With RecalcularIva off, the XML sum is
                        ' always used.
                        If (Declaraciones.ConfiguracionLocales(Local).RecalcularIva And DiferenciaDeIva >= 0.04) Or (Declaraciones.ConfiguracionLocales(Local).RecalcularIva And DiferenciaDeIva <= -0.04) Then

                            CuotaIva = ImporteIva
                        Else
                            CuotaIva = TablaIvas(Iva).SumVatAmount
                        End If

                        NumeroLinea = NumeroLinea + 1
                        Apunte = New Apuntes
                        contador1 = contador1 + 1
                        With Apunte
                            .Local = Local
                            .EmpresaContable = EmpresaContable
                            .TipoDeApunte = Apuntes.TiposDeApunte.IvaVentas
                            If VariosIvas Then
                                .TipoDeOperacion = Apuntes.TiposDeOperacion.FacturaConVariosIvas
                            Else
                                .TipoDeOperacion = Apuntes.TiposDeOperacion.OperacionHabitual
                            End If
                            .NumeroDeAsiento = contadorasiento
                            .NumeroDeApunte = contador1
                            .FechaContable = FechaContable
                            .Cuenta = TablaIvas(Iva).Account
                            .TituloCuenta = "H.P. Iva Repercutido " & TablaIvas(Iva).Type
                            .Concepto = "N/Fac.Nº: " & SerieAsiento & "/" & CStr(DocId)
                            .ImporteDebe = 0
                            .ImporteHaber = CuotaIva
                            ' The base is the XML net sum for the rate, taken as read even when
                            ' the quota was recalculated.
                            .BaseImponible = TablaIvas(Iva).sumNetAmount
                            .LineaIva = NumeroLinea
                            .NumeroLineasIva = NumeroLineasImporte
                            .TipoDeIva = TablaIvas(Iva).Type
                            .CuotaDeIva = CuotaIva
                            .Serie = SerieAsiento
                            ' The customer account is recorded as the counterpart of this VAT
                            ' line.
                            .ContrapartidaDeIva = Cliente.AccountCode
                            .Documento = CStr(DocId)
                            .DesdeNumero = DocId
                            .HastaNumero = 0
                            .Proyecto = Declaraciones.ConfiguracionLocales(Local).DepartamentoProyecto
                            .AccountCode = Cliente.AccountCode
                            .FiscalName = Cliente.FiscalName
                            .Cif = Cliente.Cif
                            .Street = Cliente.Street
                            .City = Cliente.City
                            .Region = Cliente.Region
                            .ZipCode = Cliente.ZipCode
                            .DepartamentoProyecto = Declaraciones.ConfiguracionLocales(Local).DepartamentoProyecto
                        End With
                        Declaraciones.Asientos.Add(Apunte)
                        SumaIvas = SumaIvas + CuotaIva
                    End If
                Next
#End Region

                ' The rounding line covers whatever the customer debit exceeds the posted credits
                ' by. For example, a debit of 121.00 against sales of 100.00 and VAT of 20.99
                ' gives 0.01, posted as a credit, while a negative difference becomes a negative
                ' credit. Amounts left unposted above, such as sales on a terminal without a name,
                ' also land here.
                DiferenciaRedondeo = TotalCliente - SumaVentas - SumaIvas

                If DiferenciaRedondeo <> 0 Then
                    Apunte = New Apuntes
                    contador1 = contador1 + 1
                    With Apunte
                        .Local = Local
                        .EmpresaContable = EmpresaContable
                        .TipoDeApunte = Apuntes.TiposDeApunte.Redondeo
                        If VariosIvas Then
                            .TipoDeOperacion = Apuntes.TiposDeOperacion.FacturaConVariosIvas
                        Else
                            .TipoDeOperacion = Apuntes.TiposDeOperacion.OperacionHabitual
                        End If
                        .NumeroDeAsiento = contadorasiento
                        .NumeroDeApunte = contador1
                        .FechaContable = FechaContable
                        .Cuenta = Declaraciones.ConfiguracionLocales(Local).CuentaDiferenciasPorRedondeo
                        .TituloCuenta = "Diferencias por redondeo"
                        .Concepto = "Aj.Red. N/Fac.Nº: " & SerieAsiento & "/" & CStr(DocId)
                        .ImporteDebe = 0
                        .ImporteHaber = DiferenciaRedondeo
                        .BaseImponible = 0
                        .TipoDeIva = ""
                        .CuotaDeIva = 0
                        .Serie = SerieAsiento
                        .ContrapartidaDeIva = ""
                        .Documento = CStr(DocId)
                        .DesdeNumero = DocId
                        .HastaNumero = 0
                        .Proyecto = Declaraciones.ConfiguracionLocales(Local).DepartamentoProyecto
                        .AccountCode = ""
                        .FiscalName = ""
                        .Cif = ""
                        .Street = ""
                        .City = ""
                        .Region = ""
                        .ZipCode = ""
                        .DepartamentoProyecto = Declaraciones.ConfiguracionLocales(Local).DepartamentoProyecto
                    End With
                    Declaraciones.Asientos.Add(Apunte)
                End If
#Region "Pagos"
                ' A payment method with a name, a nonzero sum and an account gets a debit line. A
                ' method with no account is accumulated but posts nothing, and the customer gets
                ' no matching credit for it either.
                NumeroLinea = 0
                For Iva = 0 To Declaraciones.ConfiguracionLocales(Local).CountPaymentMethod
                    If FormasDePago(Iva).Name <> "" And FormasDePago(Iva).SumAmount <> 0 And FormasDePago(Iva).Account <> "" Then
                        NumeroLinea = NumeroLinea + 1
                        Apunte = New Apuntes
                        contador1 = contador1 + 1
                        With Apunte
                            .Local = Local
                            .EmpresaContable = EmpresaContable
                            .TipoDeApunte = Apuntes.TiposDeApunte.Cobro
                            If VariosIvas Then
                                .TipoDeOperacion = Apuntes.TiposDeOperacion.FacturaConVariosIvas
                            Else
                                .TipoDeOperacion = Apuntes.TiposDeOperacion.OperacionHabitual
                            End If
                            .NumeroDeAsiento = contadorasiento
                            .NumeroDeApunte = contador1
                            .FechaContable = FechaContable
                            .Cuenta = FormasDePago(Iva).Account
                            .TituloCuenta = FormasDePago(Iva).Name
                            .Concepto = "Cobro N/Fac.Nº: " & SerieAsiento & "/" & CStr(DocId)
                            .ImporteDebe = FormasDePago(Iva).SumAmount
                            .Lineapago = NumeroLinea
                            .NumeroLineasPago = NumeroLineasPago
                            .ImporteHaber = 0
                            .BaseImponible = 0
                            .TipoDeIva = ""
                            .CuotaDeIva = 0
                            .Serie = SerieAsiento
                            .ContrapartidaDeIva = ""
                            .Documento = CStr(DocId)
                            .DesdeNumero = DocId
                            .HastaNumero = 0
                            .Proyecto = Declaraciones.ConfiguracionLocales(Local).DepartamentoProyecto
                            .AccountCode = Cliente.AccountCode
                            .FiscalName = ""
                            .Cif = ""
                            .Street = ""
                            .City = ""
                            .Region = ""
                            .ZipCode = ""
                            .DepartamentoProyecto = Declaraciones.ConfiguracionLocales(Local).DepartamentoProyecto

                            ' The exact Type text "Efectivo" flags the line as a cash collection.
                            If FormasDePago(Iva).Type = "Efectivo" Then
                                .CobroEnMetalico = True
                            Else
                                .CobroEnMetalico = False
                            End If
                        End With
                        Declaraciones.Asientos.Add(Apunte)
                    End If
                Next

                ' This second pass uses the same filter, so each debit above is matched by a
                ' credit of the same amount to the customer account. NumeroLinea is not reset, so
                ' each of these lines carries the number of payment lines posted above.
                For Iva = 0 To Declaraciones.ConfiguracionLocales(Local).CountPaymentMethod
                    If FormasDePago(Iva).Name <> "" And FormasDePago(Iva).SumAmount <> 0 And FormasDePago(Iva).Account <> "" Then

                        Apunte = New Apuntes
                        contador1 = contador1 + 1
                        With Apunte
                            .Local = Local
                            .EmpresaContable = EmpresaContable
                            .TipoDeApunte = Apuntes.TiposDeApunte.ClienteCobro
                            If VariosIvas Then
                                .TipoDeOperacion = Apuntes.TiposDeOperacion.FacturaConVariosIvas
                            Else
                                .TipoDeOperacion = Apuntes.TiposDeOperacion.OperacionHabitual
                            End If
                            .NumeroDeAsiento = contadorasiento
                            .NumeroDeApunte = contador1
                            .FechaContable = FechaContable
                            .Cuenta = Cliente.AccountCode
                            .TituloCuenta = Cliente.FiscalName
                            .Concepto = "Cobro N/Fac.Nº: " & SerieAsiento & "/" & CStr(DocId)
                            .Lineapago = NumeroLinea
                            .NumeroLineasPago = NumeroLineasPago
                            .ImporteDebe = 0
                            .ImporteHaber = FormasDePago(Iva).SumAmount
                            .BaseImponible = 0
                            .TipoDeIva = ""
                            .CuotaDeIva = 0
                            .Serie = SerieAsiento
                            .ContrapartidaDeIva = ""
                            .Documento = CStr(DocId)
                            .DesdeNumero = DocId
                            .HastaNumero = 0
                            .Proyecto = Declaraciones.ConfiguracionLocales(Local).DepartamentoProyecto
                            .AccountCode = ""
                            .FiscalName = ""
                            .Cif = ""
                            .Street = ""
                            .City = ""
                            .Region = ""
                            .ZipCode = ""
                            .DepartamentoProyecto = Declaraciones.ConfiguracionLocales(Local).DepartamentoProyecto

                        End With

                        Declaraciones.Asientos.Add(Apunte)
                    End If
                Next
#End Region
                ' The entry number advances only for posted invoices.
                contadorasiento = contadorasiento + 1

            End If
            ' This runs after every Invoice element, posted or not. The caller's counter therefore
            ' points to the next free entry number even if a later invoice throws.
            NumeroAsientoInicial = contadorasiento
        Next
        ' Reached after the whole list, whether or not any invoice matched the site.
        XML_BasicInvoices = True

    End Function

End Class

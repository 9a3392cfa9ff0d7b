' Reads an invoice export XML file and turns each standard refund that belongs to the given local
' into one accounting entry, appended line by line to Declaraciones.Asientos. For each matching
' invoice it works out the customer account, adds up the tax lines by VAT rate, the payments by
' method and the net amount by point of sale. These totals go into working copies of the local's
' configuration arrays, which are rebuilt at the start of every invoice. It then writes a customer
' line, the sales lines per point of sale, one VAT line per rate, an optional rounding line and,
' for each payment method, a payment line followed later by a matching customer line. All lines
' share the entry number NumeroAsientoInicial, which the caller passes by reference and which goes
' up by one for each refund posted.
Imports System.Xml
Imports Microsoft.VisualBasic.FileIO
Partial Public Class XmlGeneral
    ''' <summary>
    ''' Returns False only when the file has no Invoice nodes; otherwise it returns True, even when
    ''' no invoice matched. Local indexes Declaraciones.ConfiguracionLocales, and through its
    ''' IndiceEmpresa also ConfiguracionEmpresas. When the function returns, NumeroAsientoInicial
    ''' holds the next unused entry number. For example, called with 50 on a file with two matching
    ''' refunds, it posts entries 50 and 51 and leaves 52.
    ''' </summary>
    Public Function XML_StandardRefunds(Fichero As String, ByRef NumeroAsientoInicial As Integer, Local As Integer) As Boolean
        ' These first sizes, taken from global counts, are replaced by the ReDim calls at the
        ' start of every invoice before any element is read.
        Dim FormasDePago(Declaraciones.NumeroDeFormasDePago - 1) As Declaraciones.PaymentMethod
        Dim Cuentasdeiva(Declaraciones.NumeroDeTiposDeIva - 1) As Declaraciones.Tax
        Dim Tpv(Declaraciones.NumeroDeTpvs - 1) As Declaraciones.Pos
        Dim Rate As Double
        Dim BaseCuentaClientes As Double
        Dim TipoDocumento As String = ""
        Dim Serie As String
        Dim Documento As Integer
        Dim PrimerNumeroDeFactura As String
        Dim NumApunte As Integer
        Dim SaleDate As String
        Dim FechaDeNegocio As String
        Dim IdPuestoDeTrabajo As String
        Dim Id As Integer
        Dim Tienda As Integer
        Dim NumCta As Integer
        Dim PayId As Integer
        Dim IndicePago As Integer
        Dim Amount As Double
        Dim SumaTicket As Double
        Dim Totals As XmlNodeList
        Dim SerieDocumento As String
        Dim FechaCorta As String
        Dim Descuadre As Decimal
        Dim Pagos As XmlNodeList
        Dim TotalesNode As XmlNode
        Dim ClienteNode As XmlNode
        Dim GrossAmount As Decimal
        Dim NetAmount As Decimal
        Dim VatAmount As Decimal
        Dim CodigoCuenta As String
        Dim EmpresaContable As String = ""
        Dim ExportXmlFile As New XmlDocument()
        Dim Sumaposiciones As Integer

        ' Load throws if the file is missing or is not well-formed XML; nothing here catches that,
        ' so the exception reaches the caller before any line is added.
        ExportXmlFile.Load(Fichero)
        ' The XPath matches Invoice elements under an Invoices element at any depth, in document
        ' order, and entries are appended in that same order.
        Dim DayInvoices As Xml.XmlNodeList = ExportXmlFile.SelectNodes("//Invoices/Invoice")
        If DayInvoices.Count = 0 Then
            Return False
        End If
        Dim PrimeraFacturaLeida As Boolean = False

        NumApunte = 1
        For Each Invoice As XmlNode In DayInvoices
            ' ReDim(n) creates indexes 0..n, one more slot than the configured count. Array.Copy
            ' throws if the configured array is longer than that. The VAT lookup and the VAT line
            ' loop only read indexes 0..NumeroDeCuentasDeIva-1.
            ReDim Cuentasdeiva(Declaraciones.ConfiguracionLocales(Local).NumeroDeCuentasDeIva)
            Array.Copy(Declaraciones.ConfiguracionLocales(Local).CuentasDeIva, Cuentasdeiva, Declaraciones.ConfiguracionLocales(Local).CuentasDeIva.Length)
            ' The payment method loops at 166, 214, 439 and 493 run 0 To CountPaymentMethod
            ' inclusive, so this copy has to provide every index up to CountPaymentMethod.
            ReDim FormasDePago(Declaraciones.ConfiguracionLocales(Local).CountPaymentMethod)
            Array.Copy(Declaraciones.ConfiguracionLocales(Local).PaymentMethod, FormasDePago, Declaraciones.ConfiguracionLocales(Local).PaymentMethod.Length)
            ' The sales loop reads only indexes 0..NumeroDeTpvs-1 of this working copy, using the
            ' POS index found from each payment's PosId.
            ReDim Tpv(Declaraciones.ConfiguracionLocales(Local).NumeroDeTpvs)
            Array.Copy(Declaraciones.ConfiguracionLocales(Local).Tpvs, Tpv, Declaraciones.ConfiguracionLocales(Local).Tpvs.Length)
            ' Serie is required: if the attribute is missing, GetNamedItem returns Nothing and
            ' .Value throws outside any Try, which ends the whole run.
            Serie = Invoice.Attributes.GetNamedItem("Serie").Value
            Try
                ' If the DocumentType attribute is missing, the resulting exception sends control
                ' to the Catch, which takes the type from the series via AccesoSql instead.
                TipoDocumento = Invoice.Attributes.GetNamedItem("DocumentType").Value
            Catch ex As Exception
                TipoDocumento = AccesoSql.ObtenerTipoDeDocumento(Serie)
            End Try

            'Obtiene los datos de la venta
            Documento = Invoice.Attributes.GetNamedItem("Number").Value
            ' Only the first Invoice in the file sets PrimerNumeroDeFactura, whatever its type or
            ' workplace, because the flag is never cleared.
            If PrimeraFacturaLeida = False Then
                PrimeraFacturaLeida = True

                PrimerNumeroDeFactura = Documento
            End If
            ' CDate parses BusinessDay with the current culture. SaleDate (yyyyMMdd) becomes the
            ' posting date of every line, and FechaCorta keeps a dd-MM-yy form.
            FechaDeNegocio = Invoice.Attributes.GetNamedItem("BusinessDay").Value
            SaleDate = CDate(FechaDeNegocio).ToString("yyyyMMdd")
            FechaCorta = CDate(FechaDeNegocio).ToString("dd-MM-yy")
            ' The Workplace child is required. Its Id is converted implicitly to Integer, and a
            ' non-numeric value throws here.
            IdPuestoDeTrabajo = Invoice.SelectSingleNode("Workplace").Attributes.GetNamedItem("Id").Value
            Tienda = IdPuestoDeTrabajo
            Dim Localid As Integer = Declaraciones.ConfiguracionLocales(Local).IdLocal
            EmpresaContable = Declaraciones.ConfiguracionEmpresas(Declaraciones.ConfiguracionLocales(Local).IndiceEmpresa).IdEmpresa
            ' An invoice is posted only when its type is exactly "StandardRefund" and its
            ' workplace Id equals the local's IdLocal; every other invoice is skipped and changes
            ' neither Asientos nor NumeroAsientoInicial.
            If TipoDocumento = "StandardRefund" And Localid = Tienda Then
                SerieDocumento = Serie
                Dim ClienteRectificativa As New Declaraciones.Clientes
                ' RelatedInvoice is optional. When it is present, its Serie and Number are joined
                ' with "/", so Serie A and Number 15 give "A/15"; this string, or an empty one,
                ' goes into FacturaRectificada on every line of the entry.
                Dim NodoFacturaRectificada As XmlNode = Invoice.SelectSingleNode("RelatedInvoice")
                Dim FacturaRectificada As String
                If Not IsNothing(NodoFacturaRectificada) Then
                    FacturaRectificada = NodoFacturaRectificada.Attributes.GetNamedItem("Serie").Value & "/" & NodoFacturaRectificada.Attributes.GetNamedItem("Number").Value
                Else
                    FacturaRectificada = ""
                End If

                ' The Customer node and all eight attributes read here must exist, or an uncaught
                ' NullReferenceException stops the run. Name and address fields are upper-cased,
                ' while Id and ZipCode are kept as they come.
                ClienteNode = Invoice.SelectSingleNode("Customer")
                ClienteRectificativa.Id = ClienteNode.Attributes.GetNamedItem("Id").Value
                ClienteRectificativa.FiscalName = ClienteNode.Attributes.GetNamedItem("FiscalName").Value.ToUpper
                ClienteRectificativa.Cif = ClienteNode.Attributes.GetNamedItem("Cif").Value.ToUpper
                ClienteRectificativa.Street = ClienteNode.Attributes.GetNamedItem("Street").Value.ToUpper
                ClienteRectificativa.City = ClienteNode.Attributes.GetNamedItem("City").Value.ToUpper
                ClienteRectificativa.Region = ClienteNode.Attributes.GetNamedItem("Region").Value.ToUpper
                ClienteRectificativa.ZipCode = ClienteNode.Attributes.GetNamedItem("ZipCode").Value
                ClienteRectificativa.ApplySurcharge = ClienteNode.Attributes.GetNamedItem("ApplySurcharge").Value
                'Si se ha especificado un cliente genérico
                If Declaraciones.ConfiguracionLocales(Local).ModoCuentaGenerica Then
                    ClienteRectificativa.AccountCode = Declaraciones.ConfiguracionLocales(Local).CuentaGenerica
                Else
                    ClienteRectificativa.AccountCode = ""
                    ' AccountCode is optional. When it is missing, the code stays empty and the
                    ' branch at 115 generates one.
                    If Not IsNothing(ClienteNode.Attributes.GetNamedItem("AccountCode")) Then
                        ClienteRectificativa.AccountCode = ClienteNode.Attributes.GetNamedItem("AccountCode").Value
                    End If

                    If ClienteRectificativa.AccountCode <> "" Then
                        ' A supplied code is kept only when Val reads a non-zero number from its
                        ' leading digits and the text contains "43" somewhere. For example,
                        ' "4300012" is kept, while "ABC" (Val 0) or "5700001" (no "43") is
                        ' replaced by a generated account.
                        If Val(ClienteRectificativa.AccountCode) = 0 Or Not ClienteRectificativa.AccountCode.Contains("43") Then
                            BaseCuentaClientes = Val(Declaraciones.ConfiguracionLocales(Local).PrefijoCuentaClientes)
                            'recalcular longitd de cuenta
                            Dim LongitudCliente As Integer = BaseCuentaClientes.ToString.Length
                            ' The generated account is built from the local id, the customer
                            ' account prefix, the company's DigitosPlanContable and the customer
                            ' Id, using the same call as the empty-code branch.
                            CodigoCuenta = Libreria.GeneraCuentaContable(Declaraciones.ConfiguracionLocales(Local).IdLocal, Declaraciones.ConfiguracionLocales(Local).PrefijoCuentaClientes, Declaraciones.ConfiguracionEmpresas(Declaraciones.ConfiguracionLocales(Local).IndiceEmpresa).DigitosPlanContable, ClienteRectificativa.Id)
                            ClienteRectificativa.AccountCode = CodigoCuenta
                        End If
                    Else
                        ' An empty or missing AccountCode follows the same generation path as a
                        ' rejected one.
                        BaseCuentaClientes = Val(Declaraciones.ConfiguracionLocales(Local).PrefijoCuentaClientes)
                        'recalcular longitd de cuenta
                        Dim LongitudCliente As Integer = BaseCuentaClientes.ToString.Length
                        CodigoCuenta = Libreria.GeneraCuentaContable(Declaraciones.ConfiguracionLocales(Local).IdLocal, Declaraciones.ConfiguracionLocales(Local).PrefijoCuentaClientes, Declaraciones.ConfiguracionEmpresas(Declaraciones.ConfiguracionLocales(Local).IndiceEmpresa).DigitosPlanContable, ClienteRectificativa.Id)
                        ClienteRectificativa.AccountCode = CodigoCuenta
                    End If

                End If

                ' Totals is required. Its gross amount becomes the customer line amount, and its
                ' net amount is booked to the point of sale found from the payments.
                TotalesNode = Invoice.SelectSingleNode("Totals")
                ' The dot is swapped for a comma before the implicit string-to-Decimal conversion,
                ' which uses the current culture. For example, "121.50" becomes "121,50", which
                ' reads as 121.5 where the comma is the decimal separator.
                GrossAmount = TotalesNode.Attributes.GetNamedItem("GrossAmount").Value.Replace(".", ",")
                NetAmount = TotalesNode.Attributes.GetNamedItem("NetAmount").Value.Replace(".", ",")
                VatAmount = TotalesNode.Attributes.GetNamedItem("VatAmount").Value.Replace(".", ",")

                ' Each Tax node adds into one VAT slot, so two Tax nodes with the same rate build
                ' up in the same slot and produce a single VAT line.
                Totals = Invoice.SelectNodes("Totals/Taxes/Tax")
                For Each Total As XmlNode In Totals
                    If Not IsNothing(Total) Then
                        Dim sGrossAmount As Decimal = Total.Attributes.GetNamedItem("GrossAmount").Value.Replace(".", ",")
                        Dim sVatRate As Double = Total.Attributes.GetNamedItem("VatRate").Value.Replace(".", ",")
                        Dim sNetAmount As Decimal = Total.Attributes.GetNamedItem("NetAmount").Value.Replace(".", ",")
                        Dim sVatAmount As Decimal = Total.Attributes.GetNamedItem("VatAmount").Value.Replace(".", ",")

                        ' The XML gives the rate as a fraction and the configured Type is a
                        ' percentage, so 0.21 becomes 21 before the comparison. Se redondea
                        ' porque 0.07 * 100 en coma flotante no da 7 exacto.
                        Rate = Math.Round(sVatRate * 100, 2)
                        ' A linear search takes the first configured slot whose Type equals the
                        ' rounded rate; -1 means no slot matched.
                        Id = -1
                        For j = 0 To Declaraciones.ConfiguracionLocales(Local).NumeroDeCuentasDeIva - 1
                            If Cuentasdeiva(j).Type = Rate Then
                                Id = j
                                Exit For
                            End If
                        Next
                        ' An unknown rate is logged, and its amounts are added to slot 1, so they
                        ' are posted under that slot's account and rate.
                        If Id = -1 Then
                            Libreria.LineaLog("La tabla de Ivas no se corresponde con la definida en el enlace")
                            Id = 1
                        End If
                        Cuentasdeiva(Id).SumGrossAmount += Convert.ToDouble(sGrossAmount)
                        Cuentasdeiva(Id).sumNetAmount += Convert.ToDouble(sNetAmount)
                        Cuentasdeiva(Id).SumVatAmount += Convert.ToDouble(sVatAmount)
                    End If
                Next
                ' Each Payment adds its amount to its method's total and sets NumCta from its
                ' PosId, so the last payment decides which point of sale receives the invoice net.
                Pagos = Invoice.SelectNodes("Payments/Payment")
                ' Sin pagos, el abono va al primer punto de venta.
                NumCta = 0
                Try
                    For Each Pay As XmlNode In Pagos
                        If Pay Is Nothing Then Exit For
                        ' MethodId is converted implicitly to Integer, and Amount goes through the
                        ' same dot-to-comma swap as the totals.
                        PayId = Pay.Attributes.GetNamedItem("MethodId").Value
                        Amount = Pay.Attributes.GetNamedItem("Amount").Value.Replace(".", ",")
                        IndicePago = -1
                        ' The upper bound is inclusive, unlike the VAT and POS searches, so slot
                        ' CountPaymentMethod is searched as well.
                        For j As Integer = 0 To Declaraciones.ConfiguracionLocales(Local).CountPaymentMethod
                            If FormasDePago(j).Id = PayId Then
                                IndicePago = j
                                Exit For
                            End If
                        Next
                        ' Una forma de pago que no está en el enlace se registra y se anota en la
                        ' posición 1.
                        If IndicePago = -1 Then
                            Libreria.LineaLog("La tabla de formas de pago no se corresponde con la definida en el enlace para las ventas")
                            IndicePago = 1
                        End If
                        ' Payments with the same method add together. For example, two cash
                        ' payments of -10.00 and -5.00 give -15.00 on a single payment line.
                        FormasDePago(IndicePago).SumAmount += Amount
                        ' Tienda is reused here to hold the payment's PosId. NumCta ends up as the
                        ' POS of the last payment, and the whole invoice net is booked to that POS
                        ' below. An unknown POS is logged and falls back to index 1.
                        Tienda = Pay.Attributes.GetNamedItem("PosId").Value
                        NumCta = -1
                        ' The search runs over the configured Tpvs, and the index it finds is used
                        ' on the working copy Tpv, which was copied from that array in the same
                        ' order.
                        For j As Integer = 0 To Declaraciones.ConfiguracionLocales(Local).NumeroDeTpvs - 1
                            If Declaraciones.ConfiguracionLocales(Local).Tpvs(j).Id = Tienda Then
                                NumCta = j
                                Exit For
                            End If
                        Next
                        If NumCta = -1 Then
                            Libreria.LineaLog("La tabla de Puntos de venta no se corresponde con la definida en el enlace")
                            NumCta = 1
                        End If
                    Next
                Catch ex As Exception

                    ' Any exception inside the payment loop shows a modal message box and is
                    ' logged with series and number. Posting then continues with the payment sums
                    ' and NumCta reached so far.
                    MsgBox(ex.ToString, MsgBoxStyle.OkOnly, "Error al Contabilizar el documento")
                    Libreria.Errores_Log(ex.ToString & " Documento: " & Serie & "-" & Documento)
                End Try
                SumaTicket += NetAmount
                ' Both sums receive the invoice net. SumAmmount sets the sales line amount, while
                ' SumStandardRefund decides whether the line is written and feeds SumaVentas for
                ' the rounding check.
                Tpv(NumCta).SumAmmount += NetAmount
                Tpv(NumCta).SumStandardRefund += NetAmount
                ' Id and Tax are cleared only after the account code has been built from the Id,
                ' so the code is not affected.
                ClienteRectificativa.Id = 0
                ClienteRectificativa.Tax = 0
                ' ClienteRectificativa is created anew for each invoice, so these sums are exactly
                ' this invoice's totals.
                ClienteRectificativa.SumGrossAmount += GrossAmount
                ClienteRectificativa.SumNetAmount += NetAmount
                ClienteRectificativa.SumVatAmount += VatAmount

                ' NLineasIva is passed unchanged as NumeroLineasIva on every VAT line of this
                ' refund.
                Dim NLineasIva As Integer = 0
                For k As Integer = 0 To Declaraciones.ConfiguracionLocales(Local).NumeroDeCuentasDeIva - 1
                    If Not IsNothing(Cuentasdeiva(k).SumGrossAmount) Then NLineasIva += 1
                Next
                ' NLineasPagos is passed unchanged as NumeroLineasPago on both kinds of payment
                ' line.
                Dim NLineasPagos As Integer = 0
                For k As Integer = 0 To Declaraciones.ConfiguracionLocales(Local).CountPaymentMethod
                    If Not IsNothing(FormasDePago(k).SumAmount) Then NLineasPagos += 1
                Next

                '******************Generación de Apunte*******************
                Dim NotasCredito As New Apuntes
                NumApunte = 1

                With NotasCredito
                    .Local = CStr(Local)
                    .EmpresaContable = EmpresaContable
                    .TipoDeApunte = Apuntes.TiposDeApunte.Cliente
                    .TipoDeOperacion = Apuntes.TiposDeOperacion.FacturaRectificativa
                    ' Every line of this refund shares the same entry number, which only advances
                    ' at 541 after all lines have been added.
                    .NumeroDeAsiento = NumeroAsientoInicial
                    .NumeroDeApunte = NumApunte
                    .FechaContable = SaleDate
                    ' The customer account code is used both as the account and as its title on
                    ' this line.
                    .Cuenta = ClienteRectificativa.AccountCode
                    .TituloCuenta = ClienteRectificativa.AccountCode
                    .Concepto = "N/Abo. nº: " & SerieDocumento & "/" & Documento
                    ' Contaplus and SaecData take the refund as a negated amount on the same side
                    ' as a sale. Contasol takes the amount unchanged on the opposite side. For
                    ' example, a gross of -121.00 posts as credit 121.00 in the first case and
                    ' debit -121.00 in Contasol. For any other accounting package, neither branch
                    ' runs and both amounts keep the Apuntes defaults. The sales, VAT and payment
                    ' lines below follow the same rule; the rounding line goes unchanged to credit
                    ' in both.
                    If Declaraciones.MySettings.AplicacionContable = Declaraciones.AplicacionContable.Contaplus Or Declaraciones.MySettings.AplicacionContable = Declaraciones.AplicacionContable.SaecData Then
                        .ImporteDebe = 0
                        .ImporteHaber = ClienteRectificativa.SumGrossAmount * (-1)
                    End If
                    If Declaraciones.MySettings.AplicacionContable = Declaraciones.AplicacionContable.Contasol Then
                        .ImporteDebe = ClienteRectificativa.SumGrossAmount
                        .ImporteHaber = 0
                    End If
                    ' The customer line carries no VAT data; base, rate and quota appear only on
                    ' the IvaVentas lines.
                    .BaseImponible = Nothing
                    .TipoDeIva = ""
                    .CuotaDeIva = Nothing
                    .Serie = SerieDocumento
                    .ContrapartidaDeIva = ""
                    .Documento = Documento
                    .DesdeNumero = Documento
                    .HastaNumero = Nothing
                    .Proyecto = Declaraciones.ConfiguracionLocales(Local).DepartamentoProyecto
                    .AccountCode = ClienteRectificativa.AccountCode
                    .FiscalName = ClienteRectificativa.FiscalName
                    .Cif = ClienteRectificativa.Cif
                    .Street = ClienteRectificativa.Street
                    .City = ClienteRectificativa.City
                    .Region = ClienteRectificativa.Region
                    .ZipCode = ClienteRectificativa.ZipCode
                    .FacturaRectificada = FacturaRectificada
                    .DepartamentoProyecto = Declaraciones.ConfiguracionLocales(Local).DepartamentoProyecto
                End With

                Declaraciones.Asientos.Add(NotasCredito)


                ' TotalCliente fixes the invoice gross before any other line is written, and it is
                ' the reference value for the rounding line.
                Dim TotalCliente As Decimal = ClienteRectificativa.SumGrossAmount
                Dim SumaVentas As Decimal = 0
                'Apuntes de ventas.
                For Ventas = 0 To Declaraciones.ConfiguracionLocales(Local).NumeroDeTpvs - 1
                    ' A point of sale with an empty Name or a zero SumStandardRefund gets no sales
                    ' line and adds nothing to SumaVentas.
                    If Tpv(Ventas).Name <> "" And Tpv(Ventas).SumStandardRefund <> 0 Then
                        NotasCredito = New Apuntes
                        NumApunte += 1
                        With NotasCredito
                            .Local = CStr(Local)
                            .EmpresaContable = EmpresaContable
                            .TipoDeApunte = Apuntes.TiposDeApunte.Ventas
                            .TipoDeOperacion = Apuntes.TiposDeOperacion.FacturaRectificativa
                            .NumeroDeAsiento = NumeroAsientoInicial
                            .NumeroDeApunte = NumApunte
                            .FechaContable = SaleDate
                            ' The sales account is the prefix of Series(3) followed by the POS
                            ' Suffix. For example, prefix "7000" and suffix "01" give "700001".
                            .Cuenta = Declaraciones.ConfiguracionLocales(Local).Series(3).Prefix & Tpv(Ventas).Suffix
                            .TituloCuenta = "Vtas. " & Tpv(Ventas).Name
                            .Concepto = "N/Abo.Nº: " & SerieDocumento & "/" & Documento
                            If Declaraciones.MySettings.AplicacionContable = Declaraciones.AplicacionContable.Contaplus Or Declaraciones.MySettings.AplicacionContable = Declaraciones.AplicacionContable.SaecData Then
                                .ImporteDebe = Tpv(Ventas).SumAmmount * (-1)
                                .ImporteHaber = 0
                            End If
                            If Declaraciones.MySettings.AplicacionContable = Declaraciones.AplicacionContable.Contasol Then
                                .ImporteDebe = 0
                                .ImporteHaber = Tpv(Ventas).SumAmmount
                            End If
                            .BaseImponible = Nothing
                            .TipoDeIva = ""
                            .CuotaDeIva = Nothing
                            .Serie = SerieDocumento
                            .ContrapartidaDeIva = ""
                            .Documento = Documento
                            .DesdeNumero = Documento
                            .HastaNumero = Nothing
                            .Proyecto = Declaraciones.ConfiguracionLocales(Local).DepartamentoProyecto
                            .AccountCode = ""
                            .FiscalName = ""
                            .Cif = ""
                            .Street = ""
                            .City = ""
                            .Region = ""
                            .ZipCode = ""
                            .FacturaRectificada = FacturaRectificada
                            .DepartamentoProyecto = Declaraciones.ConfiguracionLocales(Local).DepartamentoProyecto
                        End With
                        Declaraciones.Asientos.Add(NotasCredito)
                        ' SumaVentas adds up the net amounts actually posted as sales, for use in
                        ' the rounding difference.
                        SumaVentas += Tpv(Ventas).SumStandardRefund
                    End If
                Next
                'Apuntes de IVA
                Dim SumaIvas As Decimal = 0
                Dim CuotaCalculada As Decimal
                Dim CuotaIva As Decimal
                Sumaposiciones = 0
                For K = 0 To Declaraciones.ConfiguracionLocales(Local).NumeroDeCuentasDeIva - 1

                    ' VAT slots with an empty Name or a zero gross get no line and take no
                    ' position number.
                    If Cuentasdeiva(K).Name <> "" And Cuentasdeiva(K).SumGrossAmount <> 0 Then

                        ' The VAT is recomputed from the gross as gross / (100 + rate) * rate,
                        ' rounded to 2 places. For example, a gross of -121.00 at rate 21 gives
                        ' -21.00. CuotaCalculada holds this recomputed VAT amount.
                        CuotaCalculada = Math.Round((Cuentasdeiva(K).SumGrossAmount / (100 + Cuentasdeiva(K).Type) * Cuentasdeiva(K).Type), 2)
                        ' Descuadre is the recomputed VAT minus the VAT summed from the XML,
                        ' rounded to cents.
                        Descuadre = Math.Round(CuotaCalculada - Cuentasdeiva(K).SumVatAmount, 2)
                        ' With RecalcularIva on and a gap of at least 0.04 either way, the
                        ' recomputed VAT replaces the XML VAT. For example, a gross of -121.00 at
                        ' rate 21 gives -21.00; if the XML says -20.95, the gap is -0.05, so
                        ' -21.00 is posted. A gap of -0.03 keeps -20.95.
                        If (Declaraciones.ConfiguracionLocales(Local).RecalcularIva = True And Descuadre >= 0.04) _
                            Or (Declaraciones.ConfiguracionLocales(Local).RecalcularIva = True And Descuadre <= -0.04) Then
                            CuotaIva = CuotaCalculada
                        Else
                            CuotaIva = Cuentasdeiva(K).SumVatAmount
                        End If
                        ' Sumaposiciones is reset before each refund's VAT lines, so LineaIva
                        ' numbers them 1, 2, 3 within the entry.
                        sumaposiciones += 1
                        NotasCredito = New Apuntes
                        NumApunte += 1
                        With NotasCredito
                            .Local = CStr(Local)
                            .EmpresaContable = EmpresaContable
                            .TipoDeApunte = Apuntes.TiposDeApunte.IvaVentas
                            .TipoDeOperacion = Apuntes.TiposDeOperacion.FacturaRectificativa
                            .NumeroDeAsiento = NumeroAsientoInicial
                            .NumeroDeApunte = NumApunte
                            .FechaContable = SaleDate
                            .Cuenta = Cuentasdeiva(K).Account
                            .TituloCuenta = "H.P. Iva Repercutido " & Cuentasdeiva(K).Type
                            .Concepto = "N/Abo.Nº: " & SerieDocumento & "/" & Documento
                            If Declaraciones.MySettings.AplicacionContable = Declaraciones.AplicacionContable.Contaplus Or Declaraciones.MySettings.AplicacionContable = Declaraciones.AplicacionContable.SaecData Then
                                .ImporteDebe = -CuotaIva
                                .ImporteHaber = 0
                            End If
                            If Declaraciones.MySettings.AplicacionContable = Declaraciones.AplicacionContable.Contasol Then
                                .ImporteDebe = 0
                                .ImporteHaber = CuotaIva
                            End If
                            ' BaseImponible and CuotaDeIva are negated for every accounting
                            ' package. For example, a net of -100.00 gives a base of 100.00, and a
                            ' quota of -21.00 gives 21.00.
                            .BaseImponible = Cuentasdeiva(K).sumNetAmount * (-1)
                            .LineaIva = sumaposiciones
                            .NumeroLineasIva = NLineasIva
                            .TipoDeIva = Cuentasdeiva(K).Type
                            .CuotaDeIva = -CuotaIva
                            ' The counterpart and AccountCode tie each VAT line to the customer
                            ' account that was resolved above.
                            .ContrapartidaDeIva = ClienteRectificativa.AccountCode
                            .Serie = SerieDocumento
                            .Documento = Documento
                            .DesdeNumero = Documento
                            .HastaNumero = Nothing
                            .Proyecto = Declaraciones.ConfiguracionLocales(Local).DepartamentoProyecto
                            .AccountCode = ClienteRectificativa.AccountCode
                            .FiscalName = ClienteRectificativa.FiscalName
                            .Cif = ClienteRectificativa.Cif
                            .Street = ClienteRectificativa.Street
                            .City = ClienteRectificativa.City
                            .Region = ClienteRectificativa.Region
                            .ZipCode = ClienteRectificativa.ZipCode
                            .FacturaRectificada = FacturaRectificada
                            .DepartamentoProyecto = Declaraciones.ConfiguracionLocales(Local).DepartamentoProyecto
                        End With
                        Declaraciones.Asientos.Add(NotasCredito)
                        ' SumaIvas adds up the quota actually posted, so a recalculated VAT shows
                        ' up in the rounding difference.
                        SumaIvas = SumaIvas + CuotaIva

                    End If
                Next
                Dim DiferenciaRedondeo As Decimal
                ' Gross minus posted sales minus posted VAT. For example, gross -121.00, net
                ' -100.05 and recalculated VAT -21.00 give 0.05, which is posted as a rounding
                ' credit.
                DiferenciaRedondeo = TotalCliente - SumaVentas - SumaIvas

                ' When the posted lines already add up to the gross, no rounding line is written
                ' and line numbers continue straight on to the payments.
                If DiferenciaRedondeo <> 0 Then
                    NotasCredito = New Apuntes
                    NumApunte += 1
                    With NotasCredito
                        .Local = CStr(Local)
                        .EmpresaContable = EmpresaContable
                        .TipoDeApunte = Apuntes.TiposDeApunte.Redondeo
                        .TipoDeOperacion = Apuntes.TiposDeOperacion.FacturaRectificativa
                        .NumeroDeAsiento = NumeroAsientoInicial
                        .NumeroDeApunte = NumApunte
                        .FechaContable = SaleDate
                        .Cuenta = Declaraciones.ConfiguracionLocales(Local).CuentaDiferenciasPorRedondeo
                        .TituloCuenta = "Diferencias por redondeo"
                        .Concepto = "Aj.Red. N/Abo.Nº: " & SerieDocumento & "/" & Documento
                        If Declaraciones.MySettings.AplicacionContable = Declaraciones.AplicacionContable.Contaplus Or Declaraciones.MySettings.AplicacionContable = Declaraciones.AplicacionContable.SaecData Then
                            .ImporteDebe = 0
                            .ImporteHaber = DiferenciaRedondeo
                        End If
                        If Declaraciones.MySettings.AplicacionContable = Declaraciones.AplicacionContable.Contasol Then
                            .ImporteDebe = 0
                            .ImporteHaber = DiferenciaRedondeo
                        End If
                        .BaseImponible = Nothing
                        .TipoDeIva = ""
                        .CuotaDeIva = Nothing
                        .Serie = SerieDocumento
                        .ContrapartidaDeIva = ""
                        .Documento = Documento
                        .DesdeNumero = Documento
                        .HastaNumero = Nothing
                        .Proyecto = Declaraciones.ConfiguracionLocales(Local).DepartamentoProyecto
                        .AccountCode = ""
                        .FiscalName = ""
                        .Cif = ""
                        .Street = ""
                        .City = ""
                        .Region = ""
                        .ZipCode = ""
                        .FacturaRectificada = FacturaRectificada
                        .DepartamentoProyecto = Declaraciones.ConfiguracionLocales(Local).DepartamentoProyecto
                    End With
                    Declaraciones.Asientos.Add(NotasCredito)
                End If

                ' NPagoCaja is passed as Lineapago on both kinds of payment line and is not
                ' changed in this method, so every payment line carries 0.
                Dim NPagoCaja As Integer = 0
                'Apuntes de Cobro.
                For Cobros = 0 To Declaraciones.ConfiguracionLocales(Local).CountPaymentMethod
                    ' A method needs a name, a non-zero total and an account to be posted;
                    ' payments to a method without an account produce no payment lines.
                    If FormasDePago(Cobros).Name <> "" And FormasDePago(Cobros).SumAmount <> 0 And FormasDePago(Cobros).Account <> "" Then
                        NotasCredito = New Apuntes
                        NumApunte += 1
                        With NotasCredito
                            .Local = CStr(Local)
                            .EmpresaContable = EmpresaContable
                            .TipoDeApunte = Apuntes.TiposDeApunte.Cobro
                            .TipoDeOperacion = Apuntes.TiposDeOperacion.FacturaRectificativa
                            .NumeroDeAsiento = NumeroAsientoInicial
                            .NumeroDeApunte = NumApunte
                            .FechaContable = SaleDate
                            .Cuenta = FormasDePago(Cobros).Account
                            .TituloCuenta = FormasDePago(Cobros).Name
                            .Concepto = "Dev. N/Abo.Nº: " & SerieDocumento & "/" & Documento
                            .Lineapago = NPagoCaja
                            .NumeroLineasPago = NLineasPagos
                            If Declaraciones.MySettings.AplicacionContable = Declaraciones.AplicacionContable.Contaplus Or Declaraciones.MySettings.AplicacionContable = Declaraciones.AplicacionContable.SaecData Then
                                .ImporteDebe = 0
                                .ImporteHaber = FormasDePago(Cobros).SumAmount * (-1)
                            End If
                            If Declaraciones.MySettings.AplicacionContable = Declaraciones.AplicacionContable.Contasol Then
                                .ImporteDebe = FormasDePago(Cobros).SumAmount
                                .ImporteHaber = 0
                            End If
                            .BaseImponible = Nothing
                            .TipoDeIva = ""
                            .CuotaDeIva = Nothing
                            .Serie = SerieDocumento
                            .ContrapartidaDeIva = ""
                            .Documento = Documento
                            .DesdeNumero = Documento
                            .HastaNumero = Nothing
                            .Proyecto = Declaraciones.ConfiguracionLocales(Local).DepartamentoProyecto
                            .AccountCode = ClienteRectificativa.AccountCode
                            .FiscalName = ""
                            .Cif = ""
                            .Street = ""
                            .City = ""
                            .Region = ""
                            .ZipCode = ""
                            .DepartamentoProyecto = Declaraciones.ConfiguracionLocales(Local).DepartamentoProyecto
                            .FacturaRectificada = FacturaRectificada
                            ' Only a method whose Type is exactly "Efectivo" marks the line as a
                            ' cash payment.
                            If FormasDePago(Cobros).Type = "Efectivo" Then
                                .CobroEnMetalico = True
                            Else
                                .CobroEnMetalico = False
                            End If
                        End With

                        Declaraciones.Asientos.Add(NotasCredito)
                    End If
                Next
                'apuntes Cliente Cobros
                For Cobros = 0 To Declaraciones.ConfiguracionLocales(Local).CountPaymentMethod
                    ' This second pass uses the same condition as the one at 440, so each payment
                    ' line gets a matching customer line. These come after all the payment lines:
                    ' with two methods after line n, the payment lines are n+1 and n+2, and the
                    ' customer lines are n+3 and n+4.
                    If FormasDePago(Cobros).Name <> "" And FormasDePago(Cobros).SumAmount <> 0 And FormasDePago(Cobros).Account <> "" Then
                        NotasCredito = New Apuntes
                        NumApunte += 1

                        With NotasCredito
                            .Local = CStr(Local)
                            .EmpresaContable = EmpresaContable
                            .TipoDeApunte = Apuntes.TiposDeApunte.ClienteCobro
                            .TipoDeOperacion = Apuntes.TiposDeOperacion.FacturaRectificativa
                            .NumeroDeAsiento = NumeroAsientoInicial
                            .NumeroDeApunte = NumApunte
                            .FechaContable = SaleDate
                            ' Here the customer account is the posting account and the fiscal name
                            ' is its title, while AccountCode is left empty, unlike on the payment
                            ' line.
                            .Cuenta = ClienteRectificativa.AccountCode
                            .TituloCuenta = ClienteRectificativa.FiscalName
                            .Concepto = "Dev. N/Abo.Nº: " & SerieDocumento & "/" & Documento
                            .Lineapago = NPagoCaja
                            .NumeroLineasPago = NLineasPagos
                            If Declaraciones.MySettings.AplicacionContable = Declaraciones.AplicacionContable.Contaplus Or Declaraciones.MySettings.AplicacionContable = Declaraciones.AplicacionContable.SaecData Then
                                .ImporteDebe = FormasDePago(Cobros).SumAmount * (-1)
                                .ImporteHaber = 0
                            End If
                            If Declaraciones.MySettings.AplicacionContable = Declaraciones.AplicacionContable.Contasol Then
                                .ImporteDebe = 0
                                .ImporteHaber = FormasDePago(Cobros).SumAmount
                            End If
                            .BaseImponible = Nothing
                            .TipoDeIva = ""
                            .CuotaDeIva = Nothing
                            .Serie = SerieDocumento
                            .ContrapartidaDeIva = ""
                            .Documento = Documento
                            .DesdeNumero = Documento
                            .HastaNumero = Nothing
                            .Proyecto = Declaraciones.ConfiguracionLocales(Local).DepartamentoProyecto
                            .AccountCode = ""
                            .FiscalName = ""
                            .Cif = ""
                            .Street = ""
                            .City = ""
                            .Region = ""
                            .ZipCode = ""
                            .DepartamentoProyecto = Declaraciones.ConfiguracionLocales(Local).DepartamentoProyecto
                            .FacturaRectificada = FacturaRectificada
                        End With
                        Declaraciones.Asientos.Add(NotasCredito)
                    End If
                Next
                ' The entry number advances once per posted refund, and through ByRef the caller
                ' sees the next free number.
                NumeroAsientoInicial += 1
            End If
        Next
        ' Reaching here means the file had at least one Invoice node, whether or not any refund
        ' was posted.
        Return True
    End Function

End Class

' Turns the refunds in one invoice XML file into a single grouped accounting entry for one local.
' Each Invoice that is a BasicRefund from the local's own workplace adds its totals to four kinds
' of sums: per-rate tax slots, per-method payment slots, per-terminal sales slots and one
' cash-customer total. After the scan, lines are appended to Asientos in a fixed order: customer,
' sales per terminal, VAT per rate, rounding if needed, payments, then the customer counterpart of
' each payment. Every line shares one entry number taken from NumeroAsientoInicial, which is
' advanced only when lines were written. Amount signs follow the accounting package chosen in
' MySettings.
Imports System.Xml

Partial Public Class XmlGeneral

    ''' <summary>
    ''' Returns False when the file has no Invoice or none of them is a BasicRefund of this
    ''' workplace; in that case nothing is appended and NumeroAsientoInicial is left as it was.
    ''' Otherwise it appends the lines, returns True and leaves NumeroAsientoInicial one higher.
    ''' Local indexes ConfiguracionLocales and selects the tax, payment and terminal tables used for
    ''' matching. Load errors and attribute errors outside the payment block are not caught here and
    ''' reach the caller.
    ''' </summary>
    Public Function XML_BasicRefundsGrouped(Fichero As String, ByRef NumeroAsientoInicial As Integer, Local As Integer) As Boolean

        Dim Ivas() As Tax
        Dim Tpvs() As Pos
        Dim GrossAmount As Decimal
        Dim cliente As Clientes

        Dim PaymentsRefund As XmlNodeList
        Dim TaxRefund As XmlNodeList
        Dim reader As XmlDocument
        Dim NodoTotales As XmlNode
        Dim NodoPago As XmlNode
        Dim NodoImpuesto As XmlNode

        Dim Refunds As XmlNodeList
        Dim Refund As XmlNode

        Dim Numero As Integer
        Dim FechaCorta As String
        Dim SerieFactura As String
        Dim NumeroFactura As Integer
        Dim FechaFactura As String
        Dim FechaFacturada As String
        Dim BaseImponible As Decimal
        Dim NombdeSerie As String
        Dim ConceptoTotal As String
        Dim NumeroDeTotales As Integer
        Dim amount As Double, IdFormaPago As Integer
        Dim IndiceFormaPago As Integer
        Dim IdTpv As Integer, IndiceTpv As Integer
        Dim NumeroLocal As Integer
        Dim indice As Integer
        Dim ImporteBrutoIva As Decimal
        Dim PorcentajeIva As Double
        Dim BaseIva As Decimal
        Dim CuotaIva As Decimal
        Dim NumeroDelIva As Integer

        Dim SumaVentas As Decimal
        Dim TaxAmount As Decimal
        Dim TotalCliente As Decimal
        Dim CuotaCalculada As Decimal
        Dim TotalGAmount As Double
        ' Range bounds are kept as strings with sentinels: "9999999" as the low bound and "0" as
        ' the high bound, so the first number read replaces both. A low bound still at "9999999"
        ' after the scan means no refund, or no RelatedInvoice, was seen.
        Dim DesdeNumero As String = "9999999"
        Dim DesdeNumeroRectificada As String = "9999999"
        Dim HastaNumeroRectificada As String = "0"
        Dim HastaNumero As String = "0"
        Dim DEmpresa As String = ""

        Dim NumeroDeApuntes As Integer, ii As Integer, II2 As Integer
        Dim apunte As Apuntes
        Dim TipoDocumento As String
        Dim NumeroLineasPago As Integer
        Dim Formadepago() As PaymentMethod
        Dim LineaIva As Integer
        Dim SumaIvas As Decimal
        Dim Dif As Decimal
        Dim DiferenciasPorRedondeo As Decimal


        ReDim Formadepago(Declaraciones.NumeroDeFormasDePago - 1)
        ReDim Ivas(Declaraciones.NumeroDeTiposDeIva - 1)
        ReDim Tpvs(Declaraciones.NumeroDeTpvs - 1)

        ' ReDim with the configured count as upper bound gives one slot more than the count, and
        ' Array.Copy then fills the array from the local's configuration; the copy needs the
        ' source array to be no longer than the new array. The sums below are added to entries of
        ' these arrays and read back when the lines are built.
        ReDim Ivas(ConfiguracionLocales(Local).NumeroDeCuentasDeIva)

        Array.Copy(Declaraciones.ConfiguracionLocales(Local).CuentasDeIva, Ivas, Declaraciones.ConfiguracionLocales(Local).CuentasDeIva.Length)
        ' Payment slots run from 0 to CountPaymentMethod inclusive, which is why every loop over
        ' Formadepago below uses that upper bound without subtracting one.
        ReDim Formadepago(ConfiguracionLocales(Local).CountPaymentMethod)
        Array.Copy(Declaraciones.ConfiguracionLocales(Local).PaymentMethod, Formadepago, Declaraciones.ConfiguracionLocales(Local).PaymentMethod.Length)

        ReDim Tpvs(ConfiguracionLocales(Local).NumeroDeTpvs)
        Array.Copy(Declaraciones.ConfiguracionLocales(Local).Tpvs, Tpvs, Declaraciones.ConfiguracionLocales(Local).Tpvs.Length)


        ' Load reads the whole file; a missing file or malformed XML throws out of the method
        ' before any line is appended.
        reader = New XmlDocument()
        reader.Load(Fichero)

        Refunds = reader.SelectNodes("//Invoices/Invoice")
        If Refunds.Count = 0 Then Return False

        NumeroDeApuntes = 1
        ' II2 is the entry number stamped on every line of the group, while NumeroDeApuntes
        ' numbers the lines inside it starting at 1.
        II2 = NumeroAsientoInicial
        For Each Refund In Refunds
            ' GetNamedItem returns Nothing for a missing attribute, so a missing Serie, Number,
            ' BusinessDay or Workplace Id raises an exception that leaves this method.
            SerieFactura = Refund.Attributes.GetNamedItem("Serie").Value

            ' DocumentType is optional: when the attribute is absent, reading Value throws and the
            ' type is derived from the series instead.
            Try
                TipoDocumento = Refund.Attributes.GetNamedItem("DocumentType").Value
            Catch ex As Exception
                TipoDocumento = ObtenerTipoDeDocumento(SerieFactura)
            End Try

            NumeroFactura = Refund.Attributes.GetNamedItem("Number").Value
            FechaFacturada = (Refund.Attributes.GetNamedItem("BusinessDay").Value)
            ' Dates and series are read from every Invoice, matching or not, so FechaFactura ends
            ' up as the business day of the last Invoice in the file and dates every line of the
            ' entry.
            FechaFactura = CDate(FechaFacturada).ToString("yyyyMMdd")
            FechaCorta = CDate(FechaFacturada).ToString("dd-MM-yy")

            NumeroLocal = Refund.SelectSingleNode("Workplace").Attributes.GetNamedItem("Id").Value

            ' NumeroDeTotales holds the local's IdLocal only for the workplace filter; after the
            ' scan it is reset and reused as the tax line count.
            NumeroDeTotales = ConfiguracionLocales(Local).IdLocal

            DEmpresa = ConfiguracionEmpresas(ConfiguracionLocales(Local).IndiceEmpresa).IdEmpresa

            ' Only BasicRefund documents whose Workplace Id equals this local's IdLocal are
            ' summed; everything else is skipped without a log line.
            If TipoDocumento = "BasicRefund" And NumeroDeTotales = NumeroLocal Then
                NombdeSerie = Microsoft.VisualBasic.Left(SerieFactura, 2)
                ' Comparing an Integer with a String converts the string to a number, so the test
                ' is numeric: against the bound "9999999", number 105 is lower and becomes the low
                ' bound "105".
                If NumeroFactura < DesdeNumero Then DesdeNumero = NumeroFactura
                If NumeroFactura > HastaNumero Then HastaNumero = NumeroFactura

                NodoTotales = Refund.SelectSingleNode("Totals")

                ' Amounts are written with a dot and converted through the current culture after
                ' swapping the dot for a comma, so "12.50" becomes 12.5 where the comma is the
                ' decimal separator.
                GrossAmount = NodoTotales.Attributes.GetNamedItem("GrossAmount").Value.Replace(".", ",")
                BaseImponible = NodoTotales.Attributes.GetNamedItem("NetAmount").Value.Replace(".", ",")
                TaxAmount = NodoTotales.Attributes.GetNamedItem("VatAmount").Value.Replace(".", ",")

                ' Refunds carrying a RelatedInvoice element widen a second number range, which is
                ' written out as FacturaRectificada on the customer line. El rango es el de los
                ' números de las facturas rectificadas.
                If Not IsNothing(Refund.SelectSingleNode("RelatedInvoice")) Then
                    SerieFactura = Refund.Attributes.GetNamedItem("Serie").Value
                    ' Once a RelatedInvoice element exists it must carry a Number attribute; a
                    ' missing one throws out of the method.
                    Dim NumeroRectificada As Integer = Refund.SelectSingleNode("RelatedInvoice").Attributes.GetNamedItem("Number").Value
                    If NumeroRectificada < DesdeNumeroRectificada Then DesdeNumeroRectificada = NumeroRectificada
                    If NumeroRectificada > HastaNumeroRectificada Then HastaNumeroRectificada = NumeroRectificada


                End If

                TaxRefund = Refund.SelectNodes("Totals/Taxes/Tax")

                For Each NodoImpuesto In TaxRefund
                    If Not (IsNothing(NodoImpuesto)) Then

                        ImporteBrutoIva = NodoImpuesto.Attributes.GetNamedItem("GrossAmount").Value.Replace(".", ",")
                        ' VatRate arrives as a fraction and is scaled to a percentage to match
                        ' Ivas(ii).Type, so "0.21" gives 21 after the multiply and round.
                        PorcentajeIva = NodoImpuesto.Attributes.GetNamedItem("VatRate").Value.Replace(".", ",")

                        BaseIva = NodoImpuesto.Attributes.GetNamedItem("NetAmount").Value.Replace(".", ",")
                        CuotaIva = NodoImpuesto.Attributes.GetNamedItem("VatAmount").Value.Replace(".", ",")
                        ' Redondeado: 0.07 * 100 en coma flotante no da 7 exacto.
                        PorcentajeIva = Math.Round(PorcentajeIva * 100, 2)
                        NumeroDelIva = -1
                        For ii = 0 To ConfiguracionLocales(Local).NumeroDeCuentasDeIva - 1
                            If Ivas(ii).Type = PorcentajeIva Then
                                NumeroDelIva = ii
                                Exit For
                            End If
                        Next
                        ' An unmatched rate is logged and its amounts are added to slot 1, so the
                        ' configuration needs at least two tax slots.
                        If NumeroDelIva = -1 Then
                            LineaLog("La tabla de Ivas no se corresponde con la definida en el enlace")
                            NumeroDelIva = 1
                        End If
                        ' These per-rate sums span all matched refunds and feed the VAT lines
                        ' after the scan.
                        Ivas(NumeroDelIva).SumGrossAmount += Convert.ToDouble(ImporteBrutoIva)
                        Ivas(NumeroDelIva).sumNetAmount += Convert.ToDouble(BaseIva)
                        Ivas(NumeroDelIva).SumVatAmount += Convert.ToDouble(CuotaIva)
                    End If
                Next

                PaymentsRefund = Refund.SelectNodes("Payments/Payment")
                ' Sin pagos, el abono va al primer terminal.
                IndiceTpv = 0

                Try
                    ' IndiceTpv is overwritten by every payment, so the terminal of the last
                    ' payment in a refund receives the refund's whole net amount; with payments on
                    ' terminals A then B, all of it goes to B.
                    For Each NodoPago In PaymentsRefund
                        If NodoPago Is Nothing Then Exit For
                        IdFormaPago = NodoPago.Attributes.GetNamedItem("MethodId").Value
                        amount = NodoPago.Attributes.GetNamedItem("Amount").Value.Replace(".", ",")
                        IndiceFormaPago = -1
                        ' The inclusive upper bound matches the ReDim of Formadepago above.
                        For indice = 0 To ConfiguracionLocales(Local).CountPaymentMethod
                            If Formadepago(indice).Id = IdFormaPago Then
                                IndiceFormaPago = indice
                                Exit For
                            End If
                        Next
                        ' Una forma de pago que no está en el enlace se registra y se anota en la
                        ' posición 1.
                        If IndiceFormaPago = -1 Then
                            LineaLog("La tabla de formas de pago no se corresponde con la definida en el enlace para las ventas")
                            IndiceFormaPago = 1
                        End If
                        ' The method's sum collects the amount as written in the file; the payment
                        ' lines later negate it or not according to the package.
                        Formadepago(IndiceFormaPago).SumAmount += amount

                        IdTpv = NodoPago.Attributes.GetNamedItem("PosId").Value

                        IndiceTpv = -1

                        ' Terminals are matched against the configuration array, whose indexes
                        ' line up with the working copy Tpvs because the copy starts at index 0.
                        For indice = 0 To ConfiguracionLocales(Local).NumeroDeTpvs - 1
                            If ConfiguracionLocales(Local).Tpvs(indice).Id = IdTpv Then
                                IndiceTpv = indice
                                Exit For
                            End If
                        Next
                        ' Un punto de venta desconocido se registra y usa la posición 1, como en
                        ' los demás documentos.
                        If IndiceTpv = -1 Then
                            LineaLog("La tabla de Puntos de venta no se corresponde con la definida en el enlace")
                            IndiceTpv = 1
                        End If
                    Next
                Catch ex As Exception
                    ' An error inside the payments block shows a blocking message box and is
                    ' logged with the series and number, then processing continues: sums added
                    ' before the failure stay, and the refund's totals are still posted below with
                    ' the current IndiceTpv.
                    MsgBox(ex.ToString, MsgBoxStyle.OkOnly, "Error al Contabilizar el documento")
                    Errores_Log(ex.ToString & " Documento: " & SerieFactura & "-" & NumeroFactura)
                End Try

                TotalGAmount += Convert.ToDouble(BaseImponible)
                ' The terminal gets the net amount and the customer the gross amount; the VAT
                ' lines cover the gap between the two.
                Tpvs(IndiceTpv).SumAmmount += Convert.ToDouble(BaseImponible)
                Tpvs(IndiceTpv).SumBasicInvoice += Convert.ToDouble(BaseImponible)
                ' All refunds go to one cash customer with Id 0 and no tax, whose gross, net and
                ' VAT sums keep growing across the scan.
                cliente.Id = 0
                cliente.Tax = 0
                cliente.SumGrossAmount += Convert.ToDouble(GrossAmount)
                cliente.SumNetAmount += Convert.ToDouble(BaseImponible)
                cliente.SumVatAmount += Convert.ToDouble(TaxAmount)

            End If

        Next

        ' The concept joins the first two characters of the last matched series with the numeric
        ' range, so series "AB01" with refunds 105 and 112 gives "AB: 105-112".
        ConceptoTotal = NombdeSerie & ": " & DesdeNumero & "-" & HastaNumero

        ' With no matching refund the sentinel is still in place; returning here appends nothing
        ' and leaves the caller's entry number unchanged.
        If DesdeNumero = "9999999" Then
            Return False
        End If

        ' Counts the tax slots from 0 to NumeroDeCuentasDeIva - 1 that pass the IsNothing test;
        ' the total is written to each VAT line as NumeroLineasIva.
        NumeroDeTotales = 0

        For Numero = 0 To ConfiguracionLocales(Local).NumeroDeCuentasDeIva - 1
            If Not (IsNothing(Ivas(Numero).SumGrossAmount)) Then
                NumeroDeTotales += 1
            End If
        Next

        ' Does the same count over the payment slots, 0 to CountPaymentMethod inclusive; the total
        ' is written to each payment line as NumeroLineasPago.
        Dim NumeroDeLineasDePago As Integer = 0
        For Numero = 0 To ConfiguracionLocales(Local).CountPaymentMethod
            If Not IsNothing(Formadepago(Numero).SumAmount) Then
                NumeroDeLineasDePago += 1
            End If
        Next

        apunte = New Apuntes
        NumeroDeApuntes = 1
        With apunte
            .Local = Local
            .EmpresaContable = DEmpresa
            .TipoDeApunte = Apuntes.TiposDeApunte.Cliente
            .TipoDeOperacion = Apuntes.TiposDeOperacion.ResumenDeRectificativas
            .NumeroDeAsiento = II2
            .NumeroDeApunte = NumeroDeApuntes
            .FechaContable = FechaFactura
            .Cuenta = ConfiguracionLocales(Local).CuentaClientes
            .TituloCuenta = "Contados " & ConfiguracionLocales(Local).NombreDelLocal
            .Concepto = "Abo.: " & ConceptoTotal
            ' Contaplus and SaecData take refunds as negated amounts. Contasol takes positive
            ' amounts on the opposite side. A gross of 30 becomes Haber -30 for the first two and
            ' Debe 30 for Contasol. Any other package leaves both amounts unset. Each line below
            ' follows the same split, except rounding, which every package posts unchanged on
            ' Haber.
            If MySettings.AplicacionContable = AplicacionContable.Contaplus Or
                MySettings.AplicacionContable = AplicacionContable.SaecData Then
                .ImporteDebe = 0
                .ImporteHaber = -cliente.SumGrossAmount
            End If
            If MySettings.AplicacionContable = AplicacionContable.Contasol Then
                .ImporteDebe = cliente.SumGrossAmount
                .ImporteHaber = 0
            End If
            .BaseImponible = 0
            .TipoDeIva = ""
            .CuotaDeIva = 0
            .Serie = NombdeSerie
            .ContrapartidaDeIva = ""
            If MySettings.AplicacionContable = AplicacionContable.Contaplus Or
                MySettings.AplicacionContable = AplicacionContable.SaecData Then
                ' Documento joins the last digits of both range ends, left-padded with zeros: the
                ' range 105 to 12345 gives "01052345" here and "00105-12345" for Contasol. Any
                ' other package leaves Documento unset.
                .Documento = Microsoft.VisualBasic.Right(DesdeNumero, 4).PadLeft(4, "0") & Microsoft.VisualBasic.Right(HastaNumero, 4).PadLeft(4, "0")
            End If
            If MySettings.AplicacionContable = AplicacionContable.Contasol Then
                .Documento = Microsoft.VisualBasic.Right(DesdeNumero, 5).PadLeft(5, "0") & "-" & Microsoft.VisualBasic.Right(HastaNumero, 5).PadLeft(5, "0")
            End If
            If MySettings.AplicacionContable = AplicacionContable.Contaplus Or
                MySettings.AplicacionContable = AplicacionContable.SaecData Then
                ' The rectified range uses the same format, built from the RelatedInvoice numbers
                ' instead of the refund numbers.
                .FacturaRectificada = Microsoft.VisualBasic.Right(DesdeNumeroRectificada, 4).PadLeft(4, "0") & Microsoft.VisualBasic.Right(HastaNumeroRectificada, 4).PadLeft(4, "0")
            End If
            If MySettings.AplicacionContable = AplicacionContable.Contasol Then
                .FacturaRectificada = Microsoft.VisualBasic.Right(DesdeNumeroRectificada, 5).PadLeft(5, "0") & "-" & Microsoft.VisualBasic.Right(HastaNumeroRectificada, 5).PadLeft(5, "0")
            End If
            ' Sin ninguna RelatedInvoice no hay factura rectificada.
            If DesdeNumeroRectificada = "9999999" Then .FacturaRectificada = ""
            .DesdeNumero = DesdeNumero
            .HastaNumero = HastaNumero
            .Proyecto = Declaraciones.ConfiguracionLocales(Local).DepartamentoProyecto
            .AccountCode = Declaraciones.ConfiguracionLocales(Local).CuentaClientes
            .FiscalName = "Contados " & ConfiguracionLocales(Local).NombreDelLocal
            .Cif = ""
            .Street = ""
            .City = ""
            .Region = ""
            .ZipCode = ""
            .DepartamentoProyecto = Declaraciones.ConfiguracionLocales(Local).DepartamentoProyecto
        End With

        Asientos.Add(apunte)
        ' The gross total is kept for the rounding check that follows the sales and VAT lines.
        TotalCliente = cliente.SumGrossAmount

        SumaVentas = 0
        For Numero = 0 To ConfiguracionLocales(Local).NumeroDeTpvs - 1
            ' A terminal produces a sales line only when it has a name and a non-zero net sum; an
            ' unnamed terminal, or one that received no refunds, is skipped and adds nothing to
            ' SumaVentas.
            If Tpvs(Numero).Name <> "" And Tpvs(Numero).SumBasicInvoice <> 0 Then
                apunte = New Apuntes
                NumeroDeApuntes += 1
                With apunte
                    .Local = Local
                    .EmpresaContable = DEmpresa
                    .TipoDeApunte = Apuntes.TiposDeApunte.Ventas
                    .TipoDeOperacion = Apuntes.TiposDeOperacion.ResumenDeRectificativas
                    .NumeroDeAsiento = II2
                    .NumeroDeApunte = NumeroDeApuntes
                    .FechaContable = FechaFactura
                    ' The sales account joins the prefix of Series(2) with the terminal suffix, so
                    ' the local's Series array must have an index 2.
                    .Cuenta = ConfiguracionLocales(Local).Series(2).Prefix & Tpvs(Numero).Suffix
                    .TituloCuenta = "Vtas. " & Tpvs(Numero).Name
                    .Concepto = "Abo.: " & ConceptoTotal
                    If MySettings.AplicacionContable = AplicacionContable.Contaplus Or
                        MySettings.AplicacionContable = AplicacionContable.SaecData Then
                        .ImporteDebe = -Tpvs(Numero).SumAmmount
                        .ImporteHaber = 0
                    End If
                    If MySettings.AplicacionContable = AplicacionContable.Contasol Then
                        .ImporteDebe = 0
                        .ImporteHaber = Tpvs(Numero).SumAmmount
                    End If
                    .BaseImponible = 0
                    .TipoDeIva = ""
                    .CuotaDeIva = 0
                    .Serie = NombdeSerie
                    .ContrapartidaDeIva = ""
                    If MySettings.AplicacionContable = AplicacionContable.Contaplus Or
                        MySettings.AplicacionContable = AplicacionContable.SaecData Then
                        .Documento = Microsoft.VisualBasic.Right(DesdeNumero, 4).PadLeft(4, "0") & Microsoft.VisualBasic.Right(HastaNumero, 4).PadLeft(4, "0")
                    End If
                    If MySettings.AplicacionContable = AplicacionContable.Contasol Then
                        .Documento = Microsoft.VisualBasic.Right(DesdeNumero, 5).PadLeft(5, "0") & "-" & Microsoft.VisualBasic.Right(HastaNumero, 5).PadLeft(5, "0")
                    End If
                    .DesdeNumero = DesdeNumero
                    .HastaNumero = HastaNumero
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
                Asientos.Add(apunte)
                ' Only terminals that produced a line count toward SumaVentas, so the rounding
                ' balance matches what was posted.
                SumaVentas += Tpvs(Numero).SumBasicInvoice
            End If
        Next

        SumaIvas = 0

        For Numero = 0 To ConfiguracionLocales(Local).NumeroDeCuentasDeIva - 1
            If Ivas(Numero).Name <> "" And Ivas(Numero).SumGrossAmount <> 0 Then

                ' Recomputes the VAT from the gross sum as gross / (100 + rate) × rate, rounded to
                ' cents: a gross of 121.00 at a rate of 21 gives 21.00.
                CuotaCalculada = Math.Round(Ivas(Numero).SumGrossAmount / (100 + Ivas(Numero).Type) * Ivas(Numero).Type, 2)
                Dif = Math.Round(CuotaCalculada - Ivas(Numero).SumVatAmount, 2)
                ' And binds tighter than Or, so this reads as RecalcularIva together with |Dif| ≥
                ' 0.04. With a summed VAT of 20.95 and a computed 21.00, Dif is 0.05 and 21.00 is
                ' posted; a Dif of 0.03 keeps the summed 20.95.
                If ConfiguracionLocales(Local).RecalcularIva And Dif >= 0.04 Or
                        ConfiguracionLocales(Local).RecalcularIva And Dif <= -0.04 Then
                    TaxAmount = CuotaCalculada
                Else
                    TaxAmount = Ivas(Numero).SumVatAmount
                End If
                ' LineaIva numbers only the VAT lines actually written, from 1 upward, since it
                ' starts at zero as a local.
                LineaIva += 1
                apunte = New Apuntes
                NumeroDeApuntes += 1
                With apunte
                    .Local = Local
                    .EmpresaContable = DEmpresa
                    .TipoDeApunte = Apuntes.TiposDeApunte.IvaVentas
                    .TipoDeOperacion = Apuntes.TiposDeOperacion.ResumenDeRectificativas
                    .NumeroDeAsiento = II2
                    .NumeroDeApunte = NumeroDeApuntes
                    .FechaContable = FechaFactura
                    .Cuenta = Ivas(Numero).Account
                    .TituloCuenta = "H.P. Iva Repercutido " & Ivas(Numero).Type
                    .Concepto = "Abo.: " & ConceptoTotal
                    .LineaIva = LineaIva
                    .NumeroLineasIva = NumeroDeTotales
                    If MySettings.AplicacionContable = AplicacionContable.Contaplus Or
                        MySettings.AplicacionContable = AplicacionContable.SaecData Then
                        .ImporteDebe = -TaxAmount
                        .ImporteHaber = 0
                        .BaseImponible = -Ivas(Numero).sumNetAmount
                        .TipoDeIva = Ivas(Numero).Type
                        .CuotaDeIva = -TaxAmount
                    End If
                    If MySettings.AplicacionContable = AplicacionContable.Contasol Then
                        .ImporteDebe = 0
                        .ImporteHaber = TaxAmount
                        .BaseImponible = Ivas(Numero).sumNetAmount
                        .TipoDeIva = Ivas(Numero).Type
                        .CuotaDeIva = TaxAmount
                    End If
                    .Serie = NombdeSerie
                    .ContrapartidaDeIva = ConfiguracionLocales(Local).CuentaClientes
                    If MySettings.AplicacionContable = AplicacionContable.Contaplus Or
                        MySettings.AplicacionContable = AplicacionContable.SaecData Then
                        .Documento = Microsoft.VisualBasic.Right(DesdeNumero, 4).PadLeft(4, "0") & Microsoft.VisualBasic.Right(HastaNumero, 4).PadLeft(4, "0")

                    End If
                    If MySettings.AplicacionContable = AplicacionContable.Contasol Then
                        .Documento = Microsoft.VisualBasic.Right(DesdeNumero, 5).PadLeft(5, "0") & "-" & Microsoft.VisualBasic.Right(HastaNumero, 5).PadLeft(5, "0")
                    End If
                    .DesdeNumero = DesdeNumero
                    .HastaNumero = HastaNumero
                    .Proyecto = Declaraciones.ConfiguracionLocales(Local).DepartamentoProyecto
                    .AccountCode = Ivas(Numero).Account
                    .FiscalName = "Contados " & ConfiguracionLocales(Local).NombreDelLocal
                    .Cif = ""
                    .Street = ""
                    .City = ""
                    .Region = ""
                    .ZipCode = ""
                    .DepartamentoProyecto = Declaraciones.ConfiguracionLocales(Local).DepartamentoProyecto
                End With

                Asientos.Add(apunte)

                ' SumaIvas adds the amount actually posted, recalculated or not, so a
                ' recalculation shows up in the rounding line instead of unbalancing the entry.
                SumaIvas += TaxAmount
            End If
        Next

        ' The rounding amount closes the entry: gross 121.00, sales 100.00 and posted VAT 21.02
        ' give -0.02. For Contaplus, Debe holds -100 and -21.02 against Haber -121 and -0.02, both
        ' totalling -121.02; for Contasol, Debe 121 stands against Haber 100 + 21.02 - 0.02.
        DiferenciasPorRedondeo = TotalCliente - SumaVentas - SumaIvas

        If DiferenciasPorRedondeo <> 0 Then
            apunte = New Apuntes
            NumeroDeApuntes += 1
            With apunte
                .Local = Local
                .EmpresaContable = DEmpresa
                .TipoDeApunte = Apuntes.TiposDeApunte.Redondeo
                .TipoDeOperacion = Apuntes.TiposDeOperacion.ResumenDeRectificativas
                .NumeroDeAsiento = II2
                .NumeroDeApunte = NumeroDeApuntes
                .FechaContable = FechaFactura
                .Cuenta = ConfiguracionLocales(Local).CuentaDiferenciasPorRedondeo
                .TituloCuenta = "Diferencias por redondeo"
                .Concepto = "Aj.Red." & ConceptoTotal
                If MySettings.AplicacionContable = AplicacionContable.Contaplus Or
                    MySettings.AplicacionContable = AplicacionContable.SaecData Then
                    .ImporteDebe = 0
                    .ImporteHaber = DiferenciasPorRedondeo
                End If
                If MySettings.AplicacionContable = AplicacionContable.Contasol Then
                    .ImporteDebe = 0
                    .ImporteHaber = DiferenciasPorRedondeo

                End If
                .BaseImponible = 0
                .TipoDeIva = ""
                .CuotaDeIva = 0
                .Serie = NombdeSerie
                .ContrapartidaDeIva = ""
                If MySettings.AplicacionContable = AplicacionContable.Contaplus Or
                    MySettings.AplicacionContable = AplicacionContable.SaecData Then
                    .Documento = Microsoft.VisualBasic.Right(DesdeNumero, 4).PadLeft(4, "0") & Microsoft.VisualBasic.Right(HastaNumero, 4).PadLeft(4, "0")
                End If
                If MySettings.AplicacionContable = AplicacionContable.Contasol Then
                    .Documento = Microsoft.VisualBasic.Right(DesdeNumero, 5).PadLeft(5, "0") & "-" & Microsoft.VisualBasic.Right(HastaNumero, 5).PadLeft(5, "0")
                End If
                .DesdeNumero = DesdeNumero
                .HastaNumero = HastaNumero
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

            Asientos.Add(apunte)

        End If
        NumeroLineasPago = 0
        For Numero = 0 To ConfiguracionLocales(Local).CountPaymentMethod
            ' A payment method needs a name, an account and a non-zero sum to produce lines;
            ' unmatched payments that were added to slot 1 follow slot 1's settings.
            If Formadepago(Numero).Name <> "" And Formadepago(Numero).SumAmount <> 0 And Formadepago(Numero).Account <> "" Then
                apunte = New Apuntes
                NumeroLineasPago += 1
                NumeroDeApuntes += 1
                With apunte
                    .Local = Local
                    .EmpresaContable = DEmpresa
                    .TipoDeApunte = Apuntes.TiposDeApunte.Cobro
                    .TipoDeOperacion = Apuntes.TiposDeOperacion.ResumenDeRectificativas
                    .NumeroDeAsiento = II2
                    .NumeroDeApunte = NumeroDeApuntes
                    .FechaContable = FechaFactura
                    .Cuenta = Formadepago(Numero).Account
                    .TituloCuenta = Formadepago(Numero).Name
                    .Concepto = "Dev. " & ConceptoTotal
                    .Lineapago = NumeroLineasPago
                    .NumeroLineasPago = NumeroDeLineasDePago
                    If MySettings.AplicacionContable = AplicacionContable.Contaplus Or
                        MySettings.AplicacionContable = AplicacionContable.SaecData Then
                        .ImporteDebe = 0
                        .ImporteHaber = -Formadepago(Numero).SumAmount
                    End If
                    If MySettings.AplicacionContable = AplicacionContable.Contasol Then
                        .ImporteDebe = Formadepago(Numero).SumAmount
                        .ImporteHaber = 0
                    End If
                    .BaseImponible = 0
                    .TipoDeIva = ""
                    .CuotaDeIva = 0
                    .Serie = NombdeSerie
                    .ContrapartidaDeIva = ""
                    If MySettings.AplicacionContable = AplicacionContable.Contaplus Or
                        MySettings.AplicacionContable = AplicacionContable.SaecData Then
                        .Documento = Microsoft.VisualBasic.Right(DesdeNumero, 4).PadLeft(4, "0") & Microsoft.VisualBasic.Right(HastaNumero, 4).PadLeft(4, "0")
                    End If
                    If MySettings.AplicacionContable = AplicacionContable.Contasol Then
                        .Documento = Microsoft.VisualBasic.Right(DesdeNumero, 5).PadLeft(5, "0") & "-" & Microsoft.VisualBasic.Right(HastaNumero, 5).PadLeft(5, "0")
                    End If
                    .DesdeNumero = DesdeNumero
                    .HastaNumero = HastaNumero
                    .Proyecto = Declaraciones.ConfiguracionLocales(Local).DepartamentoProyecto
                    .AccountCode = ConfiguracionLocales(Local).CuentaClientes
                    .FiscalName = ""
                    .Cif = ""
                    .Street = ""
                    .City = ""
                    .Region = ""
                    .ZipCode = ""
                    .DepartamentoProyecto = Declaraciones.ConfiguracionLocales(Local).DepartamentoProyecto
                    ' Only the payment type "Efectivo" marks the line as a cash collection.
                    If Formadepago(Numero).Type = "Efectivo" Then
                        .CobroEnMetalico = True
                    Else
                        .CobroEnMetalico = False
                    End If
                End With
                Asientos.Add(apunte)
            End If
        Next

        ' This second pass uses the same filter: each payment line gets a counterpart on the
        ' customer account, on the opposite side from the payment line.
        For Numero = 0 To ConfiguracionLocales(Local).CountPaymentMethod
            If Formadepago(Numero).Name <> "" And Formadepago(Numero).SumAmount <> 0 And Formadepago(Numero).Account <> "" Then
                apunte = New Apuntes
                NumeroDeApuntes += 1
                With apunte
                    .Local = Local
                    .EmpresaContable = DEmpresa
                    .TipoDeApunte = Apuntes.TiposDeApunte.ClienteCobro
                    .TipoDeOperacion = Apuntes.TiposDeOperacion.ResumenDeRectificativas
                    .NumeroDeAsiento = II2
                    .NumeroDeApunte = NumeroDeApuntes
                    .FechaContable = FechaFactura
                    .Cuenta = Declaraciones.ConfiguracionLocales(Local).CuentaClientes
                    .TituloCuenta = "Contados " & Declaraciones.ConfiguracionLocales(Local).NombreDelLocal
                    .Concepto = "Dev. " & Formadepago(Numero).Name & ConceptoTotal
                    ' Lineapago here is the final count from the previous loop, so it is the same
                    ' on every counterpart line.
                    .Lineapago = NumeroLineasPago
                    .NumeroLineasPago = NumeroDeLineasDePago
                    If MySettings.AplicacionContable = AplicacionContable.Contaplus Or
                        MySettings.AplicacionContable = AplicacionContable.SaecData Then
                        .ImporteDebe = -Formadepago(Numero).SumAmount
                        .ImporteHaber = 0
                    End If
                    If MySettings.AplicacionContable = AplicacionContable.Contasol Then
                        .ImporteDebe = 0
                        .ImporteHaber = Formadepago(Numero).SumAmount
                    End If
                    .BaseImponible = 0
                    .TipoDeIva = ""
                    .CuotaDeIva = 0
                    .Serie = NombdeSerie
                    .ContrapartidaDeIva = ""
                    If MySettings.AplicacionContable = AplicacionContable.Contaplus Or
                        MySettings.AplicacionContable = AplicacionContable.SaecData Then
                        .Documento = Microsoft.VisualBasic.Right(DesdeNumero, 4).PadLeft(4, "0") & Microsoft.VisualBasic.Right(HastaNumero, 4).PadLeft(4, "0")
                    End If
                    If MySettings.AplicacionContable = AplicacionContable.Contasol Then
                        .Documento = Microsoft.VisualBasic.Right(DesdeNumero, 5).PadLeft(5, "0") & "-" & Microsoft.VisualBasic.Right(HastaNumero, 5).PadLeft(5, "0")
                    End If
                    .DesdeNumero = DesdeNumero
                    .HastaNumero = HastaNumero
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
                Asientos.Add(apunte)
            End If
        Next

        ' The whole group uses one entry number; advancing it through the ByRef parameter lets the
        ' caller start the next entry at the following number.
        II2 += 1
        NumeroAsientoInicial = II2

        Return True

    End Function

End Class

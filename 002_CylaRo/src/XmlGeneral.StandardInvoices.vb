' Reads an invoice exchange XML file and turns each standard invoice of one local into a balanced
' accounting entry, made of Apuntes lines appended to the shared Asientos collection. For every
' matching Invoice node it first resolves the customer account. It then adds up VAT totals by
' rate, payment totals by method and the net amount by point of sale, in per-invoice tables loaded
' from ConfiguracionLocales(Local). Lines are then emitted in a fixed order: customer debit, sales
' credits, VAT credits, an optional rounding line, payment debits and the matching customer
' credits. All lines of one invoice share one entry number, taken from NumeroAsientoInicial and
' advanced after each posted invoice, so the caller gets the next free number back through that
' ByRef argument.
Imports System.Xml
Imports MySql.Data.MySqlClient
Imports SpreadsheetLight

Partial Public Class XmlGeneral


    ''' <summary>
    ''' Returns False only when the file has no //Invoices/Invoice nodes, and True otherwise, even
    ''' when no invoice passes the type and local filter. Local indexes ConfiguracionLocales and so
    ''' selects every account, table and department used. A missing mandatory attribute makes
    ''' GetNamedItem return Nothing, and reading its Value then throws; outside the DocumentType and
    ''' payment Try blocks that exception reaches the caller.
    ''' </summary>
    Public Function XML_StandardInvoices(ByVal Fichero As String, ByRef NumeroAsientoInicial As Integer, ByVal Local As Integer) As Boolean
        'Carga las facturas del fichero de intercambio
        Dim Facturas As XmlNodeList
        Dim Impuestos As XmlNodeList
        Dim Pagos As XmlNodeList
        Dim Ivas As XmlNode
        Dim Impuesto As XmlNode
        Dim Pago As XmlNode
        Dim ClienteXML As XmlNode
        ' These sizes from Declaraciones are only initial; each invoice resizes the arrays from
        ' the local's configuration.
        Dim FormasDePago(Declaraciones.NumeroDeFormasDePago - 1) As Declaraciones.PaymentMethod
        Dim Ivas_local(Declaraciones.NumeroDeTiposDeIva - 1) As Declaraciones.Tax
        Dim Tpvs_local(Declaraciones.NumeroDeTpvs - 1) As Declaraciones.Pos
        ' Running total of the net amounts of every invoice posted in this call.
        Dim ImporteFacturas As Double

        Dim Contador As Integer
        Dim Ceros As Integer
        Dim ContadorD As Integer
        Dim PrimeraFacturaLeida As Boolean

        Dim SerieDeVenta As String
        Dim Serie As String
        Dim Cuenta As String

        Dim numfact As Integer
        Dim Fecha As String
        Dim FechaC As String
        Dim ImporteIvaFactura As Decimal
        Dim BaseIvaFactura As Decimal
        Dim AcumuladoBaseIva As Decimal
        Dim AcumuladoCuotaIva As Decimal
        Dim Diferencia As Decimal
        Dim ImporteBrutoIva, BaseIva, CuotaIva As Decimal
        Dim PorcentajeIva As Double
        Dim PorcentajeRecargoDeEquivalencia As Double
        Dim PosicionDeTablaIva As Integer
        Dim Importe As Double
        Dim PuntoDeVenta As Integer
        Dim PosicionDeTablaPuntoVenta As Integer
        Dim FormaDePagoId As Integer
        Dim PosicionDeTablaFormaPago As Integer
        Dim CountPaymentMethod As Integer
        Dim NumeroApunte As Integer
        Dim sumagrossamount As Decimal
        Dim SumaBases As Decimal
        Dim SumaImportes, ImporteFacturaCliente, Totalizacion As Decimal
        Dim LienasDeIva As Integer
        Dim LineasDePago As Integer
        Dim ContIva As Integer
        Dim ContPagos As Integer
        Dim IdLocal, IdLocalAsiento As Integer
        Dim varios_iva As Boolean
        Dim CuentaGenerica As Boolean
        Dim CuotaCalculada As Decimal
        Dim SumaBasesVenta, SumaIvaVenta, Decrecimiento, DiferenciaRedondeo As Decimal
        Dim EmpresaContable As String = ""
        '
        ' Verificamos si el archivo está vacío
        Dim xmlArchivo As New XmlDocument
        ' Load throws for a missing file or malformed XML, and nothing here catches it.
        xmlArchivo.Load(Fichero)
        ' The // axis finds Invoices/Invoice at any depth in the document, in document order,
        ' which is the order in which entry numbers are assigned.
        Facturas = xmlArchivo.SelectNodes("//Invoices/Invoice")

        Dim CodigoCuenta As String
        If Facturas.Count = 0 Then
            XML_StandardInvoices = False
        Else
            ContPagos = 1
            PrimeraFacturaLeida = False
            Contador = 1
            ' ContadorD is the entry number shared by every line of the current invoice.
            ContadorD = NumeroAsientoInicial
            For Each Factura As XmlNode In Facturas

                ' Vaciamos las tablas de ivas y liquidamos para iniciar un nuevo Asiento
                ReDim Ivas_local(ConfiguracionLocales(Local).NumeroDeCuentasDeIva)
                ' ReDim to N gives indices 0..N, so the table holds N+1 slots; Array.Copy then
                ' loads as many elements as the configured array has, so that array must not be
                ' longer than N+1.
                Array.Copy(ConfiguracionLocales(Local).CuentasDeIva, Ivas_local, ConfiguracionLocales(Local).CuentasDeIva.Length)
                ReDim FormasDePago(ConfiguracionLocales(Local).CountPaymentMethod)
                Array.Copy(ConfiguracionLocales(Local).PaymentMethod, FormasDePago, ConfiguracionLocales(Local).PaymentMethod.Length)
                ReDim Tpvs_local(ConfiguracionLocales(Local).NumeroDeTpvs)
                Array.Copy(ConfiguracionLocales(Local).Tpvs, Tpvs_local, ConfiguracionLocales(Local).Tpvs.Length)
                ' Serie is mandatory; it becomes the series and part of every line's concept text.
                SerieDeVenta = Factura.Attributes.GetNamedItem("Serie").Value
                Dim tipoFactura As String = ""
                ' When DocumentType is absent, GetNamedItem returns Nothing and reading Value
                ' throws, so the catch falls back to deriving the type from the series through
                ' AccesoSql.
                Try
                    tipoFactura = Factura.Attributes.GetNamedItem("DocumentType").Value
                Catch ex As Exception
                    tipoFactura = AccesoSql.ObtenerTipoDeDocumento(SerieDeVenta)
                End Try

                ' numfact is an Integer, so the implicit conversion of the Number attribute throws
                ' when it is not an integral number.
                numfact = Factura.Attributes.GetNamedItem("Number").Value
                Dim PrimerNumeroDeFactura As String
                If PrimeraFacturaLeida = False Then
                    PrimeraFacturaLeida = True
                    PrimerNumeroDeFactura = numfact
                End If
                ' BusinessDay is parsed by CDate under the current culture; Fecha, in yyyyMMdd
                ' form, is the posting date of every line of this entry.
                Dim FechaNegocio As String = Factura.Attributes.GetNamedItem("BusinessDay").Value
                Fecha = CDate(FechaNegocio).ToString("yyyyMMdd")
                FechaC = CDate(FechaNegocio).ToString("dd-MM-yy")
                ' The Workplace Id decides whether the invoice belongs to this local; the same
                ' variable is later overwritten by each payment's PosId.
                PuntoDeVenta = Factura.SelectSingleNode("Workplace").Attributes.GetNamedItem("Id").Value
                IdLocalAsiento = ConfiguracionLocales(Local).IdLocal
                EmpresaContable = ConfiguracionEmpresas(ConfiguracionLocales(Local).IndiceEmpresa).IdEmpresa
                ' Invoices of another type or another local are skipped entirely and use no entry
                ' number. VB And evaluates both comparisons.
                If tipoFactura = "StandardInvoice" And IdLocalAsiento = PuntoDeVenta Then

                    Serie = SerieDeVenta
                    ' A fresh Clientes object per invoice keeps one invoice's customer sums out of
                    ' the next one.
                    Dim Cliente As Clientes = New Clientes
                    ClienteXML = Factura.SelectSingleNode("Customer")
                    Cliente.Id = ClienteXML.Attributes.GetNamedItem("Id").Value
                    ' Name, CIF and address parts are upper-cased, while Id and ZipCode are kept
                    ' as given; each of these attributes must exist or the Value access throws.
                    Cliente.FiscalName = ClienteXML.Attributes.GetNamedItem("FiscalName").Value.ToUpper()
                    Cliente.Cif = ClienteXML.Attributes.GetNamedItem("Cif").Value.ToUpper()
                    Cliente.Street = ClienteXML.Attributes.GetNamedItem("Street").Value.ToUpper()
                    Cliente.City = ClienteXML.Attributes.GetNamedItem("City").Value.ToUpper()
                    Cliente.Region = ClienteXML.Attributes.GetNamedItem("Region").Value.ToUpper()
                    Cliente.ZipCode = ClienteXML.Attributes.GetNamedItem("ZipCode").Value
                    Cliente.ApplySurcharge = ClienteXML.Attributes.GetNamedItem("ApplySurcharge").Value

                    'Determina el código de cuenta del cliente
                    If ConfiguracionLocales(Local).ModoCuentaGenerica = True Then
                        Cliente.AccountCode = ConfiguracionLocales(Local).CuentaGenerica
                    Else
                        Cliente.AccountCode = ""
                        ' AccountCode is optional: when it is absent the code stays empty and a
                        ' generated account is used below.
                        If Not (IsNothing(ClienteXML.Attributes.GetNamedItem("AccountCode"))) Then
                            Cliente.AccountCode = ClienteXML.Attributes.GetNamedItem("AccountCode").Value
                        End If
                        If Cliente.AccountCode <> "" Then
                            ' Val reads only leading numeric characters, so a code such as "ABC"
                            ' gives 0 and is replaced by a generated one. Contains looks for "43"
                            ' anywhere in the string, not only as a prefix. VB Or evaluates both
                            ' tests.
                            If Val(Cliente.AccountCode) = 0 Or Not (Cliente.AccountCode.Contains("43")) Then
                                Dim PrefijoNumerico As Double = Val(ConfiguracionLocales(Local).PrefijoCuentaClientes)
                                Dim pref As Integer = PrefijoNumerico.ToString.Length()
                                ' The generated account is built from the local id, the local's
                                ' customer prefix, the number of digits of the company's chart of
                                ' accounts and the customer id.
                                CodigoCuenta = GeneraCuentaContable(ConfiguracionLocales(Local).IdLocal, ConfiguracionLocales(Local).PrefijoCuentaClientes, ConfiguracionEmpresas(ConfiguracionLocales(Local).IndiceEmpresa).DigitosPlanContable, Cliente.Id)
                                Cliente.AccountCode = CodigoCuenta
                            End If
                        Else
                            ' Same generation as above, used when the XML gives no account code.
                            Dim PrefijoNumerico As Double = Val(ConfiguracionLocales(Local).PrefijoCuentaClientes)
                            Dim pref As Integer = PrefijoNumerico.ToString.Length()
                            CodigoCuenta = GeneraCuentaContable(ConfiguracionLocales(Local).IdLocal, ConfiguracionLocales(Local).PrefijoCuentaClientes, ConfiguracionEmpresas(ConfiguracionLocales(Local).IndiceEmpresa).DigitosPlanContable, Cliente.Id)
                            Cliente.AccountCode = CodigoCuenta
                        End If
                    End If

                    Dim Totalesxml As XmlNode = Factura.SelectSingleNode("Totals")
                    ' The implicit string-to-Decimal conversion follows the current culture, so
                    ' replacing "." with "," lets a value like "121.00" parse where the comma is
                    ' the decimal separator.
                    ImporteFacturaCliente = Totalesxml.Attributes.GetNamedItem("GrossAmount").Value.Replace(".", ",")
                    BaseIvaFactura = Totalesxml.Attributes.GetNamedItem("NetAmount").Value.Replace(".", ",")
                    ImporteIvaFactura = Totalesxml.Attributes.GetNamedItem("VatAmount").Value.Replace(".", ",")
                    ' These per-rate Tax nodes feed the VAT table, while the customer line uses
                    ' the invoice-level Totals read just above.
                    Impuestos = Factura.SelectNodes("Totals/Taxes/Tax")
                    ' With more than one Tax node, every line of the entry is tagged
                    ' FacturaConVariosIvas instead of OperacionHabitual.
                    If Impuestos.Count > 1 Then
                        varios_iva = True
                    Else
                        varios_iva = False
                    End If
                    ' Analizamos los totales por Tasa de Iva
                    For Each Impuesto In Impuestos
                        If Not (IsNothing(Impuesto)) Then
                            ImporteBrutoIva = Impuesto.Attributes.GetNamedItem("GrossAmount").Value.Replace(".", ",")
                            PorcentajeIva = CDbl(Impuesto.Attributes.GetNamedItem("VatRate").Value.Replace(".", ","))
                            BaseIva = Impuesto.Attributes.GetNamedItem("NetAmount").Value.Replace(".", ",")
                            CuotaIva = Impuesto.Attributes.GetNamedItem("VatAmount").Value.Replace(".", ",")
                            'Averiguamos el número de la cuenta de iva (redondeado: 0.07 * 100 no da 7 exacto)
                            PorcentajeIva = Math.Round(PorcentajeIva * 100, 2)
                            PosicionDeTablaIva = -1

                            ' Linear search by exact equality between the rounded rate and Type;
                            ' the first match wins.
                            For iv = 0 To ConfiguracionLocales(Local).NumeroDeCuentasDeIva - 1
                                If Ivas_local(iv).Type = PorcentajeIva Then
                                    PosicionDeTablaIva = iv
                                    Exit For
                                End If
                            Next
                            ' An unknown rate is logged and its amounts are still added to table
                            ' position 1, so they are posted under that slot's account and rate.
                            If PosicionDeTablaIva = -1 Then
                                LineaLog("La tabla de Ivas no se corresponde con la definida en el enlace")
                                PosicionDeTablaIva = 1
                            End If
                            ' Amounts add up by rate, so two Tax nodes with the same rate become a
                            ' single VAT line.
                            Ivas_local(PosicionDeTablaIva).SumGrossAmount += Convert.ToDouble(ImporteBrutoIva)
                            Ivas_local(PosicionDeTablaIva).sumNetAmount += Convert.ToDouble(BaseIva)
                            Ivas_local(PosicionDeTablaIva).SumVatAmount += Convert.ToDouble(CuotaIva)
                        End If

                    Next

                    Pagos = Factura.SelectNodes("Payments/Payment")
                    ' Sin pagos, la factura va al primer terminal.
                    PosicionDeTablaPuntoVenta = 0
                    Try
                        ' When there are payments, the point-of-sale position ends up as that of
                        ' the last payment's PosId, because every iteration overwrites it.
                        For Each Pago In Pagos

                            If Pago Is Nothing Then Exit For
                            FormaDePagoId = Pago.Attributes.GetNamedItem("MethodId").Value
                            Importe = Pago.Attributes.GetNamedItem("Amount").Value.Replace(".", ",")
                            PosicionDeTablaFormaPago = -1
                            ' The loop runs up to CountPaymentMethod inclusive, which matches the
                            ' upper bound given to FormasDePago by its ReDim.
                            For fp = 0 To ConfiguracionLocales(Local).CountPaymentMethod
                                If FormasDePago(fp).Id = FormaDePagoId Then
                                    PosicionDeTablaFormaPago = fp
                                    Exit For
                                End If
                            Next
                            ' Una forma de pago que no está en el enlace se registra y se anota en
                            ' la posición 1.
                            If PosicionDeTablaFormaPago = -1 Then
                                LineaLog("La tabla de formas de pago no se corresponde con la definida en el enlace para las ventas")
                                PosicionDeTablaFormaPago = 1
                            End If
                            ' Several payments with the same method add up into one slot, so they
                            ' give a single collection line.
                            FormasDePago(PosicionDeTablaFormaPago).SumAmount += Importe
                            PuntoDeVenta = Pago.Attributes.GetNamedItem("PosId").Value
                            PosicionDeTablaPuntoVenta = -1
                            ' The search runs over the configured Tpvs array; its indices match
                            ' Tpvs_local because the local table was copied from that array.
                            For IndiceTpv = 0 To ConfiguracionLocales(Local).NumeroDeTpvs - 1
                                If ConfiguracionLocales(Local).Tpvs(IndiceTpv).Id = PuntoDeVenta Then
                                    PosicionDeTablaPuntoVenta = IndiceTpv
                                    Exit For
                                End If
                            Next
                            ' An unknown PosId is logged and the sales amount goes to position 1.
                            If PosicionDeTablaPuntoVenta = -1 Then
                                LineaLog("La tabla de Puntos de venta no se corresponde con la definida en el enlace")
                                PosicionDeTablaPuntoVenta = 1
                            End If
                        Next
                    Catch ex As Exception
                        MsgBox(ex.ToString, , "Error al Contabilizar el documento")
                        Errores_Log(ex.ToString & " Documento: " & SerieDeVenta & "-" & numfact)
                    End Try

                    ImporteFacturas += Convert.ToDouble(BaseIvaFactura)

                    ' The point of sale receives the net amount, not the gross. SumStandardInvoice
                    ' decides below whether a sales line is written, and SumAmmount supplies its
                    ' amount.
                    Tpvs_local(PosicionDeTablaPuntoVenta).SumAmmount += Convert.ToDouble(BaseIvaFactura)
                    Tpvs_local(PosicionDeTablaPuntoVenta).SumStandardInvoice += Convert.ToDouble(BaseIvaFactura)
                    'Acumulados a memoria por tipo de documento
                    ' Carga el apunte del cliente
                    Cliente.Id = 0
                    Cliente.Tax = 0
                    ' The customer totals come from the invoice-level Totals, so the customer
                    ' debit is the invoice gross amount.
                    Cliente.SumGrossAmount += Convert.ToDouble(ImporteFacturaCliente)
                    Cliente.SumNetAmount += Convert.ToDouble(BaseIvaFactura)
                    Cliente.SumVatAmount += Convert.ToDouble(ImporteIvaFactura)

                    Dim nlineaiva As Integer = 0
                    ' nlineaiva is stored as NumeroLineasIva on every VAT line of this entry.
                    For li = 0 To ConfiguracionLocales(Local).NumeroDeCuentasDeIva - 1
                        If Not IsNothing(Ivas_local(li).SumGrossAmount) Then
                            nlineaiva += 1
                        End If
                    Next

                    Dim NumeroLineasPago As Integer = 0
                    ' NumeroLineasPago is stored on every payment and customer-collection line of
                    ' this entry.
                    For li = 0 To ConfiguracionLocales(Local).CountPaymentMethod
                        If Not IsNothing(FormasDePago(li).SumAmount) Then
                            NumeroLineasPago += 1
                        End If
                    Next

                    Dim Apunte As New Apuntes
                    NumeroApunte = 1
                    With Apunte
                        .Local = Local
                        .EmpresaContable = EmpresaContable
                        .TipoDeApunte = Apuntes.TiposDeApunte.Cliente
                        If varios_iva Then .TipoDeOperacion = Apuntes.TiposDeOperacion.FacturaConVariosIvas Else .TipoDeOperacion = Apuntes.TiposDeOperacion.OperacionHabitual
                        .NumeroDeAsiento = ContadorD
                        .NumeroDeApunte = NumeroApunte
                        .FechaContable = Fecha
                        .Cuenta = Cliente.AccountCode
                        .TituloCuenta = Cliente.FiscalName
                        .Concepto = "N/Fact. nº: " & SerieDeVenta & "/" & numfact
                        .ImporteDebe = Cliente.SumGrossAmount
                        .ImporteHaber = 0
                        .BaseImponible = 0
                        .TipoDeIva = ""
                        .CuotaDeIva = 0
                        .Serie = SerieDeVenta
                        .ContrapartidaDeIva = ""
                        .DesdeNumero = 0
                        .HastaNumero = 0
                        .Documento = numfact
                        .Proyecto = ConfiguracionLocales(Local).DepartamentoProyecto
                        .AccountCode = Cliente.AccountCode
                        .FiscalName = Cliente.FiscalName
                        .Cif = Cliente.Cif
                        .Street = Cliente.Street
                        .City = Cliente.City
                        .Region = Cliente.Region
                        .ZipCode = Cliente.ZipCode
                        .DepartamentoProyecto = ConfiguracionLocales(Local).DepartamentoProyecto
                    End With
                    Asientos.Add(Apunte)

                    'Carga los acumulados del Punto de venta
                    Totalizacion = Cliente.SumGrossAmount
                    SumaBasesVenta = 0
                    For IndiceTpv = 0 To ConfiguracionLocales(Local).NumeroDeTpvs - 1
                        ' Only named points of sale that received this invoice's net amount
                        ' produce a sales credit line.
                        If Tpvs_local(IndiceTpv).Name <> "" And Tpvs_local(IndiceTpv).SumStandardInvoice <> 0 Then
                            Apunte = New Apuntes
                            NumeroApunte += 1
                            With Apunte
                                .Local = Local
                                .EmpresaContable = EmpresaContable
                                .TipoDeApunte = Apuntes.TiposDeApunte.Ventas
                                If varios_iva Then .TipoDeOperacion = Apuntes.TiposDeOperacion.FacturaConVariosIvas Else .TipoDeOperacion = Apuntes.TiposDeOperacion.OperacionHabitual
                                .NumeroDeAsiento = ContadorD
                                .NumeroDeApunte = NumeroApunte
                                .FechaContable = Fecha
                                ' The sales account is the prefix of the local's series at index 1
                                ' followed by the point-of-sale suffix, whatever the invoice's own
                                ' series is.
                                .Cuenta = ConfiguracionLocales(Local).Series(1).Prefix & Tpvs_local(IndiceTpv).Suffix
                                .TituloCuenta = "Vtas. " & Tpvs_local(IndiceTpv).Name
                                .Concepto = "N/Fac.Nº: " & SerieDeVenta & "/" & numfact
                                .ImporteDebe = 0
                                .ImporteHaber = Tpvs_local(IndiceTpv).SumAmmount
                                .BaseImponible = 0
                                .TipoDeIva = ""
                                .CuotaDeIva = 0
                                .Serie = SerieDeVenta
                                .ContrapartidaDeIva = ""
                                .Documento = numfact
                                .DesdeNumero = numfact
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
                            End With
                            Asientos.Add(Apunte)
                            ' SumaBasesVenta collects the sales credits for the rounding check
                            ' below.
                            SumaBasesVenta = SumaBasesVenta + Tpvs_local(IndiceTpv).SumAmmount
                        End If
                    Next
                    SumaIvaVenta = 0
                    Ceros = 0
                    ' Carga los acumulados de Iva
                    For PorcentajeIva = 0 To ConfiguracionLocales(Local).NumeroDeCuentasDeIva - 1
                        If Ivas_local(PorcentajeIva).Name <> "" And Ivas_local(PorcentajeIva).SumGrossAmount <> 0 Then
                            Dim Base As Decimal
                            Dim Cuota As Decimal

                            ' VAT is recomputed from the gross amount: gross 121.00 at Type 21
                            ' gives 121.00 / 121 × 21 = 21.00.
                            CuotaCalculada = Math.Round(Ivas_local(PorcentajeIva).SumGrossAmount / (100 + Ivas_local(PorcentajeIva).Type) * Ivas_local(PorcentajeIva).Type, 2)
                            Diferencia = Math.Round(CuotaCalculada - Ivas_local(PorcentajeIva).SumVatAmount, 2)
                            ' And binds tighter than Or, so the recalculated amount replaces the
                            ' XML amount only when RecalcularIva is set and the gap is at least
                            ' 0.04 either way; for example, a calculated 21.00 against 20.95 gives
                            ' 0.05, so 21.00 is used.
                            If ConfiguracionLocales(Local).RecalcularIva And Diferencia >= 0.04 Or ConfiguracionLocales(Local).RecalcularIva And Diferencia <= -0.04 Then
                                Cuota = CuotaCalculada
                            Else
                                Cuota = Ivas_local(PorcentajeIva).SumVatAmount
                            End If

                            Ceros += 1
                            Apunte = New Apuntes
                            NumeroApunte += 1
                            With Apunte
                                .Local = Local
                                .EmpresaContable = EmpresaContable
                                .TipoDeApunte = Apuntes.TiposDeApunte.IvaVentas
                                If varios_iva Then .TipoDeOperacion = Apuntes.TiposDeOperacion.FacturaConVariosIvas Else .TipoDeOperacion = Apuntes.TiposDeOperacion.OperacionHabitual
                                .NumeroDeAsiento = ContadorD
                                .NumeroDeApunte = NumeroApunte
                                .FechaContable = Fecha
                                .Cuenta = Ivas_local(PorcentajeIva).Account
                                .TituloCuenta = "H.P. Iva Repercutido " & Ivas_local(PorcentajeIva).Type
                                .Concepto = "N/Fac.Nº: " & SerieDeVenta & "/" & numfact
                                .ImporteDebe = 0
                                .ImporteHaber = Cuota
                                ' The taxable base stays the summed NetAmount from the XML, even
                                ' when the amount has been recalculated.
                                .BaseImponible = Ivas_local(PorcentajeIva).sumNetAmount
                                .LineaIva = Ceros
                                .NumeroLineasIva = nlineaiva
                                .TipoDeIva = Ivas_local(PorcentajeIva).Type
                                .CuotaDeIva = Cuota
                                .Serie = SerieDeVenta
                                ' The customer account is recorded as the VAT counterpart so the
                                ' VAT line can be tied to the customer debit.
                                .ContrapartidaDeIva = Cliente.AccountCode
                                .Documento = numfact
                                .DesdeNumero = numfact
                                .HastaNumero = 0
                                .Proyecto = ConfiguracionLocales(Local).DepartamentoProyecto
                                .AccountCode = Cliente.AccountCode
                                .FiscalName = Cliente.FiscalName
                                .Cif = Cliente.Cif
                                .Street = Cliente.Street
                                .City = Cliente.City
                                .Region = Cliente.Region
                                .ZipCode = Cliente.ZipCode
                                .DepartamentoProyecto = ConfiguracionLocales(Local).DepartamentoProyecto

                            End With
                            Asientos.Add(Apunte)
                            ' SumaIvaVenta collects the VAT actually credited, recalculated or
                            ' not, for the rounding check.
                            SumaIvaVenta = SumaIvaVenta + Cuota
                        End If
                    Next
                    ' The rounding line absorbs any gap between debit and credits, e.g. gross
                    ' 121.00 minus sales 100.00 minus VAT 21.01 gives -0.01.
                    DiferenciaRedondeo = Totalizacion - SumaBasesVenta - SumaIvaVenta
                    If DiferenciaRedondeo <> 0 Then
                        Apunte = New Apuntes
                        NumeroApunte += 1
                        With Apunte
                            .Local = Local
                            .EmpresaContable = EmpresaContable
                            .TipoDeApunte = Apuntes.TiposDeApunte.Redondeo
                            If varios_iva Then .TipoDeOperacion = Apuntes.TiposDeOperacion.FacturaConVariosIvas Else .TipoDeOperacion = Apuntes.TiposDeOperacion.OperacionHabitual
                            .NumeroDeAsiento = ContadorD
                            .NumeroDeApunte = NumeroApunte
                            .FechaContable = Fecha
                            .Cuenta = ConfiguracionLocales(Local).CuentaDiferenciasPorRedondeo
                            .TituloCuenta = "Diferencias por redondeo"
                            .Concepto = "Aj.Red. N/Fac.Nº: " & SerieDeVenta & "/" & numfact
                            .ImporteDebe = 0
                            ' The rounding amount goes to the credit side with its sign, so a
                            ' negative gap is posted as a negative credit.
                            .ImporteHaber = DiferenciaRedondeo
                            .BaseImponible = 0
                            .TipoDeIva = ""
                            .CuotaDeIva = 0
                            .Serie = SerieDeVenta
                            .ContrapartidaDeIva = ""
                            .Documento = numfact
                            .DesdeNumero = numfact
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
                        End With
                        Asientos.Add(Apunte)
                    End If
                    LineasDePago = 0
                    ' Payment debits are written only for methods with a name, a non-zero total
                    ' and an account; the rest stay in the table unposted.
                    For IndiceFormaPago = 0 To ConfiguracionLocales(Local).CountPaymentMethod
                        If FormasDePago(IndiceFormaPago).Name <> "" And FormasDePago(IndiceFormaPago).SumAmount <> 0 And FormasDePago(IndiceFormaPago).Account <> "" Then
                            ' LineasDePago gives each collection line its position among the
                            ' emitted payment lines.
                            LineasDePago += 1
                            Apunte = New Apuntes
                            NumeroApunte += 1
                            With Apunte
                                .Local = Local
                                .EmpresaContable = EmpresaContable
                                .TipoDeApunte = Apuntes.TiposDeApunte.Cobro
                                If varios_iva Then .TipoDeOperacion = Apuntes.TiposDeOperacion.FacturaConVariosIvas Else .TipoDeOperacion = Apuntes.TiposDeOperacion.OperacionHabitual
                                .NumeroDeAsiento = ContadorD
                                .NumeroDeApunte = NumeroApunte
                                .FechaContable = Fecha
                                .Cuenta = FormasDePago(IndiceFormaPago).Account
                                .TituloCuenta = FormasDePago(IndiceFormaPago).Name
                                .Concepto = "Cobro N/Fac.Nº: " & SerieDeVenta & "/" & numfact
                                .ImporteDebe = FormasDePago(IndiceFormaPago).SumAmount
                                .Lineapago = LineasDePago
                                .NumeroLineasPago = NumeroLineasPago
                                .ImporteHaber = 0
                                .BaseImponible = 0
                                .TipoDeIva = ""
                                .CuotaDeIva = 0
                                .Serie = SerieDeVenta
                                .ContrapartidaDeIva = ""
                                .Documento = numfact
                                .DesdeNumero = numfact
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
                                ' Payment methods of type "Efectivo" mark the line as a cash
                                ' collection.
                                If FormasDePago(IndiceFormaPago).Type = "Efectivo" Then .CobroEnMetalico = True Else .CobroEnMetalico = False

                            End With
                            Asientos.Add(Apunte)
                        End If
                    Next

                    ' This loop uses the same filter as the one above, so each payment debit gets
                    ' a matching customer credit for the same amount; these credits all carry the
                    ' final LineasDePago count.
                    For IndiceFormaPago = 0 To ConfiguracionLocales(Local).CountPaymentMethod
                        If FormasDePago(IndiceFormaPago).Name <> "" And FormasDePago(IndiceFormaPago).SumAmount <> 0 And FormasDePago(IndiceFormaPago).Account <> "" Then
                            Apunte = New Apuntes
                            NumeroApunte += 1
                            With Apunte
                                .Local = Local
                                .EmpresaContable = EmpresaContable
                                .TipoDeApunte = Apuntes.TiposDeApunte.ClienteCobro
                                If varios_iva Then .TipoDeOperacion = Apuntes.TiposDeOperacion.FacturaConVariosIvas Else .TipoDeOperacion = Apuntes.TiposDeOperacion.OperacionHabitual
                                .NumeroDeAsiento = ContadorD
                                .NumeroDeApunte = NumeroApunte
                                .FechaContable = Fecha
                                .Cuenta = Cliente.AccountCode
                                .TituloCuenta = Cliente.FiscalName
                                .Concepto = "Cobro N/Fac.Nº: " & SerieDeVenta & "/" & numfact
                                .Lineapago = LineasDePago
                                .NumeroLineasPago = NumeroLineasPago
                                .ImporteDebe = 0
                                .ImporteHaber = FormasDePago(IndiceFormaPago).SumAmount
                                .BaseImponible = 0
                                .TipoDeIva = ""
                                .CuotaDeIva = 0
                                .Serie = SerieDeVenta
                                .ContrapartidaDeIva = ""
                                .Documento = numfact
                                .DesdeNumero = numfact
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
                            End With

                            Asientos.Add(Apunte)
                        End If
                    Next
                    ' The entry number moves on only after an invoice has been posted, and the
                    ' ByRef argument is updated each time, so the caller holds the next free
                    ' number even if a later invoice throws.
                    ContadorD += 1
                    NumeroAsientoInicial = ContadorD
                End If
            Next
            ' True means the file had invoices, not that any of them was posted.
            XML_StandardInvoices = True
        End If

    End Function


End Class

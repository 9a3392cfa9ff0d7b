' Turns the refund invoices in one XML export into accounting entries for one configured local,
' and appends them to the shared Asientos list. XML_StandardRefunds walks every Invoice node and
' skips any whose type is not "StandardRefund" or whose Workplace Id differs from the local's
' IdLocal. For each refund it keeps, it rebuilds its working copies of the local's VAT and
' payment-method tables and a grid of Pos cells per TPV and VAT account, then sums the payment and
' tax nodes into them. It then emits one entry: a customer line, one VAT line per non-zero grid
' cell, and a pair of collection lines for each payment method used. Entry numbers start at
' NumeroAsientoInicial, which is advanced through ByRef so the caller can carry on numbering.
Imports System.Xml
Imports CylaRo.Libreria
Imports CylaRo.Declaraciones

Partial Public Class XmlA3con


    ''' <summary>
    ''' Local is an index into ConfiguracionLocales, not an IdLocal. The function returns False only
    ''' when the file holds no Invoice node, and True after the loop otherwise, even if no refund
    ''' matched. A missing required attribute makes GetNamedItem return Nothing, so .Value throws,
    ''' and nothing here catches it.
    ''' </summary>
    Public Function XML_StandardRefunds(Fichero As String, ByRef NumeroAsientoInicial As Integer,
                                 Local As Integer) As Boolean


        Dim FormasDePago(NumeroDeFormasDePago - 1) As PaymentMethod
        Dim Iva(NumeroDeTiposDeIva - 1) As Tax

        ' The grid's bounds come from NumeroDeTpvs and NumeroDeTiposDeIva, but the loops below use
        ' the local's own counts. Those counts must not exceed these bounds, or indexing Pos
        ' throws.
        Dim Pos(NumeroDeTpvs - 1, NumeroDeTiposDeIva - 1) As Pos


        XML_StandardRefunds = False


        Dim ArchivoXml2 As New XmlDocument()

        ' Load throws on a missing file or malformed XML; the exception leaves the function.
        ArchivoXml2.Load(Fichero)

        Dim nodos As XmlNodeList = ArchivoXml2.SelectNodes("//Invoices/Invoice")


        ' This is the only path that returns False.
        If nodos.Count = 0 Then
            Return False
        End If


        Dim SerieActual As String
        Dim Asiento As Apuntes
        Dim IdLocalDocumento As Integer
        Dim TipoDocumento As String = ""
        Dim IdEmpresa As String = ""
        Dim cliente As Clientes

        Dim PrimerDocumento As Boolean
        Dim PrimerNumeroDocumento As String
        Dim Numero As Integer
        Dim Serie As String
        Dim FechaContable As String
        Dim FechaEmision As String
        Dim IdLocal As Integer
        Dim i, j, k As Integer
        Dim TipoIva As Double
        Dim VatRate As Double
        Dim IdFormaPago As Integer
        Dim ImporteLineaPago As Double
        Dim IndiceMedioPago As Integer

        Dim LineaCuota As Integer
        Dim Grossamount As Decimal
        Dim NetAmount As Decimal
        Dim VatAmount As Decimal
        Dim IndiceTipoIva As Integer
        Dim OtrosPagos As Integer

        Dim MultiplesIvas As Boolean

        Dim SumaTotal, BaseImponibleTotal, CuotaIvaTotal As Decimal

        Dim PosId As Integer
        Dim IndicePuesto As Integer
        Dim PagosEnEfectivo As Integer

        Dim FechaDeRegistro As String
        Dim Documento As String
        Dim nodo As XmlNode, nodoCliente As XmlNode, nodosPagos As XmlNodeList, nodoPago As XmlNode
        Dim nododatosRelacionados As XmlNode, nodoImpuesto As XmlNode, nodosImpuestos As XmlNodeList
        Dim nodoTotales As XmlNode

        Dim ComparaL As Integer

        Dim Registro1 As String
        Dim Importe2 As Double
        Dim NumeroLineasPago As Integer
        Dim LineaPago As Integer
        Dim NumeroLineasIva As Integer
        Dim Linea As Integer
        Dim NumeroAsiento As Integer
        Dim CuentaContable As String
        Dim SumaBasesImponibles As Double


        PrimerDocumento = False
        Linea = 1
        ' Each kept refund gets this number, and it is bumped by one afterwards; skipped invoices
        ' use none.
        NumeroAsiento = NumeroAsientoInicial


        For Each nodo In nodos

            Serie = nodo.Attributes.GetNamedItem("Serie").Value

            ' If DocumentType is absent, .Value on Nothing throws, and the catch asks AccesoSql
            ' for the type that belongs to the series.
            Try
                TipoDocumento = nodo.Attributes.GetNamedItem("DocumentType").Value
            Catch ex As Exception
                TipoDocumento = AccesoSql.ObtenerTipoDeDocumento(Serie)
            End Try


            ' The attribute text is converted implicitly to Integer, so a non-numeric Number
            ' throws InvalidCastException.
            Numero = nodo.Attributes.GetNamedItem("Number").Value
            If Not PrimerDocumento Then
                PrimerDocumento = True
                PrimerNumeroDocumento = Numero
            End If
            FechaEmision = nodo.Attributes.GetNamedItem("BusinessDay").Value

            ' CDate parses BusinessDay with the current culture. The entries carry it as yyyyMMdd.
            FechaContable = CDate(FechaEmision).ToString("yyyyMMdd")

            FechaDeRegistro = CDate(FechaEmision).ToString("dd-MM-yy")

            IdLocalDocumento = nodo.SelectSingleNode("Workplace").Attributes.GetNamedItem("Id").Value

            IdLocal = ConfiguracionLocales(Local).IdLocal

            IdEmpresa = ConfiguracionEmpresas(ConfiguracionLocales(Local).IndiceEmpresa).IdEmpresa


            ' ReDim takes an upper bound, so Iva holds NumeroDeCuentasDeIva + 1 elements. It is
            ' refilled from configuration for every invoice, before the type filter, so each
            ' refund starts from the configured values.
            ReDim Iva(ConfiguracionLocales(Local).NumeroDeCuentasDeIva)

            Array.Copy(ConfiguracionLocales(Local).CuentasDeIva, Iva, ConfiguracionLocales(Local).CuentasDeIva.Length)


            ' Sized to CountPaymentMethod + 1, which is why the searches and the line loops
            ' further down run from 0 to CountPaymentMethod inclusive.
            ReDim FormasDePago(ConfiguracionLocales(Local).CountPaymentMethod)

            Array.Copy(ConfiguracionLocales(Local).PaymentMethod, FormasDePago, ConfiguracionLocales(Local).PaymentMethod.Length)


            ' Resets every cell for this local: it copies the TPV's Id, Name and Suffix and the
            ' VAT account's type and accounts, and zeroes the amounts, so no totals carry over
            ' from the previous invoice.
            For j = 0 To ConfiguracionLocales(Local).NumeroDeTpvs - 1
                For k = 0 To ConfiguracionLocales(Local).NumeroDeCuentasDeIva - 1
                    Pos(j, k).Id = ConfiguracionLocales(Local).Tpvs(j).Id
                    Pos(j, k).Name = ConfiguracionLocales(Local).Tpvs(j).Name
                    Pos(j, k).TotalImporte = 0
                    Pos(j, k).BaseImponible = 0
                    Pos(j, k).TipoDeIva = ConfiguracionLocales(Local).CuentasDeIva(k).Type
                    Pos(j, k).CuotaDeIva = 0
                    Pos(j, k).CuentaDeIvaVentas = ConfiguracionLocales(Local).CuentasDeIva(k).Account
                    Pos(j, k).CuentaDeIvaCompras = ConfiguracionLocales(Local).CuentasDeIva(k).AccountForPurchase
                    Pos(j, k).Suffix = ConfiguracionLocales(Local).Tpvs(j).Suffix
                Next
            Next

            ' Only refunds from this local's workplace go on; everything else jumps to Final.
            If TipoDocumento = "StandardRefund" And IdLocal = IdLocalDocumento Then
                SerieActual = Serie

                cliente = New Clientes()

                nododatosRelacionados = nodo.SelectSingleNode("RelatedInvoice")

                If Not IsNothing(nododatosRelacionados) Then
                    Documento = nododatosRelacionados.Attributes.GetNamedItem("Serie").Value + "/" + nododatosRelacionados.Attributes.GetNamedItem("Number").Value

                End If

                nodoCliente = nodo.SelectSingleNode("Customer")

                ' A refund without a Customer node makes nodoCliente Nothing and throws here.
                cliente.Id = nodoCliente.Attributes.GetNamedItem("Id").Value
                cliente.FiscalName = nodoCliente.Attributes.GetNamedItem("FiscalName").Value.ToUpper()
                cliente.Cif = nodoCliente.Attributes.GetNamedItem("Cif").Value.ToUpper()

                cliente.Street = nodoCliente.Attributes.GetNamedItem("Street").Value.ToUpper()
                cliente.City = nodoCliente.Attributes.GetNamedItem("City").Value.ToUpper()
                cliente.Region = nodoCliente.Attributes.GetNamedItem("Region").Value.ToUpper()
                cliente.ZipCode = nodoCliente.Attributes.GetNamedItem("ZipCode").Value
                cliente.ApplySurcharge = nodoCliente.Attributes.GetNamedItem("ApplySurcharge").Value


                ' Account choice: in generic mode every refund posts to CuentaGenerica. Otherwise
                ' the received code is used when it passes the check below, and any other case
                ' builds one from the local's settings.
                If ConfiguracionLocales(Local).ModoCuentaGenerica Then
                    cliente.AccountCode = ConfiguracionLocales(Local).CuentaGenerica
                Else
                    cliente.AccountCode = ""

                    If Not IsNothing(nodoCliente.Attributes.GetNamedItem("AccountCode")) Then
                        cliente.AccountCode = nodoCliente.Attributes.GetNamedItem("AccountCode").Value
                    End If

                    If cliente.AccountCode <> "" Then
                        ' El código recibido se conserva sólo si Val da un número distinto de cero
                        ' y empieza por "43". Si no, la cuenta se hace con el prefijo del local, los
                        ' dígitos del plan y el Id del cliente.
                        If Val(cliente.AccountCode) = 0 Or Not cliente.AccountCode.StartsWith("43") Then


                            Importe2 = Val(ConfiguracionLocales(Local).PrefijoCuentaClientes)

                            Registro1 = Importe2.ToString()


                            ComparaL = Registro1.Length

                            ' Built from the local's IdLocal, its customer prefix, the company's
                            ' chart digit count and the customer's Id.
                            CuentaContable = GeneraCuentaContable(ConfiguracionLocales(Local).IdLocal, ConfiguracionLocales(Local).PrefijoCuentaClientes,
                                                                 ConfiguracionEmpresas(ConfiguracionLocales(Local).IndiceEmpresa).DigitosPlanContable, cliente.Id)

                            cliente.AccountCode = CuentaContable

                        End If
                    Else

                        ' With no AccountCode attribute, or an empty one, the account is always
                        ' generated the same way.
                        Importe2 = Val(ConfiguracionLocales(Local).PrefijoCuentaClientes)

                        Registro1 = Importe2.ToString()


                        ComparaL = Registro1.Length

                        CuentaContable = GeneraCuentaContable(ConfiguracionLocales(Local).IdLocal, ConfiguracionLocales(Local).PrefijoCuentaClientes,
                                                             ConfiguracionEmpresas(ConfiguracionLocales(Local).IndiceEmpresa).DigitosPlanContable, cliente.Id)


                        cliente.AccountCode = CuentaContable

                    End If

                End If

            Else
                GoTo Final
            End If


            nodoTotales = nodo.SelectSingleNode("Totals")

            ' The dot is swapped for a comma before the implicit String-to-Decimal conversion,
            ' which follows the current culture. Where the comma is the decimal separator,
            ' "121.50" becomes "121,50" and reads as 121.5.
            SumaTotal = nodoTotales.Attributes.GetNamedItem("GrossAmount").Value.Replace(".", ",")

            BaseImponibleTotal = nodoTotales.Attributes.GetNamedItem("NetAmount").Value.Replace(".", ",")

            CuotaIvaTotal = nodoTotales.Attributes.GetNamedItem("VatAmount").Value.Replace(".", ",")


            ' These cash fields are not declared in this method. They are reset here so that each
            ' refund reports only its own cash.
            ImporteEnMetalico = 0
            EnMetalico = False
            IndicePuesto = 0
            PagosEnEfectivo = 0
            OtrosPagos = 0

            nodosPagos = nodo.SelectNodes("Payments/Payment")
            For Each nodoPago In nodosPagos

                If IsNothing(nodoPago) Then
                    Exit For
                End If
                IdFormaPago = nodoPago.Attributes.GetNamedItem("MethodId").Value


                ImporteLineaPago = nodoPago.Attributes.GetNamedItem("Amount").Value.Replace(".", ",")


                IndiceMedioPago = -1
                ' The linear search over the payment-method copy matches on Id.
                For k = 0 To ConfiguracionLocales(Local).CountPaymentMethod
                    If FormasDePago(k).Id = IdFormaPago Then
                        IndiceMedioPago = k
                        Exit For
                    End If
                Next


                ' An unknown MethodId is logged and its amount is charged to the method at index
                ' 1, so the amount is never dropped.
                If IndiceMedioPago = -1 Then
                    LineaLog("La tabla de formas de pago no se corresponde con la definida en el enlace para las ventas")
                    IndiceMedioPago = 1
                End If

                ' Per-method totals for this refund; each later produces one Cobro/ClienteCobro
                ' pair.
                FormasDePago(IndiceMedioPago).SumAmount += ImporteLineaPago

                'comprobamos el tipo de pago 

                If (FormasDePago(IndiceMedioPago).Type = "Efectivo") Then

                    ImporteEnMetalico += ImporteLineaPago
                    PagosEnEfectivo += 1
                Else
                    OtrosPagos += 1
                End If


                ' IndicePuesto is overwritten on every payment, so the TPV of the last payment
                ' receives all of this refund's VAT amounts. With no payments it stays at 0 from
                ' the reset above.
                PosId = nodoPago.Attributes.GetNamedItem("PosId").Value

                IndicePuesto = -1
                For k = 0 To ConfiguracionLocales(Local).NumeroDeTpvs - 1
                    If ConfiguracionLocales(Local).Tpvs(k).Id = PosId Then
                        IndicePuesto = k
                        Exit For
                    End If
                Next


                ' An unknown PosId is logged and falls back to TPV index 1.
                If IndicePuesto = -1 Then
                    LineaLog("La tabla de Puntos de venta no se corresponde con la definida en el enlace")
                    IndicePuesto = 1
                End If

            Next


            ' Un cobro que no es en efectivo quita la marca; sólo cobros en efectivo la ponen.
            ' Sin cobros queda en False.
            If OtrosPagos > 0 Then
                EnMetalico = False
            Else
                If PagosEnEfectivo > 0 Then
                    EnMetalico = True

                End If
            End If


            ' With more than one Tax node, the collection lines are marked FacturaConVariosIvas
            ' instead of FacturaRectificativa.
            nodosImpuestos = nodo.SelectNodes("Totals/Taxes/Tax")
            If nodosImpuestos.Count > 1 Then
                MultiplesIvas = True

            Else
                MultiplesIvas = False
            End If


            For Each nodoImpuesto In nodosImpuestos

                If Not IsNothing(nodoImpuesto) Then
                    Grossamount = nodoImpuesto.Attributes.GetNamedItem("GrossAmount").Value.Replace(".", ",")

                    VatRate = nodoImpuesto.Attributes.GetNamedItem("VatRate").Value.Replace(".", ",")

                    NetAmount = nodoImpuesto.Attributes.GetNamedItem("NetAmount").Value.Replace(".", ",")

                    VatAmount = nodoImpuesto.Attributes.GetNamedItem("VatAmount").Value.Replace(".", ",")

                    ' The rate arrives as a fraction and the configured types are percentages:
                    ' "0.10" becomes 0.1, and then 10.
                    TipoIva = VatRate * 100


                    IndiceTipoIva = -1

                    For k = 0 To ConfiguracionLocales(Local).NumeroDeCuentasDeIva - 1
                        If Iva(k).Type = TipoIva Then
                            IndiceTipoIva = k
                            Exit For
                        End If
                    Next


                    ' An unmatched rate is logged and booked to the VAT account at index 1.
                    If IndiceTipoIva = -1 Then
                        LineaLog("La tabla de Ivas no se corresponde con la definida en el enlace")
                        IndiceTipoIva = 1
                    End If

                    ' Amounts for the same TPV and rate add up, so two Tax nodes at one rate give
                    ' a single VAT line.
                    Pos(IndicePuesto, IndiceTipoIva).BaseImponible += NetAmount
                    Pos(IndicePuesto, IndiceTipoIva).TotalImporte += Grossamount
                    Pos(IndicePuesto, IndiceTipoIva).CuotaDeIva += VatAmount

                End If

            Next


            SumaBasesImponibles += BaseImponibleTotal

            cliente.Id = 0
            cliente.Tax = 0
            ' Added onto the cliente object created for this refund at the top of the branch, so
            ' the customer line carries this invoice's totals.
            cliente.SumGrossAmount += SumaTotal
            cliente.SumNetAmount += BaseImponibleTotal
            cliente.SumVatAmount += CuotaIvaTotal

            ' Counts the non-zero cells. Each VAT line reports it as its "n of total" count.
            NumeroLineasIva = 0
            For i = 0 To ConfiguracionLocales(Local).NumeroDeTpvs - 1
                For j = 0 To ConfiguracionLocales(Local).NumeroDeCuentasDeIva - 1
                    If Not Pos(i, j).BaseImponible = 0 Then
                        NumeroLineasIva += 1
                    End If
                Next
            Next

            'Conatdor de MedioDePagos
            NumeroLineasPago = 0
            ' Cuenta las formas de pago con nombre, cuenta e importe, las que llevan líneas de
            ' cobro abajo. Es el total de "n de total" en cada línea de cobro.
            For j = 0 To ConfiguracionLocales(Local).CountPaymentMethod
                If FormasDePago(j).Name <> "" And Not FormasDePago(j).SumAmount = 0 And FormasDePago(j).Account <> "" Then
                    NumeroLineasPago += 1
                End If
            Next

            'CREACION DEL NUEVO ASIENTO
            ' TIPO DE APUNTE CLIENTE 
            Asiento = New Apuntes
            ' Line numbering restarts at 1 for each entry: the customer line first, then the VAT
            ' lines, then the collection pairs.
            Linea = 1

            Asiento.Local = Local
            Asiento.EmpresaContable = IdEmpresa
            Asiento.TipoDeApunte = Apuntes.TiposDeApunte.Cliente
            Asiento.TipoDeOperacion = Apuntes.TiposDeOperacion.FacturaRectificativa
            Asiento.NumeroDeAsiento = NumeroAsiento
            Asiento.NumeroDeApunte = Linea
            Asiento.FechaContable = FechaContable


            Asiento.Cuenta = cliente.AccountCode
            Asiento.TituloCuenta = cliente.FiscalName

            Asiento.Concepto = "N/Abo.Nº: " & SerieActual & "/" & Numero


            Asiento.ImporteDebe = 0

            ' The gross total is negated. If the refund's GrossAmount is -121, this line credits
            ' 121 to the customer.
            Asiento.ImporteHaber = -(cliente.SumGrossAmount)

            Asiento.BaseImponible = 0

            Asiento.TipoDeIva = ""
            Asiento.CuotaDeIva = 0

            Asiento.Serie = SerieActual

            Asiento.ContrapartidaDeIva = ""


            Asiento.DesdeNumero = 0
            Asiento.HastaNumero = 0
            Asiento.Documento = Numero
            Asiento.Proyecto = ""


            Asiento.AccountCode = cliente.AccountCode
            Asiento.FiscalName = cliente.FiscalName

            Asiento.Cif = cliente.Cif
            Asiento.Street = cliente.Street
            Asiento.City = cliente.City
            Asiento.Region = cliente.Region
            Asiento.ZipCode = cliente.ZipCode

            ' True only when every payment was cash: one non-cash payment, or no payments at all,
            ' leaves it False.
            Asiento.CobroEnMetalico = EnMetalico
            Asiento.importeEnMetalico = ImporteEnMetalico


            Asientos.Add(Asiento)

            'CREACION DEL NUEVO ASIENTO
            ' TIPO DE APUNTE IVA
            LineaCuota = 0

            For i = 0 To ConfiguracionLocales(Local).NumeroDeTpvs - 1
                ' A TPV whose configured Name is empty gets no VAT lines, although its non-zero
                ' cells were still counted in NumeroLineasIva.
                If Pos(i, 0).Name <> "" Then

                    For j = 0 To ConfiguracionLocales(Local).NumeroDeCuentasDeIva - 1
                        If Not Pos(i, j).BaseImponible = 0 Then

                            LineaCuota += 1

                            Asiento = New Apuntes

                            Linea += 1

                            Asiento.Local = Local
                            Asiento.EmpresaContable = IdEmpresa
                            Asiento.TipoDeApunte = Apuntes.TiposDeApunte.IvaVentas
                            Asiento.TipoDeOperacion = Apuntes.TiposDeOperacion.FacturaRectificativa

                            Asiento.NumeroDeAsiento = NumeroAsiento
                            Asiento.NumeroDeApunte = Linea
                            Asiento.FechaContable = FechaContable


                            ' The sales account is the StandardRefund series prefix followed by
                            ' the TPV's suffix, so each TPV books to its own account.
                            Asiento.Cuenta = ConfiguracionLocales(Local).Series(TipoDoc.StandardRefund).Prefix + Pos(i, j).Suffix
                            Asiento.TituloCuenta = "Ventas " + Pos(i, j).Name

                            Asiento.Concepto = "N/Abo.nº: " & SerieActual & "/" & Numero

                            ' Amounts are negated as on the customer line. With a base of -100 and
                            ' a quota of -21, this line debits 21 and reports a base of 100 and a
                            ' quota of 21.
                            Asiento.ImporteDebe = -Pos(i, j).CuotaDeIva
                            Asiento.ImporteHaber = 0

                            ' LineaCuota runs 1, 2, … across all TPVs in the order of the grid,
                            ' and NumeroLineasIva gives the total.
                            Asiento.LineaIva = LineaCuota
                            Asiento.NumeroLineasIva = NumeroLineasIva

                            Asiento.BaseImponible = -Pos(i, j).BaseImponible

                            Asiento.TipoDeIva = Pos(i, j).TipoDeIva

                            Asiento.CuotaDeIva = -Pos(i, j).CuotaDeIva

                            Asiento.Serie = SerieActual

                            Asiento.ContrapartidaDeIva = ConfiguracionLocales(Local).CuentaClientes


                            Asiento.DesdeNumero = 0
                            Asiento.HastaNumero = 0
                            Asiento.Proyecto = ""

                            Asiento.AccountCode = Pos(i, j).CuentaDeIvaVentas
                            Asiento.FiscalName = ""

                            Asiento.Cif = ""
                            Asiento.Street = ""
                            Asiento.City = ""
                            Asiento.Region = ""
                            Asiento.ZipCode = ""
                            Asiento.CobroEnMetalico = EnMetalico
                            Asiento.importeEnMetalico = ImporteEnMetalico

                            Asientos.Add(Asiento)


                        End If

                    Next
                End If
            Next


            'CREACION DEL NUEVO ASIENTO
            ' TIPO DE APUNTE Cobro
            LineaPago = 0
            ' Uses the same filter as the NumeroLineasPago count, so LineaPago ends equal to that
            ' count.
            For j = 0 To ConfiguracionLocales(Local).CountPaymentMethod

                If FormasDePago(j).Name <> "" And Not FormasDePago(j).SumAmount = 0 And FormasDePago(j).Account <> "" Then

                    LineaPago += 1
                    Asiento = New Apuntes
                    Linea += 1


                    With Asiento

                        .Local = Local
                        .EmpresaContable = IdEmpresa

                        .TipoDeApunte = Apuntes.TiposDeApunte.Cobro

                        ' The operation type depends only on how many Tax nodes the refund had,
                        ' not on this method.
                        If MultiplesIvas Then
                            .TipoDeOperacion = Apuntes.TiposDeOperacion.FacturaConVariosIvas
                        Else
                            .TipoDeOperacion = Apuntes.TiposDeOperacion.FacturaRectificativa
                        End If


                        .NumeroDeAsiento = NumeroAsiento
                        .NumeroDeApunte = Linea
                        .FechaContable = FechaContable

                        .Cuenta = FormasDePago(j).Account
                        .TituloCuenta = FormasDePago(j).Name

                        .Concepto = "Dev.N/Abo.nº: " & SerieActual & "/" & Numero

                        .ImporteDebe = 0
                        ' With a cash total of -121, this credits 121 to the payment method's
                        ' account, and the next line debits the customer the same 121.
                        .ImporteHaber = -FormasDePago(j).SumAmount

                        .Lineapago = LineaPago       ' Apuntes de forma de pago
                        .NumeroLineasPago = NumeroLineasPago 'Numero de lineas de pago


                        .BaseImponible = 0

                        .TipoDeIva = ""

                        .CuotaDeIva = 0

                        .Serie = SerieActual

                        .ContrapartidaDeIva = ""

                        .DesdeNumero = Numero
                        .HastaNumero = 0

                        .Proyecto = ""

                        .AccountCode = cliente.AccountCode
                        .FiscalName = ""
                        .Cif = ""
                        .Street = ""
                        .City = ""
                        .Region = ""
                        .ZipCode = ""

                        ' This flag follows the method's own type, while the customer and
                        ' ClienteCobro lines carry the refund-wide EnMetalico.
                        If FormasDePago(j).Type = "Efectivo" Then
                            .CobroEnMetalico = True

                        Else
                            .CobroEnMetalico = False
                        End If
                    End With
                    Asientos.Add(Asiento)
                    'CREACION DEL NUEVO ASIENTO
                    'TIPO DE APUNTE Clientes Cobro


                    Asiento = New Apuntes
                    ' Each Cobro line is immediately followed by its ClienteCobro counterpart, so
                    ' the apunte numbers alternate method, customer, method, customer.
                    Linea += 1
                    With Asiento

                        .Local = Local
                        .EmpresaContable = IdEmpresa

                        .TipoDeApunte = Apuntes.TiposDeApunte.ClienteCobro

                        If MultiplesIvas Then
                            .TipoDeOperacion = Apuntes.TiposDeOperacion.FacturaConVariosIvas
                        Else
                            .TipoDeOperacion = Apuntes.TiposDeOperacion.FacturaRectificativa

                        End If
                        .NumeroDeAsiento = NumeroAsiento
                        .NumeroDeApunte = Linea
                        .FechaContable = FechaContable

                        .Cuenta = cliente.AccountCode
                        .TituloCuenta = cliente.FiscalName

                        .Concepto = "Dev.N/Abo.nº: " & SerieActual & "/" & Numero


                        .Lineapago = LineaPago
                        .NumeroLineasPago = NumeroLineasPago

                        ' Mirrors the Cobro credit on the customer account, so each pair nets to
                        ' zero.
                        .ImporteDebe = -FormasDePago(j).SumAmount
                        .ImporteHaber = 0


                        .BaseImponible = 0

                        .TipoDeIva = ""

                        .CuotaDeIva = 0

                        .Serie = SerieActual

                        .ContrapartidaDeIva = ""

                        .DesdeNumero = Numero
                        .HastaNumero = 0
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
                    Asientos.Add(Asiento)


                End If

            Next
            ' NumeroAsientoInicial is written after every refund, so the caller receives the next
            ' free entry number even if a later invoice throws.
            NumeroAsiento += 1
            NumeroAsientoInicial = NumeroAsiento

' Non-matching invoices jump here, so they add no lines and use no entry number.
Final:
        Next


        ' Reached after the loop whether or not any refund was converted.
        XML_StandardRefunds = True

    End Function

    ''' <summary>
    ''' One grid cell for a TPV and VAT account pair. It holds the copied configuration (names,
    ''' suffix, accounts, VAT type) and the running base, gross and quota of the current refund.
    ''' </summary>
    Private Structure Pos
        Public Id As Integer
        Public Name As String
        Public TotalImporte As Decimal
        Public BaseImponible As Decimal
        Public TipoDeIva As String
        Public CuotaDeIva As Decimal
        Public CuentaDeIvaVentas As String
        Public CuentaDeIvaCompras As String
        Public Suffix As String
        Public Redondeo As Double
    End Structure

End Class

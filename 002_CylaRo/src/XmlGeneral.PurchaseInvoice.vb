' Turns an XML export of purchase invoices into journal lines appended to Declaraciones.Asientos,
' with one entry number for each invoice not yet marked as accounted. For each such invoice it
' reads the supplier and resolves or generates the supplier account. It then walks the delivery
' notes, summing net, VAT and gross amounts per warehouse and per configured VAT account, and
' totalling payments. The invoice-level taxes and payments are matched against one warehouse's
' configuration, chosen by company mode. Lines are emitted in this order: the supplier credit,
' purchase and VAT debits per warehouse, an optional rounding line, then payment-method credits
' followed by supplier payment debits.
Imports System.Xml
Partial Public Class XmlGeneral
    ''' <summary>
    ''' Returns False only when the file holds no PurchaseInvoice node; otherwise it returns True,
    ''' even if every invoice was already accounted and nothing was added. A missing required
    ''' attribute or an unparsable value outside the two payment Try blocks throws out of the
    ''' method, and lines already added for earlier invoices stay in Asientos. NumeroAsientoInicial
    ''' is read as the first entry number and written back as the next free one.
    ''' </summary>
    Public Function XML_PurchaseInvoice(Fichero As String, ByRef NumeroAsientoInicial As Integer) As Boolean
        Dim doc As New XmlDocument()
        doc.Load(Fichero)
        Dim Lista_PurchaseInvoice, Lista_Taxes, Lista_Payments As XmlNodeList
        Dim PurchaseInvoice, IncomingDeliveryNotes, Totals, Tax, Payment, Supplier As XmlNode
        Dim PorcentajeIva As Double
        Dim NetAmount, VatAmount, GrossAmount As Decimal
        Dim NetAmountTotales, VatAmountTotales, GrossAmountTotales As Decimal
        Dim PvpVatAmount As Double
        Dim IndexTax, IndexTaxSelect As Integer
        Dim SumIvaAmount, SumBaseImponible As Decimal
        Dim IndexPaymentMethods As Integer
        Dim Apunte As Apuntes
        Dim NumeroApunte As Integer = 1
        ' Local entry counter, advanced only after an invoice is actually posted, so skipped
        ' invoices consume no number.
        Dim NumeroAsiento As Integer = NumeroAsientoInicial
        Lista_PurchaseInvoice = doc.SelectNodes("//PurchaseInvoices/PurchaseInvoice")
        If Lista_PurchaseInvoice.Count = 0 Then
            Return False
        End If
        For Each PurchaseInvoice In Lista_PurchaseInvoice
            ' Rebuilt for each invoice, so every sum starts at zero. Visual Basic treats the given
            ' Length as the upper bound, so each array has one slot more than the configuration it
            ' mirrors.
            Dim PaymentMethods(Declaraciones.ConfiguracionFormasDePago.Length) As Declaraciones.PaymentMethod
            Dim Vat(Declaraciones.ConfiguracionAlmacenes.Length, Declaraciones.ConfiguracionIvas.Length) As Declaraciones.Tax
            Dim ConfigAlmacenIva(Declaraciones.ConfiguracionIvas.Length) As Declaraciones.Tax
            Dim ConfigAlmacenPaymentMethods(Declaraciones.ConfiguracionFormasDePago.Length) As Declaraciones.PaymentMethod
            Dim Proveedor As New Declaraciones.Clientes
            Dim NumeroLineasIva(Declaraciones.ConfiguracionAlmacenes.Length) As Integer
            Dim NumeroLineasMedioPago(Declaraciones.ConfiguracionAlmacenes.Length) As Integer
            ' Serie is required; a missing attribute makes GetNamedItem return Nothing and .Value
            ' throw.
            Dim Serie As String = PurchaseInvoice.Attributes.GetNamedItem("Serie").Value
            Dim TipoDeDocumento As String
            Try
                TipoDeDocumento = PurchaseInvoice.Attributes.GetNamedItem("DocumentType").Value
            Catch ex As Exception
                AccesoSql.ObtenerTipoDeDocumento(Serie)
            End Try

            Dim Documento As String
            ' The supplier's own document number is preferred, and the internal Number is used
            ' only when that attribute is absent. The chosen value goes into every line's Concepto
            ' and Documento.
            If IsNothing(PurchaseInvoice.Attributes.GetNamedItem("SupplierDocumentNumber")) Then
                Documento = PurchaseInvoice.Attributes.GetNamedItem("Number").Value
            Else
                Documento = PurchaseInvoice.Attributes.GetNamedItem("SupplierDocumentNumber").Value
            End If
            Dim DocumentDate = (PurchaseInvoice.Attributes.GetNamedItem("Date").Value())
            ' CDate parses the Date attribute with the current culture, and FechaAsiento is the
            ' yyyyMMdd text stamped on every line of the entry.
            Dim FechaAsiento = CDate(DocumentDate).ToString("yyyyMMdd")
            Dim fechasimple = CDate(DocumentDate).ToString("dd-MM-yy")
            ' The attribute text is converted implicitly to Boolean, so it must read like True or
            ' False; any other text throws.
            Dim ContabilizadoWeb As Boolean = PurchaseInvoice.Attributes.GetNamedItem("Accounted").Value

            Supplier = PurchaseInvoice.SelectSingleNode("Supplier")

            Proveedor.Id = Supplier.Attributes.GetNamedItem("Id").Value
            ' Name and address fields are uppercased before being copied onto the supplier and VAT
            ' lines.
            Proveedor.FiscalName = Supplier.Attributes.GetNamedItem("FiscalName").Value.ToUpper
            Proveedor.Cif = Supplier.Attributes.GetNamedItem("Cif").Value.ToUpper
            Proveedor.Street = Supplier.Attributes.GetNamedItem("Street").Value.ToUpper
            Proveedor.City = Supplier.Attributes.GetNamedItem("City").Value.ToUpper
            Proveedor.Region = Supplier.Attributes.GetNamedItem("Region").Value.ToUpper
            Proveedor.ZipCode = Supplier.Attributes.GetNamedItem("ZipCode").Value
            Proveedor.ApplySurcharge = Supplier.Attributes.GetNamedItem("ApplySurcharge").Value
            Proveedor.SumGrossAmount = 0
            Proveedor.SumNetAmount = 0
            Proveedor.SumVatAmount = 0

            ' Invoices already marked as accounted are skipped whole: they get no lines and the
            ' entry number does not advance.
            If ContabilizadoWeb = False Then
                ' Per-invoice counters. NumeroLineasTax counts invoice-level Tax nodes and
                ' NumeroLineasPago counts invoice-level Payment nodes. SumFacturas is the amount
                ' credited to the supplier.
                Dim NumeroLineasTax As Integer = 0, NumeroLineasPago As Integer = 0
                Dim SumFacturas As Decimal = 0
                ' Seeds each warehouse's row of Vat with that warehouse's VAT accounts and zeroes
                ' their sums, so later lookups by Type work per warehouse.
                For IndexWarehouse = 0 To Declaraciones.ConfiguracionAlmacenes.Length - 1
                    For IndexTax = 0 To Declaraciones.ConfiguracionAlmacenes(IndexWarehouse).NumeroDeCuentasDeIva - 1
                        Vat(IndexWarehouse, IndexTax).Id = Declaraciones.ConfiguracionAlmacenes(IndexWarehouse).CuentasDeIva(IndexTax).Id
                        Vat(IndexWarehouse, IndexTax).Name = Declaraciones.ConfiguracionAlmacenes(IndexWarehouse).CuentasDeIva(IndexTax).Name
                        Vat(IndexWarehouse, IndexTax).Type = Declaraciones.ConfiguracionAlmacenes(IndexWarehouse).CuentasDeIva(IndexTax).Type
                        Vat(IndexWarehouse, IndexTax).AccountForPurchase = Declaraciones.ConfiguracionAlmacenes(IndexWarehouse).CuentasDeIva(IndexTax).AccountForPurchase
                        Vat(IndexWarehouse, IndexTax).sumNetAmount = 0
                        Vat(IndexWarehouse, IndexTax).SumVatAmount = 0
                        Vat(IndexWarehouse, IndexTax).SumGrossAmount = 0
                    Next
                Next
                ' IndiceAlmacen starts at 0, and the delivery-note payment lookup below always
                ' uses warehouse 0's payment table.
                Dim IndiceAlmacen As Integer = 0
                Array.Copy(Declaraciones.ConfiguracionAlmacenes(IndiceAlmacen).FormasDePago, PaymentMethods, Declaraciones.ConfiguracionAlmacenes(IndiceAlmacen).FormasDePago.Length)
                ' By Documents
                Dim ListaIncomingDeliveryNotes = PurchaseInvoice.SelectNodes("IncomingDeliveryNotes/IncomingDeliveryNote")
                For Each IncomingDeliveryNotes In ListaIncomingDeliveryNotes
                    ' The warehouse Id of the delivery note is converted implicitly to Integer and
                    ' matched against the configured warehouses.
                    Dim IdNodo As Integer = IncomingDeliveryNotes.SelectSingleNode("Warehouse").Attributes.GetNamedItem("Id").Value
                    ' The loop does not stop at a match, so the last matching warehouse wins. If
                    ' none matches, IndiceAlmacen keeps its previous value: 0 for the first note,
                    ' or the previous note's warehouse after that.
                    For IndexAlmacenNodo = 0 To Declaraciones.NumeroDeAlmacenes - 1
                        If Declaraciones.ConfiguracionAlmacenes(IndexAlmacenNodo).IdAlmacen = IdNodo Then
                            IndiceAlmacen = IndexAlmacenNodo
                        End If
                    Next
                    Dim IdAlmacen As Integer = Declaraciones.ConfiguracionAlmacenes(IndiceAlmacen).IdAlmacen
                    Dim AccountCode As String = ""
                    ' In generic mode, every supplier of that warehouse posts to one shared
                    ' account and the XML AccountCode is ignored.
                    If Declaraciones.ConfiguracionAlmacenes(IndiceAlmacen).ModoCuentaGenericaProveedores = True Then
                        AccountCode = Declaraciones.ConfiguracionAlmacenes(IndiceAlmacen).CuentaGenericaProveedores
                    Else
                        Proveedor.AccountCode = ""
                        If Not IsNothing(Supplier.Attributes.GetNamedItem("AccountCode")) Then
                            AccountCode = Supplier.Attributes.GetNamedItem("AccountCode").Value
                        End If
                        If AccountCode <> "" Then
                            ' A supplier code is kept only if it is numeric and starts with 40 or
                            ' 41; otherwise one is generated from the warehouse prefix and the
                            ' supplier Id. Left admite códigos de un carácter.
                            If Val(AccountCode) = 0 Or (Left(AccountCode, 2) <> "40" And Left(AccountCode, 2) <> "41") Then
                                Dim PrefixLengths As Double
                                PrefixLengths = Val(Declaraciones.ConfiguracionAlmacenes(IndiceAlmacen).PrefijoCuentaProveedores)
                                Dim PrefixLongitud As Integer = PrefixLengths.ToString().Length
                                AccountCode = Libreria.GeneraCuentaContable(Declaraciones.ConfiguracionAlmacenes(IndiceAlmacen).IdAlmacen, Declaraciones.ConfiguracionAlmacenes(IndiceAlmacen).PrefijoCuentaProveedores, Declaraciones.ConfiguracionEmpresas(Declaraciones.ConfiguracionAlmacenes(IndiceAlmacen).IndiceEmpresa).DigitosPlanContable, Proveedor.Id)
                            End If
                        Else
                            Dim PrefixLengths As Double
                            PrefixLengths = Val(Declaraciones.ConfiguracionAlmacenes(IndiceAlmacen).PrefijoCuentaProveedores)
                            Dim PrefixLongitud As Integer = PrefixLengths.ToString().Length
                            AccountCode = Libreria.GeneraCuentaContable(Declaraciones.ConfiguracionAlmacenes(IndiceAlmacen).IdAlmacen, Declaraciones.ConfiguracionAlmacenes(IndiceAlmacen).PrefijoCuentaProveedores, Declaraciones.ConfiguracionEmpresas(Declaraciones.ConfiguracionAlmacenes(IndiceAlmacen).IndiceEmpresa).DigitosPlanContable, Proveedor.Id)
                        End If
                    End If
                    ' Recomputed for each delivery note, so the account that sticks is the one
                    ' resolved for the last note's warehouse.
                    Proveedor.AccountCode = AccountCode
                    Totals = IncomingDeliveryNotes.SelectSingleNode("Totals")
                    NetAmountTotales = (Math.Round(CDec(Totals.Attributes.GetNamedItem("NetAmount").Value.Replace(".", ",")), 2))
                    VatAmountTotales = (Math.Round(CDec(Totals.Attributes.GetNamedItem("VatAmount").Value.Replace(".", ",")), 2))
                    GrossAmountTotales = (Math.Round(CDec(Totals.Attributes.GetNamedItem("GrossAmount").Value.Replace(".", ",")), 2))
                    Lista_Taxes = IncomingDeliveryNotes.SelectNodes("Totals/Taxes/Tax")
                    For Each Tax In Lista_Taxes
                        If Not IsNothing(Tax) Then
                            ' The dot is swapped for a comma before CDec, so amounts parse under a
                            ' comma-decimal culture. Math.Round on Decimal rounds half to even, so
                            ' "12.345" becomes 12.34, not 12.35.
                            GrossAmount = (Math.Round(CDec(Tax.Attributes.GetNamedItem("GrossAmount").Value.Replace(".", ",")), 2))
                            PorcentajeIva = Tax.Attributes.GetNamedItem("VatRate").Value.Replace(".", ",")
                            NetAmount = (Math.Round(CDec(Tax.Attributes.GetNamedItem("NetAmount").Value.Replace(".", ",")), 2))
                            VatAmount = (Math.Round(CDec(Tax.Attributes.GetNamedItem("VatAmount").Value.Replace(".", ",")), 2))
                            ' VatRate is a fraction and configured Type is a percentage, so 0.21
                            ' is looked up as Type 21. The product is rounded to two decimals
                            ' (0.07 * 100 en coma flotante no da 7 exacto).
                            PvpVatAmount = Math.Round(PorcentajeIva * 100, 2)
                            IndexTaxSelect = -1
                            ' Only the VAT accounts of this note's warehouse are searched, and the
                            ' first account whose Type equals the percentage wins.
                            For IndexTax = 0 To Declaraciones.ConfiguracionAlmacenes(IndiceAlmacen).NumeroDeCuentasDeIva - 1
                                If (Vat(IndiceAlmacen, IndexTax).Type) = PvpVatAmount Then
                                    IndexTaxSelect = IndexTax
                                    Exit For
                                End If
                            Next
                            ' An unmatched rate is logged and its amounts are added to VAT account
                            ' index 1 instead of being dropped.
                            If IndexTaxSelect = -1 Then
                                Libreria.LineaLog("La tabla de Ivas no se corresponde con la definida en el enlace")
                                IndexTaxSelect = 1
                            End If
                            ' Sums are keyed by (warehouse, VAT account), so notes from different
                            ' warehouses at the same rate produce separate purchase and VAT lines.
                            Vat(IndiceAlmacen, IndexTaxSelect).SumGrossAmount += Convert.ToDouble(GrossAmount)
                            Vat(IndiceAlmacen, IndexTaxSelect).sumNetAmount += Convert.ToDouble(NetAmount)
                            Vat(IndiceAlmacen, IndexTaxSelect).SumVatAmount += Convert.ToDouble(VatAmount)
                            ' The supplier credit is built from the delivery-note tax lines (net
                            ' plus VAT), not from the invoice's GrossAmount. With 100 net and 21
                            ' VAT, it adds 121.
                            SumFacturas += NetAmount + VatAmount
                            NumeroLineasIva(IndiceAlmacen) += 1
                        End If
                    Next
                    Lista_Payments = IncomingDeliveryNotes.SelectNodes("Payments/Payment")
                    ' If a payment fails to parse, a message box is shown and the error is logged.
                    ' The note's remaining payments are skipped, but processing continues with the
                    ' next note.
                    Try
                        For Each Payment In Lista_Payments
                            If Payment Is Nothing Then
                                Exit For
                            End If
                            ' MethodId is converted implicitly to Integer and Amount to Double,
                            ' after the same dot-to-comma swap.
                            Dim IdMedioPago As Integer = Payment.Attributes.GetNamedItem("MethodId").Value
                            Dim ImportePago As Double = Payment.Attributes.GetNamedItem("Amount").Value.Replace(".", ",")
                            IndexPaymentMethods = -1
                            ' Una forma de pago que no está en la tabla del almacén se registra y
                            ' se anota en la posición 1, como en las ventas.
                            For IndexAux = 0 To PaymentMethods.Length - 1
                                If PaymentMethods(IndexAux).Id = IdMedioPago Then
                                    IndexPaymentMethods = IndexAux
                                    Exit For
                                End If
                            Next
                            If IndexPaymentMethods = -1 Then
                                Libreria.LineaLog("La tabla de formas de pago no se corresponde con la definida en el enlace para las compras")
                                IndexPaymentMethods = 1
                            End If
                            PaymentMethods(IndexPaymentMethods).SumAmount += ImportePago
                            NumeroLineasMedioPago(IndiceAlmacen) += 1
                        Next
                    Catch ex As Exception
                        MsgBox(ex.ToString, , "Error al Contabilizar el documento")
                        Libreria.Errores_Log(ex.ToString & " Documento: " & Serie & "-" & Documento)
                    End Try
                Next

                Dim IndiceAlmacenFactura As Integer
                ' In multi-company mode, the invoice-level lines use the warehouse of the last
                ' delivery note processed. Otherwise they always use warehouse 0.
                If Declaraciones.MySettings.ModoSociedad = Declaraciones.Modo.MultiplesSociedades Then
                    IndiceAlmacenFactura = IndiceAlmacen
                Else
                    IndiceAlmacenFactura = 0
                End If
                ' The invoice-level tax and payment tables are taken from the chosen warehouse,
                ' limited to its configured number of VAT accounts.
                Array.Copy(Declaraciones.ConfiguracionAlmacenes(IndiceAlmacenFactura).CuentasDeIva, ConfigAlmacenIva, Declaraciones.ConfiguracionAlmacenes(IndiceAlmacenFactura).NumeroDeCuentasDeIva)
                Array.Copy(Declaraciones.ConfiguracionAlmacenes(IndiceAlmacenFactura).FormasDePago, ConfigAlmacenPaymentMethods, Declaraciones.ConfiguracionAlmacenes(IndiceAlmacenFactura).FormasDePago.Length)

                ' These invoice-level totals feed only Proveedor's sums. The posted amounts come
                ' from the delivery-note sums above.
                Totals = PurchaseInvoice.SelectSingleNode("Totals")
                NetAmountTotales = (Math.Round(CDec(Totals.Attributes.GetNamedItem("NetAmount").Value.Replace(".", ",")), 2))
                VatAmountTotales = (Math.Round(CDec(Totals.Attributes.GetNamedItem("VatAmount").Value.Replace(".", ",")), 2))
                GrossAmountTotales = (Math.Round(CDec(Totals.Attributes.GetNamedItem("GrossAmount").Value.Replace(".", ",")), 2))

                ' Invoice-level taxes go through the same rate lookup, with the same fallback to
                ' index 1. Their count, NumeroLineasTax, is what each VAT line reports as the
                ' total number of VAT lines.
                Lista_Taxes = PurchaseInvoice.SelectNodes("Totals/Taxes/Tax")
                For Each Tax In Lista_Taxes
                    If Not IsNothing(Tax) Then
                        GrossAmount = (Math.Round(CDec(Tax.Attributes.GetNamedItem("GrossAmount").Value.Replace(".", ",")), 2))
                        PorcentajeIva = Tax.Attributes.GetNamedItem("VatRate").Value.Replace(".", ",")
                        NetAmount = (Math.Round(CDec(Tax.Attributes.GetNamedItem("NetAmount").Value.Replace(".", ",")), 2))
                        VatAmount = (Math.Round(CDec(Tax.Attributes.GetNamedItem("VatAmount").Value.Replace(".", ",")), 2))
                        PvpVatAmount = Math.Round(PorcentajeIva * 100, 2)
                        IndexTaxSelect = -1
                        For IndexTax = 0 To Declaraciones.ConfiguracionAlmacenes(IndiceAlmacenFactura).NumeroDeCuentasDeIva - 1
                            If (ConfigAlmacenIva(IndexTax).Type) = PvpVatAmount Then
                                IndexTaxSelect = IndexTax
                                Exit For
                            End If
                        Next
                        If IndexTaxSelect = -1 Then
                            Libreria.LineaLog("La tabla de Ivas no se corresponde con la definida en el enlace")
                            IndexTaxSelect = 1
                        End If
                        ConfigAlmacenIva(IndexTaxSelect).SumGrossAmount += Convert.ToDouble(GrossAmount)
                        ConfigAlmacenIva(IndexTaxSelect).sumNetAmount += Convert.ToDouble(NetAmount)
                        ConfigAlmacenIva(IndexTaxSelect).SumVatAmount += Convert.ToDouble(VatAmount)
                        NumeroLineasTax += 1
                    End If
                Next
                Lista_Payments = PurchaseInvoice.SelectNodes("Payments/Payment")
                ' Unlike the delivery-note loop, a failure here is only logged. Payments added
                ' before the failure still get posted below.
                Try
                    For Each Payment In Lista_Payments
                        If Payment Is Nothing Then
                            Exit For
                        End If
                        Dim IdMedioPago As Integer = Payment.Attributes.GetNamedItem("MethodId").Value
                        Dim ImportePago As Double = Payment.Attributes.GetNamedItem("Amount").Value.Replace(".", ",")
                        IndexPaymentMethods = -1
                        ' La misma búsqueda que en los albaranes.
                        For IndexAux = 0 To ConfigAlmacenPaymentMethods.Length - 1
                            If ConfigAlmacenPaymentMethods(IndexAux).Id = IdMedioPago Then
                                IndexPaymentMethods = IndexAux
                                Exit For
                            End If
                        Next
                        If IndexPaymentMethods = -1 Then
                            Libreria.LineaLog("La tabla de formas de pago no se corresponde con la definida en el enlace para las compras")
                            IndexPaymentMethods = 1
                        End If
                        ConfigAlmacenPaymentMethods(IndexPaymentMethods).SumAmount += ImportePago

                        NumeroLineasPago += 1
                    Next
                Catch ex As Exception
                    Libreria.Errores_Log(ex.ToString & " Documento: " & Serie & "-" & Documento)
                End Try

                ' Proveedor's sums come from the invoice-level Totals, not from the delivery-note
                ' amounts posted below.
                Proveedor.SumGrossAmount = GrossAmountTotales
                Proveedor.SumNetAmount = NetAmountTotales
                Proveedor.SumVatAmount = VatAmountTotales

                ' A cero antes de la línea del proveedor, que lleva base y cuota 0 como la de la
                ' primera factura, y el bucle de abajo acumula sólo lo de esta factura.
                SumBaseImponible = 0
                SumIvaAmount = 0

                Apunte = New Apuntes
                NumeroApunte = 1
                Apunte.Local = IndiceAlmacenFactura
                Apunte.EmpresaContable = Declaraciones.ConfiguracionEmpresas(Declaraciones.ConfiguracionAlmacenes(IndiceAlmacenFactura).IndiceEmpresa).IdEmpresa
                Apunte.TipoDeApunte = Apuntes.TiposDeApunte.Proveedor
                Apunte.TipoDeOperacion = Apuntes.TiposDeOperacion.Compras
                Apunte.NumeroDeAsiento = NumeroAsiento
                Apunte.NumeroDeApunte = NumeroApunte
                Apunte.FechaContable = FechaAsiento
                Apunte.Cuenta = Proveedor.AccountCode
                Apunte.TituloCuenta = Proveedor.FiscalName
                Apunte.Concepto = "S/Fac.Nº: " & Serie & "/" & Documento
                Apunte.ImporteDebe = 0
                Apunte.ImporteHaber = SumFacturas
                Apunte.BaseImponible = SumBaseImponible
                Apunte.TipoDeIva = ""
                Apunte.CuotaDeIva = SumIvaAmount
                Apunte.Serie = Serie
                Apunte.ContrapartidaDeIva = ""
                Apunte.DesdeNumero = 0
                Apunte.HastaNumero = 0
                Apunte.Documento = Documento
                Apunte.Proyecto = Declaraciones.ConfiguracionAlmacenes(IndiceAlmacenFactura).DepartamentoProyecto
                Apunte.AccountCode = Proveedor.AccountCode
                Apunte.FiscalName = Proveedor.FiscalName
                Apunte.Cif = Proveedor.Cif
                Apunte.Street = Proveedor.Street
                Apunte.City = Proveedor.City
                Apunte.Region = Proveedor.Region
                Apunte.ZipCode = Proveedor.ZipCode
                Declaraciones.Asientos.Add(Apunte)

                ' NumeroLinea numbers the VAT lines actually emitted across all warehouses, giving
                ' each line's position within the invoice.
                Dim NumeroLinea As Integer = 0
                For i = 0 To Declaraciones.NumeroDeAlmacenes - 1
                    ' The test does not depend on i, so an empty IdEmpresa for the invoice company
                    ' skips the purchase and VAT lines of every warehouse.
                    If Declaraciones.ConfiguracionEmpresas(Declaraciones.ConfiguracionAlmacenes(IndiceAlmacenFactura).IndiceEmpresa).IdEmpresa <> "" Then

                        ' Every warehouse is scanned over its own count of VAT accounts.
                        Dim UltimoIndiceIva As Integer = Declaraciones.ConfiguracionAlmacenes(i).NumeroDeCuentasDeIva - 1
                        ' The Double PvpVatAmount is reused here as the VAT-account index,
                        ' counting 0, 1, 2 up to UltimoIndiceIva.
                        PvpVatAmount = 0
                        Do While PvpVatAmount <= UltimoIndiceIva
                            ' A purchase line is emitted only for a VAT account with a nonzero net
                            ' sum. It posts to the warehouse's own purchase account and is tagged
                            ' with that warehouse's index.
                            If Vat(i, PvpVatAmount).sumNetAmount <> 0 Then
                                Apunte = New Apuntes
                                NumeroApunte += 1
                                Apunte.Local = i
                                Apunte.EmpresaContable = Declaraciones.ConfiguracionEmpresas(Declaraciones.ConfiguracionAlmacenes(IndiceAlmacenFactura).IndiceEmpresa).IdEmpresa
                                Apunte.TipoDeApunte = Apuntes.TiposDeApunte.Compras
                                Apunte.TipoDeOperacion = Apuntes.TiposDeOperacion.Compras
                                Apunte.NumeroDeAsiento = NumeroAsiento
                                Apunte.NumeroDeApunte = NumeroApunte
                                Apunte.FechaContable = FechaAsiento
                                Apunte.Cuenta = Declaraciones.ConfiguracionAlmacenes(i).CuentaCompras
                                Apunte.TituloCuenta = "Compras " & Declaraciones.ConfiguracionAlmacenes(i).NombreDelAlmacen
                                Apunte.Concepto = "Fac.Nº: " & Serie & "/" & Documento & " " & Proveedor.AccountCode
                                ' The debit is the net sum, while BaseImponible carries the gross
                                ' sum for this warehouse and VAT account.
                                Apunte.ImporteDebe = Vat(i, PvpVatAmount).sumNetAmount
                                Apunte.ImporteHaber = 0
                                Apunte.BaseImponible = Vat(i, PvpVatAmount).SumGrossAmount
                                Apunte.TipoDeIva = ""
                                Apunte.CuotaDeIva = Vat(i, PvpVatAmount).SumVatAmount
                                Apunte.Serie = Serie
                                Apunte.ContrapartidaDeIva = ""
                                Apunte.DesdeNumero = 0
                                Apunte.HastaNumero = 0
                                Apunte.Documento = Documento
                                Apunte.Proyecto = Declaraciones.ConfiguracionAlmacenes(i).DepartamentoProyecto
                                Apunte.AccountCode = ""
                                Apunte.FiscalName = ""
                                Apunte.Cif = ""
                                Apunte.Street = ""
                                Apunte.City = ""
                                Apunte.Region = ""
                                Apunte.ZipCode = ""
                                Declaraciones.Asientos.Add(Apunte)
                                SumBaseImponible += Vat(i, PvpVatAmount).sumNetAmount
                            End If
                            ' A VAT line additionally requires a configured Name. An unnamed
                            ' account with a nonzero net still gets its purchase line but no VAT
                            ' line, so its VAT falls into Redondeo below.
                            If Vat(i, PvpVatAmount).Name <> "" And (Vat(i, PvpVatAmount).sumNetAmount) <> 0 Then
                                NumeroLinea += 1
                                Apunte = New Apuntes
                                NumeroApunte += 1
                                Apunte.Local = IndiceAlmacenFactura
                                Apunte.EmpresaContable = Declaraciones.ConfiguracionEmpresas(Declaraciones.ConfiguracionAlmacenes(IndiceAlmacenFactura).IndiceEmpresa).IdEmpresa
                                Apunte.TipoDeApunte = Apuntes.TiposDeApunte.IvaCompras
                                Apunte.TipoDeOperacion = Apuntes.TiposDeOperacion.Compras
                                Apunte.NumeroDeAsiento = NumeroAsiento
                                Apunte.NumeroDeApunte = NumeroApunte
                                Apunte.FechaContable = FechaAsiento
                                Apunte.Cuenta = Vat(i, PvpVatAmount).AccountForPurchase
                                Apunte.TituloCuenta = "H.P. Iva Soportado " & Vat(i, PvpVatAmount).Type & "%"
                                Apunte.Concepto = "Fac.Nº: " & Serie & "/" & Documento & " " & Proveedor.AccountCode
                                Apunte.ImporteDebe = Vat(i, PvpVatAmount).SumVatAmount
                                Apunte.ImporteHaber = 0
                                Apunte.BaseImponible = Vat(i, PvpVatAmount).sumNetAmount
                                ' LineaIva is this line's position among the VAT lines emitted,
                                ' and NumeroLineasIva is the invoice-level Tax count, so the two
                                ' can differ.
                                Apunte.LineaIva = NumeroLinea
                                Apunte.NumeroLineasIva = NumeroLineasTax
                                Apunte.TipoDeIva = Vat(i, PvpVatAmount).Type
                                Apunte.CuotaDeIva = Vat(i, PvpVatAmount).SumVatAmount
                                Apunte.Serie = Serie
                                Apunte.ContrapartidaDeIva = Proveedor.AccountCode
                                Apunte.DesdeNumero = 0
                                Apunte.HastaNumero = 0
                                Apunte.Documento = Documento
                                Apunte.Proyecto = Declaraciones.ConfiguracionAlmacenes(IndiceAlmacenFactura).DepartamentoProyecto
                                Apunte.AccountCode = Proveedor.AccountCode
                                Apunte.FiscalName = Proveedor.FiscalName
                                Apunte.Cif = Proveedor.Cif
                                Apunte.Street = Proveedor.Street
                                Apunte.City = Proveedor.City
                                Apunte.Region = Proveedor.Region
                                Apunte.ZipCode = Proveedor.ZipCode
                                Declaraciones.Asientos.Add(Apunte)
                                ' SumIvaAmount and SumBaseImponible count only what was actually
                                ' posted, which is what the rounding check below compares against.
                                SumIvaAmount += Vat(i, PvpVatAmount).SumVatAmount
                            End If
                            PvpVatAmount += 1
                        Loop
                    End If
                Next

                Dim Redondeo As Decimal
                ' Redondeo catches whatever the supplier credit has that the debits lack. For
                ' example, net 100 and VAT 21 under an unnamed VAT account give 121 - 100 - 0 =
                ' 21, debited here so the entry balances.
                Redondeo = (SumFacturas - SumBaseImponible - SumIvaAmount)
                If Redondeo <> 0 Then
                    Apunte = New Apuntes
                    NumeroApunte += 1
                    Apunte.Local = IndiceAlmacenFactura
                    Apunte.EmpresaContable = Declaraciones.ConfiguracionEmpresas(Declaraciones.ConfiguracionAlmacenes(IndiceAlmacenFactura).IndiceEmpresa).IdEmpresa
                    Apunte.TipoDeApunte = Apuntes.TiposDeApunte.Redondeo
                    Apunte.TipoDeOperacion = Apuntes.TiposDeOperacion.Compras
                    Apunte.NumeroDeAsiento = NumeroAsiento
                    Apunte.NumeroDeApunte = NumeroApunte
                    Apunte.FechaContable = FechaAsiento
                    Apunte.Cuenta = Declaraciones.ConfiguracionAlmacenes(IndiceAlmacenFactura).CuentaDiferenciasPorRedondeo
                    Apunte.TituloCuenta = "Dif.Red. " & Declaraciones.ConfiguracionAlmacenes(IndiceAlmacenFactura).NombreDelAlmacen
                    Apunte.Concepto = "Aj.Red.Fac.Nº: " & Serie & "/" & Documento & " " & Proveedor.AccountCode
                    ' A negative difference is also posted on the debit side, as a negative
                    ' amount.
                    Apunte.ImporteDebe = Redondeo
                    Apunte.ImporteHaber = 0
                    Apunte.BaseImponible = SumBaseImponible
                    Apunte.TipoDeIva = ""
                    Apunte.CuotaDeIva = SumIvaAmount
                    Apunte.Serie = Serie
                    Apunte.ContrapartidaDeIva = ""
                    Apunte.Documento = Documento
                    Apunte.DesdeNumero = 0
                    Apunte.HastaNumero = 0
                    Apunte.Proyecto = Declaraciones.ConfiguracionAlmacenes(IndiceAlmacenFactura).DepartamentoProyecto
                    Apunte.AccountCode = ""
                    Apunte.FiscalName = ""
                    Apunte.Cif = ""
                    Apunte.Street = ""
                    Apunte.City = ""
                    Apunte.Region = ""
                    Apunte.ZipCode = ""
                    Declaraciones.Asientos.Add(Apunte)
                End If

                ' Counts the payment-method lines emitted. The supplier payment lines below reuse
                ' its final value.
                Dim NumeroLineaPago As Integer = 0

                ' One credit line per payment method with a name, a nonzero total and a purchase
                ' account. Methods lacking any of these are dropped without a line.
                For i = 0 To Declaraciones.ConfiguracionAlmacenes(IndiceAlmacenFactura).FormasDePago.Length - 1
                    If ConfigAlmacenPaymentMethods(i).Name <> "" And ConfigAlmacenPaymentMethods(i).SumAmount <> 0 And ConfigAlmacenPaymentMethods(i).AccountForPurchase <> "" Then
                        NumeroLineaPago += 1
                        Apunte = New Apuntes
                        NumeroApunte += 1
                        Apunte.Local = IndiceAlmacenFactura
                        Apunte.EmpresaContable = Declaraciones.ConfiguracionEmpresas(Declaraciones.ConfiguracionAlmacenes(IndiceAlmacenFactura).IndiceEmpresa).IdEmpresa
                        Apunte.TipoDeApunte = Apuntes.TiposDeApunte.PagoCompras
                        Apunte.TipoDeOperacion = Apuntes.TiposDeOperacion.Compras
                        Apunte.NumeroDeAsiento = NumeroAsiento
                        Apunte.NumeroDeApunte = NumeroApunte
                        Apunte.FechaContable = FechaAsiento
                        Apunte.Cuenta = ConfigAlmacenPaymentMethods(i).AccountForPurchase
                        Apunte.TituloCuenta = ConfigAlmacenPaymentMethods(i).Name
                        Apunte.Concepto = "Pago Fac.Nº: " & Serie & "/" & Documento & " " & Proveedor.AccountCode
                        ' Lineapago is the running position among the payment lines, and
                        ' NumeroLineasPago is the number of invoice-level Payment nodes read.
                        Apunte.Lineapago = NumeroLineaPago
                        Apunte.NumeroLineasPago = NumeroLineasPago
                        Apunte.ImporteDebe = 0
                        Apunte.ImporteHaber = ConfigAlmacenPaymentMethods(i).SumAmount
                        Apunte.BaseImponible = 0
                        Apunte.TipoDeIva = ""
                        Apunte.CuotaDeIva = 0
                        Apunte.Serie = Serie
                        Apunte.ContrapartidaDeIva = ""
                        Apunte.DesdeNumero = 0
                        Apunte.HastaNumero = 0
                        Apunte.Documento = Documento
                        Apunte.Proyecto = Declaraciones.ConfiguracionAlmacenes(IndiceAlmacenFactura).DepartamentoProyecto
                        Apunte.AccountCode = Proveedor.AccountCode
                        Apunte.FiscalName = ""
                        Apunte.Cif = ""
                        Apunte.Street = ""
                        Apunte.City = ""
                        Apunte.Region = ""
                        Apunte.ZipCode = ""
                        ' The cash flag is set only when the method's Type is exactly "Efectivo".
                        If ConfigAlmacenPaymentMethods(i).Type = "Efectivo" Then
                            Apunte.CobroEnMetalico = True
                        Else
                            Apunte.CobroEnMetalico = False
                        End If
                        Declaraciones.Asientos.Add(Apunte)
                    End If
                Next
                ' Runs the same filter again, so every payment-method credit precedes all the
                ' matching supplier debits that settle the invoice.
                For i = 0 To Declaraciones.ConfiguracionAlmacenes(IndiceAlmacenFactura).FormasDePago.Length - 1
                    If ConfigAlmacenPaymentMethods(i).Name <> "" And ConfigAlmacenPaymentMethods(i).SumAmount <> 0 And ConfigAlmacenPaymentMethods(i).AccountForPurchase <> "" Then
                        Apunte = New Apuntes
                        NumeroApunte += 1
                        Apunte.Local = IndiceAlmacenFactura
                        Apunte.EmpresaContable = Declaraciones.ConfiguracionEmpresas(Declaraciones.ConfiguracionAlmacenes(IndiceAlmacenFactura).IndiceEmpresa).IdEmpresa
                        Apunte.TipoDeApunte = Apuntes.TiposDeApunte.ProveedorPago
                        Apunte.TipoDeOperacion = Apuntes.TiposDeOperacion.Compras
                        Apunte.NumeroDeAsiento = NumeroAsiento
                        Apunte.NumeroDeApunte = NumeroApunte
                        Apunte.FechaContable = FechaAsiento
                        Apunte.Cuenta = Proveedor.AccountCode
                        Apunte.TituloCuenta = Proveedor.FiscalName
                        Apunte.Concepto = "Pago S/Fac.Nº: " & Serie & "/" & Documento
                        ' No increment in this loop, so every supplier payment line carries the
                        ' final count from the loop above.
                        Apunte.Lineapago = NumeroLineaPago
                        Apunte.NumeroLineasPago = NumeroLineasPago
                        Apunte.ImporteDebe = ConfigAlmacenPaymentMethods(i).SumAmount
                        Apunte.ImporteHaber = 0
                        Apunte.BaseImponible = 0
                        Apunte.TipoDeIva = ""
                        Apunte.CuotaDeIva = 0
                        Apunte.Serie = Serie
                        Apunte.ContrapartidaDeIva = ""
                        Apunte.DesdeNumero = 0
                        Apunte.HastaNumero = 0
                        Apunte.Documento = Documento
                        Apunte.Proyecto = Declaraciones.ConfiguracionAlmacenes(IndiceAlmacenFactura).DepartamentoProyecto
                        Apunte.AccountCode = ""
                        Apunte.FiscalName = ""
                        Apunte.Cif = ""
                        Apunte.Street = ""
                        Apunte.City = ""
                        Apunte.Region = ""
                        Apunte.ZipCode = ""
                        Declaraciones.Asientos.Add(Apunte)
                    End If
                Next
                ' Advanced only after a posted invoice and written back through ByRef each time,
                ' so the caller keeps the next free number for the invoices already added.
                NumeroAsiento += 1
                NumeroAsientoInicial = NumeroAsiento
            End If
        Next
        Return True
    End Function

End Class

' Reads a purchase-invoice XML file and turns each invoice not yet marked as accounted into one
' accounting entry, whose lines are appended to Declaraciones.Asientos. Each invoice is read in
' two passes. The first pass walks its delivery notes, grouped by the warehouse each one names, to
' build per-warehouse VAT sums, the supplier amount and the cash flags. The second pass reads the
' invoice-level Totals, Taxes and Payments into the tables of the accounting warehouse. The entry
' is then written in a fixed order: supplier credit, purchase and VAT debits per warehouse, an
' optional rounding line, and a pair of lines per payment method. Entry numbers start at the
' caller's NumeroAsientoInicial, and the next free number is passed back through that ByRef
' argument after each posted invoice.
Imports System.Data.SqlClient
Imports System.Xml
Imports MySql.Data
Imports MySql.Data.MySqlClient

Partial Public Class XmlA3con

    ''' <summary>
    ''' Returns False only when the file has no PurchaseInvoice node. Otherwise it returns True,
    ''' even when every invoice is already accounted and nothing is posted. On return
    ''' NumeroAsientoInicial holds the number after the last entry written, or is unchanged if none
    ''' was written. XmlDocument.Load throws on a missing or malformed file, and that exception is
    ''' not caught here.
    ''' </summary>
    Public Function XML_PurchaseInvoice(ByVal Fichero As String, ByRef NumeroAsientoInicial As Integer) As Boolean

        Dim xmlDoc As XmlDocument = New XmlDocument()
        xmlDoc.Load(Fichero)

        Dim Lista As XmlNodeList
        Dim ListaFormasDePago As XmlNodeList
        Dim ListaImpuestos As XmlNodeList
        Dim ListaAlbaranes As XmlNodeList

        Dim Registro As XmlNode
        Dim Nodo As XmlNode
        Dim FormadePago As XmlNode
        Dim Impuesto As XmlNode
        Dim NodoProveedor As XmlNode
        Dim Albaran As XmlNode

        ' IvasAlmacen is indexed by (warehouse row, VAT account position) and collects
        ' delivery-note sums. IvasEmpresa and FormasDePagoEmpresa hold the tables of the
        ' accounting warehouse and collect the invoice-level taxes and payments.
        ' FormasDePagoAlmacen holds the payment table used while reading delivery notes.
        Dim FormasDePagoAlmacen() As Declaraciones.PaymentMethod
        Dim FormasDePagoEmpresa() As Declaraciones.PaymentMethod
        Dim IvasEmpresa() As Declaraciones.Tax
        Dim IvasAlmacen(,) As Declaraciones.Tax

        Dim FechaDocumento As String
        Dim FechaContable As String
        Dim FechaContableCorta As String
        Dim Contabilizado As Boolean

        Dim Serie As String
        Dim SerieAsiento As String
        Dim Documento As String
        Dim TipoDeDocumento As String

        Dim CuentaProveedor As String
        Dim PrefijoProveedores As Double
        Dim LongitudPrefijo As Integer
        Dim Almacen As Integer

        Dim Proveedor As Declaraciones.Clientes
        Dim Apunte As Apuntes

        Dim CodigoFormaDePago As Integer
        Dim IndiceFormaDePago As Integer
        Dim ImporteFormaPago As Double

        Dim ImporteTotal As Decimal
        Dim ImporteBase As Decimal
        Dim ImporteIva As Decimal
        Dim PporIva As Double
        Dim PorcentajeIva As Double
        Dim IndiceIva As Integer

        Dim CodigoAlmacen As Integer
        Dim IndiceAlmacen As Integer
        Dim AlmacenContable As Integer

        Dim BasesLocal As Decimal
        Dim IvasLocal As Decimal
        Dim ImporteTotalesLocal As Decimal

        Dim ImporteTotalFactura As Decimal
        Dim ImporteBaseFactura As Decimal
        Dim ImporteIvaFactura As Decimal
        ' Sum of base plus VAT over every delivery-note tax line; it becomes the supplier credit,
        ' rather than the invoice GrossAmount.
        Dim ImporteProveedor As Decimal

        ' Invoice-level gross amount, against which the posted bases and VAT are checked to
        ' produce the rounding line.
        Dim totaldocumento As Decimal
        Dim TotalBases As Decimal
        Dim TotalIvas As Decimal
        Dim Redondeo As Decimal

        ' These count cash and non-cash payments across all delivery notes of one invoice;
        ' together they decide EnMetalico.
        Dim PagosEnEfectivo As Integer
        Dim OtrosPagos As Integer
        ' NumeroLineasIva and NumeroLineasPago count the invoice-level Tax and Payment nodes. They
        ' are stamped on each VAT or payment line as totals, next to the running LineaIva and
        ' LineaPago.
        Dim NumeroLineasIva As Integer
        Dim NumeroLineasPago As Integer
        Dim LineaIva As Integer
        Dim LineaPago As Integer

        ' NumeroDeAsiento is the entry number, one per posted invoice. NumeroDeApunte numbers the
        ' lines within that entry, starting at 1 with the supplier line.
        Dim NumeroDeApunte As Integer = 1
        Dim NumeroDeAsiento As Integer = NumeroAsientoInicial

        ' The leading // finds PurchaseInvoices elements at any depth, so the invoice list need
        ' not be the document root.
        Lista = xmlDoc.SelectNodes("//PurchaseInvoices/PurchaseInvoice")

        If Lista.Count = 0 Then
            XML_PurchaseInvoice = False
        Else
            For Each Registro In Lista

                ' The arrays are re-dimensioned at the start of each invoice so that sums from one
                ' invoice never carry into the next. IvasAlmacen, IvasPorAlmacen and
                ' PagosPorAlmacen get one row more than there are warehouses, because a VB upper
                ' bound is inclusive.
                ReDim FormasDePagoAlmacen(Declaraciones.ConfiguracionFormasDePago.Length - 1)
                ReDim IvasAlmacen(Declaraciones.ConfiguracionAlmacenes.Length, Declaraciones.ConfiguracionIvas.Length - 1)
                ReDim IvasEmpresa(Declaraciones.ConfiguracionIvas.Length - 1)
                ReDim FormasDePagoEmpresa(Declaraciones.ConfiguracionFormasDePago.Length - 1)
                Dim IvasPorAlmacen(Declaraciones.ConfiguracionAlmacenes.Length) As Integer
                Dim PagosPorAlmacen(Declaraciones.ConfiguracionAlmacenes.Length) As Integer

                ' Serie is required: if the attribute is missing, GetNamedItem returns Nothing,
                ' .Value throws, and the whole run stops.
                Serie = Registro.Attributes.GetNamedItem("Serie").Value
                SerieAsiento = Serie

                ' If DocumentType is missing, .Value throws on Nothing, and the catch replaces the
                ' attribute with a lookup by series. Any other exception is treated the same way.
                Try
                    TipoDeDocumento = Registro.Attributes.GetNamedItem("DocumentType").Value
                Catch ex As Exception
                    TipoDeDocumento = AccesoSql.ObtenerTipoDeDocumento(Serie)
                End Try

                ' The supplier's own document number is preferred; the invoice Number is used only
                ' when SupplierDocumentNumber is absent.
                If IsNothing(Registro.Attributes.GetNamedItem("SupplierDocumentNumber")) Then
                    Documento = Registro.Attributes.GetNamedItem("Number").Value
                Else
                    Documento = Registro.Attributes.GetNamedItem("SupplierDocumentNumber").Value
                End If

                FechaDocumento = Registro.Attributes.GetNamedItem("Date").Value
                ' CDate parses the Date text under the current culture. FechaContable is eight
                ' digits (year, month, day), and FechaContableCorta is day-month-two-digit-year
                ' with hyphens.
                FechaContable = CDate(FechaDocumento).ToString("yyyyMMdd")
                FechaContableCorta = CDate(FechaDocumento).ToString("dd-MM-yy")

                ' CBool accepts Boolean words or numeric text, where any nonzero number means
                ' True. Other text throws and stops the run.
                Contabilizado = CBool(Registro.Attributes.GetNamedItem("Accounted").Value)

                ' A Supplier child with every one of these attributes is required, because each
                ' missing attribute throws on .Value. The text fields are upper-cased; ZipCode is
                ' kept as given.
                NodoProveedor = Registro.SelectSingleNode("Supplier")
                Proveedor.Id = NodoProveedor.Attributes.GetNamedItem("Id").Value
                Proveedor.FiscalName = NodoProveedor.Attributes.GetNamedItem("FiscalName").Value.ToUpper()
                Proveedor.Cif = NodoProveedor.Attributes.GetNamedItem("Cif").Value.ToUpper()
                Proveedor.Street = NodoProveedor.Attributes.GetNamedItem("Street").Value.ToUpper()
                Proveedor.City = NodoProveedor.Attributes.GetNamedItem("City").Value.ToUpper()
                Proveedor.Region = NodoProveedor.Attributes.GetNamedItem("Region").Value.ToUpper()
                Proveedor.ZipCode = NodoProveedor.Attributes.GetNamedItem("ZipCode").Value
                Proveedor.ApplySurcharge = CBool(NodoProveedor.Attributes.GetNamedItem("ApplySurcharge").Value)
                Proveedor.SumGrossAmount = CStr(0)
                Proveedor.SumNetAmount = CStr(0)
                Proveedor.SumVatAmount = CStr(0)

                ' Invoices already marked as accounted are skipped entirely: they add no lines and
                ' use no entry number.
                If Not Contabilizado Then

                    ' Every per-invoice counter restarts here. ImporteEnMetalico and EnMetalico
                    ' are not locals of this method, so their last values stay visible after it
                    ' returns.
                    NumeroLineasIva = 0
                    NumeroLineasPago = 0
                    ImporteProveedor = 0
                    ' El efectivo y su marca son de todos los albaranes de la factura.
                    ImporteEnMetalico = 0
                    PagosEnEfectivo = 0
                    OtrosPagos = 0
                    EnMetalico = False

                    ' Copies each warehouse's VAT account definitions into its row, with zero
                    ' sums. The inner bound is that warehouse's own NumeroDeCuentasDeIva, so no
                    ' warehouse may have more accounts than ConfiguracionIvas has entries, or the
                    ' second index goes out of range.
                    For FilaAlmacen As Integer = 0 To Declaraciones.ConfiguracionAlmacenes.Length - 1
                        For IndiceCuenta As Integer = 0 To Declaraciones.ConfiguracionAlmacenes(FilaAlmacen).NumeroDeCuentasDeIva - 1
                            IvasAlmacen(FilaAlmacen, IndiceCuenta).Id = Declaraciones.ConfiguracionAlmacenes(FilaAlmacen).CuentasDeIva(IndiceCuenta).Id
                            IvasAlmacen(FilaAlmacen, IndiceCuenta).Name = Declaraciones.ConfiguracionAlmacenes(FilaAlmacen).CuentasDeIva(IndiceCuenta).Name
                            IvasAlmacen(FilaAlmacen, IndiceCuenta).Type = Declaraciones.ConfiguracionAlmacenes(FilaAlmacen).CuentasDeIva(IndiceCuenta).Type
                            IvasAlmacen(FilaAlmacen, IndiceCuenta).AccountForPurchase = Declaraciones.ConfiguracionAlmacenes(FilaAlmacen).CuentasDeIva(IndiceCuenta).AccountForPurchase
                            IvasAlmacen(FilaAlmacen, IndiceCuenta).sumNetAmount = CStr(0)
                            IvasAlmacen(FilaAlmacen, IndiceCuenta).SumVatAmount = CStr(0)
                            IvasAlmacen(FilaAlmacen, IndiceCuenta).SumGrossAmount = CStr(0)
                        Next
                    Next

                    ' The payment table for the delivery-note pass comes from the row at
                    ' IndiceAlmacen before any note of this invoice is read. That row is the one
                    ' left by the previous invoice, or row 0 for the first invoice.
                    Array.Copy(Declaraciones.ConfiguracionAlmacenes(IndiceAlmacen).FormasDePago, FormasDePagoAlmacen, Declaraciones.ConfiguracionAlmacenes(IndiceAlmacen).FormasDePago.Length)

                    ' An invoice with no delivery notes leaves every IvasAlmacen sum at zero, so
                    ' it gets no purchase or VAT lines, and IndiceAlmacen keeps its earlier value.
                    ListaAlbaranes = Registro.SelectNodes("IncomingDeliveryNotes/IncomingDeliveryNote")

                    For Each Albaran In ListaAlbaranes

                        CodigoAlmacen = CInt(Albaran.SelectSingleNode("Warehouse").Attributes.GetNamedItem("Id").Value)

                        ' This linear search has no Exit For, so the last matching row wins. If no
                        ' row matches, IndiceAlmacen keeps its previous value and the note is
                        ' booked under that earlier warehouse.
                        For IndiceBusqueda As Integer = 0 To Declaraciones.NumeroDeAlmacenes - 1
                            If CDbl(Declaraciones.ConfiguracionAlmacenes(IndiceBusqueda).IdAlmacen) = CodigoAlmacen Then
                                IndiceAlmacen = IndiceBusqueda
                            End If
                        Next

                        Almacen = CInt(Declaraciones.ConfiguracionAlmacenes(IndiceAlmacen).IdAlmacen)

                        CuentaProveedor = ""

                        ' In generic mode every supplier of this warehouse posts to one configured
                        ' account. Otherwise the supplier's own AccountCode is used, or a
                        ' generated one when it is missing or unusable.
                        If Declaraciones.ConfiguracionAlmacenes(IndiceAlmacen).ModoCuentaGenericaProveedores Then
                            CuentaProveedor = Declaraciones.ConfiguracionAlmacenes(IndiceAlmacen).CuentaGenericaProveedores
                        Else
                            Proveedor.AccountCode = ""
                            If Not IsNothing(NodoProveedor.Attributes.GetNamedItem("AccountCode")) Then
                                CuentaProveedor = NodoProveedor.Attributes.GetNamedItem("AccountCode").Value
                            End If
                            If CuentaProveedor <> "" Then
                                ' VB And binds tighter than Or, so this reads: Val = 0 Or (not
                                ' "40" And not "41"). For example, "4000123" is kept, while
                                ' "5720001" and any non-numeric code (Val 0) are replaced by a
                                ' generated account.
                                If Val(CuentaProveedor) = 0 Or CuentaProveedor.Substring(0, 2) <> "40" And CuentaProveedor.Substring(0, 2) <> "41" Then
                                    PrefijoProveedores = Val(Declaraciones.ConfiguracionAlmacenes(IndiceAlmacen).PrefijoCuentaProveedores)
                                    LongitudPrefijo = PrefijoProveedores.ToString().Length
                                    ' The generated account is built from the warehouse id, the
                                    ' warehouse's supplier prefix, the company's chart-of-accounts
                                    ' digit count and the supplier Id.
                                    CuentaProveedor = Libreria.GeneraCuentaContable(CInt(Declaraciones.ConfiguracionAlmacenes(IndiceAlmacen).IdAlmacen), Declaraciones.ConfiguracionAlmacenes(IndiceAlmacen).PrefijoCuentaProveedores, Declaraciones.ConfiguracionEmpresas(Declaraciones.ConfiguracionAlmacenes(IndiceAlmacen).IndiceEmpresa).DigitosPlanContable, Proveedor.Id)
                                End If
                            Else
                                ' When there is no AccountCode attribute, or it is empty, the
                                ' account is always generated.
                                PrefijoProveedores = Val(Declaraciones.ConfiguracionAlmacenes(IndiceAlmacen).PrefijoCuentaProveedores)
                                LongitudPrefijo = PrefijoProveedores.ToString().Length
                                CuentaProveedor = Libreria.GeneraCuentaContable(CInt(Declaraciones.ConfiguracionAlmacenes(IndiceAlmacen).IdAlmacen), Declaraciones.ConfiguracionAlmacenes(IndiceAlmacen).PrefijoCuentaProveedores, Declaraciones.ConfiguracionEmpresas(Declaraciones.ConfiguracionAlmacenes(IndiceAlmacen).IndiceEmpresa).DigitosPlanContable, Proveedor.Id)
                            End If
                        End If

                        ' The account is set once per delivery note, so the warehouse of the last
                        ' note decides the supplier account used on every line of the entry.
                        Proveedor.AccountCode = CuentaProveedor

                        Nodo = Albaran.SelectSingleNode("Totals")
                        ' Each point is replaced by a comma before CDbl, so parsing relies on a
                        ' current culture whose decimal separator is the comma. Math.Round then
                        ' keeps two decimals, for example "12.3456" becomes 12.35.
                        BasesLocal = CDec(Math.Round(CDbl(Nodo.Attributes.GetNamedItem("NetAmount").Value.Replace(".", ",")), 2))
                        IvasLocal = CDec(Math.Round(CDbl(Nodo.Attributes.GetNamedItem("VatAmount").Value.Replace(".", ",")), 2))
                        ImporteTotalesLocal = CDec(Math.Round(CDbl(Nodo.Attributes.GetNamedItem("GrossAmount").Value.Replace(".", ",")), 2))

                        ' Each Tax of a note adds into the IvasAlmacen row of that note's
                        ' warehouse. Notes from several warehouses therefore build separate rows
                        ' within one invoice.
                        ListaImpuestos = Albaran.SelectNodes("Totals/Taxes/Tax")

                        For Each Impuesto In ListaImpuestos
                            If Not IsNothing(Impuesto) Then
                                ImporteTotal = CDec(Math.Round(CDbl(Impuesto.Attributes.GetNamedItem("GrossAmount").Value.Replace(".", ",")), 2))
                                PporIva = CDbl(Impuesto.Attributes.GetNamedItem("VatRate").Value.Replace(".", ","))
                                ImporteBase = CDec(Math.Round(CDbl(Impuesto.Attributes.GetNamedItem("NetAmount").Value.Replace(".", ",")), 2))
                                ImporteIva = CDec(Math.Round(CDbl(Impuesto.Attributes.GetNamedItem("VatAmount").Value.Replace(".", ",")), 2))

                                ' VatRate is a fraction, and Type holds a percentage, so the rate
                                ' is scaled before matching: a VatRate of 0.21 is compared as 21.
                                PorcentajeIva = PporIva * 100

                                IndiceIva = -1
                                For IndiceTipo As Integer = 0 To Declaraciones.ConfiguracionAlmacenes(IndiceAlmacen).NumeroDeCuentasDeIva - 1
                                    If CDbl(IvasAlmacen(IndiceAlmacen, IndiceTipo).Type) = PorcentajeIva Then
                                        IndiceIva = IndiceTipo
                                        Exit For
                                    End If
                                Next

                                ' A rate with no matching account is logged and added to position
                                ' 1, the second account of the row. The amounts are still posted,
                                ' but under that account's type.
                                If IndiceIva = -1 Then
                                    Libreria.LineaLog("La tabla de Ivas no se corresponde con la definida en el enlace")
                                    IndiceIva = 1
                                End If

                                IvasAlmacen(IndiceAlmacen, IndiceIva).SumGrossAmount += ImporteTotal
                                IvasAlmacen(IndiceAlmacen, IndiceIva).sumNetAmount += ImporteBase
                                IvasAlmacen(IndiceAlmacen, IndiceIva).SumVatAmount += ImporteIva

                                ' For example, tax lines of 100 + 21 and 50 + 5 make the supplier
                                ' amount 176.
                                ImporteProveedor += ImporteBase + ImporteIva

                                IvasPorAlmacen(IndiceAlmacen) += 1
                            End If
                        Next

                        ' Delivery-note payments are matched against FormasDePagoAlmacen. Of this
                        ' pass, only the cash total and the cash and non-cash counts feed the
                        ' entry lines.
                        ListaFormasDePago = Albaran.SelectNodes("Payments/Payment")

                        For Each FormadePago In ListaFormasDePago
                            If FormadePago Is Nothing Then Exit For

                            CodigoFormaDePago = CInt(FormadePago.Attributes.GetNamedItem("MethodId").Value)
                            ' Amount is parsed with the same comma replacement but, unlike the tax
                            ' amounts, it is not rounded.
                            ImporteFormaPago = CDbl(FormadePago.Attributes.GetNamedItem("Amount").Value.Replace(".", ","))

                            IndiceFormaDePago = -1
                            ' Una forma de pago que no está en la tabla del almacén se anota en la
                            ' posición 1, como en las ventas.
                            For IndiceForma As Integer = 0 To FormasDePagoAlmacen.Length - 1
                                If FormasDePagoAlmacen(IndiceForma).Id = CodigoFormaDePago Then
                                    IndiceFormaDePago = IndiceForma
                                    Exit For
                                End If
                            Next
                            If IndiceFormaDePago = -1 Then
                                Libreria.LineaLog("La tabla de formas de pago no se corresponde con la definida en el enlace para las compras")
                                IndiceFormaDePago = 1
                            End If

                            FormasDePagoAlmacen(IndiceFormaDePago).SumAmount += ImporteFormaPago

                            ' The cash test compares the configured Type with the exact text
                            ' "Efectivo", so a different spelling or case counts as a non-cash
                            ' payment.
                            If FormasDePagoAlmacen(IndiceFormaDePago).Type = "Efectivo" Then
                                ImporteEnMetalico += ImporteFormaPago
                                PagosEnEfectivo += 1
                            Else
                                OtrosPagos += 1
                            End If

                            PagosPorAlmacen(IndiceAlmacen) += 1
                        Next

                        ' Un cobro que no es en efectivo en los albaranes lo quita; sólo cobros en
                        ' efectivo lo ponen. Sin cobros queda en False.
                        If OtrosPagos > 0 Then
                            EnMetalico = False
                        ElseIf PagosEnEfectivo > 0 Then
                            EnMetalico = True
                        End If

                    Next

                    ' In multi-company mode the accounting warehouse is that of the last delivery
                    ' note. Otherwise row 0 supplies the company, project, rounding account and
                    ' payment tables for every invoice.
                    If Declaraciones.MySettings.ModoSociedad = Declaraciones.Modo.MultiplesSociedades Then
                        AlmacenContable = IndiceAlmacen
                    Else
                        AlmacenContable = 0
                    End If

                    ' Only NumeroDeCuentasDeIva VAT accounts are copied, so the positions of
                    ' IvasEmpresa beyond that count keep default values.
                    Array.Copy(Declaraciones.ConfiguracionAlmacenes(AlmacenContable).CuentasDeIva, IvasEmpresa, Declaraciones.ConfiguracionAlmacenes(AlmacenContable).NumeroDeCuentasDeIva)
                    Array.Copy(Declaraciones.ConfiguracionAlmacenes(AlmacenContable).FormasDePago, FormasDePagoEmpresa, Declaraciones.ConfiguracionAlmacenes(AlmacenContable).FormasDePago.Length)

                    ' The invoice's net and VAT totals are stored on Proveedor, and its gross
                    ' total drives the rounding line.
                    Nodo = Registro.SelectSingleNode("Totals")
                    ImporteBaseFactura = CDec(Math.Round(CDbl(Nodo.Attributes.GetNamedItem("NetAmount").Value.Replace(".", ",")), 2))
                    ImporteIvaFactura = CDec(Math.Round(CDbl(Nodo.Attributes.GetNamedItem("VatAmount").Value.Replace(".", ",")), 2))
                    ImporteTotalFactura = CDec(Math.Round(CDbl(Nodo.Attributes.GetNamedItem("GrossAmount").Value.Replace(".", ",")), 2))

                    ' Invoice-level taxes are summed into IvasEmpresa and counted in
                    ' NumeroLineasIva. The purchase and VAT lines below are built from
                    ' IvasAlmacen, so this pass supplies the count stamped on the VAT lines.
                    ListaImpuestos = Registro.SelectNodes("Totals/Taxes/Tax")

                    For Each Impuesto In ListaImpuestos
                        If Not IsNothing(Impuesto) Then
                            ImporteTotal = CDec(Math.Round(CDbl(Impuesto.Attributes.GetNamedItem("GrossAmount").Value.Replace(".", ",")), 2))
                            PporIva = CDbl(Impuesto.Attributes.GetNamedItem("VatRate").Value.Replace(".", ","))
                            ImporteBase = CDec(Math.Round(CDbl(Impuesto.Attributes.GetNamedItem("NetAmount").Value.Replace(".", ",")), 2))
                            ImporteIva = CDec(Math.Round(CDbl(Impuesto.Attributes.GetNamedItem("VatAmount").Value.Replace(".", ",")), 2))

                            PorcentajeIva = PporIva * 100

                            IndiceIva = -1
                            For IndiceTipo As Integer = 0 To Declaraciones.ConfiguracionAlmacenes(AlmacenContable).NumeroDeCuentasDeIva - 1
                                If CDbl(IvasEmpresa(IndiceTipo).Type) = PorcentajeIva Then
                                    IndiceIva = IndiceTipo
                                    Exit For
                                End If
                            Next

                            If IndiceIva = -1 Then
                                Libreria.LineaLog("La tabla de Ivas no se corresponde con la definida en el enlace")
                                IndiceIva = 1
                            End If

                            IvasEmpresa(IndiceIva).SumGrossAmount += ImporteTotal
                            IvasEmpresa(IndiceIva).sumNetAmount += ImporteBase
                            IvasEmpresa(IndiceIva).SumVatAmount += ImporteIva

                            NumeroLineasIva += 1
                        End If
                    Next

                    ' Invoice-level payments fill FormasDePagoEmpresa, which alone drives the
                    ' payment lines. NumeroLineasPago counts every Payment node, including
                    ' unmatched ones sent to position 1.
                    ListaFormasDePago = Registro.SelectNodes("Payments/Payment")

                    For Each FormadePago In ListaFormasDePago
                        If FormadePago Is Nothing Then Exit For

                        CodigoFormaDePago = CInt(FormadePago.Attributes.GetNamedItem("MethodId").Value)
                        ImporteFormaPago = CDbl(FormadePago.Attributes.GetNamedItem("Amount").Value.Replace(".", ","))

                        IndiceFormaDePago = -1
                        For IndiceForma As Integer = 0 To FormasDePagoEmpresa.Length - 1
                            If FormasDePagoEmpresa(IndiceForma).Id = CodigoFormaDePago Then
                                IndiceFormaDePago = IndiceForma
                                Exit For
                            End If
                        Next
                        If IndiceFormaDePago = -1 Then
                            Libreria.LineaLog("La tabla de formas de pago no se corresponde con la definida en el enlace para las compras")
                            IndiceFormaDePago = 1
                        End If

                        FormasDePagoEmpresa(IndiceFormaDePago).SumAmount += ImporteFormaPago

                        NumeroLineasPago += 1
                    Next

                    ' The invoice totals are kept as strings on Proveedor. The gross amount comes back
                    ' as totaldocumento for the rounding check.
                    Proveedor.SumGrossAmount = CStr(ImporteTotalFactura)
                    Proveedor.SumNetAmount = CStr(ImporteBaseFactura)
                    Proveedor.SumVatAmount = CStr(ImporteIvaFactura)

                    Apunte = New Apuntes()
                    NumeroDeApunte = 1
                    ' Local holds the warehouse row index as text, not its IdAlmacen.
                    Apunte.Local = CStr(AlmacenContable)
                    Apunte.EmpresaContable = Declaraciones.ConfiguracionEmpresas(Declaraciones.ConfiguracionAlmacenes(AlmacenContable).IndiceEmpresa).IdEmpresa
                    Apunte.TipoDeApunte = Apuntes.TiposDeApunte.Proveedor
                    Apunte.NumeroDeAsiento = NumeroDeAsiento
                    Apunte.NumeroDeApunte = NumeroDeApunte
                    Apunte.FechaContable = FechaContable
                    Apunte.Cuenta = Proveedor.AccountCode
                    Apunte.TituloCuenta = Proveedor.FiscalName
                    Apunte.Concepto = "S/Fac.Nº: " & SerieAsiento & "/" & Documento
                    Apunte.ImporteDebe = 0
                    Apunte.ImporteHaber = CDbl(ImporteProveedor)
                    Apunte.TipoDeOperacion = Apuntes.TiposDeOperacion.Compras
                    Apunte.BaseImponible = 0
                    Apunte.TipoDeIva = ""
                    Apunte.CuotaDeIva = 0
                    Apunte.Serie = SerieAsiento
                    Apunte.ContrapartidaDeIva = ""
                    Apunte.DesdeNumero = 0
                    Apunte.HastaNumero = 0
                    Apunte.Documento = Documento
                    Apunte.Proyecto = Declaraciones.ConfiguracionAlmacenes(AlmacenContable).DepartamentoProyecto
                    Apunte.AccountCode = Proveedor.AccountCode
                    Apunte.FiscalName = Proveedor.FiscalName
                    Apunte.Cif = Proveedor.Cif
                    Apunte.Street = Proveedor.Street
                    Apunte.City = Proveedor.City
                    Apunte.Region = Proveedor.Region
                    Apunte.ZipCode = Proveedor.ZipCode
                    Apunte.CobroEnMetalico = EnMetalico
                    Apunte.importeEnMetalico = ImporteEnMetalico
                    Declaraciones.Asientos.Add(Apunte)

                    ' Reads the gross total back from the string it was stored as; CStr and CDec
                    ' both use the current culture, so the value round-trips.
                    totaldocumento = CDec(Proveedor.SumGrossAmount)
                    TotalBases = 0
                    TotalIvas = 0
                    LineaIva = 0

                    ' Cada almacén recorre sus propias cuentas de IVA. PporIva se reutiliza aquí
                    ' como contador Double, por eso cada índice pasa por CInt.
                    For FilaAlmacen As Integer = 0 To Declaraciones.NumeroDeAlmacenes - 1
                        ' This condition looks only at AlmacenContable, not at FilaAlmacen, so
                        ' either every warehouse row is posted or none is.
                        If Declaraciones.ConfiguracionEmpresas(Declaraciones.ConfiguracionAlmacenes(AlmacenContable).IndiceEmpresa).IdEmpresa <> "" Then

                            For PporIva = 0 To Declaraciones.ConfiguracionAlmacenes(FilaAlmacen).NumeroDeCuentasDeIva - 1

                                ' A purchase line is written only for an account with a nonzero
                                ' net sum. It debits that net amount to the purchase account of
                                ' the warehouse that received the goods, and Local is that
                                ' warehouse's row.
                                If CDbl(IvasAlmacen(FilaAlmacen, CInt(PporIva)).sumNetAmount) <> 0 Then
                                    Apunte = New Apuntes()
                                    NumeroDeApunte += 1
                                    With Apunte
                                        .Local = CStr(FilaAlmacen)
                                        .EmpresaContable = Declaraciones.ConfiguracionEmpresas(Declaraciones.ConfiguracionAlmacenes(AlmacenContable).IndiceEmpresa).IdEmpresa
                                        .TipoDeApunte = Apuntes.TiposDeApunte.Compras
                                        .TipoDeOperacion = Apuntes.TiposDeOperacion.Compras
                                        .ImporteDebe = CDbl(IvasAlmacen(FilaAlmacen, CInt(PporIva)).sumNetAmount)
                                        .NumeroDeAsiento = NumeroDeAsiento
                                        .NumeroDeApunte = NumeroDeApunte
                                        .FechaContable = FechaContable
                                        .Cuenta = Declaraciones.ConfiguracionAlmacenes(FilaAlmacen).CuentaCompras
                                        .TituloCuenta = "Compras " & Declaraciones.ConfiguracionAlmacenes(FilaAlmacen).NombreDelAlmacen
                                        .Concepto = "Fac.Nº: " & SerieAsiento & "/" & Documento & " " & Proveedor.AccountCode
                                        .ImporteHaber = 0
                                        .BaseImponible = 0
                                        .TipoDeIva = ""
                                        .CuotaDeIva = 0
                                        .Serie = SerieAsiento
                                        .ContrapartidaDeIva = ""
                                        .DesdeNumero = 0
                                        .HastaNumero = 0
                                        .Documento = Documento
                                        .Proyecto = Declaraciones.ConfiguracionAlmacenes(FilaAlmacen).DepartamentoProyecto
                                        .AccountCode = Proveedor.AccountCode
                                        .FiscalName = Proveedor.FiscalName
                                        .Cif = Proveedor.Cif
                                        .Street = Proveedor.Street
                                        .City = Proveedor.City
                                        .Region = Proveedor.Region
                                        .ZipCode = Proveedor.ZipCode
                                        .CobroEnMetalico = EnMetalico
                                        .importeEnMetalico = ImporteEnMetalico
                                    End With
                                    Declaraciones.Asientos.Add(Apunte)
                                    TotalBases += CDbl(IvasAlmacen(FilaAlmacen, CInt(PporIva)).sumNetAmount)
                                End If

                                ' A VAT line needs a named account and a nonzero base, so a
                                ' zero-rate account with a base still gets a line with a zero
                                ' debit. Cuenta holds the warehouse purchase account, and the VAT
                                ' account goes in AccountCode. LineaIva numbers these lines from 1
                                ' across all warehouses, so it can differ from NumeroLineasIva,
                                ' which counts invoice-level tax nodes.
                                If IvasAlmacen(FilaAlmacen, CInt(PporIva)).Name <> "" And Not (CDbl(IvasAlmacen(FilaAlmacen, CInt(PporIva)).sumNetAmount) = 0) Then
                                    LineaIva += 1
                                    Apunte = New Apuntes()
                                    NumeroDeApunte += 1
                                    With Apunte
                                        .Local = CStr(AlmacenContable)
                                        .EmpresaContable = Declaraciones.ConfiguracionEmpresas(Declaraciones.ConfiguracionAlmacenes(AlmacenContable).IndiceEmpresa).IdEmpresa
                                        .TipoDeApunte = Apuntes.TiposDeApunte.IvaCompras
                                        .TipoDeOperacion = Apuntes.TiposDeOperacion.Compras
                                        .NumeroDeAsiento = NumeroDeAsiento
                                        .NumeroDeApunte = NumeroDeApunte
                                        .FechaContable = FechaContable
                                        .Cuenta = Declaraciones.ConfiguracionAlmacenes(FilaAlmacen).CuentaCompras
                                        .TituloCuenta = "H.P. Iva Soportado " & IvasAlmacen(FilaAlmacen, CInt(PporIva)).Type & "%"
                                        .Concepto = "Fac.Nº: " & SerieAsiento & "/" & Documento & " " & Proveedor.AccountCode
                                        .ImporteDebe = CDbl(IvasAlmacen(FilaAlmacen, CInt(PporIva)).SumVatAmount)
                                        .ImporteHaber = 0
                                        .BaseImponible = CDbl(IvasAlmacen(FilaAlmacen, CInt(PporIva)).sumNetAmount)
                                        .LineaIva = LineaIva
                                        .NumeroLineasIva = NumeroLineasIva
                                        .TipoDeIva = IvasAlmacen(FilaAlmacen, CInt(PporIva)).Type
                                        .CuotaDeIva = CDbl(IvasAlmacen(FilaAlmacen, CInt(PporIva)).SumVatAmount)
                                        .Serie = SerieAsiento
                                        .ContrapartidaDeIva = Proveedor.AccountCode
                                        .DesdeNumero = 0
                                        .HastaNumero = 0
                                        .Documento = Documento
                                        .Proyecto = Declaraciones.ConfiguracionAlmacenes(AlmacenContable).DepartamentoProyecto
                                        .AccountCode = IvasAlmacen(FilaAlmacen, CInt(PporIva)).AccountForPurchase
                                        .FiscalName = Proveedor.FiscalName
                                        .Cif = Proveedor.Cif
                                        .Street = Proveedor.Street
                                        .City = Proveedor.City
                                        .Region = Proveedor.Region
                                        .ZipCode = Proveedor.ZipCode
                                        .CobroEnMetalico = EnMetalico
                                        .importeEnMetalico = ImporteEnMetalico
                                    End With
                                    Declaraciones.Asientos.Add(Apunte)
                                    TotalIvas += CDbl(IvasAlmacen(FilaAlmacen, CInt(PporIva)).SumVatAmount)
                                End If

                            Next
                        End If
                    Next

                    ' Rounding is the invoice gross minus the posted bases and VAT. For example, a
                    ' gross of 121.01 against a base of 100 and VAT of 21 posts a debit of 0.01.
                    ' If the lines exceed the gross, the debit is negative.
                    Redondeo = totaldocumento - TotalBases - TotalIvas

                    If Redondeo <> 0 Then
                        Apunte = New Apuntes()
                        NumeroDeApunte += 1
                        With Apunte
                            .Local = CStr(AlmacenContable)
                            .EmpresaContable = Declaraciones.ConfiguracionEmpresas(Declaraciones.ConfiguracionAlmacenes(AlmacenContable).IndiceEmpresa).IdEmpresa
                            .TipoDeApunte = Apuntes.TiposDeApunte.Redondeo
                            .TipoDeOperacion = Apuntes.TiposDeOperacion.OperacionHabitual
                            .NumeroDeAsiento = NumeroDeAsiento
                            .NumeroDeApunte = NumeroDeApunte
                            .FechaContable = FechaContable
                            .Cuenta = Declaraciones.ConfiguracionAlmacenes(AlmacenContable).CuentaDiferenciasPorRedondeo
                            .TituloCuenta = "Dif.Red. " & Declaraciones.ConfiguracionAlmacenes(AlmacenContable).NombreDelAlmacen
                            .Concepto = "Aj.Red.Fac.Nº: " & SerieAsiento & "/" & Documento & " " & Proveedor.AccountCode
                            .ImporteDebe = CDbl(Redondeo)
                            .ImporteHaber = 0
                            .BaseImponible = 0
                            .TipoDeIva = ""
                            .CuotaDeIva = 0
                            .Serie = SerieAsiento
                            .ContrapartidaDeIva = ""
                            .DesdeNumero = 0
                            .HastaNumero = 0
                            .Proyecto = Declaraciones.ConfiguracionAlmacenes(AlmacenContable).DepartamentoProyecto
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
                        Declaraciones.Asientos.Add(Apunte)
                    End If

                    LineaPago = 0

                    ' A payment method gets lines only if it has a name, a nonzero sum and an
                    ' AccountForPurchase that is not Nothing. An empty-string account passes this
                    ' test.
                    For IndiceForma As Integer = 0 To FormasDePagoEmpresa.Length - 1
                        If FormasDePagoEmpresa(IndiceForma).Name <> "" And Not (CDbl(FormasDePagoEmpresa(IndiceForma).SumAmount) = 0) And Not IsNothing(FormasDePagoEmpresa(IndiceForma).AccountForPurchase) Then

                            LineaPago += 1

                            ' The first line of the pair credits the payment account. Its
                            ' CobroEnMetalico follows this method's own type, and
                            ' importeEnMetalico is not set on it.
                            Apunte = New Apuntes()
                            NumeroDeApunte += 1
                            With Apunte
                                .Local = CStr(AlmacenContable)
                                .EmpresaContable = Declaraciones.ConfiguracionEmpresas(Declaraciones.ConfiguracionAlmacenes(AlmacenContable).IndiceEmpresa).IdEmpresa
                                .TipoDeApunte = Apuntes.TiposDeApunte.PagoCompras
                                .TipoDeOperacion = Apuntes.TiposDeOperacion.Compras
                                .NumeroDeAsiento = NumeroDeAsiento
                                .NumeroDeApunte = NumeroDeApunte
                                .FechaContable = FechaContable
                                .Cuenta = FormasDePagoEmpresa(IndiceForma).AccountForPurchase
                                .TituloCuenta = FormasDePagoEmpresa(IndiceForma).Name
                                .Concepto = "Pago Fac.Nº: " & SerieAsiento & "/" & Documento & " " & Proveedor.AccountCode
                                .Lineapago = LineaPago
                                .NumeroLineasPago = NumeroLineasPago
                                .ImporteDebe = 0
                                .ImporteHaber = CDbl(FormasDePagoEmpresa(IndiceForma).SumAmount)
                                .BaseImponible = 0
                                .TipoDeIva = ""
                                .CuotaDeIva = 0
                                .Serie = SerieAsiento
                                .ContrapartidaDeIva = ""
                                .DesdeNumero = 0
                                .HastaNumero = 0
                                .Documento = Documento
                                .Proyecto = Declaraciones.ConfiguracionAlmacenes(AlmacenContable).DepartamentoProyecto
                                .AccountCode = Proveedor.AccountCode
                                .FiscalName = Proveedor.FiscalName
                                .Cif = Proveedor.Cif
                                .Street = Proveedor.Street
                                .City = Proveedor.City
                                .Region = Proveedor.Region
                                .ZipCode = Proveedor.ZipCode
                                If FormasDePagoEmpresa(IndiceForma).Type = "Efectivo" Then
                                    .CobroEnMetalico = True
                                Else
                                    .CobroEnMetalico = False
                                End If
                            End With
                            Declaraciones.Asientos.Add(Apunte)

                            ' The second line debits the supplier by the same amount, offsetting
                            ' the supplier credit. Both lines share one LineaPago value.
                            Apunte = New Apuntes()
                            NumeroDeApunte += 1
                            Apunte.Local = CStr(AlmacenContable)
                            Apunte.EmpresaContable = Declaraciones.ConfiguracionEmpresas(Declaraciones.ConfiguracionAlmacenes(AlmacenContable).IndiceEmpresa).IdEmpresa
                            Apunte.TipoDeApunte = Apuntes.TiposDeApunte.ProveedorPago
                            Apunte.TipoDeOperacion = Apuntes.TiposDeOperacion.Compras
                            Apunte.NumeroDeAsiento = NumeroDeAsiento
                            Apunte.NumeroDeApunte = NumeroDeApunte
                            Apunte.FechaContable = FechaContable
                            Apunte.Cuenta = Proveedor.AccountCode
                            Apunte.TituloCuenta = Proveedor.FiscalName
                            Apunte.Concepto = "Pago S/Fac.Nº: " & SerieAsiento & "/" & Documento
                            Apunte.Lineapago = LineaPago
                            Apunte.NumeroLineasPago = NumeroLineasPago
                            Apunte.ImporteDebe = CDbl(FormasDePagoEmpresa(IndiceForma).SumAmount)
                            Apunte.ImporteHaber = 0
                            Apunte.BaseImponible = 0
                            Apunte.TipoDeIva = ""
                            Apunte.CuotaDeIva = 0
                            Apunte.Serie = SerieAsiento
                            Apunte.ContrapartidaDeIva = ""
                            Apunte.DesdeNumero = 0
                            Apunte.HastaNumero = 0
                            Apunte.Documento = Documento
                            Apunte.Proyecto = Declaraciones.ConfiguracionAlmacenes(AlmacenContable).DepartamentoProyecto
                            Apunte.AccountCode = Proveedor.AccountCode
                            Apunte.FiscalName = Proveedor.FiscalName
                            Apunte.Cif = Proveedor.Cif
                            Apunte.Street = Proveedor.Street
                            Apunte.City = Proveedor.City
                            Apunte.Region = Proveedor.Region
                            Apunte.ZipCode = Proveedor.ZipCode
                            Apunte.CobroEnMetalico = EnMetalico
                            Apunte.importeEnMetalico = ImporteEnMetalico
                            Declaraciones.Asientos.Add(Apunte)

                        End If
                    Next

                    ' The entry number advances only after an invoice is posted, and it is written
                    ' back at once. If a later invoice throws, the caller still holds the next
                    ' free number.
                    NumeroDeAsiento += 1
                    NumeroAsientoInicial = NumeroDeAsiento

                End If

            Next

            ' Reached whenever the file has at least one invoice, whether or not any invoice was
            ' posted.
            XML_PurchaseInvoice = True
        End If

    End Function
End Class

' Reads an invoice XML export and turns its simplified invoices into one grouped accounting entry,
' appended to Asientos. It keeps only BasicInvoice documents whose Workplace Id equals the local's
' IdLocal. For those it adds up totals per VAT rate (Ivas), per payment method (FormasDePago), per
' point-of-sale terminal (Datafonos) and one customer total (Cliente). It then writes, in order, a
' customer debit, a sales credit per terminal, a VAT credit per rate, an optional rounding line, a
' collection debit per payment method and a matching customer credit per method. Every apunte
' shares NumeroAsientoInicial, which goes up by one only when the method returns True.
Imports System.Management
Imports MySql.Data.MySqlClient
Imports SpreadsheetLight
Imports System.Xml
Imports CylaRo.Declaraciones

Partial Public Class XmlGeneral

    ''' <summary>
    ''' Fichero is a path loaded with XmlDocument.Load. NumeroAsientoInicial is ByRef, so the caller
    ''' gets the next entry number after a successful call. Local indexes ConfiguracionLocales, and
    ''' through its IndiceEmpresa also ConfiguracionEmpresas. Returns False when the file has no
    ''' Invoice nodes or no invoice passes the BasicInvoice/workplace filter; in both cases nothing
    ''' is added to Asientos.
    ''' </summary>
    Function XML_BasicInvoicesGrouped(ByVal Fichero As String, ByRef NumeroAsientoInicial As Integer, ByVal Local As Integer) As Boolean

        Dim nodeList As XmlNodeList
        Dim nodeListPayments As XmlNodeList
        Dim nodeListTotals As XmlNodeList
        Dim nodeTax As XmlNode
        Dim nodePayments As XmlNode
        Dim nodeListLineas As XmlNodeList
        Dim nodelinea As XmlNode

        Dim FormasDePago(NumeroDeFormasDePago - 1) As PaymentMethod

        Dim Ivas(NumeroDeTiposDeIva - 1) As Tax

        Dim Datafonos(NumeroDeTpvs - 1) As Pos

        ' The declared sizes above are replaced here by the local's configuration. ReDim with
        ' upper bound NumeroDeCuentasDeIva gives NumeroDeCuentasDeIva + 1 slots. Array.Copy then
        ' needs CuentasDeIva to have no more elements than that, or it throws.
        ReDim Ivas(ConfiguracionLocales(Local).NumeroDeCuentasDeIva)
        Array.Copy(ConfiguracionLocales(Local).CuentasDeIva, Ivas, ConfiguracionLocales(Local).CuentasDeIva.Length)

        ' Same sizing rule for payment methods: CountPaymentMethod + 1 slots. The loops below that
        ' run 0 To CountPaymentMethod rely on this upper bound.
        ReDim FormasDePago(ConfiguracionLocales(Local).CountPaymentMethod)
        Array.Copy(ConfiguracionLocales(Local).PaymentMethod, FormasDePago, ConfiguracionLocales(Local).PaymentMethod.Length)

        ' Same sizing rule for terminals. The order of Tpvs is kept, so an index found by
        ' searching ConfiguracionLocales(Local).Tpvs can be used directly on Datafonos.
        ReDim Datafonos(ConfiguracionLocales(Local).NumeroDeTpvs)
        Array.Copy(ConfiguracionLocales(Local).Tpvs, Datafonos, ConfiguracionLocales(Local).Tpvs.Length)

        '*** Preparamos las variables ***

        Dim ImporteDelCliente As Double
        ' Collects gross, net and VAT of every matching invoice; its SumGrossAmount becomes the
        ' single customer debit and ImporteTicket.
        Dim Cliente As Clientes

        Dim DocumentType As String = "" 'Serie 
        Dim Serie As String = "" 'Serie 
        Dim Documento As Integer 'Número de documento 

        Dim Serie_Format As String
        Dim FechaCont As String = ""


        Dim Formapago As Integer
        Dim Datafono As Integer
        Dim IndiceFormapago As Integer
        Dim IndiceDatafono As Integer

        Dim ImportePropina As Double
        Dim TotalPago As Double
        Dim CuotaIva As Decimal
        Dim CuotaCalculada As Decimal


        Dim ImporteTicket As Decimal
        Dim PosNum1 As Integer

        ' DesdeNumero and HastaNumero are strings compared against the Integer Documento, so VB
        ' converts them numerically. "9999999" acts as the marker that no invoice matched, checked
        ' after the loop. Example: matching numbers 120, 87, 134 leave Desde "87" and Hasta "134".
        Dim DesdeNumero As String = "9999999"
        Dim HastaNumero As String = "0"

        Dim Linea As Integer

        Dim Concepto As String

        Dim IdEmpresaActual As String = ""

        Dim IdPuestoDeTrabajo As Integer

        Dim doc As New XmlDocument
        ' A missing or malformed file makes Load throw, and nothing in this method catches it.
        doc.Load(Fichero)

        'Preparamos el archivo Xml
        nodeList = doc.SelectNodes("//Invoices/Invoice")
        ' No Invoice nodes at all: return before any totals or apuntes are built.
        If nodeList.Count = 0 Then Return False

        Dim decBaseAcumulada As Double
        Dim decIvaAcumulado As Double

        Dim decSumLineasBruto As Double
        Dim decSumLineasBase As Double
        Dim decSumLineasIva As Double

        Dim decSumTotales As Double



        ' Every Invoice node is read, but only those passing the DocumentType and workplace test
        ' below add to the totals.
        For Each nodeInvoice As XmlNode In nodeList


            ' Serie is required. If the attribute is absent, GetNamedItem returns Nothing and
            ' .Value throws outside any Try.
            Serie = nodeInvoice.Attributes.GetNamedItem("Serie").Value
            ' DocumentType is optional in the XML. When the attribute is missing, the .Value
            ' access throws and the Catch asks AccesoSql for the type that belongs to the series.
            Try
                DocumentType = nodeInvoice.Attributes.GetNamedItem("DocumentType").Value
            Catch ex As Exception
                DocumentType = AccesoSql.ObtenerTipoDeDocumento(Serie)
            End Try

            ' Number is converted implicitly to Integer, so a non-numeric value throws here.
            Documento = nodeInvoice.Attributes.GetNamedItem("Number").Value
            Dim BusinessDay_Aux = nodeInvoice.Attributes.GetNamedItem("BusinessDay").Value
            ' CDate parses BusinessDay with the current culture. FechaCont is reassigned for every
            ' Invoice node, matching or not, so all apuntes carry the business day of the last
            ' node in the file.
            FechaCont = CDate(BusinessDay_Aux).ToString("yyyyMMdd")
            Dim Fecha_doc = CDate(BusinessDay_Aux).ToString("dd-MM-yy")
            ' The workplace Id is compared with the local's IdLocal in the filter below.
            IdPuestoDeTrabajo = nodeInvoice.SelectSingleNode("Workplace").Attributes.GetNamedItem("Id").Value
            Dim Id_Local As Integer = ConfiguracionLocales(Local).IdLocal
            IdEmpresaActual = ConfiguracionEmpresas(ConfiguracionLocales(Local).IndiceEmpresa).IdEmpresa


            '' Exportar las facturas simplificadas  
            If DocumentType = "BasicInvoice" And Id_Local = IdPuestoDeTrabajo Then
                ' Facturas

                Serie_Format = Left(Serie, 2)


                Dim Descontado As Boolean = False

                If Documento < DesdeNumero Then DesdeNumero = Documento
                If Documento > HastaNumero Then HastaNumero = Documento

                Dim Totals As XmlNode = nodeInvoice.SelectSingleNode("Totals")
                ' Decimal points are swapped for commas before the implicit conversion, so this
                ' parsing assumes a current culture whose decimal separator is a comma. Example:
                ' "12.50" becomes "12,50", which reads as 12.5.
                Dim GrossAmount As Decimal = Totals.Attributes.GetNamedItem("GrossAmount").Value.Replace(".", ",")
                Dim NetAmount As Decimal = Totals.Attributes.GetNamedItem("NetAmount").Value.Replace(".", ",")
                Dim VatAmount As Decimal = Totals.Attributes.GetNamedItem("VatAmount").Value.Replace(".", ",")

                'Calculamos los totales
                nodeListLineas = nodeInvoice.SelectSingleNode("InvoiceItems").SelectNodes("Item")
                For Each nodeItem As XmlNode In nodeListLineas

                    ' DiscountRate is compared as the exact text "1.00", so "1" or "1.0" do not
                    ' count. The flag is reset for each Item and then applies to all of that
                    ' item's lines.
                    If nodeItem.SelectSingleNode("Discounts").Attributes.GetNamedItem("DiscountRate").Value = "1.00" Then
                        Descontado = True
                    Else
                        Descontado = False
                    End If

                    Dim nodeListLineas1 As XmlNodeList = nodeItem.SelectSingleNode("Lines").SelectNodes("Line")
                    For Each nodelinea In nodeListLineas1

                        ' Comprobamos si el Detalle de la factura esta Descontado o no
                        ' Y si cada una de las lineas también lo está

                        If nodelinea.Attributes.GetNamedItem("DiscountRate").Value = "1.00" Or Descontado Then

                            ' Only lines whose own DiscountRate is "1.00", or whose item is
                            ' flagged, are added. Example: for a first included line of 2 × 5.50
                            ' with VatRate 0.10, ImporteDelCliente is 11, the base added is 10 and
                            ' the quota added is 1.
                            ImporteDelCliente += nodelinea.Attributes.GetNamedItem("Quantity").Value.Replace(".", ",") * nodelinea.Attributes.GetNamedItem("UnitPrice").Value.Replace(".", ",")

                            '** Calculamos la Base de cada una de las Lineas y los acumulamos

                            '' Si el P.V.P. Incluye IVA 
                            '' la Base imp = P.V.P. / (1 + Porcentaje de IVA)
                            decBaseAcumulada += (ImporteDelCliente / (1 + nodelinea.Attributes.GetNamedItem("VatRate").Value.Replace(".", ",")))

                            '** Calculamos la Cuota de IVA de cada una de las Lineas y las acumulamos
                            '' La cuota = Base imp de la Línea * Porcentaje de IVA
                            decIvaAcumulado += ImporteDelCliente - decBaseAcumulada

                        End If
                    Next
                    ' The per-item results are added into the decSumLineas accumulators after each
                    ' item's lines have been processed.
                    decSumLineasBruto += ImporteDelCliente
                    decSumLineasBase += decBaseAcumulada
                    decSumLineasIva += decIvaAcumulado
                Next



                'Recorremos nodo de Impuestos
                nodeListTotals = nodeInvoice.SelectNodes("Totals/Taxes/Tax")
                ' Each Tax node under Totals/Taxes gives one rate's gross, net and VAT for this
                ' invoice. Those amounts are added to the Ivas slot whose Type matches the rate.
                For Each nodeTax In nodeListTotals

                    '' Si tiene Iva se regista en la matriz Ivas() correspondiente
                    If Not IsNothing(nodeTax) Then

                        Dim GrossAmount_aux As Decimal = nodeTax.Attributes.GetNamedItem("GrossAmount").Value.Replace(".", ",")
                        ' VatRate arrives as a fraction. It is turned into a percentage below so
                        ' it can be compared with Ivas(i).Type.
                        Dim VatRate As Double = nodeTax.Attributes.GetNamedItem("VatRate").Value.Replace(".", ",")
                        Dim NetAmount_aux As Decimal = nodeTax.Attributes.GetNamedItem("NetAmount").Value.Replace(".", ",")
                        Dim VatAmount_aux As Decimal = nodeTax.Attributes.GetNamedItem("VatAmount").Value.Replace(".", ",")


                        '' Comprobamos el tipo de iva (redondeado: 0.07 * 100 no da 7 exacto)
                        Dim tipoIvaActual As Double = Math.Round(VatRate * 100, 2)

                        Dim IndiceIva As Integer = -1
                        ' Only the first NumeroDeCuentasDeIva slots are searched; the extra slot
                        ' that ReDim adds is never matched.
                        For i = 0 To Declaraciones.ConfiguracionLocales(Local).NumeroDeCuentasDeIva - 1
                            If Ivas(i).Type = tipoIvaActual Then
                                IndiceIva = i
                                Exit For
                            End If
                        Next

                        ' A rate with no matching configured slot is logged and its amounts are
                        ' added to slot 1.
                        If IndiceIva = -1 Then
                            Libreria.LineaLog("La tabla de Ivas no se corresponde con la definida en el enlace")
                            IndiceIva = 1
                        End If

                        ' Amounts add up across all matching invoices, so each slot ends with the
                        ' day's totals for its rate.
                        Ivas(IndiceIva).SumGrossAmount += Convert.ToDouble(GrossAmount_aux)
                        Ivas(IndiceIva).sumNetAmount += Convert.ToDouble(NetAmount_aux)
                        Ivas(IndiceIva).SumVatAmount += Convert.ToDouble(VatAmount_aux)

                    End If

                Next

                ' Recorremos formas de pago se registra en la matriz FormasDePago() correspondiente
                nodeListPayments = nodeInvoice.SelectNodes("Payments/Payment")
                ' Sin pagos, la factura va al primer terminal.
                IndiceDatafono = 0
                ' One Try covers all payments of the invoice. An exception, such as a missing
                ' attribute, shows a message box, logs the error and skips that invoice's
                ' remaining payments. The invoice's net amount is still added to a terminal
                ' afterwards, using whatever IndiceDatafono holds at that point.
                Try
                    For Each nodePayments In nodeListPayments

                        If nodePayments Is Nothing Then
                            Exit For
                        End If

                        ' MethodId is converted implicitly to Integer and matched against
                        ' FormasDePago(i).Id.
                        Formapago = nodePayments.Attributes.GetNamedItem("MethodId").Value
                        ' TipAmount is read only when MySettings selects the Restauracion version;
                        ' otherwise ImportePropina is never assigned and stays 0.
                        If MySettings.VersionAgora = VersionAgora.Restauracion Then
                            ImportePropina = nodePayments.Attributes.GetNamedItem("TipAmount").Value.Replace(".", ",")
                        End If
                        TotalPago = nodePayments.Attributes.GetNamedItem("Amount").Value.Replace(".", ",")

                        IndiceFormapago = -1
                        ' This search runs 0 To CountPaymentMethod inclusive, which matches the
                        ' ReDim upper bound above.
                        For i = 0 To Declaraciones.ConfiguracionLocales(Local).CountPaymentMethod
                            If FormasDePago(i).Id = Formapago Then
                                IndiceFormapago = i
                                Exit For
                            End If
                        Next
                        ' Una forma de pago que no está en el enlace se registra y se anota en la
                        ' posición 1.
                        If IndiceFormapago = -1 Then
                            Libreria.LineaLog("La tabla de formas de pago no se corresponde con la definida en el enlace para las ventas")
                            IndiceFormapago = 1
                        End If
                        ' Tips are kept apart in SumTipAmount. Only SumAmount is posted in the
                        ' collection apuntes further down.
                        FormasDePago(IndiceFormapago).SumAmount += TotalPago
                        FormasDePago(IndiceFormapago).SumTipAmount += ImportePropina

                        '' Comprobamos de qué tipo de TPV es el pago
                        Datafono = nodePayments.Attributes.GetNamedItem("PosId").Value
                        IndiceDatafono = -1
                        For i = 0 To Declaraciones.ConfiguracionLocales(Local).NumeroDeTpvs - 1
                            If Declaraciones.ConfiguracionLocales(Local).Tpvs(i).Id = Datafono Then
                                IndiceDatafono = i
                                Exit For
                            End If
                        Next

                        ' An unknown PosId is logged and the terminal index falls back to 1.
                        If IndiceDatafono = -1 Then
                            Libreria.LineaLog("La tabla de Puntos de venta no se corresponde con la definida en el enlace")
                            IndiceDatafono = 1
                        End If

                    Next
                Catch ex As Exception
                    ' MsgBox blocks until the user closes it, so this path needs an interactive
                    ' session.
                    MsgBox(ex.ToString, , "Error al Contabilizar el documento")
                    Libreria.Errores_Log(ex.ToString & " Documento: " & Serie & "-" & CStr(Documento))
                End Try

                decSumTotales += NetAmount

                ' The whole invoice's net amount goes to the terminal of its last payment.
                Datafonos(IndiceDatafono).SumAmmount = Datafonos(IndiceDatafono).SumAmmount + NetAmount


                ' The same NetAmount goes into SumAmmount and SumBasicInvoice. The first is posted
                ' as the terminal's credit; the second is summed into TotalVentas for the rounding
                ' calculation.
                Datafonos(IndiceDatafono).SumBasicInvoice = Datafonos(IndiceDatafono).SumBasicInvoice + NetAmount
                ' Cliente's Id and Tax are set to 0 on every matching invoice, while its sums keep
                ' growing across invoices.
                Cliente.Id = 0
                Cliente.Tax = 0
                Cliente.SumGrossAmount += GrossAmount
                Cliente.SumNetAmount += NetAmount
                Cliente.SumVatAmount += VatAmount
            End If


        Next

        ' Sólo existe algún punto de venta?
        If DesdeNumero = "9999999" Then
            ' No invoice passed the filter: return False, leaving Asientos and
            ' NumeroAsientoInicial unchanged.
            Return False
        End If

        ' Calculamos los campos que necesitaremos para hacer el registro de apunts
        Dim LineasInsertadasIva As Integer = 0
        ' These counts are passed on to each VAT and payment apunte as NumeroLineasIva and
        ' NumeroLineasPago, together with their running LineaIva and Lineapago index.
        For i = 0 To ConfiguracionLocales(Local).NumeroDeCuentasDeIva - 1
            If IsNothing(Ivas(i).SumGrossAmount) Then
            Else
                LineasInsertadasIva = LineasInsertadasIva + 1
            End If
        Next
        Dim LineasInsertadasPago As Integer = 0
        For i = 0 To ConfiguracionLocales(Local).CountPaymentMethod
            If IsNothing(FormasDePago(i).SumAmount) Then
            Else
                LineasInsertadasPago = LineasInsertadasPago + 1
            End If
        Next

        'Registramos los Apuntes
        Concepto = Serie_Format & ": " & DesdeNumero & "-" & HastaNumero

        Dim Apunte As New Apuntes
        ' Linea numbers the apuntes of this entry from 1 upward, in the order they are added to
        ' Asientos.
        Linea = 1
        ' 1. Apunte de Clientes al DEBE
        Apunte.Local = Local
        Apunte.EmpresaContable = IdEmpresaActual
        Apunte.TipoDeApunte = Apuntes.TiposDeApunte.Cliente
        Apunte.TipoDeOperacion = Apuntes.TiposDeOperacion.ResumenDeTickets
        ' Every apunte below uses the same NumeroDeAsiento, so they form a single entry; the
        ' number goes up only at the end.
        Apunte.NumeroDeAsiento = NumeroAsientoInicial
        Apunte.NumeroDeApunte = Linea
        Apunte.FechaContable = FechaCont
        Apunte.Cuenta = ConfiguracionLocales(Local).CuentaClientes
        Apunte.TituloCuenta = "Contados " & ConfiguracionLocales(Local).NombreDelLocal
        Apunte.Concepto = "Vtas." & Concepto
        ' The customer debit is the summed gross of all matching invoices, and it is the amount
        ' the credits below must balance.
        Apunte.ImporteDebe = Cliente.SumGrossAmount
        Apunte.ImporteHaber = 0
        Apunte.BaseImponible = 0
        Apunte.TipoDeIva = ""
        Apunte.CuotaDeIva = 0
        Apunte.Serie = Serie_Format
        Apunte.ContrapartidaDeIva = ""

        ' Document reference for two of the accounting-application settings: the last four digits
        ' of each bound, zero-padded, joined together. Example: Desde "87" and Hasta "1134" give
        ' "00871134". Right keeps the last digits, so 123456 contributes "3456".
        If MySettings.AplicacionContable = AplicacionContable.Contaplus Or
           MySettings.AplicacionContable = AplicacionContable.SaecData Then
            Apunte.Documento = Right(DesdeNumero, 4).PadLeft(4, "0") & Right(HastaNumero, 4).PadLeft(4, "0")
        End If
        ' For this accounting-application setting, five digits per bound separated by a dash.
        ' Example: "87" and "1134" give "00087-01134".
        If MySettings.AplicacionContable = AplicacionContable.Contasol Then
            Apunte.Documento = Right(DesdeNumero, 5).PadLeft(5, "0") & "-" & Right(HastaNumero, 5).PadLeft(5, "0")
        End If
        Apunte.DesdeNumero = DesdeNumero
        Apunte.HastaNumero = HastaNumero
        Apunte.Proyecto = ConfiguracionLocales(Local).DepartamentoProyecto
        Apunte.AccountCode = ConfiguracionLocales(Local).CuentaClientes
        Apunte.FiscalName = "Contados " & ConfiguracionLocales(Local).NombreDelLocal
        Apunte.Cif = ""
        Apunte.Street = ""
        Apunte.City = ""
        Apunte.Region = ""
        Apunte.ZipCode = ""
        Apunte.DepartamentoProyecto = ConfiguracionLocales(Local).DepartamentoProyecto

        ' Asientos is shared outside this method, and apuntes are only ever appended to it.
        Asientos.Add(Apunte)

        ' 2. Apuntes de Ventas al HABER
        ImporteTicket = Cliente.SumGrossAmount
        Dim TotalVentas As Decimal = 0
        ' One sales credit per terminal. Terminals with no name or no BasicInvoice amount produce
        ' no apunte and no Linea number.
        For PosNum1 = 0 To ConfiguracionLocales(Local).NumeroDeTpvs - 1
            ' Por cada Pos Un apunte (*** NO SE PUEDE HACER AGRUPADO)
            ' Sí para los Ivas y cobros
            If Datafonos(PosNum1).Name <> "" And Datafonos(PosNum1).SumBasicInvoice <> 0 Then
                Apunte = New Apuntes
                Linea += 1
                Apunte.Local = Local
                Apunte.EmpresaContable = IdEmpresaActual
                Apunte.TipoDeApunte = Apuntes.TiposDeApunte.Ventas
                Apunte.TipoDeOperacion = Apuntes.TiposDeOperacion.ResumenDeTickets
                Apunte.NumeroDeAsiento = NumeroAsientoInicial
                Apunte.NumeroDeApunte = Linea
                Apunte.FechaContable = FechaCont
                ' The account is the first series' Prefix followed by the terminal's Suffix.
                ' Example: prefix "700" and suffix "01" give "70001".
                Apunte.Cuenta = ConfiguracionLocales(Local).Series(0).Prefix & Datafonos(PosNum1).Suffix
                Apunte.TituloCuenta = "Vtas. " & Datafonos(PosNum1).Name
                Apunte.Concepto = "Vtas." & Concepto
                Apunte.ImporteDebe = 0
                Apunte.ImporteHaber = Datafonos(PosNum1).SumAmmount
                Apunte.BaseImponible = 0
                Apunte.TipoDeIva = ""
                Apunte.CuotaDeIva = 0
                Apunte.Serie = Serie_Format
                Apunte.ContrapartidaDeIva = ""
                If MySettings.AplicacionContable = AplicacionContable.Contaplus Or
                   MySettings.AplicacionContable = AplicacionContable.SaecData Then
                    Apunte.Documento = Right(DesdeNumero, 4).PadLeft(4, "0") & Right(HastaNumero, 4).PadLeft(4, "0")
                End If
                If MySettings.AplicacionContable = AplicacionContable.Contasol Then
                    Apunte.Documento = Right(DesdeNumero, 5).PadLeft(5, "0") & "-" & Right(HastaNumero, 5).PadLeft(5, "0")
                End If
                Apunte.DesdeNumero = DesdeNumero
                Apunte.HastaNumero = HastaNumero
                Apunte.Proyecto = ConfiguracionLocales(Local).DepartamentoProyecto
                Apunte.AccountCode = ""
                Apunte.FiscalName = ""
                Apunte.Cif = ""
                Apunte.Street = ""
                Apunte.City = ""
                Apunte.Region = ""
                Apunte.ZipCode = ""
                Apunte.DepartamentoProyecto = ConfiguracionLocales(Local).DepartamentoProyecto

                Asientos.Add(Apunte)
                ' TotalVentas adds SumBasicInvoice. Both it and the SumAmmount credited above grew
                ' by the same NetAmount values in this method.
                TotalVentas += Datafonos(PosNum1).SumBasicInvoice
            End If
        Next

        'Insertamos los IVAS, pasamos del IVA incluido al apunte del HABER
        '       *** Si se desea se pueden recalcuar con el IVA correcto porque se acumulan los importes, lo que provoca pequeñas descuadres de alrededor de un céntimo
        '       RecalcularIVA = ON -> Lo recalcula


        Dim indiceLineaIva As Integer
        Dim CuotaIvaAcumulado As Decimal = 0
        For i As Double = 0 To ConfiguracionLocales(Local).NumeroDeCuentasDeIva - 1
            ' A VAT apunte is written only for named rates with a non-zero gross total.
            If Ivas(i).Name <> "" And Ivas(i).SumGrossAmount <> 0 Then


                ' Computes the quota from the VAT-included gross and the percentage. Example:
                ' gross 110 at Type 10 gives 110 / 110 × 10 = 10.00.
                CuotaCalculada = Math.Round(Ivas(i).SumGrossAmount / (100 + Ivas(i).Type) * Ivas(i).Type, 2)


                ' When RecalcularIva is on and the computed quota differs from the XML sum by at
                ' least a cent, the computed quota is used. Example: an XML sum of 9.98 against
                ' 10.00 gives Resta 0.02, so 10.00 is posted.
                Dim Resta As Decimal = Math.Round((CuotaCalculada - Ivas(i).SumVatAmount), 2)
                If ConfiguracionLocales(Local).RecalcularIva And Math.Abs(Resta) >= 0.01 Then
                    CuotaIva = CuotaCalculada
                Else
                    CuotaIva = Ivas(i).SumVatAmount
                End If

                indiceLineaIva += 1

                Apunte = New Apuntes

                Linea += 1

                Apunte.Local = Local
                Apunte.EmpresaContable = IdEmpresaActual
                Apunte.TipoDeApunte = Apuntes.TiposDeApunte.IvaVentas
                Apunte.TipoDeOperacion = Apuntes.TiposDeOperacion.ResumenDeTickets
                Apunte.NumeroDeAsiento = NumeroAsientoInicial
                Apunte.NumeroDeApunte = Linea
                Apunte.FechaContable = FechaCont
                Apunte.Cuenta = Ivas(i).Account
                Apunte.TituloCuenta = "H.P. Iva Repercutido " & Ivas(i).Type
                Apunte.Concepto = "Vtas." & Concepto
                Apunte.ImporteDebe = 0
                Apunte.ImporteHaber = CuotaIva

                ' Campos para el control del reparto global de la Cuota del IVA
                Apunte.LineaIva = indiceLineaIva
                Apunte.NumeroLineasIva = LineasInsertadasIva

                ' The base is taken as gross minus the chosen quota. Example: 110 − 10 = 100.
                Apunte.BaseImponible = Ivas(i).SumGrossAmount - CuotaIva
                Apunte.TipoDeIva = Ivas(i).Type
                Apunte.CuotaDeIva = CuotaIva
                Apunte.Serie = Serie_Format
                ' The VAT counterpart is the same customer account that was debited in the first
                ' apunte.
                Apunte.ContrapartidaDeIva = ConfiguracionLocales(Local).CuentaClientes
                If MySettings.AplicacionContable = AplicacionContable.Contaplus Or
                   MySettings.AplicacionContable = AplicacionContable.SaecData Then
                    Apunte.Documento = Right(DesdeNumero, 4).PadLeft(4, "0") & Right(HastaNumero, 4).PadLeft(4, "0")
                End If
                If MySettings.AplicacionContable = AplicacionContable.Contasol Then
                    Apunte.Documento = Right(DesdeNumero, 5).PadLeft(5, "0") & "-" & Right(HastaNumero, 5).PadLeft(5, "0")
                End If

                Apunte.DesdeNumero = DesdeNumero
                Apunte.HastaNumero = HastaNumero
                Apunte.Proyecto = ConfiguracionLocales(Local).DepartamentoProyecto

                Apunte.AccountCode = Ivas(i).Account
                Apunte.FiscalName = "Contados " & ConfiguracionLocales(Local).NombreDelLocal
                Apunte.Cif = ""
                Apunte.Street = ""
                Apunte.City = ""
                Apunte.Region = ""
                Apunte.ZipCode = ""
                Apunte.DepartamentoProyecto = ConfiguracionLocales(Local).DepartamentoProyecto

                Asientos.Add(Apunte)
                ' Adds up the quotas actually posted, so the rounding line reflects whichever
                ' quota each rate used.
                CuotaIvaAcumulado += CuotaIva

            End If
        Next


        Dim DiferenciasPorRedondeo As Decimal
        ' Whatever the sales and VAT credits do not cover of the customer debit. Example: gross
        ' 110.00, sales 100.01 and VAT 10.00 give −0.01, which is posted as a credit of −0.01.
        DiferenciasPorRedondeo = ImporteTicket - TotalVentas - CuotaIvaAcumulado


        ' The rounding apunte is added only for a non-zero difference, and it uses the local's
        ' CuentaDiferenciasPorRedondeo.
        If Not DiferenciasPorRedondeo = 0 Then

            Apunte = New Apuntes
            Linea = Linea + 1
            Apunte.Local = Local
            Apunte.EmpresaContable = IdEmpresaActual
            Apunte.TipoDeApunte = Apuntes.TiposDeApunte.Redondeo
            Apunte.TipoDeOperacion = Apuntes.TiposDeOperacion.ResumenDeTickets
            Apunte.NumeroDeAsiento = NumeroAsientoInicial
            Apunte.NumeroDeApunte = Linea
            Apunte.FechaContable = FechaCont
            Apunte.Cuenta = ConfiguracionLocales(Local).CuentaDiferenciasPorRedondeo
            Apunte.TituloCuenta = "Diferencias por redondeo"
            Apunte.Concepto = "Aj.Red." & Concepto
            Apunte.ImporteDebe = 0
            Apunte.ImporteHaber = DiferenciasPorRedondeo
            Apunte.BaseImponible = 0
            Apunte.TipoDeIva = ""
            Apunte.CuotaDeIva = 0
            Apunte.Serie = Serie_Format
            Apunte.ContrapartidaDeIva = ""
            If MySettings.AplicacionContable = AplicacionContable.Contaplus Or
               MySettings.AplicacionContable = AplicacionContable.SaecData Then
                Apunte.Documento = Right(DesdeNumero, 4).PadLeft(4, "0") & Right(HastaNumero, 4).PadLeft(4, "0")
            End If
            If MySettings.AplicacionContable = AplicacionContable.Contasol Then
                Apunte.Documento = Right(DesdeNumero, 5).PadLeft(5, "0") & "-" & Right(HastaNumero, 5).PadLeft(5, "0")
            End If
            Apunte.DesdeNumero = DesdeNumero
            Apunte.HastaNumero = HastaNumero
            Apunte.Proyecto = ConfiguracionLocales(Local).DepartamentoProyecto
            Apunte.AccountCode = ""
            Apunte.FiscalName = ""
            Apunte.Cif = ""
            Apunte.Street = ""
            Apunte.City = ""
            Apunte.Region = ""
            Apunte.ZipCode = ""
            Apunte.DepartamentoProyecto = ConfiguracionLocales(Local).DepartamentoProyecto

            Asientos.Add(Apunte)
        End If

        'Insertamos las formas de pago

        Dim indicePago As Integer = 0
        ' Each payment method with a name, a non-zero amount and an account gets a debit for
        ' everything collected through it. All these debits come before any of the customer
        ' credits in the next loop.
        For i = 0 To ConfiguracionLocales(Local).CountPaymentMethod
            If FormasDePago(i).Name <> "" And FormasDePago(i).SumAmount <> 0 And FormasDePago(i).Account <> "" Then

                Apunte = New Apuntes
                Linea += 1
                ' indicePago counts only these debits. After the loop it equals the number
                ' written, and that value is reused by the next loop.
                indicePago += 1

                Apunte.Local = Local
                Apunte.EmpresaContable = IdEmpresaActual
                Apunte.TipoDeApunte = Apuntes.TiposDeApunte.Cobro
                Apunte.TipoDeOperacion = Apuntes.TiposDeOperacion.ResumenDeTickets
                Apunte.NumeroDeAsiento = NumeroAsientoInicial
                Apunte.NumeroDeApunte = Linea
                Apunte.FechaContable = FechaCont
                Apunte.Cuenta = FormasDePago(i).Account
                Apunte.TituloCuenta = FormasDePago(i).Name
                Apunte.Concepto = "Cob." & Concepto
                Apunte.ImporteDebe = FormasDePago(i).SumAmount
                Apunte.ImporteHaber = 0
                Apunte.BaseImponible = 0
                Apunte.TipoDeIva = ""
                Apunte.CuotaDeIva = 0

                ' Campos para el control del reparto global de la Cuota del IVA
                Apunte.Lineapago = indicePago
                Apunte.NumeroLineasPago = LineasInsertadasPago

                Apunte.Serie = Serie_Format
                Apunte.ContrapartidaDeIva = ""
                If MySettings.AplicacionContable = AplicacionContable.Contaplus Or
                   MySettings.AplicacionContable = AplicacionContable.SaecData Then
                    Apunte.Documento = Right(DesdeNumero, 4).PadLeft(4, "0") & Right(HastaNumero, 4).PadLeft(4, "0")
                End If
                If MySettings.AplicacionContable = AplicacionContable.Contasol Then
                    Apunte.Documento = Right(DesdeNumero, 5).PadLeft(5, "0") & "-" & Right(HastaNumero, 5).PadLeft(5, "0")
                End If
                Apunte.DesdeNumero = DesdeNumero
                Apunte.HastaNumero = HastaNumero
                Apunte.Proyecto = ConfiguracionLocales(Local).DepartamentoProyecto
                Apunte.AccountCode = ConfiguracionLocales(Local).CuentaClientes
                Apunte.FiscalName = ""
                Apunte.Cif = ""
                Apunte.Street = ""
                Apunte.City = ""
                Apunte.Region = ""
                Apunte.ZipCode = ""
                Apunte.DepartamentoProyecto = ConfiguracionLocales(Local).DepartamentoProyecto
                ' The Type text must be exactly "Efectivo" for the collection to be flagged as a
                ' cash payment.
                If FormasDePago(i).Type = "Efectivo" Then
                    Apunte.CobroEnMetalico = True
                Else
                    Apunte.CobroEnMetalico = False
                End If

                Asientos.Add(Apunte)
            End If
        Next

        ' Uses the same filter as the loop above, so each collection debit has a matching customer
        ' credit of the same amount. With two methods after line k, the debits take lines k+1 and
        ' k+2 and the credits take k+3 and k+4.
        For i = 0 To ConfiguracionLocales(Local).CountPaymentMethod
            If FormasDePago(i).Name <> "" And FormasDePago(i).SumAmount <> 0 And FormasDePago(i).Account <> "" Then

                Apunte = New Apuntes
                Linea += 1

                Apunte.Local = Local
                Apunte.EmpresaContable = IdEmpresaActual
                Apunte.TipoDeApunte = Apuntes.TiposDeApunte.ClienteCobro
                Apunte.TipoDeOperacion = Apuntes.TiposDeOperacion.ResumenDeTickets
                Apunte.NumeroDeAsiento = NumeroAsientoInicial
                Apunte.NumeroDeApunte = Linea
                Apunte.FechaContable = FechaCont
                Apunte.Cuenta = ConfiguracionLocales(Local).CuentaClientes
                Apunte.TituloCuenta = "Contados " & ConfiguracionLocales(Local).NombreDelLocal
                ' The method name is placed directly before Concepto.
                Apunte.Concepto = "Cob. " & FormasDePago(i).Name & Concepto
                ' Every credit in this loop gets the final indicePago from the debit loop, not a
                ' per-row index.
                Apunte.Lineapago = indicePago
                Apunte.NumeroLineasPago = LineasInsertadasPago

                Apunte.ImporteDebe = 0
                Apunte.ImporteHaber = FormasDePago(i).SumAmount
                Apunte.BaseImponible = 0
                Apunte.TipoDeIva = ""
                Apunte.CuotaDeIva = 0
                Apunte.Serie = Serie_Format
                Apunte.ContrapartidaDeIva = ""
                If MySettings.AplicacionContable = AplicacionContable.Contaplus Or
                   MySettings.AplicacionContable = AplicacionContable.SaecData Then
                    Apunte.Documento = Right(DesdeNumero, 4).PadLeft(4, "0") & Right(HastaNumero, 4).PadLeft(4, "0")
                End If
                If MySettings.AplicacionContable = AplicacionContable.Contasol Then
                    Apunte.Documento = Right(DesdeNumero, 5).PadLeft(5, "0") & "-" & Right(HastaNumero, 5).PadLeft(5, "0")
                End If
                Apunte.DesdeNumero = DesdeNumero
                Apunte.HastaNumero = HastaNumero
                Apunte.Proyecto = ConfiguracionLocales(Local).DepartamentoProyecto
                Apunte.AccountCode = ""
                Apunte.FiscalName = ""
                Apunte.Cif = ""
                Apunte.Street = ""
                Apunte.City = ""
                Apunte.Region = ""
                Apunte.ZipCode = ""
                Apunte.DepartamentoProyecto = ConfiguracionLocales(Local).DepartamentoProyecto

                Asientos.Add(Apunte)
            End If
        Next

        ' The entry number advances only after every apunte has been added, so the caller's next
        ' call starts a new entry.
        NumeroAsientoInicial += 1
        Return True

    End Function

End Class

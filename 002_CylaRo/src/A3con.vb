' Writes one fixed-width file, suenlace.dat in the working folder, from the global Asientos list,
' and can append account records for the clients and suppliers it meets. ExportaAsientosA3
' recreates the file, turns each entry into record objects chosen by its TipoDeApunte, prints each
' object's Registro text, and fills the shared Subcuentas table along the way.
' ExportaSubcuentasA3con reads that table back and appends one account record per filled slot, so
' it has content only after the entries pass has run. Both methods use file number 1, so they
' cannot overlap. The record classes normalise each field in its setter, and Registro joins the
' fields in column order, ending with CrLf because Print adds no line break.
Imports System.IO
Module A3con
    ''' <summary>
    ''' The type checks below are separate Ifs, not an Else chain, so one IVA entry can emit both a
    ''' VAT record and, on its last VAT line, an extension record.
    ''' </summary>
    Public Sub ExportaAsientosA3()

        Dim Fichero As String
        ' ExportaSubcuentasA3con builds the same path, so both methods write to one file.
        Fichero = MySettings.CarpetaDeTrabajo & "\" & "suenlace.dat"
        Try
            ' Deleting first makes the Append open below start from an empty file rather than
            ' adding to an earlier run.
            If System.IO.File.Exists(Fichero) Then
                System.IO.File.Delete(Fichero)
            End If
        Catch ex As Exception
            Libreria.Errores_Log(ex.ToString)
            ' On a failed delete nothing is written and FicherosEnvio(0) is left unchanged.
            Exit Sub
        End Try

        ' File 1 stays open, with writes by others locked out, for the whole loop and is closed
        ' only after it.
        FileOpen(1, Fichero, OpenMode.Append, OpenAccess.Write, OpenShare.LockWrite)
        LineaLog("Asientos a3con - Inicio del proceso")

        For Each Apunte As Apuntes In Asientos
            ' Client and supplier lines give one header record carrying the invoice and party
            ' data.
            If Apunte.TipoDeApunte = Apuntes.TiposDeApunte.Cliente Or Apunte.TipoDeApunte = Apuntes.TiposDeApunte.Proveedor Then
                Dim Asiento As New A3Con_RegistrosConIva
                Asiento.CodigoEmpresa = Apunte.EmpresaContable
                Asiento.FechaDelApunte = Apunte.FechaContable
                Asiento.TipoDeRegistro = Apunte.TipoDeOperacion
                Asiento.Cuenta = Apunte.Cuenta
                Asiento.DescripcionCuenta = Apunte.TituloCuenta
                ' The TipoFactura setter maps Proveedor to "2" and every other type, here Cliente,
                ' to "1".
                Asiento.TipoFactura = Apunte.TipoDeApunte
                Asiento.NumeroFactura = Apunte.Documento
                ' These lines always get "I", whereas the VAT and payment blocks below choose "M",
                ' "U" or "I" by line position.
                Asiento.LineaApunte = "I"
                Asiento.DescripcionApunte = Apunte.Concepto
                ' Both sides are summed, so whichever one is filled becomes the amount: Debe 0 and
                ' Haber 121,5 give "121,5", which the setter writes as "+0000000121.50".
                Asiento.Importe = CStr(Apunte.ImporteHaber + Apunte.ImporteDebe)
                Asiento.Nif = Apunte.Cif
                Asiento.NombreCliente = Apunte.FiscalName
                Asiento.CodigoPostal = Apunte.ZipCode
                ' Empty dates become eight blanks in the setters.
                Asiento.FechaOperacion = ""
                Asiento.FechaFactura = ""
                ' The same document number feeds both the 10-character invoice number and the
                ' 60-character extended number.
                Asiento.NumeroAmpliado = Apunte.Documento
                Print(1, Asiento.Registro)
                Asiento = Nothing
                ' Only entries with a fiscal name reach the account table; in VB a Nothing string
                ' equals "", so the first test already rules out Nothing.
                If Not (Apunte.FiscalName = "") And Not IsNothing(Apunte.FiscalName) Then
                    Dim Indice_Subcuentas As Integer
                    Indice_Subcuentas = 0
                    ' Linear scan of slots 0 to MaximoDeSubcuentas: a slot with the same account
                    ' and company ends the search and keeps its first data, otherwise the first
                    ' slot with an empty Id is taken. The same account in companies 1 and 2
                    ' therefore uses two slots, and when every slot is taken by other accounts the
                    ' entry is not recorded.
                    Do
                        If Subcuentas(Indice_Subcuentas).Id = Apunte.Cuenta And Subcuentas(Indice_Subcuentas).EmpresaContable = Apunte.EmpresaContable Then
                            Exit Do
                        End If
                        If Subcuentas(Indice_Subcuentas).Id = "" Then
                            ' Slots are filled in order from 0, so filled slots stay contiguous,
                            ' which ExportaSubcuentasA3con relies on to stop at the first blank
                            ' one.
                            Subcuentas(Indice_Subcuentas).Id = Apunte.Cuenta
                            Subcuentas(Indice_Subcuentas).Account = Apunte.AccountCode
                            Subcuentas(Indice_Subcuentas).Title = Apunte.TituloCuenta
                            Subcuentas(Indice_Subcuentas).FiscalName = Apunte.FiscalName
                            Subcuentas(Indice_Subcuentas).Cif = Apunte.Cif
                            Subcuentas(Indice_Subcuentas).Email = ""
                            Subcuentas(Indice_Subcuentas).Street = Apunte.Street
                            Subcuentas(Indice_Subcuentas).City = Apunte.City
                            Subcuentas(Indice_Subcuentas).Region = Apunte.Region
                            Subcuentas(Indice_Subcuentas).ZipCode = Apunte.ZipCode
                            ' The accounting date of the first entry seen for this account becomes
                            ' its FechaDeAlta.
                            Subcuentas(Indice_Subcuentas).FechaDeAlta = Apunte.FechaContable
                            Subcuentas(Indice_Subcuentas).EmpresaContable = Apunte.EmpresaContable
                            Exit Do
                        End If
                        Indice_Subcuentas = Indice_Subcuentas + 1
                    Loop While Indice_Subcuentas <= MaximoDeSubcuentas
                End If
            End If
            ' Escribimos la línea de IVA
            If Apunte.TipoDeApunte = Apuntes.TiposDeApunte.IvaVentas Or Apunte.TipoDeApunte = Apuntes.TiposDeApunte.IvaCompras Then
                ' One VAT record is written for each VAT line of an invoice.
                Dim AsientoDeIva As New A3Con_RegistrosDeIva
                With AsientoDeIva
                    .CodigoEmpresa = Apunte.EmpresaContable
                    .FechaDelApunte = Apunte.FechaContable
                    .Cuenta = Apunte.Cuenta
                    .DescripcionCuenta = Apunte.TituloCuenta
                    .TipoImporte = Apunte.TipoDeOperacion
                    .NumeroDelDocumento = Apunte.Documento
                    If Apunte.LineaIva = Apunte.NumeroLineasIva Then
                        .LineaApunte = "U"
                    Else
                        .LineaApunte = "M"
                    End If
                    .DescripcionApunte = Apunte.Concepto
                    .SubtipoDeFactura = "01"
                    .BaseImponible = CStr(Apunte.BaseImponible)
                    ' A missing VAT rate is written blank instead of passing Nothing on.
                    If Not IsNothing(Apunte.TipoDeIva) Then
                        .PorcentajeDeIva = Apunte.TipoDeIva
                    Else
                        .PorcentajeDeIva = ""
                    End If
                    .CuotaDeIva = CStr(Apunte.CuotaDeIva)
                    ' Purchases put AccountCode in the supported-VAT account and blank the other;
                    ' sales do the opposite, with Nothing turned into "".
                    If Apunte.TipoDeApunte = Apuntes.TiposDeApunte.IvaCompras Then
                        .CuentaIvaSoportado = Apunte.AccountCode
                        .CuentaIvaRepercutido = ""
                    Else
                        If Not IsNothing(Apunte.AccountCode) Then
                            .CuentaIvaRepercutido = Apunte.AccountCode
                        Else
                            .CuentaIvaRepercutido = ""
                        End If
                        .CuentaIvaSoportado = ""
                    End If
                End With
                Print(1, AsientoDeIva.Registro)
                AsientoDeIva = Nothing
            End If
            ' Escribimos el adicional
            If (Apunte.LineaIva = Apunte.NumeroLineasIva) Then
                If Apunte.TipoDeApunte = Apuntes.TiposDeApunte.IvaVentas Or Apunte.TipoDeApunte = Apuntes.TiposDeApunte.IvaCompras Then
                    Dim Asiento As New A3con_RegistrosAmpliacionFactura
                    With Asiento
                        .CodigoEmpresa = Apunte.EmpresaContable
                        .FechaDelApunte = Apunte.FechaContable
                        ' Ticket operations, single or summarised, are marked "J"; all others get
                        ' a single blank.
                        If Apunte.TipoDeOperacion = Apuntes.TiposDeOperacion.ResumenDeTickets Or Apunte.TipoDeOperacion = Apuntes.TiposDeOperacion.Tickets Then
                            .TipoFactura = "J"
                        Else
                            .TipoFactura = " "
                        End If
                        .Nif = Apunte.Cif
                        .DesdeFactura = CStr(Apunte.DesdeNumero)
                        .HastaFactura = CStr(Apunte.HastaNumero)
                        ' The count is inclusive: DesdeNumero 101 and HastaNumero 105 give 5
                        ' documents.
                        .NumeroDocumentos = CStr((Apunte.HastaNumero - Apunte.DesdeNumero) + 1)
                        If Apunte.CobroEnMetalico Then
                            .EnMetalico = "S"
                        Else
                            .EnMetalico = "N"
                        End If
                        .ImporteEnMetalico = CStr(Apunte.importeEnMetalico)
                        ' EmitidaRecibida is always set here because the enclosing test admits
                        ' only these two types.
                        If Apunte.TipoDeApunte = Apuntes.TiposDeApunte.IvaVentas Then
                            .EmitidaRecibida = "E"
                        End If
                        If Apunte.TipoDeApunte = Apuntes.TiposDeApunte.IvaCompras Then
                            .EmitidaRecibida = "R"
                        End If
                        ' The series is prefixed to the number, so "A" and "77" give "A77".
                        .IdentificacionFactura = Apunte.Serie & Apunte.Documento
                    End With
                    Print(1, Asiento.Registro)
                    Asiento = Nothing
                End If
            End If

            ' Escribimos registro sin iva
            If Apunte.TipoDeApunte = Apuntes.TiposDeApunte.Cobro Or Apunte.TipoDeApunte = Apuntes.TiposDeApunte.PagoCompras Then
                ' Cobro and PagoCompras lines give a record without VAT.
                Dim AsientoSinIva As New A3Con_RegistrosSinIva
                With AsientoSinIva
                    .CodigoEmpresa = Apunte.EmpresaContable
                    .FechaDelApunte = Apunte.FechaContable
                    .Cuenta = Apunte.Cuenta
                    .DescripcionCuenta = Apunte.TituloCuenta
                    ' The side follows Debe: Debe 50 gives "D"; Debe 0 with Haber 80 gives "H" and
                    ' an amount of 80. When both are zero it is "H".
                    If Apunte.ImporteDebe <> 0 Then
                        .TipoImporte = "D"
                    Else
                        .TipoImporte = "H"
                    End If
                    .ReferenciaDelDocumento = Apunte.Documento
                    ' In this block only the first payment line gets "I" and every other line "M";
                    ' "U" is never used here, unlike the block below.
                    If Apunte.Lineapago = 1 Then
                        .LineaApunte = "I"
                    Else
                        .LineaApunte = "M"
                    End If
                    .DescripcionApunte = Apunte.Concepto
                    .Importe = CStr(Apunte.ImporteDebe + Apunte.ImporteHaber)
                End With
                Print(1, AsientoSinIva.Registro)
                AsientoSinIva = Nothing
            End If
            ' Escribimos registro sin iva
            If Apunte.TipoDeApunte = Apuntes.TiposDeApunte.ClienteCobro Or Apunte.TipoDeApunte = Apuntes.TiposDeApunte.ProveedorPago Then

                ' Same record as above, but the last line (Lineapago = NumeroLineasPago) gets "U"
                ' and the rest "M"; "I" is never used here.
                Dim AsientoSinIva As New A3Con_RegistrosSinIva
                With AsientoSinIva
                    .CodigoEmpresa = Apunte.EmpresaContable
                    .FechaDelApunte = Apunte.FechaContable
                    .Cuenta = Apunte.Cuenta
                    .DescripcionCuenta = Apunte.TituloCuenta
                    If Apunte.ImporteDebe <> 0 Then
                        .TipoImporte = "D"
                    Else
                        .TipoImporte = "H"
                    End If
                    .ReferenciaDelDocumento = Apunte.Documento
                    If Apunte.Lineapago = Apunte.NumeroLineasPago Then
                        .LineaApunte = "U"
                    Else
                        .LineaApunte = "M"
                    End If
                    .DescripcionApunte = Apunte.Concepto
                    .Importe = CStr(Apunte.ImporteDebe + Apunte.ImporteHaber)
                End With
                Print(1, AsientoSinIva.Registro)
                AsientoSinIva = Nothing
            End If
        Next
        ' The path is published only after the file is closed, so FicherosEnvio(0) names a
        ' complete file.
        FileClose(1)
        FicherosEnvio(0) = Fichero
        LineaLog("Asientos a3con - Proceso concluido")

    End Sub

    ''' <summary>
    ''' Opens in Append and does not delete, so account records land after whatever is already in
    ''' the file, normally the entries written by ExportaAsientosA3.
    ''' </summary>
    Public Sub ExportaSubcuentasA3con()
        ' The leading backslash is needed because this is joined straight onto the folder path.
        Dim NombreFicheroSubcuentas As String = "\" & "suenlace.dat"
        FileOpen(1, MySettings.CarpetaDeTrabajo & NombreFicheroSubcuentas, OpenMode.Append, OpenAccess.Write, OpenShare.LockWrite)
        LineaLog("Clientes/Proveedores a3con - Inicio del proceso")
        Dim Indice_Subcuentas As Integer = 0
        Do
            ' The first slot with a blank fiscal name ends the export, which works because
            ' ExportaAsientosA3 fills slots in order and only for entries with a fiscal name.
            If Subcuentas(Indice_Subcuentas).FiscalName = "" Then
                Exit Do
            End If
            Dim Subcuenta As New A3Con_RegistrosCuentas
            Subcuenta.CodigoEmpresa = Subcuentas(Indice_Subcuentas).EmpresaContable
            Subcuenta.FechaDeAlta = Subcuentas(Indice_Subcuentas).FechaDeAlta
            ' The record uses Account (taken from AccountCode), not the Id used as the search key,
            ' and the fiscal name instead of the account title.
            Subcuenta.Cuenta = Subcuentas(Indice_Subcuentas).Account
            Subcuenta.DescripcionCuenta = Subcuentas(Indice_Subcuentas).FiscalName
            Subcuenta.Nif = Subcuentas(Indice_Subcuentas).Cif
            Subcuenta.Direccion = Subcuentas(Indice_Subcuentas).Street
            Subcuenta.CodigoPostal = Subcuentas(Indice_Subcuentas).ZipCode
            Subcuenta.Provincia = Subcuentas(Indice_Subcuentas).Region
            Subcuenta.Ciudad = Subcuentas(Indice_Subcuentas).City
            Print(1, Subcuenta.Registro)
            Subcuenta = Nothing
            Indice_Subcuentas = Indice_Subcuentas + 1
        Loop While Indice_Subcuentas <= MaximoDeSubcuentas
        FileClose(1)
        LineaLog("Clientes/Proveedores - Proceso concluido")
    End Sub
End Module
''' <summary>
''' Builds one invoice extension record of 510 characters plus CrLf. The fixed parts sit in ReadOnly
''' fields; the setters store values as given, except Nif and ImporteEnMetalico, and Registro pads
''' them to width.
''' </summary>
Public Class A3con_RegistrosAmpliacionFactura
    Public Const TipoDeFormatoRegistro As String = "5"
    Public Const TipoDeRegistro As String = "4"
    Private ReadOnly _tipoDeFormato As String = TipoDeFormatoRegistro
    Private _codigoEmpresa As String
    Private _fechaDelApunte As String
    Private ReadOnly _tipoDeRegistro As String = TipoDeRegistro
    ''' <summary>
    ''' These blank fields keep the later columns in place; their widths are part of the
    ''' 510-character total.
    ''' </summary>
    Private ReadOnly _reserva1 As String = StrDup(43, " ")
    Private ReadOnly _fechaFacturaRectificar As String = StrDup(8, " ")
    Private ReadOnly _numeroFacturaRectificar As String = StrDup(60, " ")
    Private ReadOnly _datosFacturaImportacion As String = StrDup(30, " ")
    Private _tipoFactura As String
    Private ReadOnly _claveFacturaSII As String = " "
    Private _nif As String
    Private _desdeFactura As String
    Private _hastaFactura As String
    Private _numeroDocumentos As String
    Private ReadOnly _variosCamposNoUsados As String = StrDup(3, " ")
    Private _enMetalico As String
    Private _importeEnMetalico As String
    Private ReadOnly _variosCamposTransmisionBienes As String = StrDup(15, " ")
    Private _emitidaRecibida As String
    Private _IdentificacionFactura As String
    Private ReadOnly _reserva2 As String = StrDup(156, " ")
    Private ReadOnly _indicadorDeGenerado As Object = "N"
    Private ReadOnly _finRegistro As String = vbCrLf
    Public WriteOnly Property CodigoEmpresa() As String
        Set(ByVal value As String)
            _codigoEmpresa = value
        End Set
    End Property


    Public WriteOnly Property FechaDelApunte() As String
        Set(ByVal value As String)
            _fechaDelApunte = value
        End Set
    End Property

    Public WriteOnly Property TipoFactura() As String
        Set(ByVal value As String)
            _tipoFactura = value
        End Set
    End Property

    Public WriteOnly Property Nif() As String
        Set(ByVal value As String)
            ' Nothing queda en blanco, como en A3Con_RegistrosConIva.
            If IsNothing(value) Then value = ""
            _nif = value
        End Set
    End Property

    Public WriteOnly Property DesdeFactura() As String
        Set(ByVal value As String)
            _desdeFactura = value
        End Set
    End Property

    Public WriteOnly Property HastaFactura() As String
        Set(ByVal value As String)
            _hastaFactura = value
        End Set
    End Property

    Public WriteOnly Property NumeroDocumentos() As String
        Set(ByVal value As String)
            _numeroDocumentos = value
        End Set
    End Property

    Public WriteOnly Property EnMetalico() As String
        Set(ByVal value As String)
            _enMetalico = value
        End Set
    End Property

    ''' <summary>
    ''' Same layout as A3Con_RegistrosConIva.Importe. Example: "250" gives "+0000000250.00" and
    ''' "-12,1" gives "-0000000012.10".
    ''' </summary>
    Public WriteOnly Property ImporteEnMetalico() As String
        Set(ByVal value As String)
            Dim PosicionDelPunto As Integer
            Dim Entero As String
            Dim Decimales As String
            Dim Signo As String
            ' The sign is read from the text's first character, so value must not be empty.
            If value.Substring(0, 1) = "-" Then
                Signo = "-"
            Else
                Signo = "+"
            End If
            ' Math.Round uses round-half-to-even, so 0.125 becomes 0.12; Abs then drops the sign,
            ' which is already held in Signo.
            Dim Redondeado As Double = Math.Abs(Math.Round(CDbl(value), 2))
            Dim Cadena As String = Redondeado.ToString
            ' Only a comma is recognised as the decimal separator, and PadLeft never cuts, so an
            ' integer part over 10 digits widens the field.
            PosicionDelPunto = Cadena.IndexOf(",")
            If PosicionDelPunto > 0 Then
                Entero = Cadena.Substring(0, PosicionDelPunto).PadLeft(10, "0")
                Decimales = Cadena.Substring(PosicionDelPunto + 1).PadRight(2, "0")
            Else
                Entero = Cadena.PadLeft(10, "0")
                Decimales = "00"
            End If
            _importeEnMetalico = Signo & Entero & "." & Decimales
        End Set
    End Property

    Public WriteOnly Property EmitidaRecibida() As String
        Set(ByVal value As String)
            _emitidaRecibida = value
        End Set
    End Property

    Public WriteOnly Property IdentificacionFactura() As String
        Set(ByVal value As String)
            _IdentificacionFactura = value
        End Set
    End Property
    ''' <summary>
    ''' Fields are joined in column order, and the widths add up to 510. Each settable field must be
    ''' assigned first, because PadRight on Nothing fails. PadRight and PadLeft only widen, so a
    ''' 41-character DesdeFactura pushes every later column one place right.
    ''' </summary>
    Public Function Registro() As String
        Return _tipoDeFormato.PadRight(1) +
            _codigoEmpresa.PadLeft(5, "0") +
            _fechaDelApunte.PadRight(8) +
            _tipoDeRegistro.PadRight(1) +
            _reserva1 +
            _fechaFacturaRectificar +
            _numeroFacturaRectificar +
            _datosFacturaImportacion +
            _tipoFactura.PadRight(1) +
            _claveFacturaSII +
            _nif.PadRight(14) +
            _desdeFactura.PadRight(40) +
            _hastaFactura.PadRight(40) +
            _numeroDocumentos.PadRight(18) +
            _variosCamposNoUsados +
            _enMetalico.PadRight(1) +
            _importeEnMetalico.PadRight(14) +
            _variosCamposTransmisionBienes +
            _emitidaRecibida.PadRight(1) +
            _IdentificacionFactura.PadRight(49) +
            _reserva2 +
            _indicadorDeGenerado +
            _finRegistro
    End Function

End Class
''' <summary>
''' The header record for client and supplier lines. Unlike the extension record, most setters here
''' fix the width when the value is assigned, cutting or padding it, so Registro mostly re-pads
''' values that already fit.
''' </summary>
Public Class A3Con_RegistrosConIva
    Public Const TipoDeFormatoRegistro As Integer = 5
    Public Const Moneda As String = "E"
    Private ReadOnly _tipoDeFormato As String = CStr(A3Con_RegistrosConIva.TipoDeFormatoRegistro)
    Private _codigoEmpresa As String
    Private _fechaDelApunte As String
    Private _tipoDeRegistro As String
    Private _cuenta As String
    Private _descripcionCuenta As String
    Private _tipoFactura As String
    Private _numeroFactura As String
    ''' <summary>
    ''' The default "I" keeps column 69 filled even if LineaApunte is never set.
    ''' </summary>
    Private _lineaApunte As String = "I"
    Private _descripcionApunte As String
    Private _importe As String
    Private _reserva1 As String = "".PadRight(62)
    Private _nif As String
    Private _nombreCliente As String
    Private _codigoPostal As String
    Private _reserva2 As String = "  "
    Private _fechaOperacion As String
    Private _fechaFactura As String
    Private _numeroAmpliado As String
    Private _reserva3 As String = "".PadRight(196)
    Private ReadOnly _monedaEnlace As String = Moneda
    Private ReadOnly _generado As String = "N"
    Private ReadOnly _crLf As String = vbCrLf

    Public WriteOnly Property CodigoEmpresa() As String
        Set(ByVal value As String)
            ' Padded on the left with zeros, so "12" becomes "00012", as in the extension record.
            _codigoEmpresa = value.PadLeft(5, "0")
        End Set
    End Property

    Public WriteOnly Property FechaDelApunte() As String
        Set(ByVal value As String)
            ' PadRight does not shorten, so a date longer than 8 characters would move every later
            ' column.
            _fechaDelApunte = value.PadRight(8)
        End Set
    End Property

    Public WriteOnly Property TipoDeRegistro() As String
        Set(ByVal value As String)
            ' FacturaRectificativa gives "2"; any other operation gives "1".
            If value = Apuntes.TiposDeOperacion.FacturaRectificativa Then
                _tipoDeRegistro = "2"
            Else
                _tipoDeRegistro = "1"
            End If
        End Set
    End Property

    Public WriteOnly Property Cuenta() As String
        Set(ByVal value As String)
            ' Nothing and "" both give 12 blanks; longer values are kept whole, not cut.
            If value = "" Or IsNothing(value) Then
                _cuenta = "".PadRight(12)
            Else
                _cuenta = value.PadRight(12)
            End If

        End Set
    End Property

    Public WriteOnly Property DescripcionCuenta() As String
        Set(ByVal value As String)
            _descripcionCuenta = value
            ' Values are cut to 30 characters; Nothing is stored as "", and Registro turns it into
            ' 30 blanks.
            If Not IsNothing(_descripcionCuenta) Then
                If _descripcionCuenta.Length > 30 Then
                    _descripcionCuenta = _descripcionCuenta.Substring(0, 30)
                Else
                    _descripcionCuenta = value.PadRight(30)
                End If
            Else
                _descripcionCuenta = ""
            End If
        End Set
    End Property

    Public WriteOnly Property TipoFactura() As String
        Set(ByVal value As String)
            If value = Apuntes.TiposDeApunte.Proveedor Then
                _tipoFactura = "2"
            Else
                _tipoFactura = "1"
            End If
        End Set
    End Property

    Public WriteOnly Property NumeroFactura() As String
        Set(ByVal value As String)
            ' Nothing gives 10 blanks; "ABCDEFGHIJKL" is cut to "ABCDEFGHIJ".
            If IsNothing(value) Then
                _numeroFactura = "".PadRight(10)
                Exit Property
            End If
            If value.Length <= 10 Then
                _numeroFactura = value.PadRight(10)
            Else
                _numeroFactura = value.Substring(0, 10)
            End If
        End Set
    End Property

    Public WriteOnly Property LineaApunte() As String
        Set(ByVal value As String)
            _lineaApunte = value
        End Set
    End Property

    Public WriteOnly Property DescripcionApunte() As String
        Set(ByVal value As String)
            ' There is no Nothing check here, so the value must be a string.
            If value.Length <= 30 Then
                _descripcionApunte = value.PadRight(30)
            Else
                _descripcionApunte = value.Substring(0, 30)
            End If
        End Set
    End Property

    Public WriteOnly Property Importe() As String
        Set(ByVal value As String)

            Dim PosicionDelPunto As Integer
            Dim Entero As String
            Dim Decimales As String
            Dim Signo As String
            ' Trace: "1234,567" rounds to 1234,57 and gives "+0000001234.57".
            If value.Substring(0, 1) = "-" Then
                Signo = "-"
            Else
                Signo = "+"
            End If
            Dim Redondeado As Double = Math.Abs(Math.Round(CDbl(value), 2))
            Dim Cadena As String = Redondeado.ToString
            PosicionDelPunto = Cadena.IndexOf(",")
            If PosicionDelPunto > 0 Then
                Entero = Cadena.Substring(0, PosicionDelPunto).PadLeft(10, "0")
                Decimales = Cadena.Substring(PosicionDelPunto + 1).PadRight(2, "0")
            Else
                Entero = Cadena.PadLeft(10, "0")
                Decimales = "00"
            End If
            _importe = Signo & Entero & "." & Decimales
        End Set
    End Property

    Public WriteOnly Property Nif() As String
        Set(ByVal value As String)
            ' Nothing is stored as "", and Registro pads it to 14 blanks.
            If Not IsNothing(value) Then
                If value.Length <= 14 Then
                    _nif = value.PadRight(14)
                Else
                    _nif = value.Substring(0, 14)
                End If
            Else
                _nif = ""
            End If
        End Set
    End Property

    Public WriteOnly Property NombreCliente() As String
        Set(ByVal value As String)
            If Not IsNothing(value) Then
                ' Padding before cutting makes the result exactly 40 characters in both cases.
                _nombreCliente = value.PadRight(40)
                If _nombreCliente.Length > 40 Then
                    _nombreCliente = _nombreCliente.Substring(0, 40)
                End If
            Else
                _nombreCliente = ""
            End If

        End Set
    End Property

    Public WriteOnly Property CodigoPostal() As String
        Set(ByVal value As String)
            ' Cut to five characters, so "280001" becomes "28000".
            If Not IsNothing(value) Then
                If value.Length <= 5 Then
                    _codigoPostal = value.PadRight(5)
                Else
                    _codigoPostal = value.Substring(0, 5)
                End If
            Else
                _codigoPostal = ""
            End If
        End Set
    End Property

    Public WriteOnly Property FechaOperacion() As String
        Set(ByVal value As String)
            ' ExportaAsientosA3 passes "", which gives eight blanks; Nothing would fail on Length.
            If value.Length <= 8 Then
                _fechaOperacion = value.PadRight(8)
            Else
                _fechaOperacion = value.Substring(0, 8)
            End If
        End Set
    End Property

    Public WriteOnly Property FechaFactura() As String
        Set(ByVal value As String)
            If value.Length <= 8 Then
                _fechaFactura = value.PadRight(8)
            Else
                _fechaFactura = value.Substring(0, 8)
            End If
        End Set
    End Property

    Public WriteOnly Property NumeroAmpliado() As String
        Set(ByVal value As String)
            ' Sin documento queda en blanco, como NumeroFactura.
            If IsNothing(value) Then value = ""
            ' Values of up to 9 characters are padded to 60; longer ones are kept whole and padded
            ' to 60 in Registro, so anything over 60 widens the record.
            If value.Length <= 9 Then
                _numeroAmpliado = value.PadRight(60)
            Else
                _numeroAmpliado = value
            End If
        End Set
    End Property

    Public Function Registro() As String
        ' Fields joined without PadRight (company, date, record type, invoice type, the two dates)
        ' depend on their setters having run; an unset one adds nothing and shifts every later
        ' column left.
        Return _tipoDeFormato & ' 1
            _codigoEmpresa & ' 2-6
            _fechaDelApunte & ' 7-14
            _tipoDeRegistro & ' 15
            _cuenta.PadRight(12) & '16-27
            _descripcionCuenta.PadRight(30) & ' 28-57
            _tipoFactura & ' 58
            _numeroFactura.PadRight(10) & ' 59-68
            _lineaApunte & ' 69
            _descripcionApunte.PadRight(30) & '70-99
            _importe.PadRight(14) & ' 100-113
            _reserva1.PadRight(62) & ' 114-175
            _nif.PadRight(14) & ' 176-189
            _nombreCliente.PadRight(40) & '190-229
            _codigoPostal.PadRight(5) & ' 230-234
            _reserva2.PadRight(2) & '235-236
            _fechaOperacion & ' 237-244
            _fechaFactura & ' 245-252
            _numeroAmpliado.PadRight(60) & '253-312
            _reserva3.PadRight(196) & '313-508
            _monedaEnlace & ' 509
            _generado & ' 510
            _crLf
    End Function
End Class

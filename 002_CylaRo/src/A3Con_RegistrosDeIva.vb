''' <summary>
''' Builds one fixed-width accounting line with record type "9" that carries an invoice's VAT data:
''' the account, document number, entry description, taxable base, VAT rate and VAT amount, plus the
''' VAT-borne and VAT-charged accounts. Text setters pad or cut their values to the column widths.
''' The base and amount setters turn a decimal string into a sign, ten integer digits, a point and
''' two decimals, and the rate setter makes a five-character unsigned rate. The surcharge,
''' withholding and reserve columns are fixed blanks. Registro joins all fields in column order and
''' ends with CR LF, so each variable field needs to be set first to keep the later columns in
''' place.
''' </summary>
Public Class A3Con_RegistrosDeIva

    Public Const TipoDeFormatoRegistro As Int32 = 5 ' Formato de registro
    Public Const Moneda As String = "E"
    Public Const TipoDeRegistro As Int32 = 9 ' TipodeRegistro
    ''' <summary>
    ''' The constants 5 and 9 become the strings "5" and "9" on assignment. They are the format
    ''' character and the record-type character of the line.
    ''' </summary>
    Private ReadOnly _tipoDeFormato As String = TipoDeFormatoRegistro
    Private _codigoEmpresa As String
    Private _fechaDelApunte As String
    Private ReadOnly _tipoDeRegistro As String = TipoDeRegistro
    Private _cuenta As String
    Private _descripcionCuenta As String
    Private _tipoImporte As String
    Private _numeroDelDocumento As String
    ''' <summary>
    ''' Defaults to "I" and is used unless LineaApunte replaces it.
    ''' </summary>
    Private _lineaApunte As String = "I" ' Línea de IVA
    Private _descripcionApunte As String
    Private _subtipoDeFactura As String
    Private _baseImponible As String
    Private _porcentajeDeIva As String
    Private _cuotaDeIva As String
    Private ReadOnly _porcentajeDeRecargo As String = "".PadLeft(5)
    Private ReadOnly _cuotaDeRecargo As String = "".PadLeft(14)
    Private ReadOnly _porcentajeDeRetencion As String = "".PadLeft(5)
    Private ReadOnly _cuotaDeRetencion As String = "".PadLeft(14)
    Private ReadOnly _impreso As String = "01"
    Private ReadOnly _operacionSujetaIva As String = "S"
    Private ReadOnly _afecta415 As String = " "
    Private ReadOnly _criterioDeCaja As String = " "
    Private ReadOnly _reserva1 As String = "".PadLeft(14)
    Private _cuentaIvaSoportado As String
    Private ReadOnly _cuentaDeRecargoSoportado As String = "".PadLeft(12)
    Private ReadOnly _cuentaDeRetencion As String = "".PadLeft(12)
    Private _cuentaIvaRepercutido As String
    Private ReadOnly _cuentaDeRecargoRepercutido As String = "".PadLeft(12)
    Private ReadOnly _tipoDeRegistroAnalitico As String = "N"
    Private ReadOnly _reserva2 As String = "".PadRight(256)
    Private ReadOnly _monedaEnlace As String = Moneda
    Private ReadOnly _generado As String = "N"

    Private ReadOnly _crLf As String = vbCrLf

    Public WriteOnly Property CodigoEmpresa As String
        Set(value As String)
            ' Zero-fills on the left, so "7" becomes "00007". A longer value is kept whole.
            _codigoEmpresa = value.PadLeft(5, "0")
        End Set
    End Property

    Public WriteOnly Property FechaDelApunte As String
        Set(value As String)
            _fechaDelApunte = value.PadRight(8)
        End Set
    End Property
    Public WriteOnly Property Cuenta As String
        Set(value As String)
            _cuenta = value.PadRight(12)
        End Set
    End Property

    Public WriteOnly Property DescripcionCuenta As String
        Set(value As String)
            ' Text longer than 30 characters is cut to 30, and shorter text is padded to 30, so a
            ' non-null value always fills exactly 30 columns.
            _descripcionCuenta = value
            If _descripcionCuenta.Length > 30 Then
                _descripcionCuenta = _descripcionCuenta.Substring(0, 30)
            Else
                _descripcionCuenta = value.PadRight(30)
            End If
        End Set
    End Property

    Public WriteOnly Property TipoImporte As String
        Set(value As String)
            ' The value passed in is not used, and the column is always "C".
            _tipoImporte = "C"
        End Set
    End Property

    Public WriteOnly Property NumeroDelDocumento As String
        Set(value As String)
            ' Nothing gives ten blanks. Any other value is padded or cut to exactly ten
            ' characters, so a 12-character number keeps only its first ten.
            If IsNothing(value) Then
                _numeroDelDocumento = "".PadRight(10)

            Else
                If value.Length <= 10 Then
                    _numeroDelDocumento = value.PadRight(10)
                Else
                    _numeroDelDocumento = value.Substring(0, 10)
                End If
            End If
        End Set
    End Property

    Public WriteOnly Property LineaApunte As String
        Set(value As String)
            ' Stored exactly as given with no padding, so only a one-character value keeps the
            ' following columns aligned.
            _lineaApunte = value
        End Set
    End Property

    Public WriteOnly Property DescripcionApunte As String
        Set(value As String)
            If value.Length <= 30 Then
                _descripcionApunte = value.PadRight(30)
            Else
                _descripcionApunte = value.Substring(0, 30)
            End If
        End Set
    End Property

    Public WriteOnly Property SubtipoDeFactura As String
        Set(value As String)
            ' Zero-fills to at least two characters, so "1" becomes "01".
            _subtipoDeFactura = value.PadLeft(2, "0")
        End Set
    End Property

    Public WriteOnly Property BaseImponible As String
        Set(value As String)

            ' An empty string leaves a 14-blank column in place of an amount.
            If value = "" Then
                _baseImponible = value.PadLeft(14)
            Else
                Dim unaCadenaEnCampoDouble As String
                Dim enteros As String
                Dim decimales As String
                Dim signo As String

                Dim posicionDeLaComa As Integer

                ' The sign is read from the first character of the text because Math.Abs below
                ' removes it from the number.
                If value.Substring(0, 1) = "-" Then
                    signo = "-"
                Else
                    signo = "+"
                End If

                ' CDbl parses with the current culture, and the split below looks for a comma. The
                ' layout therefore relies on a culture whose decimal separator is a comma.
                Dim campoDouble As Double = Math.Abs(Math.Round(CDbl(value), 2)) ' Redondeamos a dos decimales
                unaCadenaEnCampoDouble = campoDouble.ToString
                posicionDeLaComa = unaCadenaEnCampoDouble.IndexOf(",")
                ' A whole number has no comma, so the full text becomes the integer part and the
                ' decimals are "00". For example, "300" gives "+0000000300.00".
                If posicionDeLaComa > 0 Then
                    enteros = unaCadenaEnCampoDouble.Substring(0, posicionDeLaComa).PadLeft(10, "0") ' Importe enteros
                    decimales = unaCadenaEnCampoDouble.Substring(posicionDeLaComa + 1).PadRight(2, "0") ' Importe Decimales
                Else
                    enteros = unaCadenaEnCampoDouble.PadLeft(10, "0") ' Importe Enteros
                    decimales = "00"
                End If

                ' Example: "-1234,5" parses to -1234.5 and is written as "1234,5". It splits into
                ' "0000001234" and "5", which is padded to "50", giving "-0000001234.50", 14
                ' characters in all.
                _baseImponible = signo + enteros + "." + decimales

            End If

        End Set
    End Property

    Public WriteOnly Property PorcentajeDeIva As String
        Set(value As String)

            If value = "" Then
                ' Empty gives five blanks.
                _porcentajeDeIva = value.PadLeft(5)
            Else
                Dim unaCadenaEnCampoDouble As String
                Dim enteros As String
                Dim decimales As String
                Dim posicionDeLaComa As Integer


                ' The rate carries no sign because only the absolute value is kept. The integer
                ' part is padded to two digits, so "21" gives "21.00" and "10,5" gives "10.50",
                ' filling the five-character column.
                Dim campoDouble As Double = Math.Abs(Math.Round(CDbl(value), 2)) ' Redondeamos a dos decimales
                unaCadenaEnCampoDouble = campoDouble.ToString
                posicionDeLaComa = unaCadenaEnCampoDouble.IndexOf(",")
                If posicionDeLaComa > 0 Then
                    enteros = unaCadenaEnCampoDouble.Substring(0, posicionDeLaComa).PadLeft(2, "0") ' Importe Enteros
                    decimales = unaCadenaEnCampoDouble.Substring(posicionDeLaComa + 1).PadRight(2, "0") ' Importe Decimales
                Else
                    enteros = unaCadenaEnCampoDouble.PadLeft(2, "0") ' Importe Enteros
                    decimales = "00"
                End If

                _porcentajeDeIva = enteros + "." + decimales

            End If

        End Set
    End Property

    Public WriteOnly Property CuotaDeIva As String
        Set(value As String)

            ' Follows the same sign, rounding and comma-splitting steps as BaseImponible. The
            ' result is a 14-character signed amount, or 14 blanks when the input is empty.
            If value = "" Then
                _cuotaDeIva = value.PadLeft(14)
            Else

                Dim unaCadenaEnCampoDouble As String
                Dim enteros As String
                Dim decimales As String
                Dim signo As String

                Dim posicionDeLaComa As Integer

                If value.Substring(0, 1) = "-" Then
                    signo = "-"
                Else
                    signo = "+"
                End If

                Dim campoDouble As Double = Math.Abs(Math.Round(CDbl(value), 2)) ' Redondeamos a dos decimales
                unaCadenaEnCampoDouble = campoDouble.ToString
                posicionDeLaComa = unaCadenaEnCampoDouble.IndexOf(",")
                If posicionDeLaComa > 0 Then
                    enteros = unaCadenaEnCampoDouble.Substring(0, posicionDeLaComa).PadLeft(10, "0") ' Importe enteros
                    decimales = unaCadenaEnCampoDouble.Substring(posicionDeLaComa + 1).PadRight(2, "0") ' Importe Decimales
                Else
                    enteros = unaCadenaEnCampoDouble.PadLeft(10, "0") ' Importe enteros
                    decimales = "00"
                End If

                _cuotaDeIva = signo + enteros + "." + decimales
            End If

        End Set
    End Property

    Public WriteOnly Property CuentaIvaSoportado As String
        Set(value As String)
            ' Padded on the right to 12 characters. The VAT-charged account setter below does the
            ' same.
            _cuentaIvaSoportado = value.PadRight(12)
        End Set
    End Property

    Public WriteOnly Property CuentaIvaRepercutido As String
        Set(value As String)
            _cuentaIvaRepercutido = value.PadRight(12)
        End Set
    End Property

    Public Function Registro() As String

        ' The order of terms defines the columns. The blank surcharge, withholding, reserve and
        ' account fields keep their fixed widths, and the 256-character reserve comes just before
        ' the currency flag "E" and the generated flag "N".
        Registro = _tipoDeFormato + _codigoEmpresa + _fechaDelApunte + _tipoDeRegistro + _cuenta + _descripcionCuenta +
                   _tipoImporte + _numeroDelDocumento + _lineaApunte + _descripcionApunte + _subtipoDeFactura +
                   _baseImponible + _porcentajeDeIva + _cuotaDeIva + _porcentajeDeRecargo + _cuotaDeRecargo +
                   _porcentajeDeRetencion + _cuotaDeRetencion + _impreso + _operacionSujetaIva + _afecta415 + _criterioDeCaja + _reserva1 + _cuentaIvaSoportado + _cuentaDeRecargoSoportado + _cuentaDeRetencion +
                   _cuentaIvaRepercutido + _cuentaDeRecargoRepercutido + _tipoDeRegistroAnalitico + _reserva2 + _monedaEnlace +
                   _generado + _crLf
    End Function

End Class

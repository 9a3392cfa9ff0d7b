''' <summary>
''' Builds one fixed-width accounting line with record type "0" for an entry without VAT data. It
''' carries the account, account description, amount type, document reference, entry description and
''' a signed amount. Setters pad their text to the column widths and format the amount as a sign,
''' ten integer digits, a point and two decimals. Registro then joins the fields in column order,
''' pads several of them again and expands the two empty reserves to 137 and 256 blanks, then ends
''' the line with CR LF.
''' </summary>
Public Class A3Con_RegistrosSinIva

    Public Const TipoDeFormatoRegistro As Int32 = 5 ' Campo fijo
    Public Const Moneda As String = "E" ' Campo fijo
    Public Const TipoDeRegistro As Int32 = 0 ' TipodeRegistro
    Private ReadOnly _tipoDeFormato As String = TipoDeFormatoRegistro
    Private _codigoEmpresa As String
    Private _fechaDelApunte As String
    ''' <summary>
    ''' The constant 0 is stored as the string "0", which is the record-type character.
    ''' </summary>
    Private ReadOnly _tipoDeRegistro As String = TipoDeRegistro
    Private _cuenta As String
    Private _descripcionCuenta As String
    Private _tipoImporte As String
    Private _referenciaDelDocumento As String
    Private _lineaApunte As String = "I" ' LíneaIVA
    Private _descripcionApunte As String
    Private _importe As String
    ''' <summary>
    ''' Empty here. Registro widens this field to 137 blanks and _reserva2 to 256 blanks.
    ''' </summary>
    Private ReadOnly _reserva1 As String = ""
    Private ReadOnly _asientoNomina As String = "N"
    Private ReadOnly _registroAnalitico As String = "N"
    Private ReadOnly _reserva2 As String = ""
    Private ReadOnly _monedaEnlace As String = Moneda
    Private ReadOnly _generado As String = "N"

    Private ReadOnly _crLf As String = vbCrLf

    Public WriteOnly Property CodigoEmpresa As String
        Set(value As String)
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
            If IsNothing(value) Then
                _cuenta = "".PadRight(12)
            Else
                _cuenta = value.PadRight(12)
            End If
        End Set
    End Property

    Public WriteOnly Property DescripcionCuenta As String
        Set(value As String)
            If IsNothing(value) Then
                ' Nothing stores an empty description, and the PadRight(30) in Registro restores
                ' the 30-blank column.
                _descripcionCuenta = ""
            Else
                _descripcionCuenta = value.PadRight(30)
                If _descripcionCuenta.Length > 30 Then
                    _descripcionCuenta = _descripcionCuenta.Substring(0, 30)
                End If
            End If
        End Set
    End Property

    Public WriteOnly Property TipoImporte As String
        Set(value As String)
            ' Stored as given with no padding, so it needs to be a single character to keep the
            ' columns aligned.
            _tipoImporte = value
        End Set
    End Property

    Public WriteOnly Property ReferenciaDelDocumento As String
        Set(value As String)
            If IsNothing(value) Then
                _referenciaDelDocumento = "".PadRight(10)
            Else
                ' Padded or cut to exactly ten characters.
                If value.Length <= 10 Then
                    _referenciaDelDocumento = value.PadRight(10)
                Else
                    _referenciaDelDocumento = value.Substring(0, 10)
                End If
            End If
        End Set
    End Property

    Public WriteOnly Property LineaApunte As String
        Set(value As String)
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

    Public WriteOnly Property Importe As String
        Set(value As String)

            Dim unaCadenaEnCampoDouble As String
            Dim enteros As String
            Dim decimales As String
            Dim signo As String

            Dim posicionDeLaComa As Integer

            ' No empty-string check is made here, so the value needs at least one character and
            ' must parse as a number.
            If value.Substring(0, 1) = "-" Then
                signo = "-"
            Else
                signo = "+"
            End If

            ' Same steps as the amount fields of the VAT record. With a comma decimal separator,
            ' "250,75" gives "+0000000250.75" and "-3" gives "-0000000003.00".
            Dim campoDouble As Double = Math.Abs(Math.Round(CDbl(value), 2)) ' Redondeo a dos decimales
            unaCadenaEnCampoDouble = campoDouble.ToString
            posicionDeLaComa = unaCadenaEnCampoDouble.IndexOf(",")
            If posicionDeLaComa > 0 Then
                enteros = unaCadenaEnCampoDouble.Substring(0, posicionDeLaComa).PadLeft(10, "0") ' Importe enteros
                decimales = unaCadenaEnCampoDouble.Substring(posicionDeLaComa + 1).PadRight(2, "0") ' Importe Decimales
            Else
                enteros = unaCadenaEnCampoDouble.PadLeft(10, "0") ' Importe enteros
                decimales = "00"
            End If

            _importe = signo + enteros + "." + decimales

        End Set
    End Property

    Public Function Registro() As String
        ' The PadRight calls here run on the stored strings, so those fields must already be set.
        ' They widen short values but never shorten longer ones.
        Registro = _tipoDeFormato + _codigoEmpresa + _fechaDelApunte + _tipoDeRegistro + _cuenta.PadRight(12) +
                _descripcionCuenta.PadRight(30) + _tipoImporte + _referenciaDelDocumento.PadRight(10) +
                _lineaApunte + _descripcionApunte.PadRight(30) + _importe.PadRight(14) + _reserva1.PadRight(137) +
                _asientoNomina + _registroAnalitico + _reserva2.PadRight(256) + _monedaEnlace + _generado + _crLf

    End Function

End Class

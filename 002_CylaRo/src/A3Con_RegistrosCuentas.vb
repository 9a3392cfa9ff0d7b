''' <summary>
''' Builds one fixed-width text line describing an account, marked with record type "C". Callers set
''' the write-only properties, and each one pads or cuts its text to a fixed column width. Registro
''' then joins every field in a fixed order and ends the line with CR LF. Most columns come from
''' read-only fields with constant values, so only the company, date, account, description, tax id,
''' address, city, postal code, province, phone and email change. Every property except Telefono and
''' Email starts as Nothing, so each of them should be set before Registro is called. An unset one
''' adds no characters, and every later column shifts left.
''' </summary>
Public Class A3Con_RegistrosCuentas

    Public Const TipoDeFormatoRegistro As Int32 = 5 ' TipoDeFormato
    Public Const Moneda As String = "E" ' Moneda

    ''' <summary>
    ''' The integer constant 5 is converted to the one-character string "5" when this field is
    ''' assigned, and it becomes the first character of the line.
    ''' </summary>
    Private ReadOnly _tipoDeFormato As String = TipoDeFormatoRegistro ' TipoDeFormato
    Private _codigoEmpresa As String
    Private _fechaDeAlta As String
    Public Const TipoDeRegistro As String = "C" ' TipodeRegistro
    Private ReadOnly _tipoDeRegistro As String = TipoDeRegistro ' TipodeRegistro
    Private _cuenta As String
    Private _descripcionCuenta As String
    Private ReadOnly _actualizarSaldoInicial As String = "N"   ' HaActualizado la cuenta los saldos Iniciales
    ''' <summary>
    ''' Fixed 14-character amount made of a sign, ten integer digits, a point and two decimals. This
    ''' is the same layout the amount setters of the other record classes produce.
    ''' </summary>
    Private ReadOnly _saldoInicial As String = "+0000000000.00" ' Saldo inicial
    Private ReadOnly _ampliacion As String = "".PadRight(1) ' Reservado para futuras ampliaciones
    Private ReadOnly _reserva1 As String = "".PadRight(4)
    Private _nif As String
    Private ReadOnly _siglasViaPublica As String = "CL" ' Siglas de Vía Física
    Private _direccion As String
    Private ReadOnly _numero As String = "".PadRight(5)
    Private ReadOnly _escalera As String = "".PadRight(2)
    Private ReadOnly _piso As String = "".PadRight(2)
    Private ReadOnly _puerta As String = "".PadRight(2)
    Private _ciudad As String
    Private _codigoPostal As String
    Private _provincia As String
    Private ReadOnly _pais As Object = "011"
    ''' <summary>
    ''' Starts as 12 blanks, so the column keeps its width even if Telefono is never set. The email
    ''' field below works the same way with 30 blanks.
    ''' </summary>
    Private _telefono As String = "".PadRight(12) ' Acepta números con formato 222-333-444
    Private ReadOnly _extension As String = "".PadRight(4)
    Private ReadOnly _fax As String = "".PadRight(12)
    Private _email As String = "".PadRight(30)
    Private ReadOnly _reserva2 As String = "".PadRight(2)
    Private ReadOnly _criterioDeCaja As String = " "
    Private ReadOnly _reserva3 As String = "".PadRight(2)
    Private ReadOnly _cuentContrapartida As String = "".PadRight(12)
    Private ReadOnly _codigoPais As String = "ES" ' Codigo del país
    Private ReadOnly _reserva4 As String = "".PadRight(254)
    Private ReadOnly _monedaEnlace As String = Moneda
    Private _generado As String = "N"

    Private _crLf As String = vbCrLf

    Public WriteOnly Property CodigoEmpresa As String
        Set(value As String)
            ' Nothing gives five blanks. Any other value is zero-filled on the left, so "12"
            ' becomes "00012". A value longer than five characters is kept whole and widens the
            ' line.
            If IsNothing(value) Then
                _codigoEmpresa = "".PadRight(5)
            Else
                _codigoEmpresa = value.PadLeft(5, "0")
            End If
        End Set
    End Property

    Public WriteOnly Property FechaDeAlta As String
        Set(value As String)
            If IsNothing(value) Then
                _fechaDeAlta = "".PadRight(8)
            Else
                ' Padded on the right to eight characters but not cut, so the column is only eight
                ' wide for inputs of eight characters or fewer.
                _fechaDeAlta = value.PadRight(8)
            End If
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
                _descripcionCuenta = "".PadRight(30)
            Else
                _descripcionCuenta = value.PadRight(30)
            End If

            ' After padding, the length can exceed 30 only if the input was longer than 30, so it
            ' is cut to its first 30 characters. The tax id, address, city, postal code, province,
            ' phone and email setters below follow the same pad-then-cut pattern with their own
            ' widths.
            If _descripcionCuenta.Length > 30 Then
                _descripcionCuenta = value.Substring(0, 30)
            End If

        End Set
    End Property

    Public WriteOnly Property Nif As String
        Set(value As String)
            If IsNothing(value) Then
                _nif = "".PadRight(14)
            Else
                _nif = value.PadRight(14)
            End If
            If _nif.Length > 14 Then
                _nif = value.Substring(0, 14)
            End If
        End Set
    End Property

    Public WriteOnly Property Direccion As String
        Set(value As String)
            If IsNothing(value) Then
                _direccion = "".PadRight(30)
            Else
                _direccion = value.PadRight(30)
            End If
            If _direccion.Length > 30 Then
                _direccion = value.Substring(0, 30)
            End If
        End Set
    End Property

    Public WriteOnly Property Ciudad As String
        Set(value As String)
            If IsNothing(value) Then
                _ciudad = "".PadRight(20)
            Else
                _ciudad = value.PadRight(20)
            End If
            If _ciudad.Length > 20 Then
                _ciudad = value.Substring(0, 20)
            End If
        End Set
    End Property

    Public WriteOnly Property CodigoPostal As String
        Set(value As String)
            If IsNothing(value) Then
                _codigoPostal = "".PadRight(5)
            Else
                ' The postal code is padded on the right, not zero-filled, so "8001" becomes
                ' "8001" followed by one blank.
                _codigoPostal = value.PadRight(5)
            End If
            If _codigoPostal.Length > 5 Then
                _codigoPostal = value.Substring(0, 5)
            End If
        End Set
    End Property

    Public WriteOnly Property Provincia As String
        Set(value As String)
            If IsNothing(value) Then
                _provincia = "".PadRight(15)
            Else
                _provincia = value.PadRight(15)
            End If
            If _provincia.Length > 15 Then
                _provincia = value.Substring(0, 15)
            End If
        End Set
    End Property

    Public WriteOnly Property Telefono As String
        Set(value As String)
            If IsNothing(value) Then
                _telefono = "".PadRight(12)
            Else
                _telefono = value.PadRight(12)
            End If
            If _telefono.Length > 12 Then
                _telefono = value.Substring(0, 12)
            End If
        End Set
    End Property

    Public WriteOnly Property Email As String
        Set(value As String)
            If IsNothing(value) Then
                _email = "".PadRight(30)
            Else
                _email = value.PadRight(30)
            End If
            If _email.Length > 30 Then
                _email = value.Substring(0, 30)
            End If
        End Set
    End Property

    Public Function Registro() As String

        ' The order of terms here defines the column layout. Adding, removing or reordering a term
        ' moves every column after it. The constant blank fields and the 254-character reserve
        ' fill the fixed positions before the currency flag "E" and the generated flag "N".
        Registro = _tipoDeFormato + _codigoEmpresa + _fechaDeAlta + _tipoDeRegistro + _cuenta + _descripcionCuenta + _actualizarSaldoInicial +
                   _saldoInicial + _ampliacion + _reserva1 + _nif + _siglasViaPublica + _direccion + _numero + _escalera + _piso + _puerta + _ciudad +
                   _codigoPostal + _provincia + _pais + _telefono + _extension + _fax + _email + _reserva2 + _criterioDeCaja + _reserva3 +
                   _cuentContrapartida + _codigoPais + _reserva4 + _monedaEnlace + _generado + _crLf

    End Function
End Class

''' <summary>
''' Builds one fixed-width import line. Each setter pads its value to the field width, text
''' left-aligned with PadRight and amounts right-aligned with PadLeft. Padding never shortens, so a
''' value longer than its width pushes every later field out of position. Concepto sí se corta a
''' sus 25 caracteres.
''' </summary>
Public Class classSage50c
    'Registro para Ventas, compras, gastos e ingresos
    '-------------------------------------------------

    Private _asiento As String '            Nº de Asiento, caracteres 5
    Private _fecha As String '              Dia de la fecha, caracteres 8
    Private _subcta As String '            Subcuenta deudora o acreedora, 12
    Private _contra As String '            Contrapartida, caracteres 12
    ''' <summary>
    ''' The setter only pads to 16 (14 digits plus 2 decimals), so the caller must pass the amount
    ''' already formatted with its decimals.
    ''' </summary>
    Private _ptaDebe As String '           Partida debe o ventas, caracteres 14 mas 2 de decimales
    Private _concepto As String '          Concepto, caracteres 25
    Private _ptaHaber As String '          Partida haber o compras, caracteres 14 mas 2 de decimales
    Private _factura As String '           Nº Factura, caracteres 8
    Private _baseimpo As String '          Base imponible, caracteres 14 mas 2 de decimales
    ''' <summary>
    ''' Example: "21.0" is padded to " 21.0".
    ''' </summary>
    Private _iva As String '               Iva, 5 caracteres porcentaje con 1 decimal
    Private _recequiv As String '          Recargo de Equivalencia, 5 caracteres porcentaje con 1 decimal
    Private _documento As String '         Numero de documento, 10 caracteres
    Private _departa As String '           Numero de departamento, 3 caracteres
    Private _proyecto As String '          Numero de proyecto, 6 caracteres
    Private ReadOnly _estado As String '             1 caracter caracteres 
    Private ReadOnly _ncasado As String '            6 caracteres
    Private ReadOnly _tcasado As String
    Private ReadOnly _trans As String '              10 caracteres
    Private ReadOnly _cambio As String
    Private ReadOnly _debeme As String '             16 mas 2 decimales
    Private ReadOnly _haberme As String '            16 mas 2 decimales
    Private ReadOnly _auxiliar As String '           30 caracteres
    Private _serie As String '             1 caracter
    Private ReadOnly _sucursal As String
    Private ReadOnly _coddivisa As String '          3 caracteres
    Private ReadOnly _impauxme As String '           16 mas 2 decimales
    ''' <summary>
    ''' The only ReadOnly field with a value. The other ReadOnly fields are never assigned and add
    ''' no characters to Registro.
    ''' </summary>
    Private ReadOnly _monedauso As String = "2" '         1 caracter
    Private _euroDebe As String '          16 mas 2 decimales
    Private _euroHaber As String '         16 mas 2 decimales
    Private _baseEuro As String '          16 mas 2 decimales
    Private ReadOnly _noconv As String
    Private ReadOnly _numeroinv As String
    Private _serieRt As String
    Private _facturRt As String
    Private _baseimpRt As String
    Private _baseimpRf As String
    Private _rectifica As String
    Private _fechaRt As String
    Public WriteOnly Property Asiento() As String
        Set(ByVal value As String)
            _asiento = value.PadRight(5)
        End Set
    End Property
    Public WriteOnly Property Fecha() As String
        Set(ByVal value As String)
            _fecha = value.PadRight(8)
        End Set
    End Property
    Public WriteOnly Property Subcta() As String
        Set(ByVal value As String)
            _subcta = value.PadRight(12)
        End Set
    End Property
    Public WriteOnly Property Contra() As String
        Set(ByVal value As String)
            _contra = value.PadRight(12)
        End Set
    End Property

    Public WriteOnly Property PtaDebe() As String
        Set(ByVal value As String)
            ' Example: "1234.56" has 7 characters and gets 9 leading spaces.
            _ptaDebe = value.PadLeft(16)
        End Set
    End Property
    Public WriteOnly Property Concepto() As String
        Set(ByVal value As String)
            _concepto = value.PadRight(25).Substring(0, 25)
        End Set
    End Property
    Public WriteOnly Property PtaHaber() As String
        Set(ByVal value As String)
            _ptaHaber = value.PadLeft(16)
        End Set
    End Property
    Public WriteOnly Property Factura() As String
        Set(ByVal value As String)
            _factura = value.PadRight(8)
        End Set
    End Property
    Public WriteOnly Property Baseimpo() As String
        Set(ByVal value As String)
            _baseimpo = value.PadLeft(16)
        End Set
    End Property
    Public WriteOnly Property Iva() As String
        Set(ByVal value As String)
            _iva = value.PadLeft(5)
        End Set
    End Property
    Public WriteOnly Property Recequiv() As String
        Set(ByVal value As String)
            _recequiv = value.PadLeft(5)
        End Set
    End Property
    Public WriteOnly Property Documento() As String
        Set(ByVal value As String)
            _documento = value.PadRight(10)
        End Set
    End Property
    Public WriteOnly Property Departa() As String
        Set(ByVal value As String)
            _departa = value.PadRight(3)
        End Set
    End Property
    Public WriteOnly Property Proyecto() As String
        Set(ByVal value As String)
            _proyecto = value.PadRight(6)
        End Set
    End Property
    Public WriteOnly Property Serie() As String
        Set(ByVal value As String)
            ' An empty series becomes one space, while a longer one is kept whole.
            _serie = value.PadRight(1)
        End Set
    End Property
    Public WriteOnly Property EuroDebe() As String
        Set(ByVal value As String)
            _euroDebe = value.PadLeft(16)
        End Set
    End Property
    Public WriteOnly Property EuroHaber() As String
        Set(ByVal value As String)
            _euroHaber = value.PadLeft(16)
        End Set
    End Property
    Public WriteOnly Property BaseEuro() As String
        Set(ByVal value As String)
            _baseEuro = value.PadLeft(16)
        End Set
    End Property
    Public WriteOnly Property SerieRt() As String
        Set(ByVal value As String)
            _serieRt = value.PadRight(1)
        End Set
    End Property
    Public WriteOnly Property FacturRt() As String
        Set(ByVal value As String)
            _facturRt = value.PadRight(8)
        End Set
    End Property
    Public WriteOnly Property BaseimpRt() As String
        Set(ByVal value As String)
            _baseimpRt = value.PadLeft(16)
        End Set
    End Property
    Public WriteOnly Property BaseimpRf() As String
        Set(ByVal value As String)
            _baseimpRf = value.PadLeft(16)
        End Set
    End Property
    Public WriteOnly Property Rectifica() As String
        Set(ByVal value As String)
            _rectifica = value.PadRight(1)
        End Set
    End Property
    Public WriteOnly Property FechaRt() As String
        Set(ByVal value As String)
            _fechaRt = value.PadRight(8)
        End Set
    End Property

    ''' <summary>
    ''' The concatenation order is the record layout, so reordering changes the import format. A
    ''' field whose setter was never called adds no characters and shifts every field after it. The
    ''' line ends with a carriage return only, with no line feed.
    ''' </summary>
    Public Function Registro() As String
        Return _asiento & _fecha & _subcta & _contra & _ptaDebe & _concepto & _ptaHaber & _factura &
               _baseimpo & _iva & _recequiv & _documento & _departa & _proyecto & _estado & _ncasado &
               _tcasado & _trans & _cambio & _debeme & _haberme & _auxiliar & _serie & _sucursal &
               _coddivisa & _impauxme & _monedauso & _euroDebe & _euroHaber & _baseEuro & _noconv &
               _numeroinv & _serieRt & _facturRt & _baseimpRt & _baseimpRf & _rectifica & _fechaRt & Chr(13)
    End Function
End Class

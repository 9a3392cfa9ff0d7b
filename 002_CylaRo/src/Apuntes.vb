''' <summary>
''' Carries the data of one accounting entry line. Every value lives in a single private structure
''' field, and each public property reads or writes one member of it with no checks or side effects.
''' Amount properties are Double on the outside while the structure keeps Decimal, so every set and
''' get converts between the two. RegistroIva is exposed as a String but kept as an Integer. Nothing
''' is initialised: unset strings are Nothing, numbers are zero, CobroEnMetalico is False, and both
''' enum properties hold their first member.
''' </summary>
Public Class Apuntes

    ''' <summary>
    ''' Value-type storage behind every property. Because it is a field of the class, the setters
    ''' change its members in place, and all code holding the same Apuntes reference sees the same
    ''' data.
    ''' </summary>
    Private Structure DatosDeLosApuntes
        Public Local As String
        Public EmpresaContable As String
        Public TipoDeApunte As TiposDeApunte
        Public TipoDeOperacion As TiposDeOperacion
        Public NumeroDeAsiento As Integer
        ''' <summary>
        ''' Kept as text, so no date format is enforced; whatever the caller formats is returned
        ''' unchanged.
        ''' </summary>
        Public FechaContable As String
        Public NumeroDeApunte As Integer
        Public Cuenta As String
        Public TituloCuenta As String
        Public Concepto As String
        ''' <summary>
        ''' Amounts are stored as Decimal even though their properties are Double; the conversion
        ''' happens in those properties.
        ''' </summary>
        Public ImporteDebe As Decimal
        Public ImporteHaber As Decimal

        'Añadido ******************************************
        Public NumeroLineasIva As Integer
        ''' <summary>
        ''' NumeroLineasIva and LineaIva are independent integers, and nothing here checks one
        ''' against the other.
        ''' </summary>
        Public LineaIva As Integer
        Public BaseImponible As Decimal
        ''' <summary>
        ''' TipoDeIva is text, unlike BaseImponible and CuotaDeIva, which are Decimal.
        ''' </summary>
        Public TipoDeIva As String
        Public CuotaDeIva As Decimal
        Public ContrapartidaDeIva As String
        Public Serie As String
        ''' <summary>
        ''' DesdeNumero and HastaNumero are stored as given, and no order between them is checked.
        ''' </summary>
        Public DesdeNumero As Integer
        Public HastaNumero As Integer
        Public Documento As String

        'El codigo del proyecto para Gastos y Ventas u oficinas para proveedores
        Public Proyecto As String
        'Añadido para facturar en Dólares
        Public AccountCode As String
        'Añadido Facturas rectificativas
        Public FiscalName As String
        Public Cif As String
        Public Street As String
        Public City As String
        Public Region As String
        Public ZipCode As String
        Public FacturaRectificada As String

        'Ventas al contado
        Public CobroEnMetalico As Boolean
        ''' <summary>
        ''' These are independent counters, like the VAT line pair. LineaPago is exposed through the
        ''' property named Lineapago.
        ''' </summary>
        Public NumeroLineasPago As Integer
        Public LineaPago As Integer

        'Añadido sólo para las oficinas Referencia=Campo007
        Public DepartamentoProyecto As String

        'Importe en metálico por vuelta
        Public ImporteEnMetalico As Decimal

        'Código del registro del libro de IVA
        Public RegistroIva As Integer

    End Structure

    ''' <summary>
    ''' Members take the values 0 to 10 in declaration order, so Cliente is what an unset
    ''' TipoDeApunte reads as. Reordering or inserting members changes the numbers stored for
    ''' existing ones.
    ''' </summary>
    Public Enum TiposDeApunte
        Cliente
        Ventas
        IvaVentas
        Cobro
        ClienteCobro
        Proveedor
        Compras
        IvaCompras
        PagoCompras
        ProveedorPago
        Redondeo
    End Enum
    ''' <summary>
    ''' SinDefinir is member 0, so an unset TipoDeOperacion reads as SinDefinir.
    ''' </summary>
    Public Enum TiposDeOperacion
        SinDefinir
        OperacionHabitual
        ResumenDeTickets
        FacturaConVariosIvas
        FacturaRectificativa
        Tickets
        Compras
        ResumenDeRectificativas
    End Enum

    ''' <summary>
    ''' The only instance field; every property reads or writes through it.
    ''' </summary>
    Private DatosDelApunte As DatosDeLosApuntes

    Public Property Local() As String
        Get
            Return DatosDelApunte.Local
        End Get
        Set(ByVal value As String)
            DatosDelApunte.Local = value
        End Set
    End Property
    Public Property EmpresaContable() As String
        Get
            Return DatosDelApunte.EmpresaContable
        End Get
        Set(ByVal value As String)
            DatosDelApunte.EmpresaContable = value
        End Set
    End Property
    Public Property TipoDeApunte() As TiposDeApunte
        Get
            Return DatosDelApunte.TipoDeApunte
        End Get
        Set(ByVal value As TiposDeApunte)
            DatosDelApunte.TipoDeApunte = value
        End Set
    End Property
    Public Property TipoDeOperacion() As TiposDeOperacion
        Get
            Return DatosDelApunte.TipoDeOperacion
        End Get
        Set(ByVal value As TiposDeOperacion)
            DatosDelApunte.TipoDeOperacion = value
        End Set
    End Property
    Public Property NumeroDeAsiento() As Integer
        Get
            Return DatosDelApunte.NumeroDeAsiento
        End Get
        Set(ByVal value As Integer)
            DatosDelApunte.NumeroDeAsiento = value
        End Set
    End Property
    Public Property FechaContable() As String
        Get
            Return DatosDelApunte.FechaContable
        End Get
        Set(ByVal value As String)
            DatosDelApunte.FechaContable = value
        End Set
    End Property
    Public Property NumeroDeApunte() As Integer
        Get
            Return DatosDelApunte.NumeroDeApunte
        End Get
        Set(ByVal value As Integer)
            DatosDelApunte.NumeroDeApunte = value
        End Set
    End Property
    Public Property Cuenta() As String
        Get
            Return DatosDelApunte.Cuenta
        End Get
        Set(ByVal value As String)
            DatosDelApunte.Cuenta = value
        End Set
    End Property
    Public Property TituloCuenta() As String
        Get
            Return DatosDelApunte.TituloCuenta
        End Get
        Set(ByVal value As String)
            DatosDelApunte.TituloCuenta = value
        End Set
    End Property

    Public Property Concepto() As String
        Get
            Return DatosDelApunte.Concepto
        End Get
        Set(ByVal value As String)
            DatosDelApunte.Concepto = value
        End Set
    End Property

    ''' <summary>
    ''' Setting converts the Double to Decimal, which keeps at most 15 significant digits, so 1/3 is
    ''' stored as 0.333333333333333. A Double beyond Decimal's range, such as 1E30, throws
    ''' OverflowException. Getting converts back to Double.
    ''' </summary>
    Public Property ImporteDebe() As Double
        Get
            Return DatosDelApunte.ImporteDebe
        End Get
        Set(ByVal value As Double)
            DatosDelApunte.ImporteDebe = value
        End Set
    End Property
    ''' <summary>
    ''' Converts exactly like ImporteDebe, so debit and credit amounts round the same way.
    ''' </summary>
    Public Property ImporteHaber() As Double
        Get
            Return DatosDelApunte.ImporteHaber
        End Get
        Set(ByVal value As Double)
            DatosDelApunte.ImporteHaber = value
        End Set
    End Property
    ''' <summary>
    ''' Same Double to Decimal conversion and overflow limit as ImporteDebe.
    ''' </summary>
    Public Property BaseImponible() As Double
        Get
            Return DatosDelApunte.BaseImponible
        End Get
        Set(ByVal value As Double)
            DatosDelApunte.BaseImponible = value
        End Set
    End Property
    Public Property TipoDeIva() As String
        Get
            Return DatosDelApunte.TipoDeIva
        End Get
        Set(ByVal value As String)
            DatosDelApunte.TipoDeIva = value
        End Set
    End Property
    ''' <summary>
    ''' Same Double to Decimal conversion and overflow limit as ImporteDebe.
    ''' </summary>
    Public Property CuotaDeIva() As Double
        Get
            Return DatosDelApunte.CuotaDeIva
        End Get
        Set(ByVal value As Double)
            DatosDelApunte.CuotaDeIva = value
        End Set
    End Property
    Public Property Serie() As String
        Get
            Return DatosDelApunte.Serie
        End Get
        Set(ByVal value As String)
            DatosDelApunte.Serie = value
        End Set
    End Property
    Public Property ContrapartidaDeIva() As String
        Get
            Return DatosDelApunte.ContrapartidaDeIva
        End Get
        Set(ByVal value As String)
            DatosDelApunte.ContrapartidaDeIva = value
        End Set
    End Property
    Public Property DesdeNumero() As Integer
        Get
            Return DatosDelApunte.DesdeNumero
        End Get
        Set(ByVal value As Integer)
            DatosDelApunte.DesdeNumero = value
        End Set
    End Property
    Public Property HastaNumero() As Integer
        Get
            Return DatosDelApunte.HastaNumero
        End Get
        Set(ByVal value As Integer)
            DatosDelApunte.HastaNumero = value
        End Set
    End Property
    Public Property Documento() As String
        Get
            Return DatosDelApunte.Documento
        End Get
        Set(ByVal value As String)
            DatosDelApunte.Documento = value
        End Set
    End Property
    Public Property Proyecto() As String
        Get
            Return DatosDelApunte.Proyecto
        End Get
        Set(ByVal value As String)
            DatosDelApunte.Proyecto = value
        End Set
    End Property
    Public Property AccountCode() As String
        Get
            Return DatosDelApunte.AccountCode
        End Get
        Set(ByVal value As String)
            DatosDelApunte.AccountCode = value
        End Set
    End Property
    Public Property FiscalName() As String
        Get
            Return DatosDelApunte.FiscalName
        End Get
        Set(ByVal value As String)
            DatosDelApunte.FiscalName = value
        End Set
    End Property

    Public Property Cif() As String
        Get
            Return DatosDelApunte.Cif
        End Get
        Set(ByVal value As String)
            DatosDelApunte.Cif = value
        End Set
    End Property

    Public Property Street() As String
        Get
            Return DatosDelApunte.Street
        End Get
        Set(ByVal value As String)
            DatosDelApunte.Street = value
        End Set
    End Property

    Public Property City() As String
        Get
            Return DatosDelApunte.City
        End Get
        Set(ByVal value As String)
            DatosDelApunte.City = value
        End Set
    End Property

    Public Property Region() As String
        Get
            Return DatosDelApunte.Region
        End Get
        Set(ByVal value As String)
            DatosDelApunte.Region = value
        End Set
    End Property

    Public Property ZipCode() As String
        Get
            Return DatosDelApunte.ZipCode
        End Get
        Set(ByVal value As String)
            DatosDelApunte.ZipCode = value
        End Set
    End Property

    Public Property FacturaRectificada() As String
        Get
            Return DatosDelApunte.FacturaRectificada
        End Get
        Set(ByVal value As String)
            DatosDelApunte.FacturaRectificada = value
        End Set
    End Property
    Public Property CobroEnMetalico() As Boolean
        Get
            Return DatosDelApunte.CobroEnMetalico
        End Get
        Set(ByVal value As Boolean)
            DatosDelApunte.CobroEnMetalico = value
        End Set
    End Property
    ''' <summary>
    ''' Decimal end to end, so cash amounts keep full Decimal precision, unlike the Double amount
    ''' properties.
    ''' </summary>
    Public Property importeEnMetalico() As Decimal
        Get
            Return DatosDelApunte.ImporteEnMetalico
        End Get
        Set(ByVal value As Decimal)
            DatosDelApunte.ImporteEnMetalico = value
        End Set
    End Property

    Public Property NumeroLineasIva() As Integer
        Get
            Return DatosDelApunte.NumeroLineasIva
        End Get
        Set(ByVal value As Integer)
            DatosDelApunte.NumeroLineasIva = value
        End Set
    End Property
    Public Property LineaIva() As Integer
        Get
            Return DatosDelApunte.LineaIva
        End Get
        Set(ByVal value As Integer)
            DatosDelApunte.LineaIva = value
        End Set
    End Property
    Public Property NumeroLineasPago() As Integer
        Get
            Return DatosDelApunte.NumeroLineasPago
        End Get
        Set(ByVal value As Integer)
            DatosDelApunte.NumeroLineasPago = value
        End Set
    End Property
    Public Property Lineapago() As Integer
        Get
            Return DatosDelApunte.LineaPago
        End Get
        Set(ByVal value As Integer)
            DatosDelApunte.LineaPago = value
        End Set
    End Property
    Public Property DepartamentoProyecto() As String
        Get
            Return DatosDelApunte.DepartamentoProyecto
        End Get
        Set(ByVal value As String)
            DatosDelApunte.DepartamentoProyecto = value
        End Set
    End Property
    ''' <summary>
    ''' Exposed as text but stored as an Integer. Setting "12" stores 12 and reading gives back
    ''' "12", while an unset value reads as "0".
    ''' </summary>
    Public Property RegistroIva() As String
        Get
            Return DatosDelApunte.RegistroIva
        End Get
        Set(ByVal value As String)
            ' CInt rounds halves to even, so "2.5" stores 2 and "3.5" stores 4. Text that is not a
            ' number, such as "abc", throws InvalidCastException, and "3000000000" throws
            ' OverflowException.
            DatosDelApunte.RegistroIva = CInt(value)
        End Set
    End Property
End Class

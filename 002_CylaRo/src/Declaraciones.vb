' Holds the program's shared state as module-level fields, together with the types that describe
' it. That covers the run settings in MySettings, fixed-size arrays of location, warehouse,
' company, series, payment and tax configuration, license data, and enums for accounting
' applications, document kinds and license results. Other modules read and write these fields
' directly; Enviar_Correo, for example, takes MySettings, NumeroDeEmpresas, ConfiguracionEmpresas
' and FicherosEnvio from here. Every array has a fixed upper bound. Counters such as
' NumeroDeEmpresas tell how many leading slots are in use, so they must stay within those bounds.
Imports System.Data.SqlClient
Imports System.Security.Cryptography
Imports System.Security.Cryptography.X509Certificates

Module Declaraciones

    Public NumeroDeTpvs As Integer

    Public NumeroDeFormasDePago As Integer
    Public NumeroDeTiposDeIva As Integer
    Public NumeroDeLocales As Integer
    Public NumeroDeLocalesConLicencia As Integer
    Public NumeroDeAlmacenes As Integer
    ''' <summary>
    ''' Enviar_Correo loops from 0 to NumeroDeEmpresas - 1 over ConfiguracionEmpresas, so the value
    ''' must not exceed 1000, the slot count of that array.
    ''' </summary>
    Public NumeroDeEmpresas As Integer
    Public NumeroDeLicencias As Integer

    Public ReiniciarDatos As Boolean

    Public GenerarPermitido As Boolean
    Public GenerarCompras As Boolean

    Public Asientos As List(Of Apuntes)
    Public FechaNegocio As String


    ''' <summary>
    ''' A single shared SqlConnection, so every user of it sees the same open or closed state.
    ''' </summary>
    Public myConn As SqlConnection
    ''' <summary>
    ''' Configuracion is a Structure, so assigning MySettings to a local makes a copy. Changes must
    ''' be made on MySettings itself to reach readers such as Enviar_Correo.
    ''' </summary>
    Public MySettings As Configuracion

    Public ModoDemo As Boolean

    Public HuellaCalculada As String
    Public FirmaCalculada As String
    Public MultilicenciaActiva As Boolean


    Public Enum TratamientoImpuesto
        Iva
        Igic
    End Enum

    Public Enum VersionAgora
        Restauracion = 1
        Retail = 2
    End Enum

    Public Structure SubCuenta
        Public Id As String
        Public Title As String
        Public Account As String
        Public FiscalName As String
        Public Cif As String
        Public Email As String
        Public Street As String
        Public City As String
        Public Region As String
        Public ZipCode As String
        Public ApplySurcharge As Boolean
        Public Type As String
        Public FechaDeAlta As String
        Public Local As String
        Public EmpresaContable As String
        Public TipoDeIva As String
    End Structure


    Public Enum Periodicidad
        Diaria = 1
        Semanal = 2
        Mensual = 3
        Trimestral = 4
    End Enum
    Public Enum TipoPagoLicencia
        Ninguno = 0     '0
        Mensual = 1     '1
        Trimestral = 2  '2
        Semestral = 3   '3
        Anual = 4       '4
        Perpetua = 5    '5
    End Enum


    ''' <summary>
    ''' Values are set explicitly, from 0 for LicenciaOk up to 10, so each numeric code stays tied
    ''' to its name.
    ''' </summary>
    Public Enum ControlLicencia
        LicenciaOk = 0
        NoExisteElFichero = 1
        NoCoincideLaMaquina = 2
        NoCoincideLaFirma = 3
        NoCoincideLaAplicacion = 4
        ErrorAlLeerElFichero = 5
        ModoDemo = 6
        LicenciaCaducada = 7
        LicenciaBloqueada = 8
        NoExisteLaLicencia = 9
        ErrorAlLeerLaLicencia = 10
    End Enum


    ''' <summary>
    ''' Members take implicit values from 0, ProcesoCorrecto = 0 through ProductoErroneo = 7.
    ''' Inserting a member shifts every value after it.
    ''' </summary>
    Public Enum ErrorControlLicencia
        ProcesoCorrecto
        NoExiste
        MaximoActivaciones
        ErrorAlConsultar
        ErrorAlActualizar
        ErrorAlCrearFichero
        ErrorAlEnviarCorreo
        ProductoErroneo
    End Enum


    ''' <summary>
    ''' Numbering starts at 1, so the default 0 of an unset Configuracion matches no member. In
    ''' Enviar_Correo such a value falls to Case Else for the company count and picks no attachment
    ''' block on any pass.
    ''' </summary>
    Public Enum AplicacionContable
        Contaplus = 1
        Contasol = 2
        A3con = 3
        SaecData = 4
    End Enum

    Public Enum ModoAbono
        PGC = 1
        MenosVentaMenosCompra = 2
    End Enum


    Public Enum InstalacionTipo
        Hub
        Standalone
        ninguna
    End Enum

    ''' <summary>
    ''' The settings record loaded into MySettings. Enviar_Correo requires Servidor, Puerto,
    ''' Usuario, Contraseña and Correo to be non-empty before it sends anything.
    ''' </summary>
    Public Structure Configuracion
        Public RutaAis As String
        Public VersionAgora As Byte
        Public AplicacionContable As AplicacionContable
        Public Periodicidad As Byte
        Public Agrupacion As Byte
        Public CarpetaDeTrabajo As String
        Public Usuario As String
        Public Contraseña As String
        Public Servidor As String
        ''' <summary>
        ''' Kept as text and turned into a number with CInt only when mail is sent.
        ''' </summary>
        Public Puerto As String
        Public Correo As String
        ''' <summary>
        ''' Used by Enviar_Correo as the From address, under a fixed display name.
        ''' </summary>
        Public CuentaEnvio As String
        Public Asunto As String
        Public Mensaje As String
        ''' <summary>
        ''' Passed straight to SmtpClient.Connect as its SSL flag.
        ''' </summary>
        Public SSl As Boolean
        Public UltimaFechaTraspasada As DateTime
        Public UltimaEjecucion As DateTime
        Public HoraEnvio As DateTime
        ''' <summary>
        ''' With MultiplesSociedades and an application other than A3con, each company gets its own
        ''' mail with its name in the subject.
        ''' </summary>
        Public ModoSociedad As Modo
        Public CodigoEmpresaUnico As String
        Public TipoInstalacion As InstalacionTipo
    End Structure

    Public Structure Clientes
        Public Id As String
        Public AccountCode As String
        Public FiscalName As String
        Public Cif As String
        Public Email As String
        Public Street As String
        Public City As String
        Public Region As String
        Public ZipCode As String
        Public ApplySurcharge As Boolean
        Public InvoiceSerie As String
        Public InvoiceNumber As String
        Public PosId As String
        Public PaymentMethod As String
        Public Tax As String
        Public SumNetAmount As String
        Public SumVatAmount As String
        Public SumGrossAmount As String
        Public Local As String
        Public EmpresaContable As String
    End Structure

    ''' <summary>
    ''' Shares member names with TipoDeDocumento and TiposDeDocumento but uses different numbers.
    ''' BasicRefund is 3 here and 2 there, and PurchaseInvoice is 8 here and 4 there, so conversions
    ''' between them must go by name, not by casting the integer.
    ''' </summary>
    Public Enum TipoDocumetoEnAgora
        BasicInvoice = 0
        StandardInvoice = 1
        DeliveryNote = 2
        BasicRefund = 3
        StandardRefund = 4
        SalesOrder = 5
        IncomingOrder = 6
        IncomingDeliveryNote = 7
        PurchaseInvoice = 8
    End Enum


    Public Enum TipoDeDocumento
        BasicInvoice = 0
        StandardInvoice = 1
        BasicRefund = 2
        StandardRefund = 3
        PurchaseInvoice = 4
    End Enum

    ''' <summary>
    ''' Matches TiposDeDocumento for 0 to 3, but value 4 is CashClosure here and PurchaseInvoice
    ''' there.
    ''' </summary>
    Public Enum TipoDoc
        BasicInvoice = 0
        StandardInvoice = 1
        BasicRefund = 2
        StandardRefund = 3
        CashClosure = 4
    End Enum

    ''' <summary>
    ''' Same names and values as TipoDeDocumento, so casting between these two keeps the meaning.
    ''' </summary>
    Public Enum TiposDeDocumento
        BasicInvoice = 0
        StandardInvoice = 1
        BasicRefund = 2
        StandardRefund = 3
        PurchaseInvoice = 4
    End Enum

    Public Enum TipoDeCuenta
        Cliente = 0
        Proveedor = 1
        IvaRepercutido = 2
        IvaSoportado = 3
        Otras = 4
    End Enum


    Public CompilacionAgora As Integer

    Public FechaDelUltimoCierre As DateTime
    Public FechaPrimerTicket As DateTime
    Public FechaPrimeraCompra As DateTime

    Public Mensaje As String
    Public HoraDeInicio As DateTime
    Public HoraDeFinalizacion As DateTime
    Public ModoDebug As Boolean
    Public FechaDebug As DateTime

    '' PDV''

    Public ConfiguracionLocales(MaximoDeLocales) As ConfiguracionLocal
    ''' <summary>
    ''' The number in an array declaration is the upper bound, so each array sized by a Maximo
    ''' constant holds 1000 slots, 0 to 999. The module-level constants can be used here even though
    ''' they are declared further down.
    ''' </summary>
    Public ConfiguracionAlmacenes(MaximoDeAlmacenes) As ConfiguracionAlmacen
    Public ConfiguracionEmpresas(MaximoDeEmpresas) As ConfiguracionEmpresa
    ''' <summary>
    ''' Upper bound 5 gives six series slots, 0 to 5.
    ''' </summary>
    Public ConfiguracionSeries(5) As Serie
    Public ConfiguracionFormasDePago(MaximoDeFormasDePago) As PaymentMethod
    Public ConfiguracionIvas(MaximoDeTiposDeIva) As Tax
    Public ConfiguracionCompras As ConfiguracionAlmacen
    ''' <summary>
    ''' Upper bound 99 gives room for 100 license entries.
    ''' </summary>
    Public DatosLicencias(99) As DatosLicencia
    Public BorrarFicheros As Boolean
    Public TraspasoVentas As Boolean
    Public TraspasoCompras As Boolean

    ''' <summary>
    ''' Attachment paths, laid out in per-company blocks by Enviar_Correo. With Contaplus or
    ''' SaecData a company takes two slots, so companies 0 to 49 fit in these 100 slots; with A3con
    ''' only slot 0 is read.
    ''' </summary>
    Public FicherosEnvio(99) As String

    ''///////////////// --------------------- **********************************

    Public Enum Modo
        ''' <summary>
        ''' SociedadUnica = 0 is the value a fresh Configuracion has in ModoSociedad.
        ''' </summary>
        SociedadUnica = 0
        MultiplesSociedades = 1
    End Enum


    ''' <summary>
    ''' Each value is an upper bound, not a count, and the constants take their Integer type from
    ''' the literal. Raising one enlarges every array declared with it.
    ''' </summary>
    Public Const MaximoDeFormasDePago = 999
    Public Const MaximoDeTiposDeIva = 999
    Public Const MaximoDeTpvs = 999
    Public Const MaximoDeSeries = 999
    Public Const MaximoDeClientes = 999
    Public Const MaximoDeSubcuentas = 999
    Public Const MaximoDeLocales = 999
    Public Const MaximoDeAlmacenes = 999
    Public Const MaximoDeEmpresas = 999

    Public Subcuentas(MaximoDeSubcuentas) As SubCuenta

    ''' <summary>
    ''' Amounts are held as strings, so any sum must be converted before arithmetic.
    ''' </summary>
    Public Structure Pos
        Public Id As Integer
        Public Name As String
        Public SumBasicInvoice As String
        Public SumStandardInvoice As String
        Public SumBasicRefund As String
        Public SumStandardRefund As String
        Public SumPurchaseInvoice As String
        Public Suffix As String ' Con Contaplus el primer ticket debe de ser 11 y en Contasol 1
        Public SumAmmount As String
        Public IdLocal As Integer ' Contine el Id del local al que pertenece el TPV.
    End Structure

    Public Structure DatosLicencia
        Public _Licencia As String
        Public _FicheroLicencia As String
        Public _ProductoLicencia As Integer
        Public _Pago As Integer
        Public _Estado As Integer
        Public _HuellaLicencia As String
        Public _FirmaLicencia As String
        Public _NumeroDeSerie As String
        Public _ExpirationDate As String
    End Structure

    Public Structure AlmacenLocales
        Public Id As Integer
        Public Name As String
        Public AccountForPurchase As String
        Public EmpresaContable As String
    End Structure


    ''' <summary>
    ''' The array fields are Nothing until sized with ReDim. A Structure copy copies only array
    ''' references, so a copy of a ConfiguracionLocal shares its Tpvs, Almacenes and other arrays
    ''' with the original.
    ''' </summary>
    Public Structure ConfiguracionLocal
        Public IdLocal As String
        Public NombreDelLocal As String
        Public ModoCuentaGenerica As Boolean
        Public CuentaClientes As String
        Public CuentaGenerica As String
        Public PrefijoCuentaClientes As String
        Public DepartamentoProyecto As String
        Public RecalcularIva As Boolean
        Public CuentaDiferenciasPorRedondeo As String
        Public CuentaInvitaciones As String
        Public CuentaPropinas As String

        Public TraspasarVentas As Boolean
        Public IndiceEmpresa As Integer ' Para guardar la empresa a la que pertenece (en el caso de trabajar con varias empresas)
        Public IdEmpresa As String ' Para guardar el Id de la empresa a la que pertenece (en el caso de trabajar con varias empresas)
        Public NumeroDeTpvs As Integer 'Para guardar el numero de PDV que se van a traspasar
        Public Tpvs() As Pos ' Para guardar los datos de los PDV que se traspasan
        Public NumeroDeAlmacenes As Integer
        Public Almacenes() As AlmacenLocales
        Public NumeroDeCuentasDeIva As Integer
        Public CuentasDeIva() As Tax
        Public CountPaymentMethod As Integer
        Public PaymentMethod() As PaymentMethod
        Public Series() As Serie
        Public TicketsAgrupados As Boolean

    End Structure

    ''' <summary>
    ''' The same array-reference rule applies here; ConfiguracionCompras holds one such record
    ''' alongside the per-warehouse array.
    ''' </summary>
    Public Structure ConfiguracionAlmacen
        Public IdAlmacen As String
        Public NombreDelAlmacen As String
        Public DepartamentoProyecto As String
        Public CuentaCompras As String
        Public CuentaGenericaProveedores As String
        Public PrefijoCuentaProveedores As String
        Public ModoCuentaGenericaProveedores As Boolean
        Public RecalcularIva As Boolean
        Public CuentaDiferenciasPorRedondeo As String
        Public TraspasarCompras As Boolean
        Public IndiceEmpresa As Integer ' Para guardar la empresa a la que pertenece (en el caso de trabajar con varias empresas).
        Public NumeroDeCuentasDeIva As Integer
        Public CuentasDeIva() As Tax
        Public NumeroDeFormasDePago As Integer
        Public FormasDePago() As PaymentMethod
        Public Series() As Serie
        Public Cif As String
        Public UseInDocuments As Boolean
    End Structure

    ''' <summary>
    ''' NombreDeLaEmpresa is appended to the mail subject in multi-company mode. The
    ''' UltimoNumeroRegistro fields are plain integers with no range enforced in this structure.
    ''' </summary>
    Public Structure ConfiguracionEmpresa
        Public IdEmpresa As String
        Public NombreDeLaEmpresa As String
        Public DigitosPlanContable As Integer
        Public DepartamentoProyecto As String
        Public TraspasarCompras As Boolean
        Public TraspasarVentas As Boolean
        Public TratamientoImpuesto As TratamientoImpuesto
        Public LibroDeIva As Integer
        Public UltimoNumeroRegistroIvaRepercutido As Integer
        Public UltimoNumeroRegistroIvaSoportado As Integer
    End Structure

    Public Structure Serie
        Public Name As String
        Public SumAmmount As String
        Public Prefix As String
        Public DocumentType As String
    End Structure


    Public Structure PaymentMethod
        Public Id As Integer
        Public Name As String
        Public Type As String
        Public Account As String
        Public AccountForPurchase As String
        Public IsValidForSale As Boolean
        Public IsValidForPurchase As Boolean
        Public SumAmount As String
        Public SumTipAmount As String ' Para ContaSOL ,las propinas que se han hecho con esta forma de Pago
    End Structure

    ''' <summary>
    ''' Amounts are stored as strings, like the Sum fields of Pos and PaymentMethod.
    ''' </summary>
    Public Structure Tax
        Public Id As Integer
        Public Name As String
        Public Type As String
        Public SumGrossAmount As String
        Public SumVatAmount As String
        Public sumNetAmount As String
        Public Account As String
        Public AccountForPurchase As String
    End Structure


    ''' <summary>
    ''' ImporteDebe, ImporteHaber and BaseImponible are strings; Cliente alone is an integer.
    ''' </summary>
    Public Structure DatosApuntes
        Public Subcuenta As String
        Public Titulo As String
        Public Concepto As String
        Public ImporteDebe As String
        Public ImporteHaber As String
        Public ContrapartidaIva As String
        Public TipoIva As String
        Public BaseImponible As String
        Public Serie As String
        Public Cliente As Integer
    End Structure


    ''' <summary>
    ''' Novalido takes the implicit value 0, so an unset Producto reads as Novalido.
    ''' </summary>
    Public Enum Producto
        Novalido
        Standalone
        Hub
        Workplace
        MultiWorkplace

    End Enum

End Module

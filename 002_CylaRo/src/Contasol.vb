''' <summary>
''' Writes one accounting company's data out as six spreadsheet files, each built by filling a
''' DataTable whose columns are all text and then dumping it from cell A1 through the shared
''' SpreadsheetLight document HojaExcel. The entry export walks the module-level Asientos list and,
''' besides writing Apu.xlsx, records every account it meets in the Subcuentas array. The
''' ledger-account, customer and supplier exports only read that array, so in this module the entry
''' export has to run before them for its accounts to appear. The two VAT-register exports number
''' their rows from counters kept in ConfiguracionEmpresas, put each row's code onto the lines'
''' RegistroIva (the field the entry export copies into its CodigoDeIVA column), and advance the
''' counter by the number of rows written. Every export records its saved path in FicherosEnvio at a
''' slot derived from the company index.
''' </summary>
Module Contasol

    ''' <summary>
    ''' Spreadsheet document shared by all six exports in turn. Each one creates a new SLDocument
    ''' here, imports its table, saves it and sets the field back to Nothing. Because the field is
    ''' module-wide, two exports must not run at the same time, or one would write its table into
    ''' the other's document.
    ''' </summary>
    Public HojaExcel As SpreadsheetLight.SLDocument
    ''' <summary>
    ''' Running count of ledger lines written by ExportaAsientosContasol, which adds one per
    ''' exported line. Nothing in this module resets it, so successive calls, including calls for
    ''' different companies, keep adding to the same total.
    ''' </summary>
    Public Fila As Integer

    ''' <summary>
    ''' Writes Mae.xlsx, the ledger-account sheet, from the Subcuentas array: one row per filled
    ''' slot, taking the slot's Id and Title and leaving the other four columns blank.
    ''' EmpresaContable picks the output folder and Empresa picks where the saved path is recorded
    ''' in FicherosEnvio. Subcuentas is read as it stands and is not cleared here, so the sheet
    ''' holds every account recorded in it so far, not only those of this company.
    ''' </summary>
    Public Sub ExportaSubcuentasContasol(ByVal EmpresaContable As String, ByVal Empresa As Integer)

        Dim TblSubcuentas As New DataTable
        Dim Nuevafila As DataRow
        Dim NombreDelFichero As String
        Dim CarpetaEmpresa As String

        'Averiguamos la carpeta
        If MySettings.ModoSociedad = Modo.MultiplesSociedades Then
            ' In the multiple-companies mode each accounting company gets its own subfolder of the
            ' working folder, named exactly as EmpresaContable. CreateDirectory does nothing when
            ' the folder already exists, so repeating this in each of the six exports does not
            ' fail.
            System.IO.Directory.CreateDirectory(MySettings.CarpetaDeTrabajo & "\" & EmpresaContable)
            Carpetaempresa = MySettings.CarpetaDeTrabajo & "\" & EmpresaContable
        Else
            ' In single-company mode every file goes straight into the working folder; since the
            ' file names are fixed, a second company exported in this mode replaces the first
            ' one's files of the same name.
            Carpetaempresa = MySettings.CarpetaDeTrabajo
        End If

        ' The name is fixed for every company; only the folder chosen above tells companies apart,
        ' and any file already there under this name is deleted before the new one is written.
        NombreDelFichero = "Mae.xlsx"

        'Si ya está grabado, lo borramos
        If IO.File.Exists(CarpetaEmpresa & "\" & NombreDelFichero) Then IO.File.Delete(CarpetaEmpresa & "\" & NombreDelFichero)

        'Creamos el objeto HojaExcel
        HojaExcel = New SpreadsheetLight.SLDocument

        'Montamos la tabla
        With TblSubcuentas.Columns
            ' The sheet's layout is this Add order: ImportDataTable writes the columns left to
            ' right starting at column A, with no header row, so inserting, removing or reordering
            ' a column shifts every later column of the file. Type.GetType with the full name
            ' resolves to System.String, and every column in this module is text.
            .Add("Cuenta", Type.GetType("System.String"))       'columna A
            .Add("Descripcion", Type.GetType("System.String"))  'columna B
            .Add("DescripcionExtendida", Type.GetType("System.String")) 'columna C
            .Add("MensajeEmergente", Type.GetType("System.String")) 'columna D
            .Add("Departamento", Type.GetType("System.String")) 'Columna E
            .Add("Subdepartamento", Type.GetType("System.String"))
        End With

        ' Walks Subcuentas from index 0 up to MaximoDeSubcuentas inclusive, stopping at the first
        ' slot with an empty Id. ExportaAsientosContasol always fills the first empty slot, so the
        ' filled slots form an unbroken run from 0 and nothing after the first gap is lost. If
        ' slot 0 is empty, no rows are added and an empty sheet is still saved.
        Dim i As Integer = 0
        Do
            If Subcuentas(i).Id = "" Then Exit Do
            Nuevafila = TblSubcuentas.NewRow
            Nuevafila("Cuenta") = Subcuentas(i).Id  'Codsubcuenta
            Nuevafila("Descripcion") = Subcuentas(i).Title 'titulo de la subcuenta
            Nuevafila("DescripcionExtendida") = ""
            Nuevafila("MensajeEmergente") = ""
            Nuevafila("Departamento") = ""
            Nuevafila("Subdepartamento") = ""

            TblSubcuentas.Rows.Add(Nuevafila)
            ' The log reads the row back through Rows(i), which is the row just added only because
            ' every visited slot adds exactly one row here, unlike the filtered customer and
            ' supplier loops.
            LineaLog(TblSubcuentas.Rows(i)("Cuenta") & " " & TblSubcuentas.Rows(i)("Descripcion"))

            'Siguiente subcuenta
            i += 1
        Loop Until i > MaximoDeSubcuentas

        'Volcamos los datos en la hoja
        HojaExcel.ImportDataTable("A1", TblSubcuentas, False)

        'Salvamos el fichero
        HojaExcel.SaveAs(CarpetaEmpresa & "\" & NombreDelFichero)
        ' Clearing the shared field after saving hands over to the next export, which creates its
        ' own document; the DataTable itself is discarded with the method.
        HojaExcel = Nothing

        'destruyo la tabla
        TblSubcuentas = Nothing

        ' FicherosEnvio keeps six slots per company: offset 0 for entries, 1 for ledger accounts,
        ' 2 for customers, 3 for output VAT, 4 for suppliers and 5 for input VAT. With Empresa = 2
        ' this path goes into slot 13, between the entries in 12 and the customers in 14.
        FicherosEnvio(Empresa * 6 + 1) = CarpetaEmpresa & "\" & NombreDelFichero

    End Sub

    ''' <summary>
    ''' Writes Cli.xlsx with one row per Subcuentas slot whose Type is Cliente and whose FiscalName
    ''' is not empty, so customer accounts recorded without a fiscal name are left out. Both Codigo
    ''' and Cuenta take the slot's Account, NombreComercial takes Title, and the remaining columns
    ''' get fixed defaults or blanks. Folder, deletion of the old file and the FicherosEnvio slot
    ''' work as in the ledger-account export.
    ''' </summary>
    Public Sub ExportaClientesContasol(ByVal EmpresaContable As String, ByVal Empresa As Integer)

        Dim TblClientes As New DataTable
        Dim Nuevafila As DataRow
        Dim Ncli As Integer = 0
        Dim NombreDelFichero As String
        Dim CarpetaEmpresa As String

        'Averiguamos la carpeta
        If MySettings.ModoSociedad = Modo.MultiplesSociedades Then
            System.IO.Directory.CreateDirectory(MySettings.CarpetaDeTrabajo & "\" & EmpresaContable)
            Carpetaempresa = MySettings.CarpetaDeTrabajo & "\" & EmpresaContable
        Else
            Carpetaempresa = MySettings.CarpetaDeTrabajo
        End If

        NombreDelFichero = "Cli.xlsx"

        'Si ya está grabado, lo borramos
        If IO.File.Exists(CarpetaEmpresa & "\" & NombreDelFichero) Then IO.File.Delete(CarpetaEmpresa & "\" & NombreDelFichero)

        'Creamos el objeto HojaExcel
        HojaExcel = New SpreadsheetLight.SLDocument

        'Montamos la tabla
        With TblClientes.Columns
            ' The customer sheet has 44 columns in this Add order, and the file follows that order
            ' from column A, so a change here changes the file format.
            .Add("Codigo", Type.GetType("System.String"))       'columna A
            .Add("Nombre", Type.GetType("System.String"))       'columna B
            .Add("CIF", Type.GetType("System.String"))          'columna C
            .Add("SiglaDelDomicilio", Type.GetType("System.String"))    'columna D
            .Add("Domicilio", Type.GetType("System.String"))    'columna E
            .Add("NumeroDeLaCalle", Type.GetType("System.String"))  'columna F
            .Add("CodigoPostal", Type.GetType("System.String"))
            .Add("Poblacion", Type.GetType("System.String"))
            .Add("Provincia", Type.GetType("System.String"))
            .Add("Telefono", Type.GetType("System.String"))
            .Add("Fax", Type.GetType("System.String"))
            .Add("Movil", Type.GetType("System.String"))
            .Add("Banco", Type.GetType("System.String"))
            .Add("Entidad", Type.GetType("System.String"))
            .Add("Oficina", Type.GetType("System.String"))
            .Add("DigitoDeControl", Type.GetType("System.String"))
            .Add("Cuenta", Type.GetType("System.String"))
            .Add("ConceptoDebe", Type.GetType("System.String"))
            .Add("TipoDeOperaciones", Type.GetType("System.String"))
            .Add("Pais", Type.GetType("System.String"))
            .Add("PersonaDeContacto", Type.GetType("System.String"))
            .Add("E-Mail", Type.GetType("System.String"))
            .Add("PorcentajeDeIva", Type.GetType("System.String"))
            .Add("PorcentajeDeRecargo", Type.GetType("System.String"))
            .Add("CuentaContrapartidas1", Type.GetType("System.String"))
            .Add("CuentaContrapartidas2", Type.GetType("System.String"))
            .Add("CuentaContrapartidas3", Type.GetType("System.String"))
            .Add("MensajeEmergente", Type.GetType("System.String"))
            .Add("ConceptoHaber", Type.GetType("System.String"))
            .Add("CuentaDeBanco", Type.GetType("System.String"))
            .Add("NombreComercial", Type.GetType("System.String"))
            .Add("TipoDeRetencionesDelCliente", Type.GetType("System.String"))
            .Add("PorcentajeDeRetencion", Type.GetType("System.String"))
            .Add("TipoDeFichaDeCliente", Type.GetType("System.String"))
            .Add("CodigoIban", Type.GetType("System.String"))
            .Add("CarteraDeEfectos", Type.GetType("System.String"))
            .Add("IdentificacionFiscal", Type.GetType("System.String"))
            .Add("TipoDeImpuesto", Type.GetType("System.String"))
            .Add("ClaveDeOperacionHabitual", Type.GetType("System.String"))
            .Add("AyudaEnElCalculo", Type.GetType("System.String"))
            .Add("TipoDeIVAPredefinido", Type.GetType("System.String"))
            .Add("AceptaFacturaElectronica", Type.GetType("System.String"))
            .Add("ClaveDeOperacionIntracomunitaria", Type.GetType("System.String"))
            .Add("CodigoBic", Type.GetType("System.String"))

        End With

        Dim i As Integer = 0
        Do
            ' Se para en el primer Id vacío o tras las 1000 entradas, las mismas que llena
            ' ExportaAsientos.
            If Subcuentas(i).Id = "" Then Exit Do
            ' Slots of every other type, including the VAT and other accounts that
            ' ExportaAsientosContasol records, are still walked up to the first empty Id but add
            ' no row. Both tests use And, which in Visual Basic evaluates both sides.
            If Subcuentas(i).Type = TipoDeCuenta.Cliente And Subcuentas(i).FiscalName <> "" Then       'ME QUEDO SOLO CON LOS CLIENTES
                Ncli += 1
                Nuevafila = TblClientes.NewRow
                ' Account is the value ExportaAsientosContasol copied from the line's AccountCode,
                ' while Id holds the line's full Cuenta; the customer sheet uses Account for both
                ' Codigo and Cuenta.
                Nuevafila("Codigo") = Subcuentas(i).Account  'Codcliente
                Nuevafila("Nombre") = Subcuentas(i).FiscalName   'Nombre o Razón Social
                Nuevafila("CIF") = Subcuentas(i).Cif 'CIF
                ' CL goes into SiglaDelDomicilio for every customer, whatever Street holds, and
                ' the street number is left blank.
                Nuevafila("SiglaDelDomicilio") = "CL"   'Siglas del domicilio
                Nuevafila("Domicilio") = Subcuentas(i).Street  'Dirección
                Nuevafila("NumeroDeLaCalle") = ""   'Número
                Nuevafila("CodigoPostal") = Subcuentas(i).ZipCode 'Código postal
                Nuevafila("Poblacion") = Subcuentas(i).City 'Ciudad
                Nuevafila("Provincia") = Subcuentas(i).Region  'Provincia
                Nuevafila("Telefono") = ""  'Teléfono
                Nuevafila("Fax") = ""   'Fax
                Nuevafila("Movil") = ""  'Móvil
                Nuevafila("Banco") = "" 'Banco
                Nuevafila("Entidad") = ""   'Entidad
                Nuevafila("Oficina") = ""   'Oficina
                Nuevafila("DigitoDeControl") = ""   'Dígitos de control
                Nuevafila("Cuenta") = Subcuentas(i).Account
                Nuevafila("ConceptoDebe") = ""
                ' Integer defaults such as 0 and 1 are assigned into String columns; the DataRow
                ' stores them as text, so in the sheet they look like the string values around
                ' them.
                Nuevafila("TipoDeOperaciones") = 0
                Nuevafila("Pais") = ""
                Nuevafila("PersonaDeContacto") = ""
                ' Email is set to an empty string for every slot ExportaAsientosContasol records,
                ' so for those customers this column comes out blank.
                Nuevafila("E-Mail") = Subcuentas(i).Email
                Nuevafila("PorcentajeDeIva") = ""
                Nuevafila("PorcentajeDeRecargo") = ""
                Nuevafila("CuentaContrapartidas1") = ""
                Nuevafila("CuentaContrapartidas2") = ""
                Nuevafila("CuentaContrapartidas3") = ""
                Nuevafila("MensajeEmergente") = ""
                Nuevafila("ConceptoHaber") = ""
                Nuevafila("CuentaDeBanco") = ""
                ' The trading name comes from the account title, while Nombre above carries the
                ' fiscal name.
                Nuevafila("NombreComercial") = Subcuentas(i).Title   'Titular de la subcuenta
                Nuevafila("TipoDeRetencionesDelCliente") = 0
                Nuevafila("PorcentajeDeRetencion") = ""
                Nuevafila("TipoDeFichaDeCliente") = 0
                Nuevafila("CodigoIban") = ""
                Nuevafila("CarteraDeEfectos") = ""
                Nuevafila("IdentificacionFiscal") = "1"
                Nuevafila("TipoDeImpuesto") = 0
                Nuevafila("ClaveDeOperacionHabitual") = 1
                Nuevafila("AyudaEnElCalculo") = 0
                Nuevafila("TipoDeIVAPredefinido") = 0
                Nuevafila("AceptaFacturaElectronica") = 0
                Nuevafila("ClaveDeOperacionIntracomunitaria") = 0
                Nuevafila("CodigoBic") = ""

                TblClientes.Rows.Add(Nuevafila)

            End If

            'Siguiente subcuenta
            i += 1
        Loop Until i > MaximoDeSubcuentas

        'Volcamos los datos en la hoja
        HojaExcel.ImportDataTable("A1", TblClientes, False)

        'Salvamos el fichero
        HojaExcel.SaveAs(CarpetaEmpresa & "\" & NombreDelFichero)
        HojaExcel = Nothing

        ' Offset 2 of the company's block of six FicherosEnvio slots.
        FicherosEnvio(Empresa * 6 + 2) = CarpetaEmpresa & "\" & NombreDelFichero

    End Sub

    ''' <summary>
    ''' Writes Pro.xlsx for Subcuentas slots of Type Proveedor with a non-empty FiscalName,
    ''' following the same loop and filter as the customer export. Unlike the customer sheet, Codigo
    ''' takes the slot's Id rather than Account and Cuenta is left blank. The column list also
    ''' differs: the bank fields come after the contra-accounts, TipoDeDeduccion replaces
    ''' TipoDeFichaDeCliente, and there is no AceptaFacturaElectronica column.
    ''' </summary>
    Public Sub ExportaProveedoresContasol(ByVal EmpresaContable As String, ByVal Empresa As Integer)

        Dim tblProveedores As New DataTable
        Dim NuevaFila As DataRow
        Dim Nprov As Integer = 0
        Dim NombreDelFichero As String
        Dim CarpetaEmpresa As String

        'Averiguamos la carpeta
        If MySettings.ModoSociedad = Modo.MultiplesSociedades Then
            System.IO.Directory.CreateDirectory(MySettings.CarpetaDeTrabajo & "\" & EmpresaContable)
            Carpetaempresa = MySettings.CarpetaDeTrabajo & "\" & EmpresaContable
        Else
            Carpetaempresa = MySettings.CarpetaDeTrabajo
        End If

        NombreDelFichero = "Pro.xlsx"

        'Si ya está grabado, lo borramos
        If IO.File.Exists(CarpetaEmpresa & "\" & NombreDelFichero) Then IO.File.Delete(CarpetaEmpresa & "\" & NombreDelFichero)

        'Creamos el objeto HojaExcel
        HojaExcel = New SpreadsheetLight.SLDocument

        'Montamos la tabla
        With tblProveedores.Columns
            ' The supplier layout has 43 columns in this Add order, one fewer than the customer
            ' sheet; the file follows this order from column A, so reordering changes the format.
            .Add("Codigo", Type.GetType("System.String"))       'columna A
            .Add("Nombre", Type.GetType("System.String"))       'columna B
            .Add("CIF", Type.GetType("System.String"))          'columna C
            .Add("SiglaDelDomicilio", Type.GetType("System.String"))    'columna D
            .Add("Domicilio", Type.GetType("System.String"))    'columna E
            .Add("NumeroDeLaCalle", Type.GetType("System.String"))  'columna F
            .Add("CodigoPostal", Type.GetType("System.String"))
            .Add("Poblacion", Type.GetType("System.String"))
            .Add("Provincia", Type.GetType("System.String"))
            .Add("Telefono", Type.GetType("System.String"))
            .Add("Fax", Type.GetType("System.String"))
            .Add("Movil", Type.GetType("System.String"))
            .Add("ConceptoDebe", Type.GetType("System.String"))
            .Add("TipoDeOperaciones", Type.GetType("System.String"))
            .Add("Pais", Type.GetType("System.String"))
            .Add("PersonaDeContacto", Type.GetType("System.String"))
            .Add("E-Mail", Type.GetType("System.String"))
            .Add("%DeIva", Type.GetType("System.String"))
            .Add("%DeRecargo", Type.GetType("System.String"))
            .Add("CuentaContrapartida1", Type.GetType("System.String"))
            .Add("CuentaContrapartida2", Type.GetType("System.String"))
            .Add("CuentaContrapartida3", Type.GetType("System.String"))
            .Add("Banco", Type.GetType("System.String"))
            .Add("Entidad", Type.GetType("System.String"))
            .Add("Oficina", Type.GetType("System.String"))
            .Add("DigitosDeControl", Type.GetType("System.String"))
            .Add("Cuenta", Type.GetType("System.String"))
            .Add("MensajeEmergente", Type.GetType("System.String"))
            .Add("ConceptoHaber", Type.GetType("System.String"))
            .Add("CuentaDeBanco", Type.GetType("System.String"))
            .Add("NombreComercial", Type.GetType("System.String"))
            .Add("TipoDeRetenciones", Type.GetType("System.String"))
            .Add("PorcentajeDeRetencion", Type.GetType("System.String"))
            .Add("TipoDeDeduccion", Type.GetType("System.String"))
            .Add("CodigoIban", Type.GetType("System.String"))
            .Add("CarteraDeEfectos", Type.GetType("System.String"))
            .Add("IdentificacionFiscal", Type.GetType("System.String"))
            .Add("TipoDeImpuesto", Type.GetType("System.String"))
            .Add("ClaveDeOperacionHabitual", Type.GetType("System.String"))
            .Add("AyudaEnElCalculo", Type.GetType("System.String"))
            .Add("TipoDeIVAPredefinido", Type.GetType("System.String"))
            .Add("ClaveDeOperacionIntracomunitaria", Type.GetType("System.String"))
            .Add("CodigoBic", Type.GetType("System.String"))

        End With

        Dim i As Integer = 0
        Do
            If Subcuentas(i).Id = "" Then Exit Do
            ' Customer, VAT and other slots are skipped here, and walking stops at the first empty
            ' Id exactly as in the ledger-account loop.
            If Subcuentas(i).Type = TipoDeCuenta.Proveedor And Subcuentas(i).FiscalName <> "" Then       'ME QUEDO SOLO CON LOS PROVEEDORES
                Nprov += 1
                NuevaFila = tblProveedores.NewRow
                ' Codigo here is the full account Id, which ExportaAsientosContasol copied from
                ' the line's Cuenta; the customer sheet instead uses Account, copied from
                ' AccountCode.
                NuevaFila("Codigo") = Subcuentas(i).Id  'Codproveedor
                NuevaFila("Nombre") = Subcuentas(i).FiscalName   'Nombre o Razón Social
                NuevaFila("CIF") = Subcuentas(i).Cif 'CIF
                NuevaFila("SiglaDelDomicilio") = "CL"   'Siglas del domicilio
                NuevaFila("Domicilio") = Subcuentas(i).Street  'Dirección
                NuevaFila("NumeroDeLaCalle") = ""   'Número
                NuevaFila("CodigoPostal") = Subcuentas(i).ZipCode 'Código postal
                NuevaFila("Poblacion") = Subcuentas(i).City 'Ciudad
                NuevaFila("Provincia") = Subcuentas(i).Region  'Provincia
                NuevaFila("Telefono") = ""  'Teléfono
                NuevaFila("Fax") = ""  'fax
                NuevaFila("Movil") = ""   'Móvil
                NuevaFila("ConceptoDebe") = ""
                NuevaFila("TipoDeOperaciones") = ""
                NuevaFila("Pais") = ""
                NuevaFila("PersonaDeContacto") = ""
                ' Email is blank for every slot recorded by ExportaAsientosContasol, so this
                ' column is empty for those suppliers too.
                NuevaFila("E-Mail") = Subcuentas(i).Email
                NuevaFila("%DeIva") = ""
                ' %DeRecargo and CodigoBic receive 0 here while the customer sheet leaves its
                ' matching columns blank, so these two appear as 0 in the supplier file.
                NuevaFila("%DeRecargo") = 0
                NuevaFila("CuentaContrapartida1") = ""
                NuevaFila("CuentaContrapartida2") = ""
                NuevaFila("CuentaContrapartida3") = ""
                NuevaFila("Banco") = ""
                NuevaFila("Entidad") = ""
                NuevaFila("Oficina") = ""
                NuevaFila("DigitosDeControl") = ""
                NuevaFila("Cuenta") = ""
                NuevaFila("MensajeEmergente") = ""
                NuevaFila("ConceptoHaber") = ""
                NuevaFila("CuentaDeBanco") = ""
                NuevaFila("NombreComercial") = Subcuentas(i).Title   'Titular de la subcuenta
                NuevaFila("TipoDeRetenciones") = 0
                NuevaFila("PorcentajeDeRetencion") = ""
                NuevaFila("TipoDeDeduccion") = 0
                NuevaFila("CodigoIban") = ""
                NuevaFila("CarteraDeEfectos") = ""
                NuevaFila("IdentificacionFiscal") = "1"
                NuevaFila("TipoDeImpuesto") = 0
                NuevaFila("ClaveDeOperacionHabitual") = 1
                NuevaFila("AyudaEnElCalculo") = 0
                NuevaFila("TipoDeIVAPredefinido") = 0
                NuevaFila("ClaveDeOperacionIntracomunitaria") = 0
                NuevaFila("CodigoBic") = 0

                tblProveedores.Rows.Add(NuevaFila)
            End If

            'Siguiente subcuenta
            i += 1
        Loop Until i > MaximoDeSubcuentas

        'Volcamos los datos en la hoja
        HojaExcel.ImportDataTable("A1", tblProveedores, False)

        'Salvamos el fichero
        HojaExcel.SaveAs(CarpetaEmpresa & "\" & NombreDelFichero)
        HojaExcel = Nothing

        ' Offset 4 of the company's block of six FicherosEnvio slots.
        FicherosEnvio(Empresa * 6 + 4) = CarpetaEmpresa & "\" & NombreDelFichero

    End Sub

    ''' <summary>
    ''' Writes Apu.xlsx with one row per line of Asientos that belongs to EmpresaContable, in list
    ''' order. It renumbers the lines inside each entry, tags each line's VAT side from its type,
    ''' and copies the line's RegistroIva as the VAT code. In the same pass it records every account
    ''' it meets in Subcuentas, which the ledger-account, customer and supplier exports then read,
    ''' and at the end it logs how many lines and entries were written.
    ''' </summary>
    Public Sub ExportaAsientosContasol(ByVal EmpresaContable As String, ByVal Empresa As Integer)

        Dim tblAsientos As New DataTable
        Dim NuevaFila As DataRow
        ' Position of the line inside its entry, restarted at 0 whenever a new entry begins and
        ' raised before use, so the first line of each entry gets Orden 1.
        Dim NumeroApunte As Integer = 0
        ' Number of entries exported, counted as changes of source entry number between
        ' consecutive matching lines; it is only logged.
        Dim NumeroDeAsiento As Integer = 0
        ' Starts at 0 by default, so a first matching line whose entry number is 0 is taken as
        ' continuing an entry: NumeroDeAsiento stays at 0 and Orden starts at 1 without a new
        ' entry being counted.
        Dim NumeroDeAsientoAnterior As Integer
        ' Lines exported for this company, reported in the closing log line.
        Dim Contador As Integer = 0
        Dim NombreDelFichero As String
        Dim CarpetaEmpresa As String

        'Averiguamos la carpeta
        If MySettings.ModoSociedad = Modo.MultiplesSociedades Then
            System.IO.Directory.CreateDirectory(MySettings.CarpetaDeTrabajo & "\" & EmpresaContable)
            Carpetaempresa = MySettings.CarpetaDeTrabajo & "\" & EmpresaContable
        Else
            Carpetaempresa = MySettings.CarpetaDeTrabajo
        End If

        NombreDelFichero = "Apu.xlsx"

        'Si ya está grabado, lo borramos
        If IO.File.Exists(CarpetaEmpresa & "\" & NombreDelFichero) Then IO.File.Delete(CarpetaEmpresa & "\" & NombreDelFichero)

        'Creamos el objeto HojaExcel
        HojaExcel = New SpreadsheetLight.SLDocument

        'Montamos la tabla
        With tblAsientos.Columns
            ' Seventeen columns in this Add order make the entry sheet, written from column A with
            ' no header row.
            .Add("Diario", Type.GetType("System.String"))       'columna A
            .Add("Fecha", Type.GetType("System.String"))       'columna B
            .Add("Asiento", Type.GetType("System.String"))          'columna C
            .Add("Orden", Type.GetType("System.String"))    'columna D
            .Add("Cuenta", Type.GetType("System.String"))    'columna E
            .Add("ImporteEnPesetas", Type.GetType("System.String"))  'columna F
            .Add("Concepto", Type.GetType("System.String"))
            .Add("Documento", Type.GetType("System.String"))
            .Add("ImporteDebeEnEuros", Type.GetType("System.String"))
            .Add("ImporteHaberEnEuros", Type.GetType("System.String"))
            .Add("Moneda", Type.GetType("System.String"))
            .Add("Punteo", Type.GetType("System.String"))
            .Add("TipoDeIVA", Type.GetType("System.String"))
            .Add("CodigoDeIVA", Type.GetType("System.String"))
            .Add("Departamento", Type.GetType("System.String"))
            .Add("Subdepartamento", Type.GetType("System.String"))
            .Add("ArchivoDeImagen", Type.GetType("System.String"))

        End With

        LineaLog("Asientos contasol - Inicio del proceso")

        'Recorremos la listay vamos Volcando los datos del Dicionario en el DataTable
        For Each Apunte As Apuntes In Asientos
            ' Asientos can hold lines of several accounting companies; only those whose
            ' EmpresaContable matches exactly are exported, and the others neither add rows nor
            ' touch Subcuentas.
            If Apunte.EmpresaContable = EmpresaContable Then
                If Apunte.NumeroDeAsiento <> NumeroDeAsientoAnterior Then
                    NumeroDeAsientoAnterior = Apunte.NumeroDeAsiento
                    NumeroDeAsiento += 1
                    NumeroApunte = 0
                End If
                NumeroApunte += 1
                NuevaFila = tblAsientos.NewRow
                ' Diario is 1 and Asiento is 0 on every line, so in this file the only per-entry
                ' numbering is Orden restarting at 1.
                NuevaFila("Diario") = 1  'Diario-C89
                ' FechaContable is read as year in characters 0 to 3, month in 4 and 5 and day in
                ' 6 and 7, and rewritten as day/month/year with slashes. A value shorter than
                ' eight characters makes Substring throw, which stops the whole export before the
                ' file is saved.
                NuevaFila("Fecha") = Apunte.FechaContable.Substring(6, 2) & "/" & Apunte.FechaContable.Substring(4, 2) & "/" & Apunte.FechaContable.Substring(0, 4)  'Fecha-C1
                NuevaFila("Asiento") = 0    'Asiento-C2
                NuevaFila("Orden") = NumeroApunte   'Orden-C3
                NuevaFila("Cuenta") = Apunte.Cuenta   'Cuenta-C4
                NuevaFila("ImporteEnPesetas") = ""  'ImporteEnPesetas-C5
                NuevaFila("Concepto") = Apunte.Concepto 'Concepto-C6
                NuevaFila("Documento") = ""    'Documento-C7
                ' Debit and credit amounts are copied unchanged into the euro columns, the pesetas
                ' column stays blank and Moneda is E on every line.
                NuevaFila("ImporteDebeEnEuros") = Apunte.ImporteDebe   'ImporteDebe-C8
                NuevaFila("ImporteHaberEnEuros") = Apunte.ImporteHaber  'ImporteHaber-C9
                NuevaFila("Moneda") = "E"   'Moneda-C10
                NuevaFila("Punteo") = 0    'Punteo-C11
                ' The VAT side follows the line type: purchase, input VAT and supplier lines get
                ' S; sales, output VAT, customer and rounding lines get R; any other type leaves
                ' the column blank.
                Select Case Apunte.TipoDeApunte
                    Case Apuntes.TiposDeApunte.Compras
                        NuevaFila("TipoDeIVA") = "S" 'Tipo de IVA-C12 
                    Case Apuntes.TiposDeApunte.IvaCompras
                        NuevaFila("TipoDeIVA") = "S" 'Tipo de IVA
                    Case Apuntes.TiposDeApunte.Proveedor
                        NuevaFila("TipoDeIVA") = "S" 'Tipo de IVA
                    Case Apuntes.TiposDeApunte.Ventas
                        NuevaFila("TipoDeIVA") = "R" 'Tipo de IVA
                    Case Apuntes.TiposDeApunte.IvaVentas
                        NuevaFila("TipoDeIVA") = "R" 'Tipo de IVA-C12
                    Case Apuntes.TiposDeApunte.Cliente
                        NuevaFila("TipoDeIVA") = "R" 'Tipo de IVA-C12
                    Case Apuntes.TiposDeApunte.Redondeo
                        NuevaFila("TipoDeIVA") = "R" 'Tipo de IVA-C12
                    Case Else
                        NuevaFila("TipoDeIVA") = "" 'Tipo de IVA-C12
                End Select
                ' The two VAT-register exports write RegistroIva on the lines they process, using
                ' the code of the register row for that entry; this column shows whatever value
                ' the line holds when this export reaches it.
                NuevaFila("CodigoDeIVA") = Apunte.RegistroIva    'Código de IVA-C13
                NuevaFila("Departamento") = "" 'Departamento
                NuevaFila("Subdepartamento") = "" 'subdepartamento
                NuevaFila("ArchivoDeImagen") = ""   'ARchivo de imagen

                tblAsientos.Rows.Add(NuevaFila)
                ' Fila counts lines across calls; it is not the row index of this table, which
                ' starts empty on each call.
                Fila += 1
                'Volcamos el registro en la tabla subcuentas
                Dim j As Integer = 0
                Do
                    ' Records each account used by the entries in Subcuentas, which the ledger,
                    ' customer and supplier exports read. It reuses the slot whose Id matches, or
                    ' takes the first empty one. Busca en las 1000 entradas de Subcuentas.
                    ' Lines are only ever added here, never removed.
                    If Subcuentas(j).Id = Apunte.Cuenta Then Exit Do
                    If Subcuentas(j).Id = "" Then
                        ' Id keeps the full account from Cuenta and Account keeps AccountCode; the
                        ' customer export writes Account as its code, the supplier export writes
                        ' Id.
                        Subcuentas(j).Id = Apunte.Cuenta
                        Subcuentas(j).Account = Apunte.AccountCode
                        Subcuentas(j).Title = Apunte.TituloCuenta
                        Subcuentas(j).FiscalName = Apunte.FiscalName
                        Subcuentas(j).Cif = Apunte.Cif
                        ' Email is cleared for every slot recorded here, so the E-Mail columns of
                        ' the customer and supplier sheets are blank for these accounts.
                        Subcuentas(j).Email = ""  'E-Mail
                        Subcuentas(j).Street = Apunte.Street
                        Subcuentas(j).City = Apunte.City
                        Subcuentas(j).Region = Apunte.Region
                        Subcuentas(j).ZipCode = Apunte.ZipCode
                        ' The slot's Type comes from the line that first records the account;
                        ' later lines with the same Id exit at the match and change nothing. An
                        ' account first met on a line of another type therefore keeps Otras and is
                        ' left out of the customer or supplier sheet.
                        Select Case Apunte.TipoDeApunte
                            Case Apuntes.TiposDeApunte.Proveedor
                                Subcuentas(j).Type = TipoDeCuenta.Proveedor
                            Case Apuntes.TiposDeApunte.Cliente
                                Subcuentas(j).Type = TipoDeCuenta.Cliente
                            Case Apuntes.TiposDeApunte.IvaVentas
                                Subcuentas(j).Type = TipoDeCuenta.IvaRepercutido
                            Case Apuntes.TiposDeApunte.IvaCompras
                                Subcuentas(j).Type = TipoDeCuenta.IvaSoportado
                            Case Else
                                Subcuentas(j).Type = TipoDeCuenta.Otras
                        End Select
                        Exit Do
                    End If
                    ' If neither a matching Id nor an empty slot is found by MaximoDeSubcuentas,
                    ' the account is not recorded, but the line has already been added to the
                    ' entry table.
                    j += 1
                Loop Until j > MaximoDeSubcuentas

                ' Counted after the Subcuentas step, once per exported line of this company.
                Contador += 1
            End If

        Next

        'Volcamos los datos en la hoja
        HojaExcel.ImportDataTable("A1", tblAsientos, False)

        'Salvamos el fichero
        HojaExcel.SaveAs(CarpetaEmpresa & "\" & NombreDelFichero)
        ' Hand-over of the shared document, as in the other exports.
        HojaExcel = Nothing

        ' Offset 0 of the company's block of six FicherosEnvio slots.
        FicherosEnvio(Empresa * 6) = CarpetaEmpresa & "\" & NombreDelFichero

        ' For lines numbered 7, 7, 9 this logs 3 lines in 2 entries.
        LineaLog("Asientos contasol - Exportados: " & Contador & " apuntes " & "en " & NumeroDeAsiento & " asientos")

    End Sub

    ''' <summary>
    ''' Writes Ivs.xlsx, the input VAT register, with one row per purchase entry of EmpresaContable.
    ''' A row is started on the first line of each entry and filled across its lines: the supplier
    ''' line sets the header fields and the register code, each VAT line fills one of three base,
    ''' rate and amount slots chosen by LineaIva, and every line rewrites the fixed columns. Row
    ''' codes continue the company's UltimoNumeroRegistroIvaSoportado counter, which is advanced by
    ''' the number of entries at the end.
    ''' </summary>
    Public Sub ExportaIvaSoportadoContasol(ByVal EmpresaContable As String, ByVal Empresa As Integer)

        Dim tblIvD As New DataTable
        Dim Nuevafila As DataRow
        Dim EsRect As Boolean
        ' Purchase entries seen so far in this call; added to the stored counter to give each
        ' row's code, and added to that counter at the end.
        Dim NumAsiento As Integer = 0
        Dim NumAsientoAnterior As Integer = 0
        ' Value of NumAsiento when the current row was put in the table; while it lags NumAsiento
        ' the row has not been added yet.
        Dim UltimoAsientoAñadido As Integer = 0
        ' Warehouse index taken from the line's Local; it selects the ConfiguracionAlmacenes entry
        ' whose IndiceEmpresa leads to the company settings.
        Dim Almacen As Integer
        Dim NombreDelFichero As String
        Dim CarpetaEmpresa As String


        'Averiguamos la carpeta
        If MySettings.ModoSociedad = Modo.MultiplesSociedades Then
            System.IO.Directory.CreateDirectory(MySettings.CarpetaDeTrabajo & "\" & EmpresaContable)
            Carpetaempresa = MySettings.CarpetaDeTrabajo & "\" & EmpresaContable
        Else
            Carpetaempresa = MySettings.CarpetaDeTrabajo
        End If

        NombreDelFichero = "Ivs.xlsx"

        'Si ya está grabado, lo borramos
        If IO.File.Exists(CarpetaEmpresa & "\" & NombreDelFichero) Then IO.File.Delete(CarpetaEmpresa & "\" & NombreDelFichero)

        'Creamos el objeto HojaExcel
        HojaExcel = New SpreadsheetLight.SLDocument

        'montamos la tabla el datatable
        With tblIvD.Columns
            ' The register has 80 columns in this Add order, written from column A with no header
            ' row, so the position of each column here fixes its column in the file.
            .Add("Codigo", Type.GetType("System.String"))       'columna A
            .Add("LibroDeIVA", Type.GetType("System.String"))   'columna B
            .Add("Fecha", Type.GetType("System.String"))       'columna C
            .Add("Cuenta", Type.GetType("System.String"))       'columna D
            .Add("Factura", Type.GetType("System.String"))   'Columna E
            .Add("Nombre", Type.GetType("System.String"))  'columna F
            .Add("CIF", Type.GetType("System.String"))
            .Add("TipoDeOperacion", Type.GetType("System.String"))
            .Add("Deducible", Type.GetType("System.String"))
            .Add("Base1", Type.GetType("System.String"))
            .Add("Base2", Type.GetType("System.String"))
            .Add("Base3", Type.GetType("System.String"))
            .Add("%DeIVA1", Type.GetType("System.String"))
            .Add("%DeIVA2", Type.GetType("System.String"))
            .Add("%DeIVA3", Type.GetType("System.String"))
            .Add("%DeRecargo1", Type.GetType("System.String"))
            .Add("%DeRecargo2", Type.GetType("System.String"))
            .Add("%DeRecargo3", Type.GetType("System.String"))
            .Add("ImporteDeIVA1", Type.GetType("System.String"))
            .Add("ImporteDeIVA2", Type.GetType("System.String"))
            .Add("ImporteDeIVA3", Type.GetType("System.String"))
            .Add("ImporteDeRecargo1", Type.GetType("System.String"))
            .Add("ImporteDeRecargo2", Type.GetType("System.String"))
            .Add("ImporteDeRecargo3", Type.GetType("System.String"))
            .Add("Total", Type.GetType("System.String"))
            .Add("BienesSoportados", Type.GetType("System.String"))
            .Add("FacturaRectificada", Type.GetType("System.String"))
            .Add("FechaFacturaRectificativa", Type.GetType("System.String"))
            .Add("TotalFacturaRectificativa", Type.GetType("System.String"))
            .Add("%IVA1FacturaRectificativa", Type.GetType("System.String"))
            .Add("%IVA2FacturaRectificativa", Type.GetType("System.String"))
            .Add("%IVA3FacturaRectificativa", Type.GetType("System.String"))
            .Add("%Recargo1FacturaRectificativa", Type.GetType("System.String"))
            .Add("%Recargo2FacturaRectificativa", Type.GetType("System.String"))
            .Add("%Recargo3FacturaRectificativa", Type.GetType("System.String"))
            .Add("Base1FacturaRectificativa", Type.GetType("System.String"))
            .Add("Base2FacturaRectificativa", Type.GetType("System.String"))
            .Add("Base3FacturaRectificativa", Type.GetType("System.String"))
            .Add("ImporteDeIVA1FacturaRectificativa", Type.GetType("System.String"))
            .Add("ImporteDeIVA2FacturaRectificativa", Type.GetType("System.String"))
            .Add("ImporteDeIVA3FacturaRectificativa", Type.GetType("System.String"))
            .Add("ImporteRecargo1FacturaRectificativa", Type.GetType("System.String"))
            .Add("ImporteRecargo2FacturaRectificativa", Type.GetType("System.String"))
            .Add("ImporteRecargo3FacturaRectificativa", Type.GetType("System.String"))
            .Add("IncluirEnElModelo347", Type.GetType("System.String"))
            .Add("PorcentajeDeRetencion", Type.GetType("System.String"))
            .Add("ImporteDeRetencion", Type.GetType("System.String"))
            .Add("TipoDeRetencion", Type.GetType("System.String"))
            .Add("ImporteRetencionFacturaRectificativa", Type.GetType("System.String"))
            .Add("FechaExpedicionDeLaFactura", Type.GetType("System.String"))
            .Add("BaseImponibleExenta", Type.GetType("System.String"))
            .Add("PorcentajeDeducible", Type.GetType("System.String"))
            .Add("BaseExentaFacturaRectificativa", Type.GetType("System.String"))
            .Add("ClaveDeOperacion", Type.GetType("System.String"))
            .Add("IdentificacionFiscal", Type.GetType("System.String"))
            .Add("TipoDeImpuesto", Type.GetType("System.String"))
            .Add("IdentificacionDelBien", Type.GetType("System.String"))
            .Add("ProrrataDefinitiva", Type.GetType("System.String"))
            .Add("FechaDeInicioDeLaUtilizacion", Type.GetType("System.String"))
            .Add("RegularizacionAnualDeLaInversion", Type.GetType("System.String"))
            .Add("IdentificacionDeEntrega", Type.GetType("System.String"))
            .Add("RegularizacionDeLaDeduccionEfectuada", Type.GetType("System.String"))
            .Add("BaseImponibleACoste", Type.GetType("System.String"))
            .Add("NumeroDeFacturas", Type.GetType("System.String"))
            .Add("PrimerNumero", Type.GetType("System.String"))
            .Add("UltimoNumero", Type.GetType("System.String"))
            .Add("TipoDeOperacion2", Type.GetType("System.String"))
            .Add("DiasDePlazo", Type.GetType("System.String"))
            .Add("DescripcionDeLosBienes", Type.GetType("System.String"))
            .Add("OtrasFacturasODocumentacion", Type.GetType("System.String"))
            .Add("EstadoMiembroOrigenODestinoDelBien", Type.GetType("System.String"))
            .Add("ImporteSuplidos", Type.GetType("System.String"))
            .Add("CampoSinContenido", Type.GetType("System.String"))
            .Add("Observaciones", Type.GetType("System.String"))
            .Add("DocumentoDeFactusolQueCreoElRegistroDeIVA", Type.GetType("System.String"))
            .Add("SerieDelDocumentoDeFactusolQueCreoElRegistroDeIVA", Type.GetType("System.String"))
            .Add("CodigoDelDocumentoDeFactusolQueCreoElRegistroDeIva", Type.GetType("System.String"))
            .Add("EjercicioDeLaFacturaRectificada", Type.GetType("System.String"))
            .Add("ClaveDeOperacionIntracomunitaria", Type.GetType("System.String"))
            .Add("FechaDeRealizacionDeLaOperacion", Type.GetType("System.String"))

        End With

        LineaLog("Iva soportado contasol - Inicio del proceso")

        'Recorremos la lista y Volcamos los datos del Dicionario en el DataTable
        For Each Apunte As Apuntes In Asientos
            If Apunte.EmpresaContable = EmpresaContable Then
                ' Only purchase operations go to the input VAT register. Their Local must convert
                ' to an integer: it is the warehouse index that gives the company settings below.
                If Apunte.TipoDeOperacion = Apuntes.TiposDeOperacion.Compras Then 'ME QUEDO SOLO LAS FACTURAS
                    ' CInt throws when Local does not hold a number, which stops the export before
                    ' anything is saved.
                    Almacen = CInt(Apunte.Local)
                    ' Nuevafila is replaced only when the entry number changes, so every later
                    ' line of the same entry writes into the row opened by its first line.
                    If Apunte.NumeroDeAsiento <> NumAsientoAnterior Then
                        NumAsientoAnterior = Apunte.NumeroDeAsiento
                        NumAsiento += 1
                        Nuevafila = tblIvD.NewRow
                    End If
                    Select Case Apunte.TipoDeApunte
                        Case Apuntes.TiposDeApunte.Proveedor
                            ' Codes continue the stored counter: with
                            ' UltimoNumeroRegistroIvaSoportado at 120, the first purchase entry of
                            ' this call gets 121 and the second 122, and the counter is raised by
                            ' 2 at the end, so the next call starts from 123.
                            Nuevafila("Codigo") = ConfiguracionEmpresas(ConfiguracionAlmacenes(Almacen).IndiceEmpresa).UltimoNumeroRegistroIvaSoportado + NumAsiento   'C0-Código
                            ' The line's RegistroIva receives the same code, which
                            ' ExportaAsientosContasol copies into its CodigoDeIVA column.
                            Apunte.RegistroIva = Nuevafila("Codigo")
                            ' The VAT book number comes from the company settings reached through
                            ' the warehouse index, the same path used for the register counter.
                            Nuevafila("LibroDeIVA") = ConfiguracionEmpresas(ConfiguracionAlmacenes(Almacen).IndiceEmpresa).LibroDeIva   'C1-LibroDeIVa
                            Nuevafila("Fecha") = Apunte.FechaContable.Substring(6, 2) & "/" & Apunte.FechaContable.Substring(4, 2) & "/" & Apunte.FechaContable.Substring(0, 4) 'C2-Fecha
                            Nuevafila("Cuenta") = Apunte.Cuenta   'C3-Cuenta
                            Nuevafila("Factura") = Apunte.Documento   'C4-Factura
                            Nuevafila("Nombre") = Apunte.FiscalName   'C5-Nombre
                            Nuevafila("CIF") = Apunte.Cif   'C6-CIF
                            Nuevafila("TipoDeOperacion") = 0   'C7-TipoDeOperacion
                            Nuevafila("Deducible") = 0   'C8-Deducible
                            Nuevafila("BienesSoportados") = 0   'C25-bienes soportados
                            If Apunte.TipoDeOperacion = Apuntes.TiposDeOperacion.FacturaRectificativa Then
                                Nuevafila("Total") = -Apunte.ImporteDebe
                            Else
                                ' For a purchase entry the supplier line's credit amount is the
                                ' invoice total written to Total.
                                Nuevafila("Total") = Apunte.ImporteHaber   'C24-Total
                            End If
                            ' Every supplier row is marked for inclusion in the 347 model and as
                            ' 100 percent deductible.
                            Nuevafila("IncluirEnElModelo347") = 1
                            Nuevafila("PorcentajeDeducible") = 100
                        Case Apuntes.TiposDeApunte.IvaCompras
                            ' VAT lines copy Codigo from the row opened earlier in the same entry,
                            ' so the supplier line has to come before them within the entry for
                            ' the code to be set.
                            Apunte.RegistroIva = Nuevafila("Codigo")
                            Select Case Apunte.LineaIva
                                Case 1
                                    Nuevafila("Base1") = Apunte.BaseImponible   'C9-Base1
                                    Nuevafila("%DeIVA1") = Apunte.TipoDeIva   'C12-%DeIVA1
                                    Nuevafila("%DeRecargo1") = 0   'C15-%DeRecargo1
                                    Nuevafila("ImporteDeIVA1") = Apunte.CuotaDeIva   'C18-ImporteDeIVA1
                                    Nuevafila("ImporteDeRecargo1") = 0   'C21-ImporteDeRecargo1
                                Case 2
                                    Nuevafila("Base2") = Apunte.BaseImponible   'C10-Base2
                                    Nuevafila("%DeIVA2") = Apunte.TipoDeIva  'C13-%DeIVA2
                                    Nuevafila("%DeRecargo2") = 0  'C16-%DeRecargo2
                                    Nuevafila("ImporteDeIVA2") = Apunte.CuotaDeIva  'C19-ImporteDeIVA2
                                    Nuevafila("ImporteDeRecargo2") = 0  'C22-ImporteDeRecargo2
                                Case 3
                                    Nuevafila("Base3") = Apunte.BaseImponible  'C11-Base3
                                    Nuevafila("%DeIVA3") = Apunte.TipoDeIva  'C14-%DeIVA3
                                    Nuevafila("%DeRecargo3") = 0  'C17-%DeRecargo3
                                    Nuevafila("ImporteDeIVA3") = Apunte.CuotaDeIva  'C20-ImporteDeIVA3
                                    Nuevafila("ImporteDeRecargo3") = 0  'C23-ImporteDeRecargo3
                            End Select
                            If EsRect Then
                                Select Case Apunte.LineaIva
                                    Case 1
                                        Nuevafila("%IVA1FacturaRectificativa") = Apunte.TipoDeIva   'C26-%IVA1facturaRectificativa
                                        Nuevafila("%Recargo1FacturaRectificativa") = 0   'C29-%Recargo1FacturaRectificativa
                                        Nuevafila("Base1FacturaRectificativa") = Apunte.BaseImponible   'C32-Base1FacturaRectificativa
                                        Nuevafila("ImporteDeIVA1FacturaRectificativa") = Apunte.CuotaDeIva   'C35-ImporteDeIVA1FacturasRectificativa
                                        Nuevafila("ImporteRecargo1FacturaRectificativa") = 0   'C38-ImporteRecargo1FacturaRectificativa
                                    Case 2
                                        Nuevafila("%IVA2FacturaRectificativa") = Apunte.TipoDeIva   'C27-%IVA2facturaRectificativa
                                        Nuevafila("%Recargo2FacturaRectificativa") = 0   'C30-%Recargo2FacturaRectificativa
                                        Nuevafila("Base2FacturaRectificativa") = Apunte.BaseImponible   'C33-Base2FacturaRectificativa
                                        Nuevafila("ImporteDeIVA2FacturaRectificativa") = Apunte.CuotaDeIva   'C36-ImporteDeIVA2FacturasRectificativa
                                        Nuevafila("ImporteRecargo2FacturaRectificativa") = 0  'C39-ImporteRecargo2FacturaRectificativa
                                    Case 3
                                        Nuevafila("%IVA3FacturaRectificativa") = Apunte.TipoDeIva   'C28-%IVA3facturaRectificativa
                                        Nuevafila("%Recargo3FacturaRectificativa") = 0   'C31-%Recargo3FacturaRectificativa
                                        Nuevafila("Base3FacturaRectificativa") = Apunte.BaseImponible   'C34-Base3FacturaRectificativa
                                        Nuevafila("ImporteDeIVA3FacturaRectificativa") = Apunte.CuotaDeIva   'C37-ImporteDeIVA3FacturasRectificativa
                                        Nuevafila("ImporteRecargo3FacturaRectificativa") = 0   'C40-ImporteRecargo3FacturaRectificativa
                                End Select
                            End If
                        Case Apuntes.TiposDeApunte.Compras
                            ' Purchase expense lines change nothing in the row except by taking
                            ' the entry's code onto RegistroIva.
                            Apunte.RegistroIva = Nuevafila("Codigo")
                    End Select

                    If Apunte.TipoDeOperacion = Apuntes.TiposDeOperacion.FacturaRectificativa Then 'Son solo las de Rectificativas
                        Nuevafila("FacturaRectificada") = Apunte.FacturaRectificada
                        Nuevafila("FechaFacturaRectificativa") = Apunte.FechaContable.Substring(6, 2) & "/" & Apunte.FechaContable.Substring(4, 2) & "/" & Apunte.FechaContable.Substring(0, 4)
                        Nuevafila("TotalFacturaRectificativa") = Apunte.ImporteDebe
                    End If
                    ' The fixed columns below are rewritten on every line of the entry with the
                    ' same values; the dates come from each line's FechaContable, so the last line
                    ' of the entry sets them.
                    Nuevafila("PorcentajeDeRetencion") = 0   'C44-PorcentajeDeRetencion
                    Nuevafila("ImporteDeRetencion") = 0   'C45-ImporteDeRetencion
                    Nuevafila("TipoDeRetencion") = 7   'C46-TipoDeRetencion
                    Nuevafila("ImporteRetencionFacturaRectificativa") = 0   'C47-ImporteRetencionFacturarectificativa
                    Nuevafila("FechaExpedicionDeLaFactura") = Apunte.FechaContable.Substring(6, 2) & "/" & Apunte.FechaContable.Substring(4, 2) & "/" & Apunte.FechaContable.Substring(0, 4) 'C48-FechaExpedicionFactura
                    Nuevafila("BaseImponibleExenta") = 0
                    'C50-BaseExenta
                    Nuevafila("BaseExentaFacturaRectificativa") = 0 ' C53-BaseExentaFacturaRectificativa
                    Nuevafila("ClaveDeOperacion") = 0   'C54-ClaveOperacion
                    ' Every input-register row is given the string 1 here, unlike the output
                    ' register, which varies it for ticket summaries.
                    Nuevafila("IdentificacionFiscal") = "1"   'C55-IdentificacioonFiscal
                    ' The tax treatment comes from the company configuration reached through the
                    ' warehouse index.
                    Nuevafila("TipoDeImpuesto") = CInt(ConfiguracionEmpresas(ConfiguracionAlmacenes(Almacen).IndiceEmpresa).TratamientoImpuesto)      'C59-TratamientoDeImpuesto
                    Nuevafila("IdentificacionDelBien") = ""   'C62-Identificación del Bien
                    Nuevafila("ProrrataDefinitiva") = 0
                    Nuevafila("FechaDeInicioDeLaUtilizacion") = ""
                    Nuevafila("RegularizacionAnualDeLaInversion") = 0
                    Nuevafila("IdentificacionDeEntrega") = ""
                    Nuevafila("RegularizacionDeLaDeduccionEfectuada") = 0
                    Nuevafila("BaseImponibleACoste") = 0
                    Nuevafila("NumeroDeFacturas") = 0
                    Nuevafila("PrimerNumero") = 0
                    Nuevafila("UltimoNumero") = 0
                    Nuevafila("TipoDeOperacion2") = 0
                    Nuevafila("DiasDePlazo") = 0
                    Nuevafila("DescripcionDeLosBienes") = ""
                    Nuevafila("OtrasFacturasODocumentacion") = ""
                    Nuevafila("EstadoMiembroOrigenODestinoDelBien") = 0
                    Nuevafila("ImporteSuplidos") = 0
                    ' The literal """" is a one-character string holding a double quote, so this
                    ' column is not left empty.
                    Nuevafila("CampoSinContenido") = """"
                    Nuevafila("Observaciones") = ""
                    Nuevafila("DocumentoDeFactusolQueCreoElRegistroDeIVA") = ""
                    Nuevafila("SerieDelDocumentoDeFactusolQueCreoElRegistroDeIVA") = ""
                    Nuevafila("CodigoDelDocumentoDeFactusolQueCreoElRegistroDeIva") = 0
                    Nuevafila("EjercicioDeLaFacturaRectificada") = 0
                    Nuevafila("ClaveDeOperacionIntracomunitaria") = 0
                    Nuevafila("FechaDeRealizacionDeLaOperacion") = Apunte.FechaContable.Substring(6, 2) & "/" & Apunte.FechaContable.Substring(4, 2) & "/" & Apunte.FechaContable.Substring(0, 4)
                    If UltimoAsientoAñadido <> NumAsiento Then
                        ' The row joins the table on the first line of each entry, while
                        ' UltimoAsientoAñadido still lags NumAsiento. Later lines of the same
                        ' entry keep writing to this same DataRow object, which is already in the
                        ' table, so their bases and rates still reach the exported row. Adding it
                        ' again would fail because the row already belongs to the table.
                        tblIvD.Rows.Add(Nuevafila)
                        UltimoAsientoAñadido = NumAsiento
                    End If
                End If
            End If

        Next

        'Volcamos los datos en la hoja
        HojaExcel.ImportDataTable("A1", tblIvD, False)


        'Salvamos el fichero
        HojaExcel.SaveAs(CarpetaEmpresa & "\" & NombreDelFichero)
        HojaExcel = Nothing

        ' Offset 5 of the company's block of six FicherosEnvio slots.
        FicherosEnvio(Empresa * 6 + 5) = CarpetaEmpresa & "\" & NombreDelFichero
        ' The counter is advanced by the number of entries written, so the next run continues from
        ' the last code used. Almacen holds the warehouse of the last purchase line of this
        ' company. If no line matched, it is still 0.
        ConfiguracionEmpresas(ConfiguracionAlmacenes(Almacen).IndiceEmpresa).UltimoNumeroRegistroIvaSoportado += NumAsiento

        ' Unlike the output register, this closing log line gives no count.
        LineaLog("Iva Soportado contasol - Proceso concluido")

    End Sub

    ''' <summary>
    ''' Writes Ivr.xlsx, the output VAT register, for the lines of EmpresaContable whose operation
    ''' is neither Compras nor SinDefinir. Rows are opened, filled and added per entry as in the
    ''' input register, but the company settings are reached through ConfiguracionLocales, the
    ''' customer line sets the header, and rectifying operations and ticket summaries change several
    ''' columns. Row codes continue UltimoNumeroRegistroIvaRepercutido, which is advanced by the
    ''' number of entries at the end.
    ''' </summary>
    Public Sub ExportaIvaRepercutidoContasol(ByVal EmpresaContable As String, ByVal Empresa As Integer)

        Dim tblIvA As New DataTable
        Dim Nuevafila As DataRow
        ' Starts at 0 by default and counts output entries, giving each row its code and the
        ' amount the counter is raised by.
        Dim NumAsiento As Integer
        Dim NumAsientoAnterior As Integer = 0
        Dim UltimoAsientoAñadido As Integer = 0
        ' Venue index parsed from the line's Local; through ConfiguracionLocales and IndiceEmpresa
        ' it selects the company settings.
        Dim Local As Integer
        Dim NombreDelFichero As String
        Dim CarpetaEmpresa As String


        'Averiguamos la carpeta
        If MySettings.ModoSociedad = Modo.MultiplesSociedades Then
            System.IO.Directory.CreateDirectory(MySettings.CarpetaDeTrabajo & "\" & EmpresaContable)
            Carpetaempresa = MySettings.CarpetaDeTrabajo & "\" & EmpresaContable
        Else
            Carpetaempresa = MySettings.CarpetaDeTrabajo
        End If

        NombreDelFichero = "Ivr.xlsx"

        'Si ya está grabado, lo borramos
        If IO.File.Exists(CarpetaEmpresa & "\" & NombreDelFichero) Then IO.File.Delete(CarpetaEmpresa & "\" & NombreDelFichero)

        'Creamos el objeto HojaExcel
        LineaLog("Creamos el objeto HojaExcel")
        ' A failure to create the document is only shown in a message box with the exception text;
        ' execution carries on to build the table.
        Try
            HojaExcel = New SpreadsheetLight.SLDocument
        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try

        'montamos la tabla el datatable
        With tblIvA.Columns
            ' The output register has 74 columns in this Add order; the file follows it from
            ' column A, and its layout differs from the input register, for instance it has no
            ' Deducible column and adds the leased-property fields.
            .Add("Codigo", Type.GetType("System.String"))       'columna A
            .Add("LibroDeIVA", Type.GetType("System.String"))   'columna B
            .Add("Fecha", Type.GetType("System.String"))       'columna C
            .Add("Cuenta", Type.GetType("System.String"))       'columna D
            .Add("Factura", Type.GetType("System.String"))   'Columna E
            .Add("Nombre", Type.GetType("System.String"))  'columna F
            .Add("CIF", Type.GetType("System.String"))
            .Add("TipoDeOperacion", Type.GetType("System.String"))
            .Add("Base1", Type.GetType("System.String"))
            .Add("Base2", Type.GetType("System.String"))
            .Add("Base3", Type.GetType("System.String"))
            .Add("%DeIVA1", Type.GetType("System.String"))
            .Add("%DeIVA2", Type.GetType("System.String"))
            .Add("%DeIVA3", Type.GetType("System.String"))
            .Add("%DeRecargo1", Type.GetType("System.String"))
            .Add("%DeRecargo2", Type.GetType("System.String"))
            .Add("%DeRecargo3", Type.GetType("System.String"))
            .Add("ImporteDeIVA1", Type.GetType("System.String"))
            .Add("ImporteDeIVA2", Type.GetType("System.String"))
            .Add("ImporteDeIVA3", Type.GetType("System.String"))
            .Add("ImporteDeRecargo1", Type.GetType("System.String"))
            .Add("ImporteDeRecargo2", Type.GetType("System.String"))
            .Add("ImporteDeRecargo3", Type.GetType("System.String"))
            .Add("Total", Type.GetType("System.String"))
            .Add("FacturaRectificada", Type.GetType("System.String"))
            .Add("FechaFacturaRectificativa", Type.GetType("System.String"))
            .Add("TotalFacturaRectificativa", Type.GetType("System.String"))
            .Add("%IVA1FacturaRectificativa", Type.GetType("System.String"))
            .Add("%IVA2FacturaRectificativa", Type.GetType("System.String"))
            .Add("%IVA3FacturaRectificativa", Type.GetType("System.String"))
            .Add("%Recargo1FacturaRectificativa", Type.GetType("System.String"))
            .Add("%Recargo2FacturaRectificativa", Type.GetType("System.String"))
            .Add("%Recargo3FacturaRectificativa", Type.GetType("System.String"))
            .Add("Base1FacturaRectificativa", Type.GetType("System.String"))
            .Add("Base2FacturaRectificativa", Type.GetType("System.String"))
            .Add("Base3FacturaRectificativa", Type.GetType("System.String"))
            .Add("ImporteDeIVA1FacturaRectificativa", Type.GetType("System.String"))
            .Add("ImporteDeIVA2FacturaRectificativa", Type.GetType("System.String"))
            .Add("ImporteDeIVA3FacturaRectificativa", Type.GetType("System.String"))
            .Add("ImporteRecargo1FacturaRectificativa", Type.GetType("System.String"))
            .Add("ImporteRecargo2FacturaRectificativa", Type.GetType("System.String"))
            .Add("ImporteRecargo3FacturaRectificativa", Type.GetType("System.String"))
            .Add("IncluirEnElModelo347", Type.GetType("System.String"))
            .Add("PorcentajeDeRetencion", Type.GetType("System.String"))
            .Add("ImporteDeRetencion", Type.GetType("System.String"))
            .Add("TipoDeRetencion", Type.GetType("System.String"))
            .Add("ImporteRetencionFacturaRectificativa", Type.GetType("System.String"))
            .Add("FechaDeExpedicionDeLaFactura", Type.GetType("System.String"))
            .Add("BaseExentaFactura", Type.GetType("System.String"))
            .Add("ClaveDeOperacion", Type.GetType("System.String"))
            .Add("IdentificacionFiscal", Type.GetType("System.String"))
            .Add("TipoDeImpuesto", Type.GetType("System.String"))
            .Add("BaseExentaFacturaRectificativa", Type.GetType("System.String"))
            .Add("BaseImponibleACoste", Type.GetType("System.String"))
            .Add("NumeroDeFacturas", Type.GetType("System.String"))
            .Add("PrimerNumero", Type.GetType("System.String"))
            .Add("UltimoNumero", Type.GetType("System.String"))
            .Add("TipoDeOperacion2", Type.GetType("System.String"))
            .Add("DiasDePlazo", Type.GetType("System.String"))
            .Add("DescripcionDeLosBienes", Type.GetType("System.String"))
            .Add("OtrasFacturasODocumentacion", Type.GetType("System.String"))
            .Add("EstadoMiembroOrigenODestinoDelBien", Type.GetType("System.String"))
            .Add("ImporteDeSuplidos", Type.GetType("System.String"))
            .Add("IncluirExportacionesEnLaLiquidacion", Type.GetType("System.String"))
            .Add("Observaciones", Type.GetType("System.String"))
            .Add("SituacionDelInmuebleArrendado", Type.GetType("System.String"))
            .Add("ReferenciaCatastralDelInmuebleArrendado", Type.GetType("System.String"))
            .Add("OperacionPorTransmisionDeInmueblesSujetaAIVA", Type.GetType("System.String"))
            .Add("DocumentoDeFactusolQueCreoElRegistroDeIVA", Type.GetType("System.String"))
            .Add("SerieDelDocumentoDeFactusolQueCreoElRegistroDeIVA", Type.GetType("System.String"))
            .Add("CodigoDelDocumentoDeFactusolQueCreoElRegistroDeIVA", Type.GetType("System.String"))
            .Add("EjercicioDeLaFacturaRectificada", Type.GetType("System.String"))
            .Add("ClaveDeOperacionIntracomunitaria", Type.GetType("System.String"))
            .Add("FechaDeRealizacionDeLaOperacion", Type.GetType("System.String"))

        End With

        LineaLog("Iva Repercutido - Inicio del proceso")


        'Recorremos la lista y Volcamos los datos del Dicionario en el DataTable
        For Each Apunte As Apuntes In Asientos
            If Apunte.EmpresaContable = EmpresaContable Then
                ' Every operation type other than purchases and undefined ones goes to this
                ' register, including invoices, tickets, ticket summaries and rectifications.
                If Apunte.TipoDeOperacion <> Apuntes.TiposDeOperacion.Compras And Apunte.TipoDeOperacion <> Apuntes.TiposDeOperacion.SinDefinir Then
                    ' CInt throws if Local is not numeric, stopping the export before the file is
                    ' saved.
                    Local = CInt(Apunte.Local)
                    ' A new row is opened only when the entry number changes, so the lines of one
                    ' entry all fill the same row.
                    If Apunte.NumeroDeAsiento <> NumAsientoAnterior Then
                        NumAsientoAnterior = Apunte.NumeroDeAsiento
                        NumAsiento += 1
                        Nuevafila = tblIvA.NewRow
                    End If
                    Select Case Apunte.TipoDeApunte
                        Case Apuntes.TiposDeApunte.Cliente
                            ' With UltimoNumeroRegistroIvaRepercutido at 50, this call's entries
                            ' get codes 51, 52 and so on, and after three entries the counter ends
                            ' at 53.
                            Nuevafila("Codigo") = ConfiguracionEmpresas(ConfiguracionLocales(Local).IndiceEmpresa).UltimoNumeroRegistroIvaRepercutido + NumAsiento   'Código
                            Apunte.RegistroIva = Nuevafila("Codigo")
                            Nuevafila("LibroDeIVA") = ConfiguracionEmpresas(ConfiguracionLocales(Local).IndiceEmpresa).LibroDeIva   'LibroDeIVa
                            Nuevafila("Fecha") = Apunte.FechaContable.Substring(6, 2) & "/" & Apunte.FechaContable.Substring(4, 2) & "/" & Apunte.FechaContable.Substring(0, 4) 'Fecha
                            Nuevafila("Cuenta") = Apunte.Cuenta   'Cuenta
                            Nuevafila("Factura") = Apunte.Documento   'Factura
                            Nuevafila("Nombre") = Apunte.FiscalName   'Nombre
                            Nuevafila("CIF") = Apunte.Cif   'CIF
                            Nuevafila("TipoDeOperacion") = 0   'TipoDeOperacion
                            ' For sales the customer line's debit amount is the invoice total.
                            Nuevafila("Total") = Apunte.ImporteDebe   'Total
                            ' Ticket summaries and rectification summaries are excluded from the
                            ' 347 model and marked with identification 0; every other customer
                            ' line gets 1 for both.
                            If Apunte.TipoDeOperacion = Apuntes.TiposDeOperacion.ResumenDeTickets Or Apunte.TipoDeOperacion = Apuntes.TiposDeOperacion.ResumenDeRectificativas Then
                                Nuevafila("IncluirEnElModelo347") = "0" 'incluir en el modelo 347
                                Nuevafila("IdentificacionFiscal") = "0" 'identificación fiscal
                            Else
                                Nuevafila("IncluirEnElModelo347") = "1" 'incluir en el modelo 347
                                Nuevafila("IdentificacionFiscal") = "1" 'identificación fiscal
                            End If
                        Case Apuntes.TiposDeApunte.IvaVentas
                            ' VAT lines take the code the customer line set earlier in the entry,
                            ' so the customer line has to come first within the entry.
                            Apunte.RegistroIva = Nuevafila("Codigo")
                            ' LineaIva 1, 2 or 3 chooses the slot for base, rate and VAT amount,
                            ' with surcharges set to 0; other values leave the slots unchanged.
                            Select Case Apunte.LineaIva
                                Case 1
                                    Nuevafila("Base1") = Apunte.BaseImponible   'Base1
                                    Nuevafila("%DeIVA1") = Apunte.TipoDeIva   '%DeIVA1
                                    Nuevafila("%DeRecargo1") = 0   '%DeRecargo1
                                    Nuevafila("ImporteDeIVA1") = Apunte.CuotaDeIva   'ImporteDeIVA1
                                    Nuevafila("ImporteDeRecargo1") = 0  'ImporteDeRecargo1
                                Case 2
                                    Nuevafila("Base2") = Apunte.BaseImponible   'Base2
                                    Nuevafila("%DeIVA2") = Apunte.TipoDeIva  '%DeIVA2
                                    Nuevafila("%DeRecargo2") = 0  '%DeRecargo2
                                    Nuevafila("ImporteDeIVA2") = Apunte.CuotaDeIva  'ImporteDeIVA2
                                    Nuevafila("ImporteDeRecargo2") = 0  'ImporteDeRecargo2
                                Case 3
                                    Nuevafila("Base3") = Apunte.BaseImponible  'Base3
                                    Nuevafila("%DeIVA3") = Apunte.TipoDeIva  '%DeIVA3
                                    Nuevafila("%DeRecargo3") = 0  '%DeRecargo3
                                    Nuevafila("ImporteDeIVA3") = Apunte.CuotaDeIva  'ImporteDeIVA3
                                    Nuevafila("ImporteDeRecargo3") = 0  'ImporteDeRecargo3
                            End Select
                            ' For single rectifying invoices and rectification summaries the same
                            ' base, rate and amount are also copied into the matching
                            ' rectification slot.
                            If Apunte.TipoDeOperacion = Apuntes.TiposDeOperacion.FacturaRectificativa Or Apunte.TipoDeOperacion = Apuntes.TiposDeOperacion.ResumenDeRectificativas Then
                                Select Case Apunte.LineaIva
                                    Case 1
                                        Nuevafila("%IVA1FacturaRectificativa") = Apunte.TipoDeIva   '%IVA1facturaRectificativa
                                        Nuevafila("%Recargo1FacturaRectificativa") = 0   '%Recargo1FacturaRectificativa
                                        Nuevafila("Base1FacturaRectificativa") = Apunte.BaseImponible   'Base1FacturaRectificativa
                                        Nuevafila("ImporteDeIVA1FacturaRectificativa") = Apunte.CuotaDeIva   'ImporteDeIVA1FacturasRectificativa
                                        Nuevafila("ImporteRecargo1FacturaRectificativa") = 0   'ImporteRecargo1FacturaRectificativa
                                    Case 2
                                        Nuevafila("%IVA2FacturaRectificativa") = Apunte.TipoDeIva   '%IVA2facturaRectificativa
                                        Nuevafila("%Recargo2FacturaRectificativa") = 0   '%Recargo2FacturaRectificativa
                                        Nuevafila("Base2FacturaRectificativa") = Apunte.BaseImponible   'Base2FacturaRectificativa
                                        Nuevafila("ImporteDeIVA2FacturaRectificativa") = Apunte.CuotaDeIva   'ImporteDeIVA2FacturasRectificativa
                                        Nuevafila("ImporteRecargo2FacturaRectificativa") = 0  'ImporteRecargo2FacturaRectificativa
                                    Case 3
                                        Nuevafila("%IVA3FacturaRectificativa") = Apunte.TipoDeIva   '%IVA3facturaRectificativa
                                        Nuevafila("%Recargo3FacturaRectificativa") = 0   '%Recargo3FacturaRectificativa
                                        Nuevafila("Base3FacturaRectificativa") = Apunte.BaseImponible   'Base3FacturaRectificativa
                                        Nuevafila("ImporteDeIVA3FacturaRectificativa") = Apunte.CuotaDeIva   'ImporteDeIVA3FacturasRectificativa
                                        Nuevafila("ImporteRecargo3FacturaRectificativa") = 0   'ImporteRecargo3FacturaRectificativa
                                End Select
                            End If
                        Case Apuntes.TiposDeApunte.Redondeo
                            ' Rounding and sales lines only take the entry's code onto
                            ' RegistroIva.
                            Apunte.RegistroIva = Nuevafila("Codigo")
                        Case Apuntes.TiposDeApunte.Ventas
                            Apunte.RegistroIva = Nuevafila("Codigo")
                    End Select
                    ' For rectifications FacturaRectificada takes the line's own Documento and the
                    ' rectifying total takes the line's credit amount, set again on each line of
                    ' the entry.
                    If Apunte.TipoDeOperacion = Apuntes.TiposDeOperacion.FacturaRectificativa Or Apunte.TipoDeOperacion = Apuntes.TiposDeOperacion.ResumenDeRectificativas Then
                        Nuevafila("FacturaRectificada") = Apunte.Documento
                        Nuevafila("FechaFacturaRectificativa") = Apunte.FechaContable.Substring(6, 2) & "/" & Apunte.FechaContable.Substring(4, 2) & "/" & Apunte.FechaContable.Substring(0, 4)
                        Nuevafila("TotalFacturaRectificativa") = Apunte.ImporteHaber
                    End If
                    Nuevafila("PorcentajeDeRetencion") = 0    'PorcentajeDeRetencion
                    Nuevafila("ImporteDeRetencion") = 0   'ImporteDeRetencion
                    Nuevafila("TipoDeRetencion") = 7   'TipoDeRetencion
                    Nuevafila("ImporteRetencionFacturaRectificativa") = 0   'ImporteRetencionFacturarectificativa
                    Nuevafila("FechaDeExpedicionDeLaFactura") = Apunte.FechaContable.Substring(6, 2) & "/" & Apunte.FechaContable.Substring(4, 2) & "/" & Apunte.FechaContable.Substring(0, 4) 'FechaExpedicionFactura
                    Nuevafila("BaseExentaFactura") = 0 'BaseExenta
                    ' Operation type picks ClaveDeOperacion: habitual 0, rectification summary 2,
                    ' invoice with several VAT rates 3, rectifying invoice 4, tickets 9. Any other
                    ' type, such as ticket summaries, leaves the column as it stands in the row.
                    Select Case Apunte.TipoDeOperacion
                        Case Apuntes.TiposDeOperacion.OperacionHabitual
                            Nuevafila("ClaveDeOperacion") = 0   'ClaveOperacion
                        Case Apuntes.TiposDeOperacion.ResumenDeRectificativas
                            Nuevafila("ClaveDeOperacion") = 2   'ClaveOperacion
                        Case Apuntes.TiposDeOperacion.FacturaConVariosIvas
                            Nuevafila("ClaveDeOperacion") = 3   'ClaveOperacion
                        Case Apuntes.TiposDeOperacion.FacturaRectificativa
                            Nuevafila("ClaveDeOperacion") = 4   'ClaveOperacion
                        Case Apuntes.TiposDeOperacion.Tickets
                            Nuevafila("ClaveDeOperacion") = 9   'ClaveOperacion
                    End Select
                    ' Tax treatment comes from the company settings reached through the venue
                    ' index and is stored as its integer value.
                    Nuevafila("TipoDeImpuesto") = CInt(ConfiguracionEmpresas(ConfiguracionLocales(Local).IndiceEmpresa).TratamientoImpuesto)      'TratamientoDeImpuesto
                    Nuevafila("BaseExentaFacturaRectificativa") = 0 'BaseExentaFacturaRectificativa
                    Nuevafila("BaseImponibleACoste") = 0
                    If Apunte.TipoDeApunte = Apuntes.TiposDeApunte.Cliente Then
                        ' The invoice range comes from the customer line: DesdeNumero 15 and
                        ' HastaNumero 40 give 26 invoices, and a single invoice with equal bounds
                        ' gives 1.
                        Nuevafila("NumeroDeFacturas") = Apunte.HastaNumero - Apunte.DesdeNumero + 1 'NumeroDeFacturas
                        Nuevafila("PrimerNumero") = Apunte.DesdeNumero 'PrimerNumero
                        Nuevafila("UltimoNumero") = Apunte.HastaNumero 'UltimoNumero
                    End If
                    Nuevafila("TipoDeOperacion2") = 0  'TipoDeOperacion
                    Nuevafila("DiasDePlazo") = 0   'DiasDePlazo
                    Nuevafila("DescripcionDeLosBienes") = ""   'DescripcionDeLosBienes
                    Nuevafila("OtrasFacturasODocumentacion") = ""   'OtrasFacturasODocumentacion
                    Nuevafila("EstadoMiembroOrigenODestinoDelBien") = 0   'EstadoMiembroOrigenODestinoDelBien
                    Nuevafila("ImporteDeSuplidos") = 0 'ImporteDeSuplidos
                    Nuevafila("IncluirExportacionesEnLaLiquidacion") = 0 'IncluirExportacionesEnLaLiquidacion
                    Nuevafila("Observaciones") = ""  'Observaciones
                    Nuevafila("SituacionDelInmuebleArrendado") = 0
                    Nuevafila("ReferenciaCatastralDelInmuebleArrendado") = ""
                    Nuevafila("OperacionPorTransmisionDeInmueblesSujetaAIVA") = 0
                    Nuevafila("DocumentoDeFactusolQueCreoElRegistroDeIVA") = ""
                    Nuevafila("SerieDelDocumentoDeFactusolQueCreoElRegistroDeIVA") = ""
                    Nuevafila("CodigoDelDocumentoDeFactusolQueCreoElRegistroDeIVA") = 0
                    Nuevafila("EjercicioDeLaFacturaRectificada") = 0
                    Nuevafila("ClaveDeOperacionIntracomunitaria") = 0
                    Nuevafila("FechaDeRealizacionDeLaOperacion") = Apunte.FechaContable.Substring(6, 2) & "/" & Apunte.FechaContable.Substring(4, 2) & "/" & Apunte.FechaContable.Substring(0, 4)  'FechaDeRealizacionDeLaOperacion
                    ' As in the input register, the row joins the table on the first line of its
                    ' entry and later lines keep writing to the same DataRow.
                    If UltimoAsientoAñadido <> NumAsiento Then
                        tblIvA.Rows.Add(Nuevafila)
                        UltimoAsientoAñadido = NumAsiento
                    End If
                End If
            End If

        Next

        'pasos para copiar el DataTable a excel
        LineaLog("Volcamos el DataTable en Excel")
        ' The table goes into the sheet from A1 without a header row, so its first data row is row
        ' 1.
        HojaExcel.ImportDataTable("A1", tblIvA, False)


        'Salvamos el fichero
        LineaLog("Salvamos el Excel")
        HojaExcel.SaveAs(CarpetaEmpresa & "\" & NombreDelFichero)
        HojaExcel = Nothing

        ' Offset 3 of the company's block of six FicherosEnvio slots.
        FicherosEnvio(Empresa * 6 + 3) = CarpetaEmpresa & "\" & NombreDelFichero

        ' The output register counter advances by the number of entries exported. Local is the
        ' venue of the last sales line of this company, and it is 0 if none matched.
        ConfiguracionEmpresas(ConfiguracionLocales(Local).IndiceEmpresa).UltimoNumeroRegistroIvaRepercutido += NumAsiento

        ' The logged number is the count of output entries, which is also how far the register
        ' counter was advanced.
        LineaLog("Iva Repercutido contasol - Exportados: " & NumAsiento)

    End Sub

End Module

' Loads and saves the program's configuration as XML, filling the shared arrays and settings held
' in Declaraciones. XmlDatosGenerales rebuilds payment methods, VAT rates, workplaces with their
' terminals, and warehouses from a data export. LeeConfiguracion fills MySettings and the company
' list from the general config file. LeeConfiguracionDeCuentas then lays account numbers and flags
' from an accounts file over the workplaces and warehouses already built. The readers depend on
' each other's results: XmlDatosGenerales checks MySettings.ModoSociedad, and
' LeeConfiguracionDeCuentas matches Ids against arrays XmlDatosGenerales sized and looks up
' DigitosPlanContable in companies LeeConfiguracion read. GuardaConfiguracion and
' GuardaConfiguracionDeCuentas write the same structures back under the names the readers expect,
' and every function logs any exception and returns False, leaving whatever was already assigned
' in place.
Option Explicit On
Imports System.Xml


Module Configuraciones


    ''' <summary>
    ''' Reads the data export at Fichero and rebuilds the global payment-method, VAT, workplace and
    ''' warehouse arrays from scratch with ReDim. It must run after LeeConfiguracion, since it reads
    ''' MySettings.ModoSociedad, and before LeeConfiguracionDeCuentas, which fills accounts into the
    ''' arrays built here. Returns True when the whole file was read. On any exception it logs the
    ''' error and returns False, and arrays already rebuilt keep their new contents. Attributes are
    ''' fetched with GetNamedItem, which gives Nothing when the attribute is absent, so any missing
    ''' attribute read through .Value below throws and ends the read.
    ''' </summary>
    Function XmlDatosGenerales(Fichero As String) As Boolean

        Dim Xml As XmlDocument
        Dim NodoFormasDePago As Xml.XmlNodeList
        Dim FormaDePago As Xml.XmlNode
        Dim i As Integer
        Dim NodoIva, NodoLocal As Xml.XmlNodeList
        Dim TipoIva, Local As Xml.XmlNode
        Dim NodoAlmacen As Xml.XmlNodeList
        Dim Almacen As Xml.XmlNode
        Dim tmp As String

        Try
            ' Each stage writes a progress line first, so the last line logged before an error
            ' shows which section of the export was being read.
            LineaLog("Inicio Lectura garnonor.xml")
            Xml = New XmlDocument
            Xml.Load(Fichero)
            LineaLog("Obtengo Métodos de pago")
            ' The leading // finds PaymentMethod elements under a PaymentMethods element at any
            ' depth. NumeroDeFormasDePago counts all of them, deleted ones included.
            NodoFormasDePago = Xml.SelectNodes("//PaymentMethods/PaymentMethod")
            NumeroDeFormasDePago = NodoFormasDePago.Count
            ' ReDim with upper bound N gives N+1 slots. Slot 0 holds the built-in cash entry
            ' below, and slots 1 to N hold the file's methods. With 3 PaymentMethod elements the
            ' array runs from index 0 to index 3. Deleted methods are not stored, so each one
            ' leaves an unfilled slot at the end.
            ReDim Declaraciones.ConfiguracionFormasDePago(NumeroDeFormasDePago)
            ' Slot 0 is a fixed cash method with Id 1. It is present even when the export lists no
            ' payment methods, and per-workplace account matching later starts from it.
            ConfiguracionFormasDePago(0).Id = "1"
            ConfiguracionFormasDePago(0).Name = "Efectivo"
            ConfiguracionFormasDePago(0).Type = "Efectivo"
            ConfiguracionFormasDePago(0).IsValidForSale = "True"
            ConfiguracionFormasDePago(0).IsValidForPurchase = "True"
            i = 1
            For Each FormaDePago In NodoFormasDePago
                ' Only methods without a DeletionDate attribute are stored. i advances only for
                ' them, so the kept methods are packed from index 1 with no gaps.
                If IsNothing(FormaDePago.Attributes.GetNamedItem("DeletionDate")) Then
                    ConfiguracionFormasDePago(i).Id = FormaDePago.Attributes.GetNamedItem("Id").Value
                    ConfiguracionFormasDePago(i).Name = FormaDePago.Attributes.GetNamedItem("Name").Value
                    ' IncludeInBalance decides the Type text: a value CBool reads as true marks
                    ' the method as cash, and anything else marks it as non-cash.
                    If CBool(FormaDePago.Attributes.GetNamedItem("IncludeInBalance").Value) Then
                        ConfiguracionFormasDePago(i).Type = "Efectivo"
                    Else
                        ConfiguracionFormasDePago(i).Type = "No efectivo"
                    End If
                    ' Both validity flags go through CBool, so the attributes must hold text CBool
                    ' accepts, such as True or False. Any other text throws and the whole read
                    ' returns False.
                    ConfiguracionFormasDePago(i).IsValidForSale = CBool(FormaDePago.Attributes.GetNamedItem("IsValidForSale").Value)
                    ConfiguracionFormasDePago(i).IsValidForPurchase = CBool(FormaDePago.Attributes.GetNamedItem("IsValidForPurchase").Value)
                    i = i + 1
                End If
            Next
            LineaLog("Obtengo Tipos de Iva")
            NodoIva = Xml.SelectNodes("//Vats/Vat")
            NumeroDeTiposDeIva = NodoIva.Count
            ' Sizing follows the same rule as for payment methods: N+1 slots for N Vat elements.
            ' Here i starts at 0 and advances only for enabled rates. Enabled rates are therefore
            ' packed from index 0, and disabled ones leave unfilled entries at the end.
            ReDim Declaraciones.ConfiguracionIvas(NumeroDeTiposDeIva)
            i = 0
            For Each TipoIva In NodoIva

                If CBool(TipoIva.Attributes.GetNamedItem("Enabled").Value) Then
                    ConfiguracionIvas(i).Id = TipoIva.Attributes.GetNamedItem("Id").Value
                    ConfiguracionIvas(i).Name = TipoIva.Attributes.GetNamedItem("Name").Value
                    ' VatRate is given as a fraction written with a point. The point is swapped
                    ' for a comma before CDbl, which parses with the current culture, so this step
                    ' assumes a comma decimal separator. Example: "0.21" becomes "0,21", which
                    ' parses to 0.21, and Type is stored as 21.
                    tmp = TipoIva.Attributes.GetNamedItem("VatRate").Value
                    ConfiguracionIvas(i).Type = CDbl(tmp.Replace(".", ",")) * 100
                    i = i + 1
                End If
            Next
            LineaLog("Obtengo Locales")
            NodoLocal = Xml.SelectNodes("//WorkplacesSummary/WorkplaceSummary")
            ' NumeroDeLocales counts every WorkplaceSummary. ReDim with upper bound count-1 gives
            ' exactly one slot per workplace, and i fills them in document order.
            NumeroDeLocales = NodoLocal.Count
            ReDim ConfiguracionLocales(NumeroDeLocales - 1)
            i = 0
            For Each Local In NodoLocal

                ConfiguracionLocales(i).IdLocal = Local.Attributes.GetNamedItem("Id").Value
                ConfiguracionLocales(i).NombreDelLocal = Local.Attributes.GetNamedItem("Name").Value
                ''''''Tpvs
                Dim NodoGruposTpv As XmlNodeList = Local.SelectNodes("PosGroups/PosGroup")
                ' Terminals from every PosGroup's PointsOfSale are gathered into one list for the
                ' workplace. ContTpvs counts only terminals without a DeletionDate.
                Dim ContTpvs As Integer = 0
                For Each GrupoTpv As XmlNode In NodoGruposTpv
                    Dim tpvs As XmlNodeList = GrupoTpv.SelectNodes("PointsOfSale/PointOfSale")
                    For Each Tpv As XmlNode In tpvs
                        If IsNothing(Tpv.Attributes.GetNamedItem("DeletionDate")) Then
                            ' The array grows to one spare slot per active terminal and is trimmed
                            ' afterwards to exactly ContTpvs elements. Deleted terminals are not
                            ' counted.
                            ReDim Preserve ConfiguracionLocales(i).Tpvs(ContTpvs + 1)
                            ConfiguracionLocales(i).Tpvs(ContTpvs).Id = Tpv.Attributes.GetNamedItem("Id").Value
                            ConfiguracionLocales(i).Tpvs(ContTpvs).Name = Tpv.Attributes.GetNamedItem("Name").Value
                            ContTpvs = ContTpvs + 1
                        End If

                    Next
                Next
                ' NumeroDeTpvs is a running total across workplaces, and this function only adds
                ' to it. It is the per-workplace NumeroDeTpvs that the readers and writers loop
                ' on.
                NumeroDeTpvs = NumeroDeTpvs + ContTpvs
                ConfiguracionLocales(i).NumeroDeTpvs = ContTpvs
                ' Example: with 2 active terminals the array has grown to upper bound 2, which is
                ' 3 slots, and it is cut back here to upper bound 1.
                ReDim Preserve ConfiguracionLocales(i).Tpvs((ContTpvs - 1))
                ''''''''Almacenes
                Dim ContAlmacenes As Integer = 0
                Dim NodoAlmacenesLocal As XmlNodeList = Local.SelectNodes("Warehouses/Warehouse")
                ' Upper bound Count leaves one spare slot beyond the workplace's warehouses.
                ' NumeroDeAlmacenes for the workplace records the real count, and ContAlmacenes
                ' fills the slots in document order.
                ReDim ConfiguracionLocales(i).Almacenes(NodoAlmacenesLocal.Count)
                ConfiguracionLocales(i).NumeroDeAlmacenes = NodoAlmacenesLocal.Count
                For Each Almacen In NodoAlmacenesLocal

                    ConfiguracionLocales(i).Almacenes(ContAlmacenes).Id = Almacen.Attributes.GetNamedItem("Id").Value
                    ConfiguracionLocales(i).Almacenes(ContAlmacenes).Name = Almacen.Attributes.GetNamedItem("Name").Value
                    ContAlmacenes = ContAlmacenes + 1
                Next
                ''''''''
                ReDim ConfiguracionLocales(i).CuentasDeIva(NumeroDeTiposDeIva)
                ' Each workplace gets its own VAT array, filled with all N+1 entries of the global
                ' list, including the unfilled tail. NumeroDeCuentasDeIva is the number of Vat
                ' elements in the export, not the number of enabled rates.
                Array.Copy(ConfiguracionIvas, ConfiguracionLocales(i).CuentasDeIva, ConfiguracionIvas.Length)
                ConfiguracionLocales(i).NumeroDeCuentasDeIva = NumeroDeTiposDeIva
                ' The payment methods follow the same pattern: N+1 slots with cash at 0.
                ' CountPaymentMethod holds N, the last index, and GuardaConfiguracionDeCuentas
                ' treats that value as an inclusive loop bound.
                ReDim ConfiguracionLocales(i).PaymentMethod(NumeroDeFormasDePago)
                Array.Copy(ConfiguracionFormasDePago, ConfiguracionLocales(i).PaymentMethod, ConfiguracionFormasDePago.Length)
                ConfiguracionLocales(i).CountPaymentMethod = NumeroDeFormasDePago

                ' Five series are created per workplace, one per document type, at fixed
                ' positions: 0 basic invoice, 1 standard invoice, 2 basic refund, 3 standard
                ' refund and 4 cash closure. LeeConfiguracionDeCuentas and
                ' GuardaConfiguracionDeCuentas address the series by these positions.
                ReDim ConfiguracionLocales(i).Series(4)
                ConfiguracionLocales(i).Series(0).DocumentType = CStr(TipoDoc.BasicInvoice)
                ConfiguracionLocales(i).Series(1).DocumentType = CStr(TipoDoc.StandardInvoice)
                ConfiguracionLocales(i).Series(2).DocumentType = CStr(TipoDoc.BasicRefund)
                ConfiguracionLocales(i).Series(3).DocumentType = CStr(TipoDoc.StandardRefund)
                ConfiguracionLocales(i).Series(4).DocumentType = CStr(TipoDoc.CashClosure)
                i = i + 1
            Next
            ''almacenes
            LineaLog("Obtengo Almacenes")
            ' This path has no leading //. It matches only Warehouse children of a Warehouses
            ' element directly under a root named Export, so the warehouses nested inside
            ' workplaces above are not picked up here.
            Dim queryAlmacenes As String = "Export/Warehouses/Warehouse"
            NodoAlmacen = Xml.SelectNodes(queryAlmacenes)
            NumeroDeAlmacenes = NodoAlmacen.Count
            ' The array gets N+1 slots again. Kept warehouses are packed from index 0, and
            ' NumeroDeAlmacenes is overwritten with the kept count once the loop ends.
            ReDim ConfiguracionAlmacenes(NumeroDeAlmacenes)
            i = 0
            For Each Almacen In NodoAlmacen
                Dim AlmacenData As XmlNode = Almacen.SelectSingleNode("Warehouse")
                ' Each exported warehouse carries a FiscalInfo child whose Cif and UseInDocuments
                ' attributes are read below.
                Dim FiscalData As XmlNode = Almacen.SelectSingleNode("FiscalInfo")
                Dim Agregar As Boolean = True
                ' In multi-company mode a warehouse with an empty Cif is skipped. And evaluates
                ' both operands, so Cif is read in single-company mode too. A warehouse without
                ' FiscalInfo or without a Cif attribute therefore throws in either mode, and the
                ' whole read returns False.
                If Declaraciones.MySettings.ModoSociedad = Modo.MultiplesSociedades And FiscalData.Attributes.GetNamedItem("Cif").Value = "" Then Agregar = False

                If Agregar Then
                    ConfiguracionAlmacenes(i).IdAlmacen = Almacen.Attributes.GetNamedItem("Id").Value
                    ConfiguracionAlmacenes(i).NombreDelAlmacen = Almacen.Attributes.GetNamedItem("Name").Value
                    ConfiguracionAlmacenes(i).Cif = FiscalData.Attributes.GetNamedItem("Cif").Value
                    ' UseInDocuments is stored as the attribute's text without conversion.
                    ConfiguracionAlmacenes(i).UseInDocuments = FiscalData.Attributes.GetNamedItem("UseInDocuments").Value
                    ' Each kept warehouse gets its own VAT and payment-method arrays, filled from
                    ' the global lists with the same lengths and counts the workplaces get.
                    ReDim ConfiguracionAlmacenes(i).CuentasDeIva(NumeroDeTiposDeIva)
                    Array.Copy(ConfiguracionIvas, ConfiguracionAlmacenes(i).CuentasDeIva, ConfiguracionIvas.Length)
                    ConfiguracionAlmacenes(i).NumeroDeCuentasDeIva = NumeroDeTiposDeIva
                    ReDim ConfiguracionAlmacenes(i).FormasDePago(NumeroDeFormasDePago)

                    Array.Copy(ConfiguracionFormasDePago, ConfiguracionAlmacenes(i).FormasDePago, ConfiguracionFormasDePago.Length)
                    ConfiguracionAlmacenes(i).NumeroDeFormasDePago = NumeroDeFormasDePago


                    i = i + 1
                End If

            Next
            ' From here on NumeroDeAlmacenes is the number of warehouses kept, not the number of
            ' elements in the file. LeeConfiguracionDeCuentas and GuardaConfiguracionDeCuentas
            ' only visit indexes 0 to NumeroDeAlmacenes-1.
            NumeroDeAlmacenes = i
            LineaLog("Acabo Lectura garnonor.xml")
        Catch ex As Exception
            Errores_Log(ex.ToString)
            Return False
        End Try


        Return True

    End Function

    ''' <summary>
    ''' Reads the general config file into the debug flags, MySettings and ConfiguracionEmpresas.
    ''' Each setting is a /Config child element with a Value attribute. An absent element gives a
    ''' default. An element that is present but lacks Value, or whose text fails conversion, throws,
    ''' and the function returns False with the settings read so far kept.
    ''' </summary>
    Function LeeConfiguracion(Fichero As String) As Boolean

        Dim Xml As XmlDocument
        Dim Nodo As XmlNode
        Dim NodoEmpresas As Xml.XmlNodeList
        Dim Empresa As Xml.XmlNode
        Dim IEmpresa As Integer

        Try

            Xml = New XmlDocument
            Xml.Load(Fichero)

            ' A DateDebug element switches debug mode on with that date. A bad date is caught
            ' here, logged, and only switches debug mode off, so it does not abort the rest of the
            ' read.
            Nodo = Xml.SelectSingleNode("/Config/DateDebug")
            If IsNothing(Nodo) Then
                Declaraciones.ModoDebug = False
            Else
                Try
                    Declaraciones.FechaDebug = CDate(Nodo.Attributes.GetNamedItem("Value").Value)
                    Declaraciones.ModoDebug = True
                Catch ex As Exception
                    Declaraciones.ModoDebug = False
                    Errores_Log("La fecha del sistema para el modo Debug no es una fecha válida")
                    Errores_Log(ex.ToString)
                End Try
            End If

            Nodo = Xml.SelectSingleNode("/Config/RutaAis")
            ' RutaAis is read early because LeeTipoDeInstalacion is called with it further down
            ' whenever TipoInstalacion is absent.
            If IsNothing(Nodo) Then Declaraciones.MySettings.RutaAis = "" Else Declaraciones.MySettings.RutaAis = Nodo.Attributes.GetNamedItem("Value").Value

            Nodo = Xml.SelectSingleNode("/Config/VersionAgora")
            ' VersionAgora and Periodicidad are read with CByte and AplicacionContable with CInt.
            ' The file must therefore hold the enum's numeric value, as GuardaConfiguracion writes
            ' it, and an enum name would fail conversion.
            If IsNothing(Nodo) Then Declaraciones.MySettings.VersionAgora = VersionAgora.Restauracion Else Declaraciones.MySettings.VersionAgora = CByte(Nodo.Attributes.GetNamedItem("Value").Value)

            Nodo = Xml.SelectSingleNode("/Config/AplicacionContable")
            If IsNothing(Nodo) Then Declaraciones.MySettings.AplicacionContable = AplicacionContable.Contaplus Else Declaraciones.MySettings.AplicacionContable = CInt(Nodo.Attributes.GetNamedItem("Value").Value)

            Nodo = Xml.SelectSingleNode("/Config/Periodicidad")
            If IsNothing(Nodo) Then Declaraciones.MySettings.Periodicidad = Periodicidad.Semanal Else Declaraciones.MySettings.Periodicidad = CByte(Nodo.Attributes.GetNamedItem("Value").Value)

            Nodo = Xml.SelectSingleNode("/Config/Agrupacion")
            If IsNothing(Nodo) Then Declaraciones.MySettings.Agrupacion = 0 Else Declaraciones.MySettings.Agrupacion = CByte(Nodo.Attributes.GetNamedItem("Value").Value)

            Nodo = Xml.SelectSingleNode("/Config/CarpetaDeTrabajo")
            If IsNothing(Nodo) Then Declaraciones.MySettings.CarpetaDeTrabajo = "C:\Enlace contable" Else Declaraciones.MySettings.CarpetaDeTrabajo = Nodo.Attributes.GetNamedItem("Value").Value
            Nodo = Xml.SelectSingleNode("/Config/Usuario")
            If IsNothing(Nodo) Then Declaraciones.MySettings.Usuario = "" Else Declaraciones.MySettings.Usuario = Nodo.Attributes.GetNamedItem("Value").Value
            Nodo = Xml.SelectSingleNode("/Config/Password")
            ' The password is stored encrypted. It is decrypted here with the same key argument
            ' that GuardaConfiguracion passes to Encrypt, and the two calls must stay in step or
            ' the saved password cannot be read back.
            If IsNothing(Nodo) Then Declaraciones.MySettings.Contraseña = "" Else Declaraciones.MySettings.Contraseña = Decrypt(Nodo.Attributes.GetNamedItem("Value").Value, "CLAVE_DE_CIFRADO")
            Nodo = Xml.SelectSingleNode("/Config/Servidor")
            If IsNothing(Nodo) Then Declaraciones.MySettings.Servidor = "" Else Declaraciones.MySettings.Servidor = Nodo.Attributes.GetNamedItem("Value").Value

            Nodo = Xml.SelectSingleNode("/Config/Puerto")
            If IsNothing(Nodo) Then Declaraciones.MySettings.Puerto = "" Else Declaraciones.MySettings.Puerto = Nodo.Attributes.GetNamedItem("Value").Value

            Nodo = Xml.SelectSingleNode("/Config/Correo")
            If IsNothing(Nodo) Then Declaraciones.MySettings.Correo = "" Else Declaraciones.MySettings.Correo = Nodo.Attributes.GetNamedItem("Value").Value

            Nodo = Xml.SelectSingleNode("/Config/CuentaEnvio")
            If IsNothing(Nodo) Then Declaraciones.MySettings.CuentaEnvio = "" Else Declaraciones.MySettings.CuentaEnvio = Nodo.Attributes.GetNamedItem("Value").Value

            Nodo = Xml.SelectSingleNode("/Config/Asunto")
            If IsNothing(Nodo) Then Declaraciones.MySettings.Asunto = "" Else Declaraciones.MySettings.Asunto = Nodo.Attributes.GetNamedItem("Value").Value

            Nodo = Xml.SelectSingleNode("/Config/Mensaje")
            If IsNothing(Nodo) Then Declaraciones.MySettings.Mensaje = "" Else Declaraciones.MySettings.Mensaje = Nodo.Attributes.GetNamedItem("Value").Value

            Nodo = Xml.SelectSingleNode("/Config/SSL")
            If IsNothing(Nodo) Then Declaraciones.MySettings.SSL = False Else Declaraciones.MySettings.SSL = CBool(Nodo.Attributes.GetNamedItem("Value").Value)

            Nodo = Xml.SelectSingleNode("/Config/UltimaFechaTraspasada")
            ' When absent, the last transferred date and the last run fall back to a fixed date.
            ' When present, CDate parses them with the current culture, so the text
            ' GuardaConfiguracion wrote must be parseable under the culture the program runs in.
            If IsNothing(Nodo) Then Declaraciones.MySettings.UltimaFechaTraspasada = "2019-01-01" Else Declaraciones.MySettings.UltimaFechaTraspasada = CDate(Nodo.Attributes.GetNamedItem("Value").Value)
            LineaLog("Última fecha traspasada = " & CStr(Declaraciones.MySettings.UltimaFechaTraspasada))
            Nodo = Xml.SelectSingleNode("/Config/UltimaEjecucion")
            If IsNothing(Nodo) Then Declaraciones.MySettings.UltimaEjecucion = "2019-01-01" Else Declaraciones.MySettings.UltimaEjecucion = CDate(Nodo.Attributes.GetNamedItem("Value").Value)
            Nodo = Xml.SelectSingleNode("/Config/HoraEnvio")
            ' HoraEnvio is parsed as a Date. When absent it defaults to the midnight time text.
            If IsNothing(Nodo) Then Declaraciones.MySettings.HoraEnvio = "00:00:00" Else Declaraciones.MySettings.HoraEnvio = CDate(Nodo.Attributes.GetNamedItem("Value").Value)

            Nodo = Xml.SelectSingleNode("/Config/Modo")
            ' Modo is read with CInt and compared elsewhere against the Modo enum.
            ' XmlDatosGenerales relies on this value to decide whether warehouses without a Cif
            ' are dropped.
            If IsNothing(Nodo) Then Declaraciones.MySettings.ModoSociedad = Modo.SociedadUnica Else Declaraciones.MySettings.ModoSociedad = CInt(Nodo.Attributes.GetNamedItem("Value").Value)

            Nodo = Xml.SelectSingleNode("/Config/CodigoEmpresaUnico")
            If IsNothing(Nodo) Then Declaraciones.MySettings.CodigoEmpresaUnico = "" Else Declaraciones.MySettings.CodigoEmpresaUnico = Nodo.Attributes.GetNamedItem("Value").Value

            Nodo = Xml.SelectSingleNode("/Config/TipoInstalacion")
            If IsNothing(Nodo) Then
                ' When the element is absent, TipoInstalacion is assigned only if
                ' LeeTipoDeInstalacion reports no installation. Otherwise it keeps the value that
                ' LeeTipoDeInstalacion read.
                If LeeTipoDeInstalacion(Declaraciones.MySettings.RutaAis) = InstalacionTipo.ninguna Then Declaraciones.MySettings.TipoInstalacion = InstalacionTipo.Standalone
            Else
                ' Only the exact text Hub selects Hub. Standalone and any other text both give
                ' Standalone.
                If Nodo.Attributes.GetNamedItem("Value").Value = "Hub" Then
                    Declaraciones.MySettings.TipoInstalacion = InstalacionTipo.Hub
                ElseIf Nodo.Attributes.GetNamedItem("Value").Value = "Standalone" Then
                    Declaraciones.MySettings.TipoInstalacion = InstalacionTipo.Standalone
                Else
                    Declaraciones.MySettings.TipoInstalacion = InstalacionTipo.Standalone
                End If
            End If

            ' sección Empresas
            NodoEmpresas = Xml.SelectNodes("//Empresas/Empresa")
            ' Companies are written into ConfiguracionEmpresas by position from 0, and the array
            ' is not resized here. It must already have at least as many slots as there are
            ' Empresa elements, or the exception returns False. The position becomes the company
            ' index that CodigoEmpresa values in the accounts file refer to.
            NumeroDeEmpresas = NodoEmpresas.Count
            IEmpresa = 0
            For Each Empresa In NodoEmpresas

                ConfiguracionEmpresas(IEmpresa).IdEmpresa = Empresa.Attributes.GetNamedItem("Id").Value
                ConfiguracionEmpresas(IEmpresa).NombreDeLaEmpresa = Empresa.Attributes.GetNamedItem("Name").Value

                Nodo = Empresa.SelectSingleNode("DigitosPlanContable")
                ' DigitosPlanContable defaults to 8. LeeConfiguracionDeCuentas uses it as the
                ' length of the account numbers it generates, treating 0 or less as 8.
                If IsNothing(Nodo) Then ConfiguracionEmpresas(IEmpresa).DigitosPlanContable = 8 Else ConfiguracionEmpresas(IEmpresa).DigitosPlanContable = CInt(Nodo.Attributes.GetNamedItem("Value").Value)

                Nodo = Empresa.SelectSingleNode("DepartamentoProyecto")
                If IsNothing(Nodo) Then ConfiguracionEmpresas(IEmpresa).DepartamentoProyecto = "" Else ConfiguracionEmpresas(IEmpresa).DepartamentoProyecto = Nodo.Attributes.GetNamedItem("Value").Value

                Nodo = Empresa.SelectSingleNode("TraspasarVentas")
                If IsNothing(Nodo) Then ConfiguracionEmpresas(IEmpresa).TraspasarVentas = False Else ConfiguracionEmpresas(IEmpresa).TraspasarVentas = CBool(Nodo.Attributes.GetNamedItem("Value").Value)


                Nodo = Empresa.SelectSingleNode("TraspasarCompras")
                If IsNothing(Nodo) Then ConfiguracionEmpresas(IEmpresa).TraspasarCompras = False Else ConfiguracionEmpresas(IEmpresa).TraspasarCompras = CBool(Nodo.Attributes.GetNamedItem("Value").Value)


                Nodo = Empresa.SelectSingleNode("TratamientoImpuesto")
                If IsNothing(Nodo) Then ConfiguracionEmpresas(IEmpresa).TratamientoImpuesto = TratamientoImpuesto.Iva Else ConfiguracionEmpresas(IEmpresa).TratamientoImpuesto = CInt(Nodo.Attributes.GetNamedItem("Value").Value)


                Nodo = Empresa.SelectSingleNode("LibroDeIva")
                If IsNothing(Nodo) Then ConfiguracionEmpresas(IEmpresa).LibroDeIva = 1 Else ConfiguracionEmpresas(IEmpresa).LibroDeIva = CInt(Nodo.Attributes.GetNamedItem("Value").Value)

                Nodo = Empresa.SelectSingleNode("UltimoRegistroIvaRepercutido")
                ' Both last VAT register numbers default to 1 when their elements are absent.
                If IsNothing(Nodo) Then ConfiguracionEmpresas(IEmpresa).UltimoNumeroRegistroIvaRepercutido = 1 Else ConfiguracionEmpresas(IEmpresa).UltimoNumeroRegistroIvaRepercutido = CInt(Nodo.Attributes.GetNamedItem("Value").Value)

                Nodo = Empresa.SelectSingleNode("UltimoRegistroIvaSoportado")
                If IsNothing(Nodo) Then ConfiguracionEmpresas(IEmpresa).UltimoNumeroRegistroIvaSoportado = 1 Else ConfiguracionEmpresas(IEmpresa).UltimoNumeroRegistroIvaSoportado = CInt(Nodo.Attributes.GetNamedItem("Value").Value)

                ' TraspasoVentas and TraspasoCompras are overwritten for each company, so after
                ' the loop they hold the last company's flags. LeeConfiguracionDeCuentas later
                ' overwrites them again from each matched workplace and warehouse.
                TraspasoVentas = ConfiguracionEmpresas(IEmpresa).TraspasarVentas
                TraspasoCompras = ConfiguracionEmpresas(IEmpresa).TraspasarCompras

                IEmpresa = IEmpresa + 1

            Next

            Xml = Nothing

        Catch ex As Exception
            Errores_Log(ex.ToString)
            Return False
        End Try

        Return True

    End Function

    ''' <summary>
    ''' Lays the accounts file over the workplaces and warehouses built by XmlDatosGenerales. Each
    ''' Local or Almacen element is matched by numeric Id to an existing entry, then that entry's
    ''' accounts, flags, series prefixes and per-VAT, per-payment and per-terminal settings are
    ''' filled in. Elements that match no entry are ignored, and entries absent from the file keep
    ''' their earlier values. Missing account elements get generated defaults: a three-digit prefix,
    ''' a code taken from the Id, and zero padding to the company's DigitosPlanContable.
    ''' </summary>
    Function LeeConfiguracionDeCuentas(Fichero As String) As Boolean

        Dim Xml As XmlDocument
        Dim NodoLocal, NodoAlmacen, NodoCuentas As XmlNodeList
        Dim Local, Almacen, Nodo, Cuenta As XmlNode
        Dim Id, Ind, IndEmp As Integer
        Dim Longitud As Integer
        Dim Pos As Integer
        Dim CodigoLocal As String

        Try

            Xml = New XmlDocument
            Xml.Load(Fichero)
            NodoLocal = Xml.SelectNodes("//Locales/Local")

            ' Locales 

            For Each Local In NodoLocal
                ' An empty Id skips the element. A non-numeric Id throws in CInt and ends the read
                ' with False.
                If Local.Attributes.GetNamedItem("Id").Value <> "" Then
                    Id = CInt(Local.Attributes.GetNamedItem("Id").Value)
                    For Ind = 0 To NumeroDeLocales - 1
                        ' IdLocal is compared as a number, so leading zeros make no difference:
                        ' "05" from the export matches Id 5 here.
                        If CDbl(ConfiguracionLocales(Ind).IdLocal) = Id Then
                            ' Incializamos y obtenemos la longitud apropiada de las cuentas del local(varía según la empresa)
                            IndEmp = ConfiguracionLocales(Ind).IndiceEmpresa
                            ' Longitud uses the IndiceEmpresa the workplace already has when this
                            ' element is reached. The CodigoEmpresa read further down sets the
                            ' index for later use but does not change the lengths computed in this
                            ' pass.
                            Longitud = ConfiguracionEmpresas(IndEmp).DigitosPlanContable
                            If Longitud <= 0 Then Longitud = 8
                            ' Nos aseguramos de formar el strig con un dígito si es menor de 10
                            If Longitud < 8 Then
                                ' Below 8 digits the raw Id is the code. Example: with 6 digits
                                ' and Id 5, the default customer account is 4305 padded to 430500.
                                CodigoLocal = ConfiguracionLocales(Ind).IdLocal
                            Else
                                ' From 8 digits up, adding 100 and keeping the two characters
                                ' after the first gives a zero-padded two-digit code. Id 5 gives
                                ' 105 and the code 05. Id 12 gives 112 and the code 12.
                                CodigoLocal = (100 + CDbl(ConfiguracionLocales(Ind).IdLocal)).ToString.Substring(1, 2)
                            End If

                            ConfiguracionLocales(Ind).NombreDelLocal = Local.Attributes.GetNamedItem("Name").Value


                            Nodo = Local.SelectSingleNode("CuentaClientes")
                            If IsNothing(Nodo) Then
                                ' The default customer account is 430 plus the code, padded on the
                                ' right with zeros to Longitud. With 8 digits and Id 5 this is
                                ' 43005, padded to 43005000.
                                ConfiguracionLocales(Ind).CuentaClientes = ("430" & CodigoLocal).PadRight(Longitud, "0")
                            Else
                                ConfiguracionLocales(Ind).CuentaClientes = Nodo.Attributes.GetNamedItem("Account").Value
                            End If
                            ' This flag is read first only to decide the default generic account
                            ' below. ModoCuentaGenerica further down overwrites the same field, so
                            ' the final value comes from that element, or False when it is absent.
                            Nodo = Local.SelectSingleNode("ModoCuentaGenericaClientes")
                            If IsNothing(Nodo) Then ConfiguracionLocales(Ind).ModoCuentaGenerica = False Else ConfiguracionLocales(Ind).ModoCuentaGenerica = CBool(Nodo.Attributes.GetNamedItem("Value").Value)

                            Nodo = Local.SelectSingleNode("CuentaGenericaClientes")
                            ' With no CuentaGenericaClientes element, the generic account is the
                            ' same generated 430 account when generic mode is on, and empty
                            ' otherwise.
                            If IsNothing(Nodo) Then
                                If ConfiguracionLocales(Ind).ModoCuentaGenerica Then
                                    ConfiguracionLocales(Ind).CuentaGenerica = ("430" & CodigoLocal).PadRight(Longitud, "0")
                                Else
                                    ConfiguracionLocales(Ind).CuentaGenerica = ""
                                End If
                            Else
                                ConfiguracionLocales(Ind).CuentaGenerica = Nodo.Attributes.GetNamedItem("Account").Value
                            End If

                            Nodo = Local.SelectSingleNode("PrefijoCuentaClientes")
                            If IsNothing(Nodo) Then
                                ' The prefix default is just 430, with no code and no padding.
                                ConfiguracionLocales(Ind).PrefijoCuentaClientes = "430"
                            Else
                                ConfiguracionLocales(Ind).PrefijoCuentaClientes = Nodo.Attributes.GetNamedItem("Account").Value
                            End If
                            Nodo = Local.SelectSingleNode("CuentaDiferenciasRedondeo")
                            If IsNothing(Nodo) Then
                                ' The rounding, invitations and tips defaults follow the same
                                ' pattern with the prefixes 769, 629 and 465. With 8 digits and Id
                                ' 12, the rounding account is 76912 padded to 76912000.
                                ConfiguracionLocales(Ind).CuentaDiferenciasPorRedondeo = ("769" & CodigoLocal).PadRight(Longitud, "0")
                            Else
                                ConfiguracionLocales(Ind).CuentaDiferenciasPorRedondeo = Nodo.Attributes.GetNamedItem("Account").Value
                            End If
                            Nodo = Local.SelectSingleNode("CuentaInvitaciones")
                            If IsNothing(Nodo) Then
                                ConfiguracionLocales(Ind).CuentaInvitaciones = ("629" & CodigoLocal).PadRight(Longitud, "0")
                            Else
                                ConfiguracionLocales(Ind).CuentaInvitaciones = Nodo.Attributes.GetNamedItem("Account").Value
                            End If
                            Nodo = Local.SelectSingleNode("CuentaPropinas")
                            If IsNothing(Nodo) Then
                                ConfiguracionLocales(Ind).CuentaPropinas = ("465" & CodigoLocal).PadRight(Longitud, "0")
                            Else
                                ConfiguracionLocales(Ind).CuentaPropinas = Nodo.Attributes.GetNamedItem("Account").Value
                            End If
                            Nodo = Local.SelectSingleNode("ModoCuentaGenerica")
                            If IsNothing(Nodo) Then ConfiguracionLocales(Ind).ModoCuentaGenerica = False Else ConfiguracionLocales(Ind).ModoCuentaGenerica = CBool(Nodo.Attributes.GetNamedItem("Value").Value)
                            Nodo = Local.SelectSingleNode("RecalcularIva")
                            If IsNothing(Nodo) Then ConfiguracionLocales(Ind).RecalcularIva = False Else ConfiguracionLocales(Ind).RecalcularIva = CBool(Nodo.Attributes.GetNamedItem("Value").Value)
                            Nodo = Local.SelectSingleNode("DepartamentoProyecto")
                            If IsNothing(Nodo) Then ConfiguracionLocales(Ind).DepartamentoProyecto = "" Else ConfiguracionLocales(Ind).DepartamentoProyecto = Nodo.Attributes.GetNamedItem("Value").Value
                            Nodo = Local.SelectSingleNode("TraspasarVentas")
                            If IsNothing(Nodo) Then ConfiguracionLocales(Ind).TraspasarVentas = False Else ConfiguracionLocales(Ind).TraspasarVentas = CBool(Nodo.Attributes.GetNamedItem("Value").Value)
                            TraspasoVentas = ConfiguracionLocales(Ind).TraspasarVentas

                            ' CodigoEmpresa is an index into ConfiguracionEmpresas and defaults to
                            ' the first company. GuardaConfiguracionDeCuentas saves it back under
                            ' the same element name.
                            Nodo = Local.SelectSingleNode("CodigoEmpresa")
                            If IsNothing(Nodo) Then
                                ConfiguracionLocales(Ind).IndiceEmpresa = 0
                            Else
                                ConfiguracionLocales(Ind).IndiceEmpresa = CInt(Nodo.Attributes.GetNamedItem("Value").Value)
                            End If

                            ' Tickets are grouped unless an AgruparTickets element says otherwise.
                            Nodo = Local.SelectSingleNode("AgruparTickets")
                            If IsNothing(Nodo) Then
                                ConfiguracionLocales(Ind).TicketsAgrupados = True
                            Else
                                ConfiguracionLocales(Ind).TicketsAgrupados = CBool(Nodo.Attributes.GetNamedItem("Value").Value)
                            End If

                            Nodo = Local.SelectSingleNode("BasicInvoice")
                            If IsNothing(Nodo) Then
                                ' Series prefixes are padded shorter than account numbers. With 8
                                ' digits and Id 5, BasicInvoice gets 70005 padded to 7 characters,
                                ' giving 7000500. StandardInvoice gets 70005 padded to 6, giving
                                ' 700050. Both refund types use 708, also padded to Longitud-2.
                                ConfiguracionLocales(Ind).Series(0).Prefix = ("700" & CodigoLocal).PadRight(Longitud - 1, "0")
                            Else
                                ConfiguracionLocales(Ind).Series(0).Prefix = Nodo.Attributes.GetNamedItem("Prefix").Value
                            End If

                            Nodo = Local.SelectSingleNode("StandardInvoice")
                            If IsNothing(Nodo) Then
                                ConfiguracionLocales(Ind).Series(1).Prefix = ("700" & CodigoLocal).PadRight(Longitud - 2, "0")
                            Else
                                ConfiguracionLocales(Ind).Series(1).Prefix = Nodo.Attributes.GetNamedItem("Prefix").Value
                            End If

                            Nodo = Local.SelectSingleNode("BasicRefund")
                            If IsNothing(Nodo) Then
                                ConfiguracionLocales(Ind).Series(2).Prefix = ("708" & CodigoLocal).PadRight(Longitud - 2, "0")
                            Else
                                ConfiguracionLocales(Ind).Series(2).Prefix = Nodo.Attributes.GetNamedItem("Prefix").Value
                            End If

                            Nodo = Local.SelectSingleNode("StandardRefund")
                            If IsNothing(Nodo) Then
                                ConfiguracionLocales(Ind).Series(3).Prefix = ("708" & CodigoLocal).PadRight(Longitud - 2, "0")
                            Else
                                ConfiguracionLocales(Ind).Series(3).Prefix = Nodo.Attributes.GetNamedItem("Prefix").Value
                            End If


                            ' A Vat element is applied only when its Id equals the entry at the
                            ' current position Pos, and Pos moves on only after a match. The
                            ' file's Vat elements must therefore follow the order of CuentasDeIva
                            ' with none missing in between; for example, elements with Ids 1 then
                            ' 2 fill positions 0 and 1.
                            NodoCuentas = Local.SelectNodes("Vats/Vat")

                            Pos = 0
                            If NodoCuentas.Count <> 0 Then
                                For Each Cuenta In NodoCuentas
                                    If ConfiguracionLocales(Ind).CuentasDeIva(Pos).Id = CDbl(Cuenta.Attributes.GetNamedItem("Id").Value) Then
                                        ConfiguracionLocales(Ind).CuentasDeIva(Pos).Account = Cuenta.Attributes.GetNamedItem("Account").Value
                                        Pos = Pos + 1
                                    End If
                                Next
                            Else
                                ' Without Vat elements, the workplace's VAT list is replaced by
                                ' the global list, and NumeroDeCuentasDeIva becomes that list's
                                ' length, which is N+1 for N rates in the export.
                                ConfiguracionLocales(Ind).CuentasDeIva = ConfiguracionIvas
                                ConfiguracionLocales(Ind).NumeroDeCuentasDeIva = ConfiguracionIvas.Length
                            End If

                            ' payment method
                            NodoCuentas = Local.SelectNodes("PaymentMethods/PaymentMethod")

                            ' Payment-method accounts use the same positional matching, beginning
                            ' at the built-in cash entry in slot 0, so the file's first
                            ' PaymentMethod must carry that entry's Id.
                            Pos = 0
                            If NodoCuentas.Count <> 0 Then
                                For Each Cuenta In NodoCuentas
                                    If ConfiguracionLocales(Ind).PaymentMethod(Pos).Id = CDbl(Cuenta.Attributes.GetNamedItem("Id").Value) Then
                                        ConfiguracionLocales(Ind).PaymentMethod(Pos).Account = Cuenta.Attributes.GetNamedItem("Account").Value
                                        Pos = Pos + 1
                                    End If
                                Next
                            Else
                                ConfiguracionLocales(Ind).PaymentMethod = ConfiguracionFormasDePago
                                ' Último índice, como en XmlDatosGenerales: los bucles llegan hasta él.
                                ConfiguracionLocales(Ind).CountPaymentMethod = ConfiguracionFormasDePago.Length - 1
                            End If
                            ' pos
                            NodoCuentas = Local.SelectNodes("Poss/Pos")
                            ' Terminal suffixes use the same positional matching against the
                            ' trimmed Tpvs array.
                            Pos = 0
                            If NodoCuentas.Count <> 0 Then
                                For Each Cuenta In NodoCuentas
                                    If ConfiguracionLocales(Ind).Tpvs(Pos).Id = CDbl(Cuenta.Attributes.GetNamedItem("Id").Value) Then
                                        ConfiguracionLocales(Ind).Tpvs(Pos).Suffix = Cuenta.Attributes.GetNamedItem("Suffix").Value

                                        Pos = Pos + 1
                                    End If
                                Next
                            Else
                                ' With no Pos elements, each terminal with a non-zero Id gets its
                                ' Id left-padded with zeros to two characters as its suffix. Id 3
                                ' gives 03, and Id 12 stays 12.
                                For j As Integer = 0 To ConfiguracionLocales(Ind).NumeroDeTpvs - 1
                                    If ConfiguracionLocales(Ind).Tpvs(j).Id <> 0 Then ConfiguracionLocales(Ind).Tpvs(j).Suffix = ConfiguracionLocales(Ind).Tpvs(j).Id.ToString.PadLeft(2, "0")
                                Next
                            End If

                        End If
                    Next
                End If
            Next

            ' Almacenes 
            NodoAlmacen = Xml.SelectNodes("//Almacenes/Almacen")

            ' Warehouses are matched by numeric Id against the first NumeroDeAlmacenes entries
            ' only, that is, the warehouses XmlDatosGenerales kept.
            For Each Almacen In NodoAlmacen

                If Almacen.Attributes.GetNamedItem("Id").Value <> "" Then

                    Id = CInt(Almacen.Attributes.GetNamedItem("Id").Value)

                    For Ind = 0 To NumeroDeAlmacenes - 1

                        If CDbl(ConfiguracionAlmacenes(Ind).IdAlmacen) = Id Then

                            ''''''''''''''''''''''''''''''''''''''''' Obtiene longitud para el parámetro CodigoAlmacen'''''''''''''''''''''''''''''''''''''''''''''''''''

                            Dim indiceEmpresa As Integer = ConfiguracionAlmacenes(Ind).IndiceEmpresa
                            ' Longitud and the two-digit code are derived exactly as for
                            ' workplaces, from the company index the warehouse has before this
                            ' element is read.
                            Longitud = ConfiguracionEmpresas(indiceEmpresa).DigitosPlanContable
                            If Longitud <= 0 Then Longitud = 8
                            Dim CodigoAlmacen As String
                            If Longitud < 8 Then
                                CodigoAlmacen = ConfiguracionAlmacenes(Ind).IdAlmacen
                            Else
                                CodigoAlmacen = (100 + CDbl(ConfiguracionAlmacenes(Ind).IdAlmacen)).ToString.Substring(1, 2)

                            End If
                            '''''''''''''''''''''''''''''''''

                            ConfiguracionAlmacenes(Ind).NombreDelAlmacen = Almacen.Attributes.GetNamedItem("Name").Value
                            Nodo = Almacen.SelectSingleNode("CuentaGenericaProveedores")
                            If IsNothing(Nodo) Then
                                ' The default generic supplier account depends on
                                ' ModoCuentaGenericaProveedores as it stands before
                                ' ModoCuentaProveedores is read further down. When that flag is
                                ' on, it is 400 plus the code, padded: 8 digits and Id 3 give
                                ' 40003000.
                                If ConfiguracionAlmacenes(Ind).ModoCuentaGenericaProveedores Then ConfiguracionAlmacenes(Ind).CuentaGenericaProveedores = ("400" & CodigoAlmacen).PadRight(Longitud, "0") Else ConfiguracionAlmacenes(Ind).CuentaGenericaProveedores = ""
                            Else
                                ConfiguracionAlmacenes(Ind).CuentaGenericaProveedores = Nodo.Attributes.GetNamedItem("Account").Value
                            End If

                            Nodo = Almacen.SelectSingleNode("PrefijoCuentaProveedores")
                            If IsNothing(Nodo) Then
                                ConfiguracionAlmacenes(Ind).PrefijoCuentaProveedores = "400"
                            Else
                                ConfiguracionAlmacenes(Ind).PrefijoCuentaProveedores = Nodo.Attributes.GetNamedItem("Account").Value
                            End If

                            Nodo = Almacen.SelectSingleNode("CuentaDiferenciasRedondeo")
                            If IsNothing(Nodo) Then
                                ' The default rounding account is 669 plus the code, padded to
                                ' Longitud. With 8 digits and Id 3 this gives 66903000.
                                ConfiguracionAlmacenes(Ind).CuentaDiferenciasPorRedondeo = ("669" & CodigoAlmacen).PadRight(Longitud, "0")
                            Else
                                ConfiguracionAlmacenes(Ind).CuentaDiferenciasPorRedondeo = Nodo.Attributes.GetNamedItem("Account").Value
                            End If

                            Nodo = Almacen.SelectSingleNode("ModoCuentaProveedores")
                            If IsNothing(Nodo) Then ConfiguracionAlmacenes(Ind).ModoCuentaGenericaProveedores = False Else ConfiguracionAlmacenes(Ind).ModoCuentaGenericaProveedores = CBool(Nodo.Attributes.GetNamedItem("Value").Value)

                            Nodo = Almacen.SelectSingleNode("RecalcularIva")
                            If IsNothing(Nodo) Then ConfiguracionAlmacenes(Ind).RecalcularIva = False Else ConfiguracionAlmacenes(Ind).RecalcularIva = CBool(Nodo.Attributes.GetNamedItem("Value").Value)

                            Nodo = Almacen.SelectSingleNode("DepartamentoProyecto")
                            If IsNothing(Nodo) Then ConfiguracionAlmacenes(Ind).DepartamentoProyecto = "" Else ConfiguracionAlmacenes(Ind).DepartamentoProyecto = Nodo.Attributes.GetNamedItem("Value").Value

                            Nodo = Almacen.SelectSingleNode("TraspasarCompras")
                            If IsNothing(Nodo) Then ConfiguracionAlmacenes(Ind).TraspasarCompras = False Else ConfiguracionAlmacenes(Ind).TraspasarCompras = CBool(Nodo.Attributes.GetNamedItem("Value").Value)

                            Nodo = Almacen.SelectSingleNode("CodigoEmpresa")
                            If IsNothing(Nodo) Then
                                ConfiguracionAlmacenes(Ind).IndiceEmpresa = 0
                            Else
                                ConfiguracionAlmacenes(Ind).IndiceEmpresa = CInt(Nodo.Attributes.GetNamedItem("Value").Value)
                            End If

                            TraspasoCompras = ConfiguracionAlmacenes(Ind).TraspasarCompras

                            ' PurchaseInvoice has no default. When the element is missing, Nodo is
                            ' Nothing, the attribute access throws, and the function returns
                            ' False.
                            Nodo = Almacen.SelectSingleNode("PurchaseInvoice")
                            ConfiguracionAlmacenes(Ind).CuentaCompras = Nodo.Attributes.GetNamedItem("Account").Value
                            ' NodoAlmacen is reused for the warehouse's Vat list and then its
                            ' payment list. The outer For Each already holds an enumerator over
                            ' the original list, so reassigning the variable does not change which
                            ' warehouses are visited.
                            NodoAlmacen = Almacen.SelectNodes("Vats/Vat")

                            Pos = 0
                            If NodoAlmacen.Count <> 0 Then
                                For Each Cuenta In NodoAlmacen
                                    If ConfiguracionAlmacenes(Ind).CuentasDeIva(Pos).Id = CDbl(Cuenta.Attributes.GetNamedItem("Id").Value) Then
                                        ConfiguracionAlmacenes(Ind).CuentasDeIva(Pos).AccountForPurchase = Cuenta.Attributes.GetNamedItem("AccountPurchase").Value
                                        Pos = Pos + 1
                                    End If
                                Next
                            Else
                                ConfiguracionAlmacenes(Ind).CuentasDeIva = ConfiguracionIvas
                                ' Without Vat elements, the warehouse takes the global VAT list,
                                ' and its count becomes the last index: N for N rates in the
                                ' export.
                                ConfiguracionAlmacenes(Ind).NumeroDeCuentasDeIva = ConfiguracionIvas.Length - 1
                            End If

                            ' *************************formas de pago
                            NodoAlmacen = Almacen.SelectNodes("PaymentMethods/PaymentMethod")

                            Pos = 0
                            If NodoAlmacen.Count <> 0 Then
                                For Each Cuenta In NodoAlmacen
                                    ' Payment-method purchase accounts are matched by the same
                                    ' positional rule, starting at the cash entry in slot 0.
                                    If ConfiguracionAlmacenes(Ind).FormasDePago(Pos).Id = CDbl(Cuenta.Attributes.GetNamedItem("Id").Value) Then
                                        ConfiguracionAlmacenes(Ind).FormasDePago(Pos).AccountForPurchase = Cuenta.Attributes.GetNamedItem("AccountPurchase").Value
                                        Pos = Pos + 1
                                    End If
                                Next
                            Else
                                ConfiguracionAlmacenes(Ind).FormasDePago = ConfiguracionFormasDePago
                                ConfiguracionAlmacenes(Ind).NumeroDeFormasDePago = ConfiguracionFormasDePago.Length - 1
                            End If

                        End If

                    Next

                End If


            Next



        Catch ex As Exception
            Errores_Log(ex.ToString)
            Return False
        End Try

        Return True

    End Function

    ''' <summary>
    ''' Writes the accounts file that LeeConfiguracionDeCuentas reads: a Cuentas root with a Locales
    ''' section and an Almacenes section, and one child element per setting with an Account or Value
    ''' attribute. Boolean and numeric fields become attribute text through VB's implicit
    ''' conversion, so flags come out as True or False, which CBool reads back. XmlWriter.Create
    ''' replaces any existing file. Returns True after Close, or False after a logged exception.
    ''' </summary>
    Function GuardaConfiguracionDeCuentas(Fichero As String) As Boolean

        Dim Settings As New XmlWriterSettings
        Settings.Indent = True
        Settings.IndentChars = ("  ")
        Settings.Encoding = System.Text.Encoding.UTF8

        Try

            Dim Xml As XmlWriter = XmlWriter.Create(Fichero, Settings)

            Xml.WriteStartDocument()

            Xml.WriteStartElement("Cuentas")

            '*********************************************************************
            '* Locales
            '*********************************************************************

            Xml.WriteStartElement("Locales")

            ' Every workplace up to NumeroDeLocales is written, whether or not the accounts file
            ' previously listed it.
            For i As Integer = 0 To NumeroDeLocales - 1

                Xml.WriteStartElement("Local")
                Xml.WriteAttributeString("Id", ConfiguracionLocales(i).IdLocal)
                Xml.WriteAttributeString("Name", ConfiguracionLocales(i).NombreDelLocal)

                Xml.WriteStartElement("CuentaClientes")
                Xml.WriteAttributeString("Account", ConfiguracionLocales(i).CuentaClientes)
                Xml.WriteEndElement()

                Xml.WriteStartElement("CuentaGenericaClientes")
                Xml.WriteAttributeString("Account", ConfiguracionLocales(i).CuentaGenerica)
                Xml.WriteEndElement()

                Xml.WriteStartElement("ModoCuentaGenericaClientes")
                ' ModoCuentaGenericaClientes here and ModoCuentaGenerica below are written from
                ' the same field, so both elements always carry the same value.
                Xml.WriteAttributeString("Value", ConfiguracionLocales(i).ModoCuentaGenerica)
                Xml.WriteEndElement()

                Xml.WriteStartElement("PrefijoCuentaClientes")
                Xml.WriteAttributeString("Account", ConfiguracionLocales(i).PrefijoCuentaClientes)
                Xml.WriteEndElement()

                Xml.WriteStartElement("CuentaDiferenciasRedondeo")
                Xml.WriteAttributeString("Account", ConfiguracionLocales(i).CuentaDiferenciasPorRedondeo)
                Xml.WriteEndElement()

                Xml.WriteStartElement("CuentaInvitaciones")
                Xml.WriteAttributeString("Account", ConfiguracionLocales(i).CuentaInvitaciones)
                Xml.WriteEndElement()

                Xml.WriteStartElement("CuentaPropinas")
                Xml.WriteAttributeString("Account", ConfiguracionLocales(i).CuentaPropinas)
                Xml.WriteEndElement()

                Xml.WriteStartElement("BasicInvoice")
                Xml.WriteAttributeString("Prefix", ConfiguracionLocales(i).Series(0).Prefix)
                ' Name is written with each series but is not read back; the reader takes only
                ' Prefix. Only series 0 to 3 are saved, and the cash-closure series at position 4
                ' is not written.
                Xml.WriteAttributeString("Name", ConfiguracionLocales(i).Series(0).Name)
                Xml.WriteEndElement()

                Xml.WriteStartElement("StandardInvoice")
                Xml.WriteAttributeString("Prefix", ConfiguracionLocales(i).Series(1).Prefix)
                Xml.WriteAttributeString("Name", ConfiguracionLocales(i).Series(1).Name)
                Xml.WriteEndElement()

                Xml.WriteStartElement("BasicRefund")
                Xml.WriteAttributeString("Prefix", ConfiguracionLocales(i).Series(2).Prefix)
                Xml.WriteAttributeString("Name", ConfiguracionLocales(i).Series(2).Name)
                Xml.WriteEndElement()

                Xml.WriteStartElement("StandardRefund")
                Xml.WriteAttributeString("Prefix", ConfiguracionLocales(i).Series(3).Prefix)
                Xml.WriteAttributeString("Name", ConfiguracionLocales(i).Series(3).Name)
                Xml.WriteEndElement()

                Xml.WriteStartElement("ModoCuentaGenerica")
                Xml.WriteAttributeString("Value", ConfiguracionLocales(i).ModoCuentaGenerica)
                Xml.WriteEndElement()

                Xml.WriteStartElement("RecalcularIva")
                Xml.WriteAttributeString("Value", ConfiguracionLocales(i).RecalcularIva)
                Xml.WriteEndElement()

                Xml.WriteStartElement("DepartamentoProyecto")
                Xml.WriteAttributeString("Value", ConfiguracionLocales(i).DepartamentoProyecto)
                Xml.WriteEndElement()

                Xml.WriteStartElement("TraspasarVentas")
                Xml.WriteAttributeString("Value", ConfiguracionLocales(i).TraspasarVentas)
                Xml.WriteEndElement()

                Xml.WriteStartElement("CodigoEmpresa")
                Xml.WriteAttributeString("Value", ConfiguracionLocales(i).IndiceEmpresa)
                Xml.WriteEndElement()

                Xml.WriteStartElement("AgruparTickets")
                Xml.WriteAttributeString("Value", ConfiguracionLocales(i).TicketsAgrupados)
                Xml.WriteEndElement()

                Xml.WriteStartElement("Vats")

                ' Writes VAT entries up to NumeroDeCuentasDeIva-1 and stops early at the first
                ' entry whose Id is 0.
                For ii As Integer = 0 To ConfiguracionLocales(i).NumeroDeCuentasDeIva - 1

                    If ConfiguracionLocales(i).CuentasDeIva(ii).Id = 0 Then Exit For
                    Xml.WriteStartElement("Vat")
                    Xml.WriteAttributeString("Id", ConfiguracionLocales(i).CuentasDeIva(ii).Id)
                    Xml.WriteAttributeString("Name", ConfiguracionLocales(i).CuentasDeIva(ii).Name)
                    Xml.WriteAttributeString("Type", ConfiguracionLocales(i).CuentasDeIva(ii).Type)
                    Xml.WriteAttributeString("Account", ConfiguracionLocales(i).CuentasDeIva(ii).Account)
                    Xml.WriteEndElement()


                Next


                Xml.WriteEndElement()

                Xml.WriteStartElement("PaymentMethods")

                ' The bound is inclusive because CountPaymentMethod holds the last index: N for
                ' N+1 slots, cash included. The loop likewise stops at the first entry whose Id is
                ' 0.
                For jj As Integer = 0 To ConfiguracionLocales(i).CountPaymentMethod

                    If ConfiguracionLocales(i).PaymentMethod(jj).Id = 0 Then Exit For
                    Xml.WriteStartElement("PaymentMethod")
                    Xml.WriteAttributeString("Id", ConfiguracionLocales(i).PaymentMethod(jj).Id)

                    Xml.WriteAttributeString("Name", ConfiguracionLocales(i).PaymentMethod(jj).Name)
                    Xml.WriteAttributeString("Type", ConfiguracionLocales(i).PaymentMethod(jj).Type)
                    Xml.WriteAttributeString("Account", ConfiguracionLocales(i).PaymentMethod(jj).Account)

                    Xml.WriteEndElement()


                Next
                Xml.WriteEndElement()
                Xml.WriteStartElement("Poss")

                ' Terminals are written up to NumeroDeTpvs-1, the last index of the trimmed array.
                For jj As Integer = 0 To ConfiguracionLocales(i).NumeroDeTpvs - 1

                    If ConfiguracionLocales(i).Tpvs(jj).Id = 0 Then Exit For
                    Xml.WriteStartElement("Pos")
                    Xml.WriteAttributeString("Id", ConfiguracionLocales(i).Tpvs(jj).Id)
                    Xml.WriteAttributeString("Name", ConfiguracionLocales(i).Tpvs(jj).Name)
                    Xml.WriteAttributeString("Suffix", ConfiguracionLocales(i).Tpvs(jj).Suffix)
                    Xml.WriteEndElement()

                Next
                Xml.WriteEndElement()

                Xml.WriteEndElement()


            Next

            Xml.WriteEndElement() '  Locales

            '*********************************************************************
            '* Almacenes
            '*********************************************************************

            Xml.WriteStartElement("Almacenes")

            ' Only the first NumeroDeAlmacenes warehouses are written, which are those
            ' XmlDatosGenerales kept.
            For i As Integer = 0 To NumeroDeAlmacenes - 1

                Xml.WriteStartElement("Almacen")
                Xml.WriteAttributeString("Id", ConfiguracionAlmacenes(i).IdAlmacen)
                Xml.WriteAttributeString("Name", ConfiguracionAlmacenes(i).NombreDelAlmacen)

                Xml.WriteStartElement("CuentaGenericaProveedores")
                Xml.WriteAttributeString("Account", ConfiguracionAlmacenes(i).CuentaGenericaProveedores)
                Xml.WriteEndElement()

                Xml.WriteStartElement("PrefijoCuentaProveedores")
                Xml.WriteAttributeString("Account", ConfiguracionAlmacenes(i).PrefijoCuentaProveedores)
                Xml.WriteEndElement()

                Xml.WriteStartElement("CuentaDiferenciasRedondeo")
                Xml.WriteAttributeString("Account", ConfiguracionAlmacenes(i).CuentaDiferenciasPorRedondeo)
                Xml.WriteEndElement()

                Xml.WriteStartElement("PurchaseInvoice")
                Xml.WriteAttributeString("Account", ConfiguracionAlmacenes(i).CuentaCompras)
                Xml.WriteEndElement()

                Xml.WriteStartElement("RecalcularIva")
                Xml.WriteAttributeString("Value", ConfiguracionAlmacenes(i).RecalcularIva)
                Xml.WriteEndElement()

                Xml.WriteStartElement("DepartamentoProyecto")
                Xml.WriteAttributeString("Value", ConfiguracionAlmacenes(i).DepartamentoProyecto)
                Xml.WriteEndElement()

                Xml.WriteStartElement("ModoCuentaProveedores")
                Xml.WriteAttributeString("Value", ConfiguracionAlmacenes(i).ModoCuentaGenericaProveedores)
                Xml.WriteEndElement()

                Xml.WriteStartElement("TraspasarCompras")
                Xml.WriteAttributeString("Value", ConfiguracionAlmacenes(i).TraspasarCompras)
                Xml.WriteEndElement()

                Xml.WriteStartElement("CodigoEmpresa")
                Xml.WriteAttributeString("Value", ConfiguracionAlmacenes(i).IndiceEmpresa)
                Xml.WriteEndElement()

                Xml.WriteStartElement("Vats")

                For ii As Integer = 0 To ConfiguracionAlmacenes(i).NumeroDeCuentasDeIva - 1

                    If ConfiguracionAlmacenes(i).CuentasDeIva(ii).Id = 0 Then Exit For
                    Xml.WriteStartElement("Vat")
                    Xml.WriteAttributeString("Id", ConfiguracionAlmacenes(i).CuentasDeIva(ii).Id)
                    Xml.WriteAttributeString("Name", ConfiguracionAlmacenes(i).CuentasDeIva(ii).Name)
                    Xml.WriteAttributeString("Type", ConfiguracionAlmacenes(i).CuentasDeIva(ii).Type)
                    Xml.WriteAttributeString("AccountPurchase", ConfiguracionAlmacenes(i).CuentasDeIva(ii).AccountForPurchase)
                    Xml.WriteEndElement()


                Next

                Xml.WriteEndElement()

                Xml.WriteStartElement("PaymentMethods")

                ' This loop is bounded inclusively by the global NumeroDeFormasDePago, not by the
                ' warehouse's own count. The Id check ends it at the first entry whose Id is 0.
                For ii As Integer = 0 To NumeroDeFormasDePago

                    If ConfiguracionAlmacenes(i).FormasDePago(ii).Id = 0 Then Exit For
                    Xml.WriteStartElement("PaymentMethod")
                    Xml.WriteAttributeString("Id", ConfiguracionAlmacenes(i).FormasDePago(ii).Id)
                    Xml.WriteAttributeString("Name", ConfiguracionAlmacenes(i).FormasDePago(ii).Name)
                    Xml.WriteAttributeString("Type", ConfiguracionAlmacenes(i).FormasDePago(ii).Type)
                    Xml.WriteAttributeString("AccountPurchase", ConfiguracionAlmacenes(i).FormasDePago(ii).AccountForPurchase)
                    Xml.WriteEndElement()


                Next

                Xml.WriteEndElement()

                Xml.WriteEndElement()


            Next

            Xml.WriteEndElement()  ' Almacenes
            Xml.WriteEndElement()  ' Cuentas

            Xml.Flush()
            Xml.Close()

            Return True
            '*********************************************************************
        Catch ex As Exception
            Errores_Log(ex.ToString)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Writes the general config file that LeeConfiguracion reads: one /Config child per setting
    ''' with a Value attribute, plus an Empresas section with one Empresa for each company up to
    ''' NumeroDeEmpresas. Enum settings are written as integers, and dates and booleans go through
    ''' VB's implicit string conversion, matching the CByte, CInt, CDate and CBool calls on the read
    ''' side. XmlWriter.Create replaces any existing file.
    ''' </summary>
    Function GuardaConfiguracion(Fichero As String) As Boolean

        Dim Xml As XmlWriter
        Dim i As Integer
        Dim Settings As New XmlWriterSettings
        Settings.Indent = True
        Settings.IndentChars = ("  ")
        Settings.Encoding = System.Text.Encoding.UTF8
        Try

            Xml = XmlWriter.Create(Fichero, Settings)

            Xml.WriteStartDocument()

            Xml.WriteStartElement("Config")

            '*********************************************************************
            Xml.WriteStartElement("RutaAis")
            Xml.WriteAttributeString("Value", MySettings.RutaAis)
            Xml.WriteEndElement()

            Xml.WriteStartElement("VersionAgora")
            ' Passing the enum where text is expected yields its numeric value, which
            ' LeeConfiguracion reads back with CByte. Periodicidad and Agrupacion are written the
            ' same way.
            Xml.WriteAttributeString("Value", MySettings.VersionAgora)
            Xml.WriteEndElement()

            Xml.WriteStartElement("AplicacionContable")
            Xml.WriteAttributeString("Value", CInt(MySettings.AplicacionContable))
            Xml.WriteEndElement()

            Xml.WriteStartElement("Periodicidad")
            Xml.WriteAttributeString("Value", MySettings.Periodicidad)
            Xml.WriteEndElement()

            Xml.WriteStartElement("Agrupacion")
            Xml.WriteAttributeString("Value", MySettings.Agrupacion)
            Xml.WriteEndElement()

            Xml.WriteStartElement("CarpetaDeTrabajo")
            Xml.WriteAttributeString("Value", MySettings.CarpetaDeTrabajo)
            Xml.WriteEndElement()

            Xml.WriteStartElement("Usuario")
            Xml.WriteAttributeString("Value", MySettings.Usuario)
            Xml.WriteEndElement()

            Xml.WriteStartElement("Password")
            ' An empty password is replaced by six spaces before encrypting. The change is made to
            ' MySettings itself, so after saving, the in-memory password is no longer empty.
            If MySettings.Contraseña = "" Then MySettings.Contraseña = "      "
            Xml.WriteAttributeString("Value", Encrypt(MySettings.Contraseña, "CLAVE_DE_CIFRADO"))
            Xml.WriteEndElement()

            Xml.WriteStartElement("Servidor")
            Xml.WriteAttributeString("Value", MySettings.Servidor)
            Xml.WriteEndElement()

            Xml.WriteStartElement("Puerto")
            Xml.WriteAttributeString("Value", MySettings.Puerto)
            Xml.WriteEndElement()

            Xml.WriteStartElement("Correo")
            Xml.WriteAttributeString("Value", MySettings.Correo)
            Xml.WriteEndElement()

            Xml.WriteStartElement("CuentaEnvio")
            Xml.WriteAttributeString("Value", MySettings.CuentaEnvio)
            Xml.WriteEndElement()

            Xml.WriteStartElement("Asunto")
            Xml.WriteAttributeString("Value", MySettings.Asunto)
            Xml.WriteEndElement()

            Xml.WriteStartElement("Mensaje")
            Xml.WriteAttributeString("Value", MySettings.Mensaje)
            Xml.WriteEndElement()

            Xml.WriteStartElement("SSL")
            Xml.WriteAttributeString("Value", MySettings.SSL)
            Xml.WriteEndElement()

            Xml.WriteStartElement("UltimaFechaTraspasada")
            ' Dates are written through VB's implicit Date-to-String conversion, so the text
            ' follows the current culture. LeeConfiguracion parses it back with CDate.
            Xml.WriteAttributeString("Value", MySettings.UltimaFechaTraspasada)
            Xml.WriteEndElement()

            Xml.WriteStartElement("UltimaEjecucion")
            Xml.WriteAttributeString("Value", MySettings.UltimaEjecucion)
            Xml.WriteEndElement()

            Xml.WriteStartElement("HoraEnvio")
            Xml.WriteAttributeString("Value", MySettings.HoraEnvio)
            Xml.WriteEndElement()

            Xml.WriteStartElement("Modo")
            Xml.WriteAttributeString("Value", CInt(MySettings.ModoSociedad))
            Xml.WriteEndElement()

            Xml.WriteStartElement("CodigoEmpresaUnico")
            Xml.WriteAttributeString("Value", MySettings.CodigoEmpresaUnico)
            Xml.WriteEndElement()

            Xml.WriteStartElement("TipoInstalacion")
            ' Only Hub is written by name. Every other installation type is saved as Standalone,
            ' which is also how LeeConfiguracion treats any value other than Hub.
            If MySettings.TipoInstalacion = InstalacionTipo.Hub Then Xml.WriteAttributeString("Value", "Hub") Else Xml.WriteAttributeString("Value", "Standalone")
            Xml.WriteEndElement()

            ' Guarda Sección Empresas
            Xml.WriteStartElement("Empresas")

            ' Companies are written in array order. Each company's position, and so the index that
            ' CodigoEmpresa values in the accounts file refer to, survives a save and reload.
            For i = 0 To NumeroDeEmpresas - 1
                Xml.WriteStartElement("Empresa")
                Xml.WriteAttributeString("Id", ConfiguracionEmpresas(i).IdEmpresa)
                Xml.WriteAttributeString("Name", ConfiguracionEmpresas(i).NombreDeLaEmpresa)

                Xml.WriteStartElement("DigitosPlanContable")
                Xml.WriteAttributeString("Value", ConfiguracionEmpresas(i).DigitosPlanContable)
                Xml.WriteEndElement()

                Xml.WriteStartElement("DepartamentoProyecto")
                Xml.WriteAttributeString("Value", ConfiguracionEmpresas(i).DepartamentoProyecto)
                Xml.WriteEndElement()


                Xml.WriteStartElement("TratamientoImpuesto")
                ' TratamientoImpuesto is written as CInt of the enum, and LeeConfiguracion reads
                ' it back with CInt.
                Xml.WriteAttributeString("Value", CInt(ConfiguracionEmpresas(i).TratamientoImpuesto))
                Xml.WriteEndElement()

                Xml.WriteStartElement("LibroDeIva")
                Xml.WriteAttributeString("Value", ConfiguracionEmpresas(i).LibroDeIva)
                Xml.WriteEndElement()

                Xml.WriteStartElement("UltimoRegistroIvaRepercutido")
                Xml.WriteAttributeString("Value", ConfiguracionEmpresas(i).UltimoNumeroRegistroIvaRepercutido)
                Xml.WriteEndElement()

                Xml.WriteStartElement("UltimoRegistroIvaSoportado")
                Xml.WriteAttributeString("Value", ConfiguracionEmpresas(i).UltimoNumeroRegistroIvaSoportado)
                Xml.WriteEndElement()

                Xml.WriteStartElement("TraspasarVentas")
                Xml.WriteAttributeString("Value", ConfiguracionEmpresas(i).TraspasarVentas)
                Xml.WriteEndElement()

                Xml.WriteStartElement("TraspasarCompras")
                Xml.WriteAttributeString("Value", ConfiguracionEmpresas(i).TraspasarCompras)
                Xml.WriteEndElement()

                Xml.WriteEndElement() ' /Empresa
            Next i

            Xml.WriteEndElement() ' /Empresas

            '**********************************************************************
            Xml.WriteEndElement() ' /Config

            Xml.Flush()
            Xml.Close()

            Return True


        Catch ex As Exception
            Errores_Log(ex.ToString)
            Return False
        End Try

    End Function

End Module

' Pruebas de los diálogos de empresas, locales y almacenes y de la configuración de cuentas (Garnonor.accounts.xml).
' Los formularios necesitan una pantalla (DISPLAY) bajo Mono.
<Collection("Global")>
Public Class DialogosTests

    ' Exportación maestra de ejemplo: efectivo incorporado más "Tarjeta" (válida para compras), dos IVA,
    ' un local con un TPV y dos almacenes (más almacenes que locales).
    Private Const Maestro As String =
        "<Export><PaymentMethods><PaymentMethod Id=""2"" Name=""Tarjeta"" IncludeInBalance=""false"" IsValidForSale=""true"" IsValidForPurchase=""true""/></PaymentMethods>" &
        "<Vats><Vat Id=""1"" Name=""General"" VatRate=""0.21"" Enabled=""true""/><Vat Id=""2"" Name=""Reducido"" VatRate=""0.10"" Enabled=""true""/></Vats>" &
        "<WorkplacesSummary><WorkplaceSummary Id=""1"" Name=""Local Uno""><PosGroups><PosGroup><PointsOfSale><PointOfSale Id=""1"" Name=""TPV 1""/>" &
        "</PointsOfSale></PosGroup></PosGroups></WorkplaceSummary></WorkplacesSummary><Warehouses>" &
        "<Warehouse Id=""1"" Name=""Almacen 1""><FiscalInfo Cif=""B00000000"" UseInDocuments=""false""/></Warehouse>" &
        "<Warehouse Id=""2"" Name=""Almacen 2""><FiscalInfo Cif=""B00000000"" UseInDocuments=""false""/></Warehouse></Warehouses></Export>"

    ' Carga la exportación maestra y da a cada ajuste de locales y almacenes un valor distinto del que
    ' LeeConfiguracionDeCuentas pondría por defecto.
    Private Shared Sub Prepara()
        ' Starts from fresh settings. Each test calls Prepara first, so none of them depends on
        ' what an earlier test left in these shared globals.
        MySettings = New Configuracion
        ' Gives the company table 1000 slots (0 to 999). Only the first two are filled, and
        ' NumeroDeEmpresas says how many count.
        ReDim ConfiguracionEmpresas(999)
        ConfiguracionEmpresas(0) = New ConfiguracionEmpresa With {.IdEmpresa = "EMP", .NombreDeLaEmpresa = "Empresa SL", .DigitosPlanContable = 8,
            .LibroDeIva = 4, .UltimoNumeroRegistroIvaRepercutido = 10, .UltimoNumeroRegistroIvaSoportado = 20, .TraspasarVentas = True}
        ConfiguracionEmpresas(1) = New ConfiguracionEmpresa With {.IdEmpresa = "EMP2", .NombreDeLaEmpresa = "Otra SL", .DigitosPlanContable = 8}
        NumeroDeEmpresas = 2
        Dim fichero As String = Path.GetTempFileName()
        File.WriteAllText(fichero, Maestro)
        ' The master file is deleted right after this read. Everything XmlDatosGenerales needs
        ' from it must be taken during this call.
        Assert.True(XmlDatosGenerales(fichero))
        File.Delete(fichero)
        With ConfiguracionLocales(0)
            .CuentaClientes = "43001999" : .CuentaGenerica = "43000099" : .ModoCuentaGenerica = True : .PrefijoCuentaClientes = "431"
            .CuentaDiferenciasPorRedondeo = "76901999" : .CuentaInvitaciones = "62901999" : .CuentaPropinas = "46501999"
            .RecalcularIva = True : .DepartamentoProyecto = "001,000002" : .TraspasarVentas = True : .IndiceEmpresa = 1 : .TicketsAgrupados = False
            ' Series prefixes become "70900" to "70903": s = 0 gives "7090" & 0.
            For s = 0 To 3 : .Series(s).Prefix = "7090" & s : Next
            ' For k = 0 and 1 this gives VAT accounts "47700090"/"47700091" and payment accounts
            ' "57200090"/"57200091". Every array element has a distinct value, so a swapped or
            ' lost element shows up in Iguales.
            For k = 0 To 1 : .CuentasDeIva(k).Account = "4770009" & k : .PaymentMethod(k).Account = "5720009" & k : Next
            .Tpvs(0).Suffix = "07"
        End With
        For a = 0 To 1
            With ConfiguracionAlmacenes(a)
                ' For warehouse a = 1 the generic supplier account is "4000099" & 1 = "40000991".
                ' CuentasAlmacen_ConMasAlmacenesQueLocales expects exactly this value after the
                ' form closes.
                .CuentaGenericaProveedores = "4000099" & a : .PrefijoCuentaProveedores = "401" : .CuentaDiferenciasPorRedondeo = "6690199" & a
                .CuentaCompras = "6000099" & a : .RecalcularIva = True : .DepartamentoProyecto = "002,00000" & a
                .ModoCuentaGenericaProveedores = True : .TraspasarCompras = True : .IndiceEmpresa = 1
                ' For a = 1, k = 1 the purchase payment account is "572009" & 1 & 1 = "57200911".
                ' This is the last payment method of the second warehouse, which the round-trip
                ' test checks explicitly.
                For k = 0 To 1 : .CuentasDeIva(k).AccountForPurchase = "472009" & a & k : .FormasDePago(k).AccountForPurchase = "572009" & a & k : Next
            End With
        Next
    End Sub

    ' Compara campo a campo dos configuraciones (las tablas, elemento a elemento).
    Private Shared Sub Iguales(Of T)(esperado As T, real As T)
        ' GetFields returns only public fields. Properties of the configuration types are not
        ' compared.
        For Each campo In GetType(T).GetFields()
            Dim a As Object = campo.GetValue(esperado), b As Object = campo.GetValue(real)
            If TypeOf a Is Array Then
                ' Array fields are compared element by element as sequences. The failure then
                ' points at the differing position rather than at two distinct array references.
                Assert.Equal(CType(a, Array).Cast(Of Object)(), CType(b, Array).Cast(Of Object)())
            Else
                ' The field name is prefixed so a failure message names the field. CStr turns
                ' Nothing into "", so a Nothing field and an empty string count as equal.
                Assert.Equal(campo.Name & "=" & CStr(a), campo.Name & "=" & CStr(b))
            End If
        Next
    End Sub

    ' Pulsa un control como lo haría el usuario, o le lanza otro evento (pasa por su cláusula Handles).
    Private Shared Sub Pulsa(formulario As System.Windows.Forms.Form, nombre As String, Optional evento As String = "OnClick")
        ' Searches nested containers too and takes the first match. A wrong name throws instead of
        ' silently doing nothing.
        Dim control = formulario.Controls.Find(nombre, True)(0)
        ' Invokes the protected On<Event> method of Control, which raises the event. Handlers
        ' attached with Handles run exactly as for a real click or focus change. The method must
        ' take a single EventArgs.
        GetType(System.Windows.Forms.Control).GetMethod(evento, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(control, {EventArgs.Empty})
    End Sub

    <Fact>
    Public Sub GuardaYLeeCuentas_ConservaLocalesYAlmacenesConLaUltimaFormaDePagoDeCompras()
        Prepara()
        ' Keeps the arrays Prepara filled. The checks below compare them with whatever
        ' ConfiguracionLocales and ConfiguracionAlmacenes hold after the save and reload.
        Dim locales = ConfiguracionLocales, almacenes = ConfiguracionAlmacenes
        Dim fichero As String = Path.GetTempFileName()

        Assert.True(GuardaConfiguracionDeCuentas(fichero))
        Dim ficheroMaestro As String = Path.GetTempFileName()
        File.WriteAllText(ficheroMaestro, Maestro)
        ' The master export is read again between saving and reading the accounts.
        ' LeeConfiguracionDeCuentas therefore runs after XmlDatosGenerales, in the same order
        ' Procesa uses in the Contasol tests.
        Assert.True(XmlDatosGenerales(ficheroMaestro))
        Assert.True(LeeConfiguracionDeCuentas(fichero))

        Iguales(locales(0), ConfiguracionLocales(0))
        Iguales(almacenes(0), ConfiguracionAlmacenes(0))
        Iguales(almacenes(1), ConfiguracionAlmacenes(1))
        ' "57200911" comes from Prepara with a = 1, k = 1. It must survive even though the master
        ' has only one local and two warehouses.
        Assert.Equal("57200911", ConfiguracionAlmacenes(1).FormasDePago(1).AccountForPurchase)
        File.Delete(fichero)
        File.Delete(ficheroMaestro)
    End Sub

    <Fact>
    Public Sub DatosEmpresa_CargaYGuardaConservanElLibroDeIvaYElCodigoAlEntrarEnSuCasilla()
        Prepara()
        ' label_Salir writes this file. The test reads it back below and deletes it at the end.
        Dim fichero As String = Path.Combine(System.Windows.Forms.Application.StartupPath, "Garnonor.config.xml")
        ' La casilla del código toma su máscara al recibir el foco: "00000" para A3con, "AAAAA" para las demás.
        For Each aplicacion In {AplicacionContable.A3con, AplicacionContable.Contaplus}
            MySettings.AplicacionContable = aplicacion
            ' Reset on every pass, so the second application does not start from whatever the
            ' first pass saved.
            ConfiguracionEmpresas(0).IdEmpresa = "00012"
            Using formulario As New Global.Ixlebex.frmDatosEmpresa With {.Empresa = 0}
                formulario.Show()
                ' Raises GotFocus so the application-specific mask is applied before the text is
                ' checked.
                Pulsa(formulario, "tbCodigoEmpresa", "OnGotFocus")
                ' Antes de Salir: sin código, Salir abriría un mensaje que nadie cierra.
                Assert.Equal("00012", formulario.Controls.Find("tbCodigoEmpresa", True)(0).Text)
                Pulsa(formulario, "label_Salir")
            End Using
            Assert.Equal("00012", ConfiguracionEmpresas(0).IdEmpresa)
        Next
        ' LibroDeIva 4 was set by Prepara and must not be touched by either pass through the form.
        Assert.Equal(4, ConfiguracionEmpresas(0).LibroDeIva)

        ' Empties the in-memory companies. The values checked next can then only come from the
        ' file that label_Salir wrote.
        ReDim ConfiguracionEmpresas(999)
        Assert.True(LeeConfiguracion(fichero))
        Assert.Equal(4, ConfiguracionEmpresas(0).LibroDeIva)
        Assert.Equal(10, ConfiguracionEmpresas(0).UltimoNumeroRegistroIvaRepercutido)
        File.Delete(fichero)
    End Sub

    <Fact>
    Public Sub Aplicaciones_ElCodigoDeEmpresaSeConservaAlEntrarEnSuCasilla()
        Prepara()
        ' The single-company code lives in MySettings, not in ConfiguracionEmpresas. Here
        ' frmAplicaciones must keep it when the mask is applied.
        MySettings.CodigoEmpresaUnico = "00012"
        For Each aplicacion In {AplicacionContable.A3con, AplicacionContable.Contaplus}
            MySettings.AplicacionContable = aplicacion
            Using formulario As New Global.Ixlebex.frmAplicaciones
                formulario.Show()
                Pulsa(formulario, "tbCodigoEmpresa", "OnGotFocus")
                Assert.Equal("00012", formulario.Controls.Find("tbCodigoEmpresa", True)(0).Text)
            End Using
        Next
    End Sub

    <Fact>
    Public Sub CuentasLocal_CargaYGuardaConservanRecalcularIvaDepartamentoCuentaGenericaYTicketsIndividuales()
        Prepara()
        ' Prepara sets True. False here shows the form preserves the stored value instead of
        ' defaulting it.
        ConfiguracionLocales(0).RecalcularIva = False
        Using formulario As New Global.Ixlebex.frmCuentasLocal With {.local = 0}
            formulario.Show()
            ' Sin recalcular IVA la cuenta de diferencias por redondeo queda inactiva.
            Assert.False(formulario.Controls.Find("mtbDiferenciasRedondeo", True)(0).Enabled)
            Pulsa(formulario, "label_Salir")
        End Using
        Assert.False(ConfiguracionLocales(0).RecalcularIva)
        ' "001,000002", "43000099" and TicketsAgrupados = False are all Prepara values that the
        ' load-and-save through the form must keep unchanged.
        Assert.Equal("001,000002", ConfiguracionLocales(0).DepartamentoProyecto)
        Assert.Equal("43000099", ConfiguracionLocales(0).CuentaGenerica)
        Assert.False(ConfiguracionLocales(0).TicketsAgrupados)
    End Sub

    <Fact>
    Public Sub CuentasLocal_ReiniciarDatosVuelveATicketsAgrupados()
        Prepara()
        Using formulario As New Global.Ixlebex.frmCuentasLocal With {.local = 0}
            formulario.Show()
            ' ReiniciaDatos is called directly, without any dialog. Afterwards tickets are grouped
            ' again, although Prepara set False.
            formulario.ReiniciaDatos()
            Pulsa(formulario, "label_Salir")
        End Using
        Assert.True(ConfiguracionLocales(0).TicketsAgrupados)
    End Sub

    <Fact>
    Public Sub CuentasAlmacen_ConMasAlmacenesQueLocales_MuestraYGuardaLaUltimaFormaDePago()
        Prepara()
        ' Warehouse index 1 exists while the master has only one local. This is the
        ' more-warehouses-than-locals case.
        Using formulario As New Global.Ixlebex.frmCuentasAlmacen With {.Almacen = 1}
            formulario.Show()
            Dim rejilla = CType(formulario.Controls.Find("dgvModosDePagoCompras", True)(0), System.Windows.Forms.DataGridView)
            ' "Efectivo" is the built-in cash method and "Tarjeta" comes from the master. A
            ' missing last row would mean the grid was sized by the number of locals.
            Assert.Equal({"Efectivo", "Tarjeta"}, rejilla.Rows.Cast(Of System.Windows.Forms.DataGridViewRow).Select(Function(f) CStr(f.Cells("NombreFormaPagoCompra").Value)))
            rejilla.Rows(1).Cells("CuentaFormaPagoCompra").Value = "57200777"
            Pulsa(formulario, "label_Salir")
        End Using
        Assert.Equal("57200777", ConfiguracionAlmacenes(1).FormasDePago(1).AccountForPurchase)
        ' IndiceEmpresa 1 and the generic account are Prepara values. Saving the grid edit must
        ' leave them as they were.
        Assert.Equal(1, ConfiguracionAlmacenes(1).IndiceEmpresa)
        Assert.Equal("40000991", ConfiguracionAlmacenes(1).CuentaGenericaProveedores)
    End Sub

    ' Un local y un almacén guardados sin formas de pago toman la lista general: el fichero se vuelve
    ' a guardar con todas y el almacén las muestra todas.
    <Fact>
    Public Sub GuardaCuentas_LocalYAlmacenSinFormasDePago_SeGuardanYSeMuestranTodas()
        Prepara()
        Dim fichero As String = Path.GetTempFileName()
        ' Neither the local nor the warehouse lists any payment methods. The test checks that
        ' reading fills them from the general list.
        File.WriteAllText(fichero, "<Cuentas><Locales><Local Id=""1"" Name=""Local Uno""/></Locales><Almacenes>" &
            "<Almacen Id=""1"" Name=""Almacen 1""><PurchaseInvoice Account=""60000000""/></Almacen></Almacenes></Cuentas>")

        Assert.True(LeeConfiguracionDeCuentas(fichero))
        Assert.True(GuardaConfiguracionDeCuentas(fichero))
        Dim guardado As New XmlDocument
        guardado.Load(fichero)
        ' The local saved back lists both payment method Ids, 1 and 2.
        Assert.Equal({"1", "2"}, guardado.SelectNodes("//Local/PaymentMethods/PaymentMethod").Cast(Of XmlNode).Select(Function(p) p.Attributes("Id").Value))
        Using formulario As New Global.Ixlebex.frmCuentasAlmacen With {.Almacen = 0}
            formulario.Show()
            Dim rejilla = CType(formulario.Controls.Find("dgvModosDePagoCompras", True)(0), System.Windows.Forms.DataGridView)
            Assert.Equal({"Efectivo", "Tarjeta"}, rejilla.Rows.Cast(Of System.Windows.Forms.DataGridViewRow).Select(Function(f) CStr(f.Cells("NombreFormaPagoCompra").Value)))
            Pulsa(formulario, "label_Salir")
        End Using
        File.Delete(fichero)
    End Sub

    ' Contesta con "respuesta" cada mensaje modal que se abra mientras corre "accion" y devuelve sus textos.
    Private Shared Function Contesta(respuesta As System.Windows.Forms.DialogResult, accion As Action) As List(Of String)
        ' vistos makes each modal form answered once. HashSet.Add returns False for a form already
        ' seen while it is still open.
        Dim textos As New List(Of String), vistos As New HashSet(Of System.Windows.Forms.Form)
        ' A Windows Forms timer ticks on the UI thread. It only fires while a message loop runs,
        ' which here is the loop of the modal dialog opened inside accion.
        Using reloj As New System.Windows.Forms.Timer With {.Interval = 50}
            AddHandler reloj.Tick,
                Sub()
                    For Each f In System.Windows.Forms.Application.OpenForms.Cast(Of System.Windows.Forms.Form).ToList()
                        If f.Modal AndAlso vistos.Add(f) Then
                            ' Reads the private msgbox_text field that message boxes carry. Forms
                            ' without it are recorded by their title instead.
                            Dim texto = f.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
                            textos.Add(If(texto Is Nothing, f.Text, CStr(texto.GetValue(f))))
                            ' Setting DialogResult on a modal form closes it and returns that
                            ' result to the code that opened it.
                            f.DialogResult = respuesta
                        End If
                    Next
                End Sub
            reloj.Start()
            accion()
        End Using
        ' The timer is disposed when the Using ends, so no dialog opened after accion returns is
        ' answered.
        Return textos
    End Function

    ' Los dos formularios de cuentas con su empresa: la del local 0 y la del almacén 1.
    Private Shared Function FormulariosDeCuentas() As System.Windows.Forms.Form()
        ' New forms on every call. Each caller disposes them through its Using block.
        Return {New Global.Ixlebex.frmCuentasLocal With {.local = 0}, New Global.Ixlebex.frmCuentasAlmacen With {.Almacen = 1}}
    End Function

    <Fact>
    Public Sub CuentasLocalYAlmacen_EmpresaGuardadaFueraDelCombo_UsaLaPrimeraSinReiniciarNiFallar()
        Prepara()
        ' Company 1 now uses 10 digits against company 0's 8. Switching to it asks whether to
        ' reset the accounts.
        ConfiguracionEmpresas(1).DigitosPlanContable = 10
        ' Index 5 is beyond NumeroDeEmpresas = 2, so the combo cannot select it.
        ConfiguracionLocales(0).IndiceEmpresa = 5
        ConfiguracionAlmacenes(1).IndiceEmpresa = 5
        For Each formulario In FormulariosDeCuentas()
            Using formulario
                ' Sí a todo: al mostrar la empresa 0 no debe ofrecerse reiniciar las cuentas.
                Assert.Equal({"Empresa seleccionada por defecto. EMP"}, Contesta(System.Windows.Forms.DialogResult.Yes, AddressOf formulario.Show))
                ' Otra empresa con distintos dígitos y No: se vuelve a la empresa 0.
                Dim combo = CType(formulario.Controls.Find("cboxEmpresa", True)(0), System.Windows.Forms.ComboBox)
                ' Exactly one question appears, and answering No puts the combo back on company 0.
                Assert.Single(Contesta(System.Windows.Forms.DialogResult.No, Sub() combo.SelectedIndex = 1))
                Assert.Equal(0, combo.SelectedIndex)
                Pulsa(formulario, "label_Salir")
            End Using
        Next
        ' Index 0 is saved. The accounts keep Prepara's values ("43001999" and "6000099" & 1 =
        ' "60000991"), showing no reset took place.
        Assert.Equal(0, ConfiguracionLocales(0).IndiceEmpresa)
        Assert.Equal("43001999", ConfiguracionLocales(0).CuentaClientes)
        Assert.Equal(0, ConfiguracionAlmacenes(1).IndiceEmpresa)
        Assert.Equal("60000991", ConfiguracionAlmacenes(1).CuentaCompras)
    End Sub

    <Fact>
    Public Sub CuentasLocalYAlmacen_EmpresaSinCodigoAntesDeLaSuya_MuestranYGuardanLaSuya()
        Prepara()
        ' Company 1 has no code but still counts in NumeroDeEmpresas = 3. The forms must skip it
        ' when mapping the stored index 2.
        ConfiguracionEmpresas(1) = New ConfiguracionEmpresa
        ConfiguracionEmpresas(2) = New ConfiguracionEmpresa With {.IdEmpresa = "EMP3", .NombreDeLaEmpresa = "Tercera SL", .DigitosPlanContable = 8}
        NumeroDeEmpresas = 3
        ConfiguracionLocales(0).IndiceEmpresa = 2
        ConfiguracionAlmacenes(1).IndiceEmpresa = 2
        For Each formulario In FormulariosDeCuentas()
            Using formulario
                ' No dialog at all: index 2 is found directly, with no default-company notice and
                ' no reset question.
                Assert.Empty(Contesta(System.Windows.Forms.DialogResult.No, AddressOf formulario.Show))
                Assert.Equal("Tercera SL", formulario.Controls.Find("lblNombreEmpresa", True)(0).Text)
                Pulsa(formulario, "label_Salir")
            End Using
        Next
        Assert.Equal(2, ConfiguracionLocales(0).IndiceEmpresa)
        Assert.Equal(2, ConfiguracionAlmacenes(1).IndiceEmpresa)
    End Sub

    <Fact>
    Public Sub DatosEmpresa_CambioDeDigitosRechazadoYRegistrosVacios_GuardaLosDigitosDeAntesYCeros()
        Prepara()
        ' Contasol is used so the form shows the IVA book and register number fields cleared
        ' below.
        MySettings.AplicacionContable = AplicacionContable.Contasol
        Dim fichero As String = Path.Combine(System.Windows.Forms.Application.StartupPath, "Garnonor.config.xml")
        Using formulario As New Global.Ixlebex.frmDatosEmpresa With {.Empresa = 0}
            formulario.Show()
            Dim boton = Function(n As Integer) CType(formulario.Controls.Find("rb" & n & "digitos", True)(0), System.Windows.Forms.RadioButton)
            ' Choosing 10 digits asks once. Answering No must leave the 8-digit button checked.
            Assert.Single(Contesta(System.Windows.Forms.DialogResult.No, Sub() boton(10).Checked = True))
            Assert.True(boton(8).Checked)
            ' Las máscaras dejan vaciar el libro de IVA y los últimos números de registro.
            For Each casilla In {"mtbLibroDeIva", "mtbUltimoRepercutido", "mtbUltimoSoportado"}
                formulario.Controls.Find(casilla, True)(0).Text = ""
            Next
            Pulsa(formulario, "label_Salir")
        End Using
        ReDim ConfiguracionEmpresas(999)
        Assert.True(LeeConfiguracion(fichero))
        Assert.Equal(8, ConfiguracionEmpresas(0).DigitosPlanContable)
        ' Each emptied field is stored as 0 rather than failing the save.
        Assert.Equal({0, 0, 0}, {ConfiguracionEmpresas(0).LibroDeIva, ConfiguracionEmpresas(0).UltimoNumeroRegistroIvaRepercutido, ConfiguracionEmpresas(0).UltimoNumeroRegistroIvaSoportado})
        File.Delete(fichero)
    End Sub

    <Fact>
    Public Sub Aplicaciones_CarpetaDeTrabajoQueNoSePuedeCrear_AvisaSinFallar()
        Prepara()
        ' La carpeta iría dentro de un fichero.
        Dim fichero As String = Path.GetTempFileName()
        ' Path.GetTempFileName creates a real file, so a folder under it cannot be created.
        Dim carpeta As String = Path.Combine(fichero, "Enlace")
        Using formulario As New Global.Ixlebex.frmAplicaciones
            formulario.Show()
            formulario.Controls.Find("tbCarpetaDeTrabajo", True)(0).Text = carpeta
            ' Losing focus triggers the creation attempt. Every dialog it opens is answered OK, so
            ' the test never blocks.
            Dim textos = Contesta(System.Windows.Forms.DialogResult.OK, Sub() Pulsa(formulario, "tbCarpetaDeTrabajo", "OnLostFocus"))
            ' Two dialogs are expected, and the second carries the failure text with the folder
            ' path.
            Assert.Equal(2, textos.Count)
            Assert.StartsWith("No se pudo crear la carpeta " & carpeta, textos(1))
        End Using
        File.Delete(fichero)
    End Sub

End Class

''' <summary>
''' Edits the sales accounting accounts of one local, ConfiguracionLocales(local), against the chart
''' of accounts of its company in ConfiguracionEmpresas. On Shown it fills the company combo,
''' resolves the company index and DigitosPlanContable, sizes the masks and grid cell widths with
''' FormatoCampos, then copies the stored values into controls and grids with
''' CargaConfiguracionDeCuentasVentas. Edits stay in the controls until label_Salir writes them back
''' through GuardaConfiguracionVentas. A reset, from the link or from switching to a company with
''' another digit count, writes defaults from ValoresPorDefectoVentas straight into the shared
''' configuration and reloads. The caller must set local before showing the form.
''' </summary>
Public Class frmCuentasLocal

    Public local As Integer ' Indice del local a configurar
    Private Empresa As Integer ' Empresa asociada al local 
    Private Entrada As Boolean = True
    Private DigitosPlanContable As Integer ' Número de dígitos del plan contable de la empresa seleccionada

    ''' <summary>
    ''' The combo is filled first because the stored company index is checked against its item
    ''' count. DigitosPlanContable is settled before FormatoCampos and the load, since every mask
    ''' width and default account length comes from it.
    ''' </summary>
    Private Sub frmCuentasLocal_Shown(sender As Object, e As EventArgs) Handles MyBase.Shown
        CargaEmpresasEnCombo()
        ' Recupera la configuración para la empresa asignada al local
        Empresa = ConfiguracionLocales(local).IndiceEmpresa
        ' Si no hay empresa asignada, mostrará la primera que aparezca
        If Empresa > cboxEmpresa.Items.Count - 1 Then
            MsgBox("Empresa seleccionada por defecto. " & ConfiguracionEmpresas(0).IdEmpresa, MsgBoxStyle.Critical)
            Empresa = 0
            ' Con su índice y sus dígitos ya puestos, el combo no ofrece reiniciar y un "No" en él
            ' vuelve a una empresa que existe.
            ConfiguracionLocales(local).IndiceEmpresa = 0
            DigitosPlanContable = ConfiguracionEmpresas(0).DigitosPlanContable
            cboxEmpresa.SelectedIndex = 0
        End If
        DigitosPlanContable = ConfiguracionEmpresas(Empresa).DigitosPlanContable
        ' A zero digit count would give empty masks, so 8 is used instead. The company keeps its
        ' 0, so the SelectedIndex assignment below sees 0 against 8 in
        ' cboxEmpresa_SelectedIndexChanged and shows the reset prompt.
        If DigitosPlanContable = 0 Then
            DigitosPlanContable = 8
            MsgBox("Existe un error en la configuración, verifique que los dígitos del plan contable son correctos", MsgBoxStyle.Critical)
        End If
        ' Ponemos la empresa en el combo
        cboxEmpresa.SelectedIndex = Empresa
        ' The masks and cell templates must be in place before the load, so loaded text is entered
        ' against the right width and the new grid rows take the new MaxInputLength.
        FormatoCampos()
        CargaConfiguracionDeCuentasVentas()
        cbVentas.Enabled = True
        lblNombreDelLocal.Text = ConfiguracionLocales(local).NombreDelLocal

        ' The load has already set cbVentas.Checked, and its handler keeps this panel in step.
        ' This line repeats it from the stored flag for the case where Checked did not change and
        ' no event fired.
        PanelVentas.Enabled = ConfiguracionLocales(local).TraspasarVentas
        ' With fewer than 8 digits only the generic client account mode is offered. Checking the
        ' generic button here runs both of its CheckedChanged handlers, which enable the generic
        ' account box and size its mask.
        If DigitosPlanContable < 8 Then
            rbCuentaGenericaClientes.Checked = True
            rbCuentaIndividualClientes.Enabled = False
            mtbPrefijoClientes.Enabled = False
        End If
        ' Loading checks Agrupados or Individual as TicketsAgrupados says. Only when neither is
        ' checked does this line fall back to Agrupados.
        If rbTicketsAgrupados.Checked = False And rbTicketsIndividual.Checked = False Then rbTicketsAgrupados.Checked = True
        ' In single-company mode the local cannot be moved to another company.
        If MySettings.ModoSociedad = Modo.SociedadUnica Then
            cboxEmpresa.Enabled = False
        End If

    End Sub

    Private Sub rbCuentaGenericaClientes_CheckedChanged(sender As Object, e As EventArgs) Handles rbCuentaGenericaClientes.CheckedChanged

        ' Only the checked direction is handled here. The second handler for the same event
        ' disables the box when the button is unchecked. With 8 digits the mask becomes
        ' "00000000".
        If rbCuentaGenericaClientes.Checked Then
            mtbCuentaGenerica.Enabled = True
            ' Bajo Mono asignar Mask borra el texto aunque la máscara no cambie.
            If mtbCuentaGenerica.Mask <> StrDup(DigitosPlanContable, "0") Then mtbCuentaGenerica.Mask = StrDup(DigitosPlanContable, "0")
        End If
    End Sub

    Private Sub rbCuentaIndividualClientes_CheckedChanged(sender As Object, e As EventArgs) Handles rbCuentaIndividualClientes.CheckedChanged
        ' Clearing the text means that a later save stores an empty CuentaGenerica for individual
        ' mode.
        If rbCuentaIndividualClientes.Checked Then
            mtbCuentaGenerica.Text = ""
            mtbCuentaGenerica.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' In the shown code, only this path copies the controls back into ConfiguracionLocales. The
    ''' values are saved before the form closes.
    ''' </summary>
    Private Sub label_Salir_Click(sender As Object, e As EventArgs) Handles label_Salir.Click
        GuardaConfiguracionVentas()
        Me.Close()
    End Sub

    Private Sub llReiniciarDatos_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles llReiniciarDatos.LinkClicked
        ' ReiniciaDatos overwrites the stored accounts at once, not when the form is saved, so the
        ' user must confirm first.
        If MsgBox("Si reinicia los datos tendrá que redefinir todas las cuentas. ¿Seguimos adelante?", MsgBoxStyle.YesNo, "¡Advertencia!") = MsgBoxResult.Yes Then
            ReiniciaDatos()
        End If
    End Sub


    Private Sub cbRecalcular_CheckedChanged(sender As Object, e As EventArgs) Handles cbRecalcular.CheckedChanged
        ' The rounding differences account can only be edited while recalculation is checked.
        mtbDiferenciasRedondeo.Enabled = cbRecalcular.Checked
    End Sub

    Private Sub cbVentas_CheckedChanged(sender As Object, e As EventArgs) Handles cbVentas.CheckedChanged
        ' The flag is written into the shared configuration as soon as the box changes, without
        ' waiting for the save on exit.
        ConfiguracionLocales(local).TraspasarVentas = cbVentas.Checked
        PanelVentas.Enabled = ConfiguracionLocales(local).TraspasarVentas
    End Sub


    ''' <summary>
    ''' The order matters. FormatoCampos resizes to the current DigitosPlanContable,
    ''' ValoresPorDefectoVentas writes defaults into ConfiguracionLocales(local), and the load then
    ''' shows them, replacing any unsaved edits in the controls.
    ''' </summary>
    Sub ReiniciaDatos()
        FormatoCampos()
        ValoresPorDefectoVentas()
        CargaConfiguracionDeCuentasVentas()
    End Sub

    ''' <summary>
    ''' Builds default accounts from a 3-digit group, the local Id and an Id field. The case table
    ''' keeps 3 + DigitosParaLocal + DigitosParaTPV equal to DigitosPlanContable. With 8 digits
    ''' and IdLocal "5", CuentaBase is "05", the client account is "43005000" and the ticket prefix
    ''' is "70005".
    ''' </summary>
    Sub ValoresPorDefectoVentas()
        Dim DigitosParaLocal, DigitosParaTPV As Integer
        Dim CuentaBase As String

        ' Indican el número de dígitos que quedan disponibles para diferenciar la empresa y el TPV

        If DigitosPlanContable = 0 Then MsgBox("Existe un error en la definición de la empresa. Debe corregirlo", MsgBoxStyle.Critical, "¡Advertencia!")
        ' This split table must match the one in FormatoCampos, so the default prefixes fit the
        ' prefix masks of DigitosParaLocal + 3 digits.
        Select Case DigitosPlanContable
            Case 6
                DigitosParaLocal = 1
                DigitosParaTPV = 2
            Case 7
                DigitosParaLocal = 1
                DigitosParaTPV = 3
            Case 8
                DigitosParaLocal = 2
                DigitosParaTPV = 3
            Case 9
                DigitosParaLocal = 2
                DigitosParaTPV = 4
            ' For 10 digits this gives 3 for the local and 4 for the TPV. Counts below 6 give a
            ' negative TPV width, and PadLeft throws ArgumentOutOfRangeException on a negative
            ' width.
            Case Else
                DigitosParaLocal = 3
                DigitosParaTPV = DigitosPlanContable - 6
        End Select
        ' Cargamos los valores por defecto
        ' Depende de los dígitos del plan contable que tenga la empresa
        CuentaBase = ConfiguracionLocales(local).IdLocal.PadLeft(DigitosParaLocal, "0")
        ' CuentaBase comes from PadLeft, which only pads. An IdLocal longer than
        ' DigitosParaLocal is kept whole, and the accounts below then grow past
        ' DigitosPlanContable.
        ConfiguracionLocales(local).TraspasarVentas = True
        ' With 8 digits and CuentaBase "05", "76905" is right-padded to "76905000". The 629, 465
        ' and 430 accounts below follow the same rule.
        ConfiguracionLocales(local).CuentaDiferenciasPorRedondeo = ("769" & CuentaBase).PadRight(DigitosPlanContable, "0")
        ConfiguracionLocales(local).CuentaInvitaciones = ("629" & CuentaBase).PadRight(DigitosPlanContable, "0")
        ConfiguracionLocales(local).CuentaPropinas = ("465" & CuentaBase).PadRight(DigitosPlanContable, "0")
        ConfiguracionLocales(local).CuentaClientes = ("430" & CuentaBase).PadRight(DigitosPlanContable, "0")
        ' The client prefix is always the fixed 3-digit group, matching the 3-digit mask of
        ' mtbPrefijoClientes.
        ConfiguracionLocales(local).PrefijoCuentaClientes = "430"
        ConfiguracionLocales(local).CuentaGenerica = ("430" & CuentaBase).PadRight(DigitosPlanContable, "0")
        ' The series prefixes are not padded. They stay 3 + DigitosParaLocal digits long, the
        ' width of the prefix masks, for example "70005".
        ConfiguracionLocales(local).Series(0).Prefix = "700" & CuentaBase ' Fras.simplif.tkt
        ConfiguracionLocales(local).Series(1).Prefix = "700" & CuentaBase ' Facturas
        ConfiguracionLocales(local).Series(2).Prefix = "708" & CuentaBase ' Abonos de fras simplif
        ConfiguracionLocales(local).Series(3).Prefix = "708" & CuentaBase ' Abonos de facturas

        ' Tipos de IVA ventas
        For i = 0 To ConfiguracionLocales(local).NumeroDeCuentasDeIva - 1
            Dim str As String = ""
            ' Entries with Id 0 get no account and are also left out of the grid on load.
            If ConfiguracionLocales(local).CuentasDeIva(i).Id <> 0 Then
                str = ConfiguracionLocales(local).CuentasDeIva(i).Type
                Dim pos As Integer = str.IndexOf(",")
                ' Only the first comma is dropped, and only when it is not the first character.
                ' For example, Type "10,5" gives "105", which is padded to 5 digits as "00105",
                ' giving "47700105" for 8 digits.
                If pos > 0 Then str = str.Remove(pos, 1)
                ConfiguracionLocales(local).CuentasDeIva(i).Account = "477" & str.PadLeft(DigitosPlanContable - 3, "0")
            End If
        Next

        ' Punto de venta
        For i = 0 To ConfiguracionLocales(local).NumeroDeTpvs - 1
            ' The warning does not stop the assignment. PadLeft never truncates, so with width 3
            ' an Id of 1234 still gives the suffix "1234".
            If ConfiguracionLocales(local).Tpvs(i).Id.ToString.Length > DigitosParaTPV Then
                MsgBox("El ancho de la cuenta resultante, desborda el número de dígitos del plan contable", MsgBoxStyle.Critical, "¡Atención!")
            End If
            If ConfiguracionLocales(local).Tpvs(i).Id <> 0 Then
                ' With a TPV width of 3, Id 7 becomes suffix "007".
                ConfiguracionLocales(local).Tpvs(i).Suffix = ConfiguracionLocales(local).Tpvs(i).Id.ToString.PadLeft(DigitosParaTPV, "0")
            End If
        Next

        ' Formas de pago
        For i = 0 To ConfiguracionLocales(local).CountPaymentMethod
            ' The filter matches the one used for the payment grid on load, so every method shown
            ' has a default account.
            If ConfiguracionLocales(local).PaymentMethod(i).Id <> 0 And ConfiguracionLocales(local).PaymentMethod(i).IsValidForSale = True Then
                ' The match is an exact string comparison. Any Type other than "Efectivo" goes to
                ' a 572 account. For example, with CuentaBase "05", width 3 and Id 2, cash gives
                ' "57005002", which is 8 digits.
                If ConfiguracionLocales(local).PaymentMethod(i).Type = "Efectivo" Then
                    ConfiguracionLocales(local).PaymentMethod(i).Account = "570" & CuentaBase & ConfiguracionLocales(local).PaymentMethod(i).Id.ToString.PadLeft(DigitosParaTPV, "0")
                Else
                    ConfiguracionLocales(local).PaymentMethod(i).Account = "572" & CuentaBase & ConfiguracionLocales(local).PaymentMethod(i).Id.ToString.PadLeft(DigitosParaTPV, "0")
                End If

            End If
        Next
        ' A reset always returns to grouped tickets, so the load checks the grouped option.
        ConfiguracionLocales(local).TicketsAgrupados = True
    End Sub


    ''' <summary>
    ''' Returns False and marks the transfer label in crimson when the sales transfer is off. The
    ''' label colour is not set back here when the check passes.
    ''' </summary>
    Private Function VerificaDatosAplicaciones() As Boolean
        VerificaDatosAplicaciones = True

        If Not cbVentas.Checked Then
            lblTraspasar.ForeColor = Color.Crimson
            VerificaDatosAplicaciones = False
        End If
    End Function

    Sub CargaConfiguracionDeCuentasVentas()


        ' Appending "" turns a Nothing field into an empty string, so unset values load as blank
        ' boxes.
        mtbCuentaClientes.Text = ConfiguracionLocales(local).CuentaClientes & ""
        mtbCuentaGenerica.Text = ConfiguracionLocales(local).CuentaGenerica & ""
        mtbPrefijoClientes.Text = ConfiguracionLocales(local).PrefijoCuentaClientes & ""

        ' The grids are cleared because this method runs again after each reset, and old rows
        ' would otherwise stay alongside the new ones.
        dgvModosDePagoVentas.Rows.Clear()
        dgvTiposDeIvaVentas.Rows.Clear()
        dgvVentas.Rows.Clear()
        ' Rutas
        mtbPrefijoTickets.Text = ConfiguracionLocales(local).Series(0).Prefix & ""
        mtbPrefijoFacturas.Text = ConfiguracionLocales(local).Series(1).Prefix & ""
        mtbPrefijoAbonoTickets.Text = ConfiguracionLocales(local).Series(2).Prefix & ""
        mtbPrefijoAbonos.Text = ConfiguracionLocales(local).Series(3).Prefix & ""


        rbCuentaGenericaClientes.Checked = ConfiguracionLocales(local).ModoCuentaGenerica
        ' Enabled is set directly because assigning Checked raises no event when the value is
        ' unchanged.
        mtbCuentaGenerica.Enabled = ConfiguracionLocales(local).ModoCuentaGenerica

        mtbDiferenciasRedondeo.Text = ConfiguracionLocales(local).CuentaDiferenciasPorRedondeo & ""
        mtbInvitaciones.Text = ConfiguracionLocales(local).CuentaInvitaciones & ""
        mtbPropinas.Text = ConfiguracionLocales(local).CuentaPropinas & ""
        cbRecalcular.Checked = ConfiguracionLocales(local).RecalcularIva
        tbDepartamento.Text = ConfiguracionLocales(local).DepartamentoProyecto & ""
        ' A changed value raises cbVentas_CheckedChanged, which writes the same flag back and
        ' enables or disables the panel.
        cbVentas.Checked = ConfiguracionLocales(local).TraspasarVentas
        ' Both buttons come from one flag, so exactly one of them ends up checked.
        rbTicketsAgrupados.Checked = ConfiguracionLocales(local).TicketsAgrupados
        rbTicketsIndividual.Checked = Not ConfiguracionLocales(local).TicketsAgrupados
        ' Formas de pago
        Dim fila, filaIva, filatpv As Integer

        For i = 0 To ConfiguracionLocales(local).CountPaymentMethod
            If ConfiguracionLocales(local).PaymentMethod(i).Id <> 0 And ConfiguracionLocales(local).PaymentMethod(i).IsValidForSale = True Then
                dgvModosDePagoVentas.Rows.Add()
                dgvModosDePagoVentas.Rows(fila).Cells("FormaPago").Value = ConfiguracionLocales(local).PaymentMethod(i).Id
                dgvModosDePagoVentas.Rows(fila).Cells("Nombre").Value = ConfiguracionLocales(local).PaymentMethod(i).Name
                dgvModosDePagoVentas.Rows(fila).Cells("Tipo").Value = ConfiguracionLocales(local).PaymentMethod(i).Type
                dgvModosDePagoVentas.Rows(fila).Cells("Cuenta").Value = ConfiguracionLocales(local).PaymentMethod(i).Account
                fila = fila + 1
            End If
        Next
        ' The sort by the Id column runs only after filling, because the fill addresses rows by
        ' the counters.
        dgvModosDePagoVentas.Sort(dgvModosDePagoVentas.Columns(0), System.ComponentModel.ListSortDirection.Ascending)
        ' Iva
        For i = 0 To ConfiguracionLocales(local).NumeroDeCuentasDeIva - 1
            If ConfiguracionLocales(local).CuentasDeIva(i).Id <> 0 Then
                dgvTiposDeIvaVentas.Rows.Add()
                dgvTiposDeIvaVentas.Rows(filaIva).Cells("IdIva").Value = ConfiguracionLocales(local).CuentasDeIva(i).Id
                dgvTiposDeIvaVentas.Rows(filaIva).Cells("NombreIva").Value = ConfiguracionLocales(local).CuentasDeIva(i).Name
                dgvTiposDeIvaVentas.Rows(filaIva).Cells("TipoIva").Value = ConfiguracionLocales(local).CuentasDeIva(i).Type
                dgvTiposDeIvaVentas.Rows(filaIva).Cells("CuentaIva").Value = ConfiguracionLocales(local).CuentasDeIva(i).Account
                filaIva = filaIva + 1
            End If
        Next
        dgvTiposDeIvaVentas.Sort(dgvTiposDeIvaVentas.Columns(0), System.ComponentModel.ListSortDirection.Ascending)
        ' Puntos de venta
        For i = 0 To ConfiguracionLocales(local).NumeroDeTpvs - 1
            ' A TPV also needs a non-empty name to be listed, while the defaults give a suffix to
            ' any TPV with a nonzero Id.
            If ConfiguracionLocales(local).Tpvs(i).Id <> 0 And ConfiguracionLocales(local).Tpvs(i).Name <> "" Then
                dgvVentas.Rows.Add()
                dgvVentas.Rows(filatpv).Cells("IdPos").Value = ConfiguracionLocales(local).Tpvs(i).Id
                dgvVentas.Rows(filatpv).Cells("NombrePos").Value = ConfiguracionLocales(local).Tpvs(i).Name
                dgvVentas.Rows(filatpv).Cells("SufijoPos").Value = ConfiguracionLocales(local).Tpvs(i).Suffix
                filatpv = filatpv + 1
            End If
        Next
        dgvVentas.Sort(dgvVentas.Columns(0), System.ComponentModel.ListSortDirection.Ascending)
        Refresh()
    End Sub

    ''' <summary>
    ''' Grid rows are sorted and filtered, so each row is matched back to its configuration entry by
    ''' Id, not by position. Exit For stops at the first entry with that Id.
    ''' </summary>
    Private Sub GuardaConfiguracionVentas()
        Dim totalRegistros As Integer

        ' Tipos de iva
        For Each row As DataGridViewRow In dgvTiposDeIvaVentas.Rows
            totalRegistros = ConfiguracionLocales(local).NumeroDeCuentasDeIva
            For i = 0 To totalRegistros
                If ConfiguracionLocales(local).CuentasDeIva(i).Id = row.Cells("IdIva").Value Then
                    ConfiguracionLocales(local).CuentasDeIva(i).Account = row.Cells("CuentaIva").Value
                    Exit For
                End If
            Next
        Next
        ' Formas de pago
        For Each row As DataGridViewRow In dgvModosDePagoVentas.Rows
            ' The payment search bound comes from the global NumeroDeFormasDePago, not from a
            ' count on the local.
            totalRegistros = NumeroDeFormasDePago
            For i = 0 To totalRegistros
                If ConfiguracionLocales(local).PaymentMethod(i).Id = row.Cells("FormaPago").Value Then
                    ConfiguracionLocales(local).PaymentMethod(i).Account = row.Cells("Cuenta").Value
                    Exit For
                End If
            Next
        Next
        ' Rutas
        ConfiguracionLocales(local).Series(0).Prefix = mtbPrefijoTickets.Text ' TkSimplificadas
        ConfiguracionLocales(local).Series(1).Prefix = mtbPrefijoFacturas.Text ' Facturas
        ConfiguracionLocales(local).Series(2).Prefix = mtbPrefijoAbonoTickets.Text ' Abonos tk
        ConfiguracionLocales(local).Series(3).Prefix = mtbPrefijoAbonos.Text ' Abonos fr

        ' Puntos de venta
        For Each row As DataGridViewRow In dgvVentas.Rows
            totalRegistros = ConfiguracionLocales(local).NumeroDeTpvs
            For i = 0 To totalRegistros - 1
                If ConfiguracionLocales(local).Tpvs(i).Id = row.Cells("IdPos").Value Then
                    ConfiguracionLocales(local).Tpvs(i).Suffix = row.Cells("SufijoPos").Value
                    Exit For
                End If
            Next
        Next
        ' The masked boxes give their text as typed, so a box left short or empty is stored that
        ' way.
        ConfiguracionLocales(local).PrefijoCuentaClientes = mtbPrefijoClientes.Text
        ConfiguracionLocales(local).CuentaGenerica = mtbCuentaGenerica.Text
        ConfiguracionLocales(local).CuentaClientes = mtbCuentaClientes.Text
        ConfiguracionLocales(local).ModoCuentaGenerica = rbCuentaGenericaClientes.Checked

        ConfiguracionLocales(local).TraspasarVentas = cbVentas.Checked
        ' Para activarlo sería preciso en el proceso de ventas, crear el asiento de cobros correspondiente para que contaplus lo relacione adecuadamente con el asiento de ventas.
        ConfiguracionLocales(local).RecalcularIva = cbRecalcular.Checked

        ConfiguracionLocales(local).CuentaDiferenciasPorRedondeo = mtbDiferenciasRedondeo.Text
        ConfiguracionLocales(local).CuentaInvitaciones = mtbInvitaciones.Text
        ConfiguracionLocales(local).CuentaPropinas = mtbPropinas.Text
        ' Grabamos el departamento.Proyecto asignado para Contaplus
        ConfiguracionLocales(local).DepartamentoProyecto = tbDepartamento.Text
        ' The combo position is saved as the company index, and Shown later uses it directly to
        ' index ConfiguracionEmpresas.
        ConfiguracionLocales(local).IndiceEmpresa = cboxEmpresa.SelectedIndex
        ConfiguracionLocales(local).TicketsAgrupados = rbTicketsAgrupados.Checked

    End Sub

    ''' <summary>
    ''' The combo position is used as an index into ConfiguracionEmpresas, so each of the first
    ''' NumeroDeEmpresas entries takes its place even without IdEmpresa; later ones only with it.
    ''' </summary>
    Private Sub CargaEmpresasEnCombo()
        For i = 0 To ConfiguracionEmpresas.Length - 1
            If Not IsNothing(ConfiguracionEmpresas(i).IdEmpresa) Or i < NumeroDeEmpresas Then
                ' Appending "" keeps an entry with no IdEmpresa as an empty item, so it still
                ' takes up its position.
                cboxEmpresa.Items.Add(ConfiguracionEmpresas(i).IdEmpresa & "")
            End If
        Next
    End Sub

    Private Sub cboxEmpresa_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cboxEmpresa.SelectedIndexChanged


        ' This runs on user picks and also on SelectedIndex assignments made in code, including
        ' the revert below.
        lblNombreEmpresa.Text = ConfiguracionEmpresas(cboxEmpresa.SelectedIndex).NombreDeLaEmpresa

        If ConfiguracionEmpresas(cboxEmpresa.SelectedIndex).DigitosPlanContable <> DigitosPlanContable Then
            ' For example, moving from an 8-digit company to a 10-digit one asks this question,
            ' while a company with the same digit count is switched without a reset.
            If MsgBox("La empresa de destino tiene distinto número de dígitos de plan contable" & vbCrLf &
                   "esto hará que se reinicie la configuración de cuentas" & vbCrLf &
                   "¿Desea seguir con el cambio",
                      MsgBoxStyle.YesNo, "¡¡Atención!!") = MsgBoxResult.Yes Then
                ' IndiceEmpresa in the configuration changes only in GuardaConfiguracionVentas.
                ' After a Yes, a later No returns to the last saved company, not to the one
                ' accepted here.
                Empresa = cboxEmpresa.SelectedIndex
                DigitosPlanContable = ConfiguracionEmpresas(Empresa).DigitosPlanContable
                ReiniciaDatos()
            Else
                ' Recupera el valor original
                cboxEmpresa.SelectedIndex = ConfiguracionLocales(local).IndiceEmpresa
                lblNombreEmpresa.Text = ConfiguracionEmpresas(cboxEmpresa.SelectedIndex).NombreDeLaEmpresa
            End If
        End If


    End Sub


    Private Sub FormatoCampos()

        Dim dataGridViewTextBoxCell As DataGridViewTextBoxCell
        ' The 12 zeros limit every mask to that width. With 8 digits and 2 for the local, the
        ' account masks become "00000000" and the series prefix masks become "00000".
        Dim Mascara As String = "000000000000"
        ' Indican el número de dígitos que quedan disponibles para diferenciar la empresa y el TPV
        Dim DigitosParaLocal, DigitosParaTPV As Integer
        ' After this warning, a count of 0 still gives empty masks from Substring(0, 0).
        If DigitosPlanContable = 0 Then MsgBox("Existe un error en la definición de la empresa. Debe corregirlo", MsgBoxStyle.Critical, "¡Advertencia!")
        Select Case DigitosPlanContable
            Case 6
                DigitosParaLocal = 1
                DigitosParaTPV = 2
            Case 7
                DigitosParaLocal = 1
                DigitosParaTPV = 3
            Case 8
                DigitosParaLocal = 2
                DigitosParaTPV = 3
            Case 9
                DigitosParaLocal = 2
                DigitosParaTPV = 4
            Case Else
                DigitosParaLocal = 3
                DigitosParaTPV = DigitosPlanContable - 6
        End Select

        ' Mascara holds 12 zeros, so a DigitosPlanContable above 12 makes Substring throw.
        mtbCuentaClientes.Mask = Mascara.Substring(0, DigitosPlanContable)
        mtbCuentaGenerica.Mask = Mascara.Substring(0, DigitosPlanContable)
        mtbDiferenciasRedondeo.Mask = Mascara.Substring(0, DigitosPlanContable)
        mtbInvitaciones.Mask = Mascara.Substring(0, DigitosPlanContable)
        mtbPropinas.Mask = Mascara.Substring(0, DigitosPlanContable)
        mtbPrefijoClientes.Mask = Mascara.Substring(0, 3)
        mtbPrefijoTickets.Mask = Mascara.Substring(0, DigitosParaLocal + 3)
        mtbPrefijoFacturas.Mask = Mascara.Substring(0, DigitosParaLocal + 3)
        mtbPrefijoAbonoTickets.Mask = Mascara.Substring(0, DigitosParaLocal + 3)
        mtbPrefijoFacturas.Mask = Mascara.Substring(0, DigitosParaLocal + 3)
        mtbPrefijoAbonos.Mask = Mascara.Substring(0, DigitosParaLocal + 3)
        ' Esta parte es más complicada debido a que debemos crear los objetos manualmente
        ' Ya que VS no los crea en el editor de columnas
        dataGridViewTextBoxCell = DirectCast(dgvTiposDeIvaVentas.Columns.Item("CuentaIva").CellTemplate, DataGridViewTextBoxCell)
        dataGridViewTextBoxCell.MaxInputLength = DigitosPlanContable
        dgvTiposDeIvaVentas.Columns.Item("CuentaIva").CellTemplate = dataGridViewTextBoxCell
        dataGridViewTextBoxCell = DirectCast(dgvModosDePagoVentas.Columns.Item("Cuenta").CellTemplate, DataGridViewTextBoxCell)
        dataGridViewTextBoxCell.MaxInputLength = DigitosPlanContable
        dgvModosDePagoVentas.Columns.Item("Cuenta").CellTemplate = dataGridViewTextBoxCell
        ' Esta formatea el valor del Sufijo
        dataGridViewTextBoxCell = DirectCast(dgvVentas.Columns.Item(2).CellTemplate, DataGridViewTextBoxCell)
        ' The suffix width matches the TPV width of the split table, for example 3 characters with
        ' 8 digits.
        dataGridViewTextBoxCell.MaxInputLength = DigitosParaTPV
        dgvVentas.Columns.Item(2).CellTemplate = dataGridViewTextBoxCell
        mtbCuentaGenerica.Mask = Mascara.Substring(0, DigitosPlanContable)

    End Sub

    ''' <summary>
    ''' Runs together with rbCuentaGenericaClientes_CheckedChanged; it only toggles the generic account box.
    ''' </summary>
    Private Sub rbCuentaGenericaClientes_CheckedChanged_1(sender As Object, e As EventArgs) Handles rbCuentaGenericaClientes.CheckedChanged
        ' This runs on both check and uncheck, so unlike the other handler it also disables the
        ' box when individual mode is chosen.
        mtbCuentaGenerica.Enabled = rbCuentaGenericaClientes.Checked
    End Sub
End Class

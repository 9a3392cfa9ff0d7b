''' <summary>
''' Lets the user map one warehouse's purchase postings to ledger accounts for a chosen company,
''' editing the shared ConfiguracionAlmacenes(Almacen) entry in place. On Shown it fills the company
''' combo, settles the account length (DigitosPlanContable), sizes the masked boxes and grid cells
''' to that length, and then loads the stored accounts into the controls. Switching to a company
''' with a different account length, or using the reset link, runs ReiniciaDatos, which rebuilds
''' default accounts from the warehouse id and reloads the controls. Closing through the exit label
''' copies the control values back into the entry. Several handlers write the entry on control
''' events, so setting the combo, checkbox or radio buttons from code also changes the shared state.
''' </summary>
Public Class frmCuentasAlmacen

    ''' <summary>
    ''' Index into ConfiguracionAlmacenes. It must be set before the form is shown, because the
    ''' Shown handler reads it first.
    ''' </summary>
    Public Almacen As Integer
    Private Empresa As Integer
    Private Entrada As Boolean = True
    ''' <summary>
    ''' Number of digits in every full ledger account. It sizes the masks and grid cells and the
    ''' padding of the generated defaults.
    ''' </summary>
    Private DigitosPlanContable As Integer

    Private Sub frmCuentasAlmacen_Shown(sender As Object, e As EventArgs) Handles Me.Shown

        CargaEmpresasEnCombo() ' Carga las empresas de la configuración de la aplicación
        Empresa = ConfiguracionAlmacenes(Almacen).IndiceEmpresa
        ' A stored company index past the end of the combo falls back to company 0 and is written
        ' back into the warehouse entry.
        If Empresa > (cboxEmpresa.Items.Count - 1) Then
            MsgBox("Empresa seleccionada por defecto. " & ConfiguracionEmpresas(0).IdEmpresa, MsgBoxStyle.Critical)
            Empresa = 0
            ' Con su índice y sus dígitos ya puestos, el combo no ofrece reiniciar y un "No" en él
            ' vuelve a una empresa que existe.
            ConfiguracionAlmacenes(Almacen).IndiceEmpresa = 0
            DigitosPlanContable = ConfiguracionEmpresas(0).DigitosPlanContable
            cboxEmpresa.SelectedIndex = 0
        End If
        DigitosPlanContable = ConfiguracionEmpresas(Empresa).DigitosPlanContable
        ' A company with no digit count gets 8, so the masks and defaults below still have a
        ' usable length.
        If DigitosPlanContable = 0 Then
            DigitosPlanContable = 8
            MsgBox("Existe un error en la configuración, verifique que los dígitos del plan contable son correctos", MsgBoxStyle.Critical)
        End If
        ' DigitosPlanContable already matches this company here, so the SelectedIndexChanged
        ' handler finds no difference in digits and asks nothing.
        cboxEmpresa.SelectedIndex = Empresa

        FormatoCampos() ' Da distinto formato a un grupo de campos de la aplicación

        CargaConfiguracionDeCuentasCompras()

        cbCompras.Enabled = True

        lblNombreDelAlmacen.Text = ConfiguracionAlmacenes(Almacen).NombreDelAlmacen
        ' This is the same index set above, so a reset triggered by an earlier handler is not
        ' repeated.
        cboxEmpresa.SelectedIndex = ConfiguracionAlmacenes(Almacen).IndiceEmpresa
        PanelCompras.Enabled = ConfiguracionAlmacenes(Almacen).TraspasarCompras
        ' With fewer than 8 digits the form allows only one generic supplier account. Checking the
        ' radio also runs its handler, which sets the mask.
        If DigitosPlanContable < 8 Then ' hay que forzar a que el modo de la cuenta genérica de proveedores
            rbCuentaGenericaProveedores.Checked = True
            rbCuentaIndividualProveedores.Enabled = False
            mtbPrefijoProveedores.Enabled = False
        End If

        ' In single-company mode the company cannot be changed here, so no reset can start from
        ' the combo.
        If MySettings.ModoSociedad = Modo.SociedadUnica Then
            cboxEmpresa.Enabled = False
        End If

    End Sub

    Private Sub label_Salir_Click(sender As Object, e As EventArgs) Handles label_Salir.Click

        ' And binds tighter than Or, so this reads as (Restauracion build below 471) or (Retail
        ' build below 271). On those builds the purchase transfer is saved as off.
        If MySettings.VersionAgora = VersionAgora.Restauracion And CompilacionAgora < 471 Or MySettings.VersionAgora = VersionAgora.Retail And CompilacionAgora < 271 Then
            cbCompras.Checked = False
            ConfiguracionAlmacenes(Almacen).TraspasarCompras = cbCompras.Checked
        End If

        ' Everything edited on the form reaches ConfiguracionAlmacenes only through this call, so
        ' closing the form any other way keeps the earlier values.
        GuardaConfiguracionCompras()

        Me.Close()

    End Sub

    ''' <summary>
    ''' The reset overwrites every account of this warehouse with generated defaults, which is why
    ''' it asks for confirmation first.
    ''' </summary>
    Private Sub llReiniciarDatos_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles llReiniciarDatos.LinkClicked

        If MsgBox("Si reinicia los datos tendrá que redefinir todas las cuentas. ¿Seguimos adelante?", MsgBoxStyle.YesNo, "¡Advertencia!") = vbYes Then
            ReiniciaDatos()
        End If

    End Sub

    ''' <summary>
    ''' Writes straight into the shared entry, so setting cbCompras.Checked from code, as the load
    ''' routine does, also updates TraspasarCompras.
    ''' </summary>
    Private Sub cbCompras_CheckedChanged(sender As Object, e As EventArgs) Handles cbCompras.CheckedChanged
        ConfiguracionAlmacenes(Almacen).TraspasarCompras = cbCompras.Checked
        PanelCompras.Enabled = ConfiguracionAlmacenes(Almacen).TraspasarCompras
    End Sub

    Private Sub rbCuentaGenericaProveedores_CheckedChanged(sender As Object, e As EventArgs) Handles rbCuentaGenericaProveedores.CheckedChanged
        If rbCuentaGenericaProveedores.Checked Then
            mtbCuentaGenericaProveedores.Enabled = True
            ' Bajo Mono asignar Mask borra el texto aunque la máscara no cambie.
            If mtbCuentaGenericaProveedores.Mask <> StrDup(DigitosPlanContable, "0") Then mtbCuentaGenericaProveedores.Mask = StrDup(DigitosPlanContable, "0")
        End If
    End Sub

    ''' <summary>
    ''' Clearing the text means GuardaConfiguracionCompras stores an empty generic supplier account
    ''' while individual mode is chosen.
    ''' </summary>
    Private Sub rbCuentaIndividualProveedores_CheckedChanged(sender As Object, e As EventArgs) Handles rbCuentaIndividualProveedores.CheckedChanged
        If rbCuentaIndividualProveedores.Checked Then
            mtbCuentaGenericaProveedores.Text = ""
            mtbCuentaGenericaProveedores.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' FormatoCampos runs first so the masks already have the new length when
    ''' CargaConfiguracionDeCuentasCompras puts the regenerated accounts into them.
    ''' </summary>
    Public Sub ReiniciaDatos()
        FormatoCampos() ' Da distinto formato a un grupo de campos de la aplicación
        ValoresPorDefectoCompras()
        CargaConfiguracionDeCuentasCompras()
    End Sub

    ''' <summary>
    ''' Builds default accounts from fixed ledger prefixes, the warehouse id and
    ''' DigitosPlanContable, and writes them only to the configuration entry. The controls show them
    ''' after a reload.
    ''' </summary>
    Public Sub ValoresPorDefectoCompras()

        Dim NumeroDeModosDePago As Integer
        Dim CampoConId As String

        If DigitosPlanContable = 0 Then
            MsgBox("Existe un error en la definición de la empresa. Debe corregirlo", MsgBoxStyle.Critical, "¡Advertencia!")
        End If

        Dim LongitudDelId As Integer
        Dim LongitudDigitosSubcuenta As Integer
        ' Splits the account length between the warehouse id part and the final subaccount part.
        ' For example, 8 digits give a 2-digit id and a 3-digit subaccount. Lengths above 9 give a
        ' 3-digit id and whatever is left after 6.
        Select Case DigitosPlanContable
            Case 6
                LongitudDelId = 1
                LongitudDigitosSubcuenta = 2
            Case 7
                LongitudDelId = 1
                LongitudDigitosSubcuenta = 3
            Case 8
                LongitudDelId = 2
                LongitudDigitosSubcuenta = 3
            Case 9
                LongitudDelId = 2
                LongitudDigitosSubcuenta = 4
            Case Else
                LongitudDelId = 3
                LongitudDigitosSubcuenta = DigitosPlanContable - 6
        End Select


        ' PadLeft only lengthens, so an id longer than LongitudDelId is kept whole. With 8 digits,
        ' id "3" becomes "03".
        CampoConId = ConfiguracionAlmacenes(Almacen).IdAlmacen.PadLeft(LongitudDelId, "0")

        ConfiguracionAlmacenes(Almacen).TraspasarCompras = True
        ' With 8 digits and id "03" this gives "66903000", and the next two lines give "60003000"
        ' and "40003000". PadRight never cuts, so a longer result keeps its length.
        ConfiguracionAlmacenes(Almacen).CuentaDiferenciasPorRedondeo = ("669" & CampoConId).PadRight(DigitosPlanContable, "0")
        ConfiguracionAlmacenes(Almacen).CuentaCompras = ("600" & CampoConId).PadRight(DigitosPlanContable, "0")
        ConfiguracionAlmacenes(Almacen).CuentaGenericaProveedores = ("400" & CampoConId).PadRight(DigitosPlanContable, "0")
        ' The prefix is padded only to the subaccount length, so with 8 digits "40003" is already
        ' longer than 3 and stays "40003".
        ConfiguracionAlmacenes(Almacen).PrefijoCuentaProveedores = ("400" & CampoConId).PadRight(LongitudDigitosSubcuenta, "0")

        For i = 0 To ConfiguracionAlmacenes(Almacen).NumeroDeCuentasDeIva - 1
            Dim Tipo As String = ""
            If ConfiguracionAlmacenes(Almacen).CuentasDeIva(i).Id <> 0 Then
                Tipo = ConfiguracionAlmacenes(Almacen).CuentasDeIva(i).Type
                ' Only the first comma is removed, and only when it is not the first character.
                ' With 8 digits, type "21,00" becomes "2100" and then the account "47202100".
                Dim Pos As Integer = Tipo.IndexOf(",")
                If Pos > 0 Then Tipo = Tipo.Remove(Pos, 1)
                ConfiguracionAlmacenes(Almacen).CuentasDeIva(i).AccountForPurchase = "472" & Tipo.PadLeft(DigitosPlanContable - 3, "0")
            End If
        Next

        NumeroDeModosDePago = 0
        ' Unlike the VAT loop, this one runs through NumeroDeFormasDePago inclusive. Only entries
        ' with a nonzero Id that are valid for purchases get an account.
        For i = 0 To ConfiguracionAlmacenes(Almacen).NumeroDeFormasDePago
            If ConfiguracionAlmacenes(Almacen).FormasDePago(i).Id <> 0 AndAlso
                ConfiguracionAlmacenes(Almacen).FormasDePago(i).IsValidForPurchase Then
                ' Cash methods go under 570 and all others under 572. With 8 digits, id "03" and
                ' method Id 1, cash gives "57003001".
                If ConfiguracionAlmacenes(Almacen).FormasDePago(i).Type = "Efectivo" Then
                    ConfiguracionAlmacenes(Almacen).FormasDePago(i).AccountForPurchase = "570" & CampoConId & ConfiguracionAlmacenes(Almacen).FormasDePago(i).Id.ToString.PadLeft(LongitudDigitosSubcuenta, "0")
                Else
                    ConfiguracionAlmacenes(Almacen).FormasDePago(i).AccountForPurchase = "572" & CampoConId & ConfiguracionAlmacenes(Almacen).FormasDePago(i).Id.ToString.PadLeft(LongitudDigitosSubcuenta, "0")
                End If
                NumeroDeModosDePago += 1
            End If
        Next

    End Sub

    ''' <summary>
    ''' Marks the transfer label in crimson and returns False when purchase transfer is switched
    ''' off. Otherwise it returns True.
    ''' </summary>
    Private Function VerificaDatosAplicaciones() As Boolean

        VerificaDatosAplicaciones = True

        If cbCompras.Checked = False Then
            lblTraspasar.ForeColor = Color.Crimson
            VerificaDatosAplicaciones = False
        End If

    End Function

    ''' <summary>
    ''' Copies the grids and fields back into the warehouse entry, matching each grid row to its
    ''' configuration entry by the Id in its first cell rather than by position, because the grids
    ''' are sorted.
    ''' </summary>
    Private Sub GuardaConfiguracionCompras()

        ' The VAT match does not stop at the first hit, so every entry sharing a row's Id gets
        ' that row's account. The payment loop below stops at the first hit.
        For Each fila As DataGridViewRow In dgvTiposDeIvaCompras.Rows
            For i = 0 To ConfiguracionAlmacenes(Almacen).NumeroDeCuentasDeIva
                If ConfiguracionAlmacenes(Almacen).CuentasDeIva(i).Id = fila.Cells("TipoIvaCompra").Value Then
                    ConfiguracionAlmacenes(Almacen).CuentasDeIva(i).AccountForPurchase = fila.Cells("CuentaTipoIvaCompra").Value
                End If
            Next
        Next

        For Each fila As DataGridViewRow In dgvModosDePagoCompras.Rows
            For i = 0 To ConfiguracionAlmacenes(Almacen).NumeroDeFormasDePago
                If ConfiguracionAlmacenes(Almacen).FormasDePago(i).Id = fila.Cells("FormaPagoCompra").Value Then
                    ConfiguracionAlmacenes(Almacen).FormasDePago(i).AccountForPurchase = fila.Cells("CuentaFormaPagoCompra").Value
                    Exit For
                End If
            Next
        Next

        ConfiguracionAlmacenes(Almacen).PrefijoCuentaProveedores = mtbPrefijoProveedores.Text
        ConfiguracionAlmacenes(Almacen).CuentaGenericaProveedores = mtbCuentaGenericaProveedores.Text
        ConfiguracionAlmacenes(Almacen).CuentaCompras = mtbCuentaCompras.Text
        ConfiguracionAlmacenes(Almacen).ModoCuentaGenericaProveedores = rbCuentaGenericaProveedores.Checked
        ConfiguracionAlmacenes(Almacen).TraspasarCompras = cbCompras.Checked
        ConfiguracionAlmacenes(Almacen).RecalcularIva = cbRecalcular.Checked
        ConfiguracionAlmacenes(Almacen).CuentaDiferenciasPorRedondeo = mtbDiferenciasRedondeo.Text
        ConfiguracionAlmacenes(Almacen).DepartamentoProyecto = tbDepartamento.Text

        ' The company choice is stored only here. Until the form is saved, the
        ' SelectedIndexChanged handler still reverts to the old IndiceEmpresa.
        ConfiguracionAlmacenes(Almacen).IndiceEmpresa = cboxEmpresa.SelectedIndex

        If rbCuentaGenericaProveedores.Checked Then
            ConfiguracionAlmacenes(Almacen).ModoCuentaGenericaProveedores = True
        Else
            ConfiguracionAlmacenes(Almacen).ModoCuentaGenericaProveedores = False
        End If

    End Sub

    ''' <summary>
    ''' Fills the controls from the warehouse entry. The &amp; "" turns a Nothing string into empty
    ''' text.
    ''' </summary>
    Public Sub CargaConfiguracionDeCuentasCompras()

        Dim i As Integer
        Dim j As Integer
        Dim k As Integer

        mtbCuentaGenericaProveedores.Text = ConfiguracionAlmacenes(Almacen).CuentaGenericaProveedores & ""
        If ConfiguracionAlmacenes(Almacen).PrefijoCuentaProveedores <> "" Then
            mtbPrefijoProveedores.Text = ConfiguracionAlmacenes(Almacen).PrefijoCuentaProveedores & ""
        Else
            ' With no stored prefix the default is "400" plus DigitosPlanContable minus 5 zeros,
            ' which is "400000" for 8 digits.
            mtbPrefijoProveedores.Text = "400" & StrDup(DigitosPlanContable - 5, "0")
        End If

        dgvModosDePagoCompras.Rows.Clear()
        dgvTiposDeIvaCompras.Rows.Clear()

        mtbCuentaCompras.Text = ConfiguracionAlmacenes(Almacen).CuentaCompras & ""

        If ConfiguracionAlmacenes(Almacen).ModoCuentaGenericaProveedores Then
            rbCuentaGenericaProveedores.Checked = True
            rbCuentaIndividualProveedores.Checked = False
            mtbCuentaGenericaProveedores.Enabled = True
        Else
            rbCuentaGenericaProveedores.Checked = False
            rbCuentaIndividualProveedores.Checked = True
            mtbCuentaGenericaProveedores.Enabled = False
        End If

        ' j counts only the rows added, because invalid methods are skipped. Rows are addressed by
        ' j during the fill because the sort afterwards reorders them.
        For i = 0 To ConfiguracionAlmacenes(Almacen).NumeroDeFormasDePago
            If ConfiguracionAlmacenes(Almacen).FormasDePago(i).Id <> 0 AndAlso
                ConfiguracionAlmacenes(Almacen).FormasDePago(i).IsValidForPurchase Then
                dgvModosDePagoCompras.Rows.Add()
                dgvModosDePagoCompras.Rows(j).Cells("FormaPagoCompra").Value = ConfiguracionAlmacenes(Almacen).FormasDePago(i).Id
                dgvModosDePagoCompras.Rows(j).Cells("NombreFormaPagoCompra").Value = ConfiguracionAlmacenes(Almacen).FormasDePago(i).Name
                dgvModosDePagoCompras.Rows(j).Cells("TipoFormaPagoCompra").Value = ConfiguracionAlmacenes(Almacen).FormasDePago(i).Type
                dgvModosDePagoCompras.Rows(j).Cells("CuentaFormaPagoCompra").Value = ConfiguracionAlmacenes(Almacen).FormasDePago(i).AccountForPurchase
                j += 1
            End If
        Next
        ' Sorting by column 0 orders both grids by Id. The save routine matches rows by Id, so
        ' this order does not affect saving.
        dgvModosDePagoCompras.Sort(dgvModosDePagoCompras.Columns(0), System.ComponentModel.ListSortDirection.Ascending)

        For i = 0 To ConfiguracionAlmacenes(Almacen).NumeroDeCuentasDeIva - 1
            If ConfiguracionAlmacenes(Almacen).CuentasDeIva(i).Id <> 0 Then
                dgvTiposDeIvaCompras.Rows.Add()
                dgvTiposDeIvaCompras.Rows(k).Cells("TipoIvaCompra").Value = ConfiguracionAlmacenes(Almacen).CuentasDeIva(i).Id
                dgvTiposDeIvaCompras.Rows(k).Cells("NombreTipoIvaCompra").Value = ConfiguracionAlmacenes(Almacen).CuentasDeIva(i).Name
                dgvTiposDeIvaCompras.Rows(k).Cells("TipoTipoIvaCompra").Value = ConfiguracionAlmacenes(Almacen).CuentasDeIva(i).Type
                dgvTiposDeIvaCompras.Rows(k).Cells("CuentaTipoIvaCompra").Value = ConfiguracionAlmacenes(Almacen).CuentasDeIva(i).AccountForPurchase
                k += 1
            End If
        Next
        dgvTiposDeIvaCompras.Sort(dgvTiposDeIvaCompras.Columns(0), System.ComponentModel.ListSortDirection.Ascending)

        ' The accounting application checks below can override this stored value. Contaplus forces
        ' it on, and Contasol, A3con and SaecData force it off.
        cbRecalcular.Checked = ConfiguracionAlmacenes(Almacen).RecalcularIva
        ' Taking a substring of the 12-zero string limits account masks to 12 digits; a larger
        ' DigitosPlanContable makes Substring throw.
        mtbDiferenciasRedondeo.Mask = "000000000000".Substring(0, DigitosPlanContable)
        mtbDiferenciasRedondeo.Text = ConfiguracionAlmacenes(Almacen).CuentaDiferenciasPorRedondeo & ""
        tbDepartamento.Text = ConfiguracionAlmacenes(Almacen).DepartamentoProyecto & ""

        ' If this changes the checkbox, cbCompras_CheckedChanged also enables or disables
        ' PanelCompras to match.
        cbCompras.Checked = ConfiguracionAlmacenes(Almacen).TraspasarCompras

        ' Only Contaplus enables the Contaplus group and the VAT-recalculation group. Any other
        ' application listed here disables both.
        If MySettings.AplicacionContable = AplicacionContable.Contasol Then
            gbContaplus.Enabled = False
            gbRecalcularIva.Enabled = False
            cbRecalcular.Checked = False
        End If

        If MySettings.AplicacionContable = AplicacionContable.Contaplus Then
            gbContaplus.Enabled = True
            gbRecalcularIva.Enabled = True
            cbRecalcular.Checked = True
        End If

        If MySettings.AplicacionContable = AplicacionContable.A3con Then
            gbContaplus.Enabled = False
            gbRecalcularIva.Enabled = False
            cbRecalcular.Checked = False
        End If

        If MySettings.AplicacionContable = AplicacionContable.SaecData Then
            gbContaplus.Enabled = False
            gbRecalcularIva.Enabled = False
            cbRecalcular.Checked = False
        End If

    End Sub

    Private Sub CargaEmpresasEnCombo()

        ' ConfiguracionEmpresas is indexed by combo position in the change handler, so each of the
        ' first NumeroDeEmpresas entries takes its place even without IdEmpresa.
        For i As Integer = 0 To ConfiguracionEmpresas.Length - 1
            If Not IsNothing(ConfiguracionEmpresas(i).IdEmpresa) Or i < NumeroDeEmpresas Then
                cboxEmpresa.Items.Add(ConfiguracionEmpresas(i).IdEmpresa & "")
            End If
        Next

    End Sub

    ''' <summary>
    ''' This also runs when code sets SelectedIndex, and the label is refreshed before the digit
    ''' check either way.
    ''' </summary>
    Private Sub cboxEmpresa_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cboxEmpresa.SelectedIndexChanged

        lblNombreEmpresa.Text = ConfiguracionEmpresas(cboxEmpresa.SelectedIndex).NombreDeLaEmpresa

        ' A company with the same account length is taken without a prompt or a reset, although
        ' Empresa is updated only in the Yes branch.
        If ConfiguracionEmpresas(cboxEmpresa.SelectedIndex).DigitosPlanContable <> DigitosPlanContable Then
            If MsgBox("La empresa de destino tiene distinto número de dígitos de plan contable" & vbCrLf &
                      "esto hará que se reinicie la configuración de cuentas" & vbCrLf &
                      "¿Desea seguir con el cambio", MsgBoxStyle.YesNo, "¡¡Atención!!") = MsgBoxResult.Yes Then

                ' Empresa and the digit count must change before ReiniciaDatos, because the masks
                ' and generated defaults read DigitosPlanContable.
                Empresa = cboxEmpresa.SelectedIndex
                DigitosPlanContable = ConfiguracionEmpresas(Empresa).DigitosPlanContable
                ReiniciaDatos()
            Else
                ' Reverting fires this handler again. The stored company has the current digit
                ' count, so that second call shows no prompt.
                cboxEmpresa.SelectedIndex = ConfiguracionAlmacenes(Almacen).IndiceEmpresa
                lblNombreEmpresa.Text = ConfiguracionEmpresas(cboxEmpresa.SelectedIndex).NombreDeLaEmpresa
            End If
        End If

    End Sub

    ''' <summary>
    ''' Sizes every account input to DigitosPlanContable. Each mask character "0" accepts exactly
    ''' one required digit.
    ''' </summary>
    Private Sub FormatoCampos()

        Dim masc As String = "000000000000"
        Dim LongitudDelId As Integer
        Dim LongitudDigitosSubcuenta As Integer
        Dim celda As DataGridViewTextBoxCell

        'Como las cuentas tienen que tener el mismo número de dígitos  que el plan contable hay que formatear los controles
        'Masked para que ocupen el espacio de longitud adecuada

        If DigitosPlanContable = 0 Then
            MsgBox("Existe un error en la definición de la empresa. Debe corregirlo", MsgBoxStyle.Critical, "¡Advertencia!")
        End If

        Select Case DigitosPlanContable
            Case 6
                LongitudDelId = 1
                LongitudDigitosSubcuenta = 2
            Case 7
                LongitudDelId = 1
                LongitudDigitosSubcuenta = 3
            Case 8
                LongitudDelId = 2
                LongitudDigitosSubcuenta = 3
            Case 9
                LongitudDelId = 2
                LongitudDigitosSubcuenta = 4
            Case Else
                LongitudDelId = 3
                LongitudDigitosSubcuenta = DigitosPlanContable - 6
        End Select

        mtbCuentaGenericaProveedores.Mask = masc.Substring(0, DigitosPlanContable)
        ' Only the prefix box is fixed at three digits, whatever the account length.
        mtbPrefijoProveedores.Mask = masc.Substring(0, 3)

        mtbCuentaCompras.Mask = masc.Substring(0, DigitosPlanContable)
        mtbDiferenciasRedondeo.Mask = masc.Substring(0, DigitosPlanContable)

        ' The template is changed and assigned back, so MaxInputLength limits typing to
        ' DigitosPlanContable characters in account cells of rows added afterwards, such as the
        ' rows the load routine adds.
        celda = dgvTiposDeIvaCompras.Columns("CuentaTipoIvaCompra").CellTemplate
        celda.MaxInputLength = DigitosPlanContable
        dgvTiposDeIvaCompras.Columns("CuentaTipoIvaCompra").CellTemplate = celda
        celda = dgvModosDePagoCompras.Columns("CuentaFormaPagoCompra").CellTemplate
        celda.MaxInputLength = DigitosPlanContable
        dgvModosDePagoCompras.Columns("CuentaFormaPagoCompra").CellTemplate = celda

    End Sub

End Class

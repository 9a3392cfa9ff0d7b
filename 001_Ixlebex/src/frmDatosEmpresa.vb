Public Class frmDatosEmpresa

#Region "Global Variables"
    Public Empresa As Integer

#End Region

#Region "Variables Locales"
    Dim Entrada As Boolean = True

#End Region

#Region "Eventos"

    ''' <summary>
    ''' Loading has to run before the version check below. Otherwise the stored TraspasarCompras
    ''' value would overwrite the forced unchecked state of the purchases box.
    ''' </summary>
    Private Sub frmDatosEmpresa_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown

        '---------> A3Con y Saec ------------

        cbVentas.Enabled = True
        cbCompras.Enabled = True

        CargaConfiguracionEmpresa()

        ' ---------------------------------------------------------------------------------------------------------------------------------------------------------------
        ' ---------------------------------------------------------------------------------------------------------------------------------------------------------------
        ' ---------------------------------------------------------------------------------------------------------------------------------------------------------------
        ' A partir de esta versión dejamos de usar el modo depuración en Agora[-Ip] para poder hacer sustituciones masivas y descomentamos el código en el enlace
        ' ---------------------------------------------------------------------------------------------------------------------------------------------------------------
        ' ---------------------------------------------------------------------------------------------------------------------------------------------------------------
        If (MySettings.VersionAgora = VersionAgora.Restauracion And CompilacionAgora < 471) _
           Or (MySettings.VersionAgora = VersionAgora.Retail And CompilacionAgora < 271) Then

            cbCompras.Checked = False
            ConfiguracionEmpresas(Empresa).TraspasarCompras = False
            cbCompras.Enabled = False

        End If

    End Sub

    ''' <summary>
    ''' The checks run first, then the company values are copied from the controls, then the whole
    ''' settings file is written to Garnonor.config.xml in the startup folder.
    ''' </summary>
    Private Sub label_Salir_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles label_Salir.Click

        ' ---------------------------------------------------------------------------------------------------------------------------------------------------------------
        ' ---------------------------------------------------------------------------------------------------------------------------------------------------------------
        ' ---------------------------------------------------------------------------------------------------------------------------------------------------------------
        ' A partir de esta versión dejamos de usar el modo depuración en Agora[-Ip] para poder hacer sustituciones masivas y descomentamos el código en el enlace
        ' ---------------------------------------------------------------------------------------------------------------------------------------------------------------
        ' ---------------------------------------------------------------------------------------------------------------------------------
        ' comprueba que estamos pidiendo una versión igual o menor que el código en que se deja de usar actualmente el modo depuración
        If (MySettings.VersionAgora = VersionAgora.Restauracion And CompilacionAgora < 471) _
           Or (MySettings.VersionAgora = VersionAgora.Retail And CompilacionAgora < 271) Then

            cbCompras.Checked = False
            ConfiguracionEmpresas(Empresa).TraspasarCompras = cbCompras.Checked

        End If

        ' VerificaDatos can return True after the user accepts leaving with neither sales nor
        ' purchases selected.
        If VerificaDatos() Then
            GuardaConfiguracionEmpresa()
            GuardaConfiguracion(Application.StartupPath & "\Garnonor.config.xml")
            Me.Close()
        End If

    End Sub

#Region "Digitos Plan Contable"

    Private Sub rb8digitos_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rb8digitos.CheckedChanged

        If rb8digitos.Checked Then
            CambioEnDigitosPlanContable()
        End If

    End Sub
    Private Sub rb9digitos_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rb9digitos.CheckedChanged

        If rb9digitos.Checked Then
            CambioEnDigitosPlanContable()
        End If

    End Sub
    Private Sub rb10digitos_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rb10digitos.CheckedChanged

        If rb10digitos.Checked Then
            CambioEnDigitosPlanContable()
        End If

    End Sub
    Private Sub rb11digitos_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rb11digitos.CheckedChanged

        If rb11digitos.Checked Then
            CambioEnDigitosPlanContable()
        End If

    End Sub
    Private Sub rb12digitos_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rb12digitos.CheckedChanged

        If rb12digitos.Checked Then
            CambioEnDigitosPlanContable()
        End If

    End Sub
    Private Sub rb7digitos_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rb7digitos.CheckedChanged

        If rb7digitos.Checked Then
            CambioEnDigitosPlanContable()
        End If

    End Sub
    Private Sub rb6digitos_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rb6digitos.CheckedChanged

        If rb6digitos.Checked Then
            CambioEnDigitosPlanContable()
        End If

    End Sub

#End Region

    Private Sub rbTratamientoIva_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbTratamientoIva.CheckedChanged

        If rbTratamientoIva.Checked Then
            ConfiguracionEmpresas(Empresa).TratamientoImpuesto = TratamientoImpuesto.Iva
        End If

    End Sub

    Private Sub rbTratamientoIgic_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbTratamientoIgic.CheckedChanged

        If rbTratamientoIgic.Checked Then
            ConfiguracionEmpresas(Empresa).TratamientoImpuesto = TratamientoImpuesto.Igic
        End If

    End Sub

#End Region

#Region "Funciones Locales"
    ''' <summary>
    ''' An empty company code stops at once with a message. A digit count of 0 only turns the group
    ''' red. If neither sales nor purchases is ticked, the Yes/No answer alone decides the result,
    ''' and Yes returns True even when the digit check failed.
    ''' </summary>
    Private Function VerificaDatos() As Boolean

        ' Todo bien de momento
        Dim TodoOk As Boolean = True

        ' Verifica que hay empresa contable indicada
        If tbCodigoEmpresa.Text = "" Then
            MsgBox("Debe indicar el código de la empresa contable")
            TodoOk = False
            lblEmpresaContable.ForeColor = Color.Crimson
            tbCodigoEmpresa.Select()
            Return False
        End If

        ' Verifica dígitos plan contable
        If ConfiguracionEmpresas(Empresa).DigitosPlanContable = 0 Then
            gbDigitosPlan.ForeColor = Color.Crimson
            TodoOk = False
        End If

        ' Verifica que hay indicada al menos una de las clases de traspaso
        If Not cbCompras.Checked And Not cbVentas.Checked Then
            If vbYes = MsgBox("Si no indica contabilizar ventas ni compras, el enlace no se ejecutará para esta empresa. ¿Desea salir?", MsgBoxStyle.YesNo, "¡Advertencia!") Then
                TodoOk = True
            Else : TodoOk = False
            End If

        End If

        Return TodoOk

    End Function

#Region "Digitos Plan Contable"
    ''' <summary>
    ''' The first call comes from CargaConfiguracionEmpresa when it ticks the stored digit button,
    ''' because no digit button starts checked. That call only clears Entrada, so no warning appears
    ''' on load. Every later change asks the question, and No ticks the previous button again.
    ''' </summary>
    Private Sub CambioEnDigitosPlanContable()
        Dim Anterior As Integer = ConfiguracionEmpresas(Empresa).DigitosPlanContable
        ' Para que no se produzca el cambio al entrar en el formulario
        If rb6digitos.Checked Then
            ConfiguracionEmpresas(Empresa).DigitosPlanContable = 6
        ElseIf rb7digitos.Checked Then
            ConfiguracionEmpresas(Empresa).DigitosPlanContable = 7
        ElseIf rb8digitos.Checked Then
            ConfiguracionEmpresas(Empresa).DigitosPlanContable = 8
        ElseIf rb9digitos.Checked Then
            ConfiguracionEmpresas(Empresa).DigitosPlanContable = 9
        ElseIf rb10digitos.Checked Then
            ConfiguracionEmpresas(Empresa).DigitosPlanContable = 10
        ElseIf rb11digitos.Checked Then
            ConfiguracionEmpresas(Empresa).DigitosPlanContable = 11
        ElseIf rb12digitos.Checked Then
            ConfiguracionEmpresas(Empresa).DigitosPlanContable = 12
        End If

        ' Comprueba que el cambio se produce por cambio real y no por autocambio al entrar
        If Not Entrada Then
            If vbYes = MsgBox("Si cambia el número de dígitos del plan contable tendrá que redefinir todas las cuentas. ¿Seguimos adelante?", MsgBoxStyle.YesNo, "¡Advertencia!") Then
                ReiniciarDatos = True

            Else
                ' Vuelve al número anterior; esa vuelta no pregunta.
                Entrada = True
                CType(gbDigitosPlan.Controls("rb" & Anterior & "digitos"), RadioButton).Checked = True
            End If
        Else
            Entrada = False ' No necesito controlar más la selección de radiobuttons
        End If

    End Sub

#End Region

#End Region

#Region "Formularios Locales"

    ''' <summary>
    ''' A stored digit count of 0 becomes 8 here. A count outside 6 to 12 ticks no button, so
    ''' Entrada stays True and the first change the user makes raises no warning.
    ''' </summary>
    Private Sub CargaConfiguracionEmpresa()

        If ConfiguracionEmpresas(Empresa).DigitosPlanContable = 0 Then
            ConfiguracionEmpresas(Empresa).DigitosPlanContable = 8
        End If

        ' Ticking one tax button clears the other, since both are in the same group box. IVA is
        ' ticked by default in the designer.
        If ConfiguracionEmpresas(Empresa).TratamientoImpuesto = TratamientoImpuesto.Igic Then
            rbTratamientoIva.Checked = False
            rbTratamientoIgic.Checked = True
        Else
            rbTratamientoIva.Checked = True
            rbTratamientoIgic.Checked = False
        End If

        Select Case ConfiguracionEmpresas(Empresa).DigitosPlanContable
            Case 6
                rb6digitos.Checked = True

            Case 7
                rb7digitos.Checked = True

            Case 8
                rb8digitos.Checked = True

            Case 9
                rb9digitos.Checked = True

            Case 10
                rb10digitos.Checked = True

            Case 11
                rb11digitos.Checked = True

            Case 12
                rb12digitos.Checked = True

        End Select

        tbNombreEmpresa.Text = ConfiguracionEmpresas(Empresa).NombreDeLaEmpresa

        tbCodigoEmpresa.Text = ConfiguracionEmpresas(Empresa).idEmpresa & ""
        ' The '.' in the "&&&.&&&&&&" mask is the culture's decimal separator. The text holds
        ' three characters, that separator, then six characters.
        tbDepartamento.Text = ConfiguracionEmpresas(Empresa).DepartamentoProyecto & ""
        cbCompras.Checked = ConfiguracionEmpresas(Empresa).TraspasarCompras
        cbVentas.Checked = ConfiguracionEmpresas(Empresa).TraspasarVentas

        mtbUltimoRepercutido.Text = ConfiguracionEmpresas(Empresa).UltimoNumeroRegistroIvaRepercutido
        mtbUltimoSoportado.Text = ConfiguracionEmpresas(Empresa).UltimoNumeroRegistroIvaSoportado
        mtbLibroDeIva.Text = ConfiguracionEmpresas(Empresa).LibroDeIva

        ' ---------------------------------------------------------------------------------------------------------------------------------------------------------------
        ' ---------------------------------------------------------------------------------------------------------------------------------------------------------------
        ' ---------------------------------------------------------------------------------------------------------------------------------------------------------------
        ' A partir de esta versión dejamos de usar el modo depuración en Agora[-Ip] para poder hacer sustituciones masivas y descomentamos el código en el enlace
        ' ---------------------------------------------------------------------------------------------------------------------------------------------------------------
        ' ---------------------------------------------------------------------------------------------------------------------------------------------------------------

        If MySettings.AplicacionContable = AplicacionContable.Contasol Then
            gbContaplus.Enabled = False
            gbContasol.Enabled = True

        End If

        If MySettings.AplicacionContable = AplicacionContable.Contaplus Then
            gbContasol.Enabled = False
            gbContaplus.Enabled = True
        End If

        If MySettings.AplicacionContable = AplicacionContable.A3con Then
            gbContasol.Enabled = False
            gbContaplus.Enabled = False

        End If

        If MySettings.AplicacionContable = AplicacionContable.SaecData Then
            gbContasol.Enabled = False
            gbContaplus.Enabled = False
        End If

    End Sub

    ''' <summary>
    ''' If no digit button is ticked, DigitosPlanContable keeps its previous value.
    ''' </summary>
    Private Sub GuardaConfiguracionEmpresa()

        If rbTratamientoIva.Checked Then
            ConfiguracionEmpresas(Empresa).TratamientoImpuesto = TratamientoImpuesto.Iva
        Else
            ConfiguracionEmpresas(Empresa).TratamientoImpuesto = TratamientoImpuesto.Igic
        End If

        If rb6digitos.Checked Then
            ConfiguracionEmpresas(Empresa).DigitosPlanContable = 6
        ElseIf rb7digitos.Checked Then
            ConfiguracionEmpresas(Empresa).DigitosPlanContable = 7
        ElseIf rb8digitos.Checked Then
            ConfiguracionEmpresas(Empresa).DigitosPlanContable = 8
        ElseIf rb9digitos.Checked Then
            ConfiguracionEmpresas(Empresa).DigitosPlanContable = 9
        ElseIf rb10digitos.Checked Then
            ConfiguracionEmpresas(Empresa).DigitosPlanContable = 10
        ElseIf rb11digitos.Checked Then
            ConfiguracionEmpresas(Empresa).DigitosPlanContable = 11
        ElseIf rb12digitos.Checked Then
            ConfiguracionEmpresas(Empresa).DigitosPlanContable = 12
        End If

        ConfiguracionEmpresas(Empresa).TraspasarCompras = cbCompras.Checked
        ConfiguracionEmpresas(Empresa).TraspasarVentas = cbVentas.Checked

        ConfiguracionEmpresas(Empresa).DepartamentoProyecto = tbDepartamento.Text

        ConfiguracionEmpresas(Empresa).idEmpresa = tbCodigoEmpresa.Text
        ' Both register boxes accept 0 to 99999 digits and return digits only. An empty box
        ' counts as 0.
        ConfiguracionEmpresas(Empresa).UltimoNumeroRegistroIvaRepercutido = CInt(Val(mtbUltimoRepercutido.Text))
        ConfiguracionEmpresas(Empresa).UltimoNumeroRegistroIvaSoportado = CInt(Val(mtbUltimoSoportado.Text))

        ConfiguracionEmpresas(Empresa).NombreDeLaEmpresa = tbNombreEmpresa.Text

        ' The mask "9" allows a single optional digit, so the book number ranges from 0 to 9 and
        ' an empty box counts as 0.
        ConfiguracionEmpresas(Empresa).LibroDeIva = CInt(Val(mtbLibroDeIva.Text))

    End Sub

#Region "EventosMaskedTextBox"

    Private Sub tbCodigoEmpresa_LostFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tbCodigoEmpresa.LostFocus
        tbCodigoEmpresa.ForeColor = Color.Black
    End Sub

    ''' <summary>
    ''' The mask is applied only when the box gets focus. The code loaded on entry is therefore not
    ''' masked until the user clicks into it.
    ''' </summary>
    Private Sub tbCodigoEmpresa_GotFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tbCodigoEmpresa.GotFocus
        ' Bajo Mono asignar Mask borra el texto: se repone el código que había.
        Dim Codigo As String = tbCodigoEmpresa.Text

        ' For A3con the code is exactly five digits, for example 00012. For the other applications
        ' it is five letters or digits.
        If MySettings.AplicacionContable = AplicacionContable.A3con Then
            tbCodigoEmpresa.Mask = "00000"
            tbCodigoEmpresa.Text = Codigo
            Return
        End If

        tbCodigoEmpresa.Mask = "AAAAA"
        tbCodigoEmpresa.Text = Codigo

    End Sub

#End Region

#End Region

End Class

''' <summary>
''' Date-range dialog for a transfer run: on load it sets and bounds two date pickers from shared
''' values, and its two checkboxes write straight into the shared flags TraspasoVentas and
''' TraspasoCompras. The caller reads Aceptar, DesdeFecha, HastaFecha and BorrarFicheros after the
''' form closes. Aceptar becomes True only when the per-local configuration check passes and Desde
''' is not after Hasta; the exit label sets it False.
''' </summary>
Public Class frmRangoFechas

    Property Aceptar As Boolean
    Property DesdeFecha As Date
    Property HastaFecha As Date
    Property BorrarFicheros As Boolean

    Private Sub frmRangoFechas_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Try
            ' Desde fecha
            If MySettings.UltimaFechaTraspasada > "01/01/2019" Then
                ' A range that was transferred before resumes the day after it, e.g. last
                ' transferred 15 March gives 16 March; any exception here leaves the picker's
                ' default value.
                dtpDesdeFecha.Value = DateAdd(DateInterval.Day, 1, MySettings.UltimaFechaTraspasada)
            Else
                dtpDesdeFecha.Value = FechaPrimerTicket
            End If
        Catch ex As Exception

        End Try

        ' The start may go back to whichever is earlier, first purchase or first ticket, so
        ' purchases older than all tickets stay selectable.
        If FechaPrimeraCompra < FechaPrimerTicket Then
            dtpDesdeFecha.MinDate = FechaPrimeraCompra
        Else
            dtpDesdeFecha.MinDate = FechaPrimerTicket
        End If
        dtpDesdeFecha.MaxDate = FechaDelUltimoCierre

        ' Minimo y máximo de hasta fecha
        dtpHastaFecha.MinDate = FechaPrimerTicket
        dtpHastaFecha.MaxDate = FechaDelUltimoCierre

        ' If the box was checked, unchecking it also fires its change handler, clearing
        ' TraspasoCompras.
        If GenerarCompras = False Then
            cbCompras.Enabled = False
            cbCompras.Checked = False
        End If

    End Sub

    Private Sub cbVentas_CheckedChanged(sender As Object, e As EventArgs) Handles cbVentas.CheckedChanged
        TraspasoVentas = cbVentas.Checked
    End Sub

    Private Sub cbCompras_CheckedChanged(sender As Object, e As EventArgs) Handles cbCompras.CheckedChanged
        TraspasoCompras = cbCompras.Checked
    End Sub

    Private Sub label_Salir_Click(sender As Object, e As EventArgs) Handles label_Salir.Click
        Aceptar = False
        Close()
    End Sub

    Private Sub LblAceptar_Click(sender As Object, e As EventArgs) Handles lblAceptar.Click
        If CompruebaConfiguracion() Then
            If dtpDesdeFecha.Value.Date > dtpHastaFecha.Value.Date Then
                MsgBox("La fecha Desde debe ser igual o anterior a Hasta")
                Exit Sub
            End If

            If MsgBox("Desea reprocesar la fechas existentes?", MsgBoxStyle.YesNo, "title") = MsgBoxResult.Yes Then
                BorrarFicheros = True
            Else
                BorrarFicheros = False
            End If

            ' Date drops the time part, so the range covers whole days.
            DesdeFecha = dtpDesdeFecha.Value.Date
            HastaFecha = dtpHastaFecha.Value.Date
            Aceptar = True
        Else
            Aceptar = False
        End If
        Close()
    End Sub

    Private Function CompruebaConfiguracion() As Boolean
        Dim bResult As Boolean = True
        Dim iNumeroDeLocales As Integer

        Dim i As Integer

        ' Restricción del número de locales en función de la licencia
        If NumeroDeLocales < NumeroDeLocalesConLicencia Then iNumeroDeLocales = NumeroDeLocales Else iNumeroDeLocales = NumeroDeLocalesConLicencia

        ' Only the first min(NumeroDeLocales, NumeroDeLocalesConLicencia) locals are checked, e.g.
        ' 5 locals with 3 licensed gives indices 0 to 2.
        Try
            'Compruebo los parámetros
            For i = 0 To iNumeroDeLocales - 1
                ' Every checked local with zero digits gets its own message; the loop does not
                ' stop at the first failure.
                If ConfiguracionEmpresas(ConfiguracionLocales(i).IndiceEmpresa).DigitosPlanContable = 0 Then
                    MsgBox("Los dígitos del plan contable no pueden ser 0 para el local " & ConfiguracionLocales(i).NombreDelLocal)
                    bResult = False
                End If
            Next
            Return bResult
        Catch ex As Exception
            ' Any exception is logged and treated as a failed check.
            Errores_Log(ex.ToString)
            Return False
        End Try
    End Function
End Class

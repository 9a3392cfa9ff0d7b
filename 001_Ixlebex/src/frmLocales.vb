' Fills a grid with each configured local on load, lets licensed rows open the account editor by
' array index, and saves the account configuration to an XML file beside the executable when the
' exit label is clicked.
Imports System.Windows.Forms

Public Class frmLocales
    Private Sub dgvLocales_CellContentClick(sender As Object, e As DataGridViewCellEventArgs) Handles dgvLocales.CellContentClick
        Dim frm As New frmCuentasLocal
        ' RowIndex is -1 for the header row, and only licensed rows hold "Editar", so other clicks
        ' open nothing.
        If e.RowIndex >= 0 AndAlso dgvLocales.Rows(e.RowIndex).Cells("dgvSeleccionar").Value = "Editar" Then
            ' This column stores the local's index into ConfiguracionLocales, not its IdLocal.
            frm.local = CInt(dgvLocales.Rows(e.RowIndex).Cells("dgvObjetoLocal").Value)
            frm.ShowDialog()
            ' Forms shown with ShowDialog are not disposed on close, so this releases it.
            frm.Dispose()
        End If
    End Sub

    Private Sub label_Salir_Click(sender As Object, e As EventArgs) Handles label_Salir.Click
        GuardaConfiguracionDeCuentas(Application.StartupPath & "\Garnonor.accounts.xml")
        Me.Close()
    End Sub

    Private Sub frmLocales_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Dim c As Integer
        ' c counts grid rows separately because locals with an empty IdLocal are skipped; if local
        ' 1 is empty, local 2 lands in row 1.
        c = 0
        With dgvLocales
            For local As Integer = 0 To NumeroDeLocales - 1
                If ConfiguracionLocales(local).IdLocal <> "" Then
                    .Rows.Add()
                    .Rows(c).Cells("dgvIdLocal").Value = ConfiguracionLocales(local).IdLocal
                    .Rows(c).Cells("dgvNombreLocal").Value = ConfiguracionLocales(local).NombreDelLocal
                    ' Licensing goes by array index: with three licensed locals, indexes 0 to 2
                    ' are editable and 3 onward are not.
                    If local >= NumeroDeLocalesConLicencia Then
                        .Rows(c).Cells("dgvSeleccionar").Value = "Sin licencia"
                    Else
                        .Rows(c).Cells("dgvSeleccionar").Value = "Editar"
                    End If

                    .Rows(c).Cells("dgvObjetoLocal").Value = local
                    c += 1
                End If
            Next
        End With
    End Sub
End Class

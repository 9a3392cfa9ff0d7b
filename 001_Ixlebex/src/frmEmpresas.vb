''' <summary>
''' Lists company configurations in a grid and opens an edit dialog for a clicked row. On load and
''' after each dialog closes, the grid is rebuilt from ConfiguracionEmpresas for indexes 0 through
''' NumeroDeEmpresas. A slot with an empty id shows "Nueva", and clicking it raises NumeroDeEmpresas
''' so the next rebuild shows one more slot. The exit label saves account configuration to an XML
''' file beside the executable.
''' </summary>
Public Class frmEmpresas
    Private Sub dgvEmpresas_CellContentClick(sender As Object, e As DataGridViewCellEventArgs) Handles dgvEmpresas.CellContentClick
        Dim form As frmDatosEmpresa
        ' A header click gives RowIndex -1 and is ignored.
        If e.RowIndex >= 0 Then
            form = New frmDatosEmpresa
            ' The hidden cell holds the array index, so the dialog receives an index.
            form.Empresa = dgvEmpresas.Rows(e.RowIndex).Cells("dgvObjetoEmpresa").Value
            If dgvEmpresas.Rows(e.RowIndex).Cells("dgvSeleccionarEmpresa").Value = "Nueva" Then
                ' The count rises before the dialog opens, so the rebuild adds a slot even if
                ' nothing is saved.
                NumeroDeEmpresas = NumeroDeEmpresas + 1
            End If
            form.ShowDialog()
            form.Dispose()
            CargaEmpresas()
        End If
    End Sub

    Private Sub label_Salir_Click(sender As Object, e As EventArgs) Handles label_Salir.Click
        GuardaConfiguracionDeCuentas(Application.StartupPath + "\Garnonor.accounts.xml")
        Me.Close()
    End Sub

    Private Sub frmEmpresas_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        CargaEmpresas()
    End Sub

    Private Sub CargaEmpresas()
        dgvEmpresas.Rows.Clear()
        ' The bound is inclusive: a count of 2 gives rows 0, 1 and 2.
        For i = 0 To NumeroDeEmpresas
            If ConfiguracionEmpresas(i).IdEmpresa <> "" Then
                dgvEmpresas.Rows.Add()
                ' Rows(i) is the row just added, because Clear empties the grid and each index
                ' adds exactly one row.
                dgvEmpresas.Rows(i).Cells("dgvIdEmpresa").Value = ConfiguracionEmpresas(i).IdEmpresa
                dgvEmpresas.Rows(i).Cells("dgvNombreEmpresa").Value = ConfiguracionEmpresas(i).NombreDeLaEmpresa
                If i > 999 Then
                    dgvEmpresas.Rows(i).Cells("dgvSeleccionarEmpresa").Value = "Sin licencia"
                Else
                    dgvEmpresas.Rows(i).Cells("dgvSeleccionarEmpresa").Value = "Editar"
                End If
                dgvEmpresas.Rows(i).Cells("dgvObjetoEmpresa").Value = i
            Else
                dgvEmpresas.Rows.Add()
                dgvEmpresas.Rows(i).Cells("dgvSeleccionarEmpresa").Value = "Nueva"
                dgvEmpresas.Rows(i).Cells("dgvObjetoEmpresa").Value = i
            End If
        Next
    End Sub
End Class

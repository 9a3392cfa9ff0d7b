''' <summary>
''' Lists the configured warehouses in a grid and opens the account editor for a chosen row, passing
''' it the warehouse's position in ConfiguracionAlmacenes. Closing through the exit label saves the
''' account configuration to an XML file.
''' </summary>
Public Class frmAlmacenes

    Private Sub dgvAlmacenes_CellContentClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dgvAlmacenes.CellContentClick
        If e.RowIndex < 0 Then Exit Sub
        Dim FormularioConfiguracionDeCuentasDeAlmacen As New frmCuentasAlmacen
        ' Only rows loaded with the text "Editar" open the editor, so rows marked "Sin licencia"
        ' do nothing when clicked.
        If dgvAlmacenes.Rows(e.RowIndex).Cells("dgvSeleccionarAlmacen").Value = "Editar" Then
            FormularioConfiguracionDeCuentasDeAlmacen.Almacen = CInt(dgvAlmacenes.Rows(e.RowIndex).Cells("dgvObjetoAlmacen").Value)
            FormularioConfiguracionDeCuentasDeAlmacen.ShowDialog()
            FormularioConfiguracionDeCuentasDeAlmacen.Dispose()
        End If
    End Sub

    Private Sub label_Salir_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles label_Salir.Click
        ' The configuration is written next to the executable before the form closes.
        GuardaConfiguracionDeCuentas(Application.StartupPath & "\Garnonor.accounts.xml")
        Me.Close()
    End Sub

    Private Sub frmAlmacenes_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Dim i, Fila As Integer
        For i = 0 To NumeroDeAlmacenes - 1
            ' Entries with an empty Id are skipped, and Fila counts only the rows added. For
            ' example, if entry 1 is empty, entry 2 fills grid row 1 and stores index 2.
            If ConfiguracionAlmacenes(i).IdAlmacen <> "" Then
                dgvAlmacenes.Rows.Add()
                dgvAlmacenes.Rows(Fila).Cells("dgvIdAlmacen").Value = ConfiguracionAlmacenes(i).IdAlmacen
                dgvAlmacenes.Rows(Fila).Cells("dgvNombreAlmacen").Value = ConfiguracionAlmacenes(i).NombreDelAlmacen
                If GenerarCompras = False Then
                    dgvAlmacenes.Rows(Fila).Cells("dgvSeleccionarAlmacen").Value = "Sin licencia"
                Else
                    dgvAlmacenes.Rows(Fila).Cells("dgvSeleccionarAlmacen").Value = "Editar"
                End If
                dgvAlmacenes.Rows(Fila).Cells("dgvObjetoAlmacen").Value = i
                Fila = Fila + 1
            End If
        Next
    End Sub
End Class

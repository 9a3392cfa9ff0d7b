' Sustituto de System.Management (WMI de Windows) para HuellaDigital.GetVolumeSerial: sólo Win32_PhysicalMedia,
' un objeto por disco físico de /sys/block con MediaType (29, disco duro, si no es extraíble) y SerialNumber leídos
' de esta máquina; el valor que no se puede leer queda vacío.
Imports System.IO

Namespace Global.System.Management

    Friend Class ManagementClass
        Private ReadOnly Clase As String

        Sub New(path As String)
            Clase = path
        End Sub

        Public Function GetInstances() As ManagementObjectCollection
            If Not Clase.Equals("Win32_PhysicalMedia", StringComparison.OrdinalIgnoreCase) Then Throw New NotSupportedException("Clase WMI no disponible en el sustituto: " & Clase)
            Dim discos As New ManagementObjectCollection
            ' Sólo los dispositivos de bloque con dispositivo físico (no loop, zram, dm...).
            For Each bloque In Directory.GetDirectories("/sys/block").OrderBy(Function(d) d)
                If Not Directory.Exists(bloque & "/device") Then Continue For
                Dim disco As New ManagementObject
                disco.Propiedades("MediaType") = If(CylaRo.LeeValor(bloque & "/removable") = "0", CObj(29US), Nothing)
                Dim serie As String = CylaRo.LeeValor(bloque & "/serial")
                If serie = "" Then serie = CylaRo.LeeValor(bloque & "/device/serial")
                ' Página 80h de VPD (SCSI/SATA): cuatro bytes de cabecera y el número de serie.
                If serie = "" AndAlso File.Exists(bloque & "/device/vpd_pg80") Then
                    Try
                        serie = Text.Encoding.ASCII.GetString(File.ReadAllBytes(bloque & "/device/vpd_pg80").Skip(4).ToArray).Trim
                    Catch ex As Exception
                    End Try
                End If
                disco.Propiedades("SerialNumber") = serie
                discos.Add(disco)
            Next
            Return discos
        End Function
    End Class

    Friend Class ManagementObjectCollection
        Inherits List(Of ManagementObject)
    End Class

    Friend Class ManagementObject
        Friend ReadOnly Propiedades As New Dictionary(Of String, Object)

        Default Public ReadOnly Property Item(propertyName As String) As Object
            Get
                Return If(Propiedades.ContainsKey(propertyName), Propiedades(propertyName), Nothing)
            End Get
        End Property
    End Class

End Namespace

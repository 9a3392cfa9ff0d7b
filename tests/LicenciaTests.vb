' Pruebas del control de licencia con el sustituto WMI (stubs/Wmi) y el sustituto SQL Server (127.0.0.1:14330).
<Collection("Global")>
Public Class LicenciaTests

    <Fact>
    Public Sub GetUniqueID_DaLosMismos32DigitosHexEnDosLlamadas()
        Dim id As String = HuellaDigital.GetUniqueID()
        Assert.Matches("^[0-9A-F]{32}$", id)
        Assert.Equal(id, HuellaDigital.GetUniqueID())
    End Sub

End Class

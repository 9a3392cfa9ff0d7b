' Pruebas del control de licencia con el sustituto WMI (stubs/Wmi) y el sustituto SQL Server (127.0.0.1:14330).
' Sin fichero de licencia en tests/bin: VerificaLicencia decide por el primer ticket de la base.
<Collection("Global")>
Public Class LicenciaTests

    <Fact>
    Public Sub GetUniqueID_DaLosMismos32DigitosHexEnDosLlamadas()
        Dim id As String = HuellaDigital.GetUniqueID()
        Assert.Matches("^[0-9A-F]{32}$", id)
        Assert.Equal(id, HuellaDigital.GetUniqueID())
    End Sub

    <Fact>
    Public Sub VerificaLicencia_SinFicheroYPrimerTicketDeHaceMasDe30Dias_NoExisteElFichero()
        AccesoSqlTests.ApuntaA("Agora")

        Assert.Equal(ControlLicencia.NoExisteElFichero, VerificaLicencia())
        Assert.Equal(FormateaCadena(HuellaDigital.GetUniqueID()), HuellaCalculada)
    End Sub

    <Fact>
    Public Sub VerificaLicencia_SinFicheroYPrimerTicketDentroDe30Dias_ModoDemo()
        AccesoSqlTests.ApuntaA("LicenciaDemo")
        Assert.True(ConectaSqlServer())
        For Each sentencia In {"DELETE FROM Ticket", "INSERT INTO Ticket (BusinessDay) VALUES (@dia)"}
            Dim comando As Data.SqlClient.SqlCommand = myConn.CreateCommand()
            comando.CommandText = sentencia
            comando.Parameters.AddWithValue("@dia", Today.AddDays(-10).ToString("yyyy-MM-dd HH:mm:ss"))
            comando.ExecuteNonQuery()
        Next
        DesconectaSqlServer()

        Assert.Equal(ControlLicencia.ModoDemo, VerificaLicencia())
    End Sub

End Class

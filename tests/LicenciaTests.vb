' Pruebas del control de licencia con el sustituto WMI (stubs/Wmi) y el sustituto SQL Server (127.0.0.1:14330).
' Sin fichero de licencia en tests/bin: VerificaLicencia decide por el primer ticket de la base.
<Collection("Global")>
Public Class LicenciaTests

    ' Escribe en una carpeta temporal, que pasa a ser RutaAis, un hibernate.cfg.xml que apunta a esa base del sustituto.
    Private Shared Sub ApuntaA(baseDeDatos As String)
        Dim carpeta As String = Path.Combine(Path.GetTempPath(), "LicenciaTests")
        Directory.CreateDirectory(carpeta)
        File.WriteAllText(Path.Combine(carpeta, "hibernate.cfg.xml"),
            "<hibernate-configuration xmlns=""urn:nhibernate-configuration-2.2""><session-factory>" &
            "<property name=""connection.connection_string"">Server=127.0.0.1,14330;Database=" & baseDeDatos &
            ";User Id=sa;Password=x</property></session-factory></hibernate-configuration>")
        MySettings.RutaAis = carpeta
    End Sub

    <Fact>
    Public Sub GetUniqueID_DaLosMismos32DigitosHexEnDosLlamadas()
        Dim id As String = HuellaDigital.GetUniqueID()
        Assert.Matches("^[0-9A-F]{32}$", id)
        Assert.Equal(id, HuellaDigital.GetUniqueID())
    End Sub

    <Fact>
    Public Sub VerificaLicencia_SinFicheroYPrimerTicketDeHaceMasDe30Dias_NoExisteElFichero()
        ApuntaA("Agora")

        Assert.Equal(ControlLicencia.NoExisteElFichero, VerificaLicencia())
        Assert.Equal(FormateaCadena(HuellaDigital.GetUniqueID()), HuellaCalculada)
    End Sub

    <Fact>
    Public Sub VerificaLicencia_SinFicheroYPrimerTicketDentroDe30Dias_ModoDemo()
        ApuntaA("LicenciaDemo")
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

' Pruebas de AccesoSql contra el sustituto stubs/SqlServer, arrancado para la ejecución de pruebas en 127.0.0.1:14330.
<Collection("Global")>
Public Class AccesoSqlTests

    ' Escribe en una carpeta temporal, que pasa a ser RutaAis, un hibernate.cfg.xml que apunta a esa base del sustituto.
    Friend Shared Sub ApuntaA(baseDeDatos As String)
        ' A fixed folder name, unlike the GUID folders in the other tests: each call overwrites
        ' the same hibernate.cfg.xml, so the tests rely on the "Global" collection running them
        ' one at a time.
        Dim carpeta As String = Path.Combine(Path.GetTempPath(), "AccesoSqlTests")
        Directory.CreateDirectory(carpeta)
        File.WriteAllText(Path.Combine(carpeta, "hibernate.cfg.xml"),
            "<hibernate-configuration xmlns=""urn:nhibernate-configuration-2.2""><session-factory>" &
            "<property name=""connection.connection_string"">Server=127.0.0.1,14330;Database=" & baseDeDatos &
            ";User Id=sa;Password=x</property></session-factory></hibernate-configuration>")
        MySettings.RutaAis = carpeta
        ' Gives the last transferred date a known start, so the later check can tell that one of
        ' the reads moved it.
        MySettings.UltimaFechaTraspasada = #2024-03-01#
    End Sub

    <Fact>
    Public Sub LeePrimerTicketCompraYUltimoCierre_DesdeLaBase()
        ApuntaA("Agora")

        Assert.True(LeePrimerTicket())
        Assert.True(LeePrimeraCompra())
        Assert.True(LeeUltimoCierre())

        Assert.Equal(#2024-03-04#, FechaPrimerTicket)
        ' The date moves from 2024-03-01, set by ApuntaA, to the first ticket's day.
        Assert.Equal(#2024-03-04#, MySettings.UltimaFechaTraspasada)
        Assert.Equal(#2024-03-05#, FechaPrimeraCompra)
        Assert.Equal(#2024-03-06 23:30#, FechaDelUltimoCierre)
    End Sub

    <Fact>
    Public Sub LeeUltimoCierre_TicketsSinCierre_DevuelveElDiaAnteriorAlPrimerTicket()
        ' Empties SystemCloseOut in this base over a connection of its own, so LeeUltimoCierre
        ' must take its no-close-out path.
        ApuntaA("SinCierres")
        Assert.True(ConectaSqlServer())
        Dim borra As Data.SqlClient.SqlCommand = myConn.CreateCommand()
        borra.CommandText = "DELETE FROM SystemCloseOut"
        borra.ExecuteNonQuery()
        DesconectaSqlServer()

        ' LeePrimerTicket has to run first: with no close-out, the expected close date,
        ' 2024-03-03, is one day before the first ticket.
        Assert.True(LeePrimerTicket())
        Assert.True(LeeUltimoCierre())

        Assert.Equal(#2024-03-03#, FechaDelUltimoCierre)
    End Sub

    <Fact>
    Public Sub ObtenerTipoDeDocumento_DevuelveElNombreDelTipo()
        ApuntaA("Agora")

        ' The code "R1" is looked up in the base and comes back as its type name.
        Assert.Equal("BasicRefund", ObtenerTipoDeDocumento("R1"))
    End Sub

End Class

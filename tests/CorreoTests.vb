' Pruebas del envío de correo (Correo.Enviar_Correo) a través del sustituto SMTP (stubs/Smtp) en 127.0.0.1:2525.
' El sustituto se arranca con la carpeta tests/bin/correo, donde estas pruebas leen los .eml que recibe.
Imports MimeKit

<Collection("Global")>
Public Class CorreoTests
    Private ReadOnly Buzon As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "correo")

    Private Function Recibidos() As String()
        Return If(Directory.Exists(Buzon), Directory.GetFiles(Buzon, "*.eml"), {})
    End Function

    Private Sub AjustesDeCorreo(Servidor As String, Carpeta As String)
        MySettings = New Configuracion With {
            .Servidor = Servidor, .Puerto = "2525", .Usuario = "usuario", .Contraseña = "secreta", .SSl = False,
            .Correo = "gestor@example.com", .CuentaEnvio = "enlace@example.com", .CarpetaDeTrabajo = Carpeta,
            .AplicacionContable = AplicacionContable.Contaplus, .ModoSociedad = Modo.MultiplesSociedades}
        NumeroDeEmpresas = 2
        ReDim FicherosEnvio(99)
        ' Como los deja ExportaSubcuentasContaplus / ExportaAsientosContaplus: dos huecos por empresa.
        For i = 0 To 1
            ConfiguracionEmpresas(i) = New ConfiguracionEmpresa With {.IdEmpresa = "E" & i, .NombreDeLaEmpresa = "Empresa " & i}
            Directory.CreateDirectory(Path.Combine(Carpeta, "E" & i))
            FicherosEnvio(i * 2) = Carpeta & "\E" & i & "\Diario.csv"
            FicherosEnvio(i * 2 + 1) = Carpeta & "\E" & i & "\Subcuentas.csv"
            File.WriteAllText(FicherosEnvio(i * 2), "diario E" & i)
            File.WriteAllText(FicherosEnvio(i * 2 + 1), "subcuentas E" & i)
        Next
    End Sub

    <Fact>
    Public Sub EnviarCorreo_ConFicheros_EntregaUnMensajePorEmpresaConSusFicheros()
        Dim carpeta As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"))
        AjustesDeCorreo("127.0.0.1", carpeta)
        Dim antes = Recibidos()

        Assert.True(Enviar_Correo("Enlace contable", "Enlace contable desde: 04/03/2024 hasta: 06/03/2024", True))

        Dim mensajes = Recibidos().Except(antes).OrderBy(Function(f) f).Select(Function(f) MimeMessage.Load(f)).ToList()
        Assert.Equal({"Enlace contable Empresa 0", "Enlace contable Empresa 1"}, mensajes.Select(Function(m) m.Subject))
        For i = 0 To 1
            Assert.Equal("gestor@example.com", mensajes(i).To.Mailboxes.Single.Address)
            Dim adjuntos = mensajes(i).Attachments.Cast(Of MimePart).ToList()
            Assert.Equal({"Diario.csv", "Subcuentas.csv"}, adjuntos.Select(Function(a) a.FileName))
            Assert.Equal({"diario E" & i, "subcuentas E" & i}, adjuntos.Select(Function(a) New StreamReader(a.Content.Open()).ReadToEnd()))
        Next
        ' Tras el envío los adjuntos quedan cerrados: cada fichero se abre en exclusiva.
        For Each fichero In FicherosEnvio.Take(4)
            File.Open(fichero, FileMode.Open, FileAccess.ReadWrite, FileShare.None).Dispose()
        Next
        Directory.Delete(carpeta, True)
    End Sub

    ' Sin servidor, o con un servidor que no contesta: devuelve False y no envía nada. El error no se
    ' muestra en un mensaje, porque sin la consola (en el servicio) nadie lo cerraría.
    <Theory>
    <InlineData("", "2525")>
    <InlineData("127.0.0.1", "1")>
    Public Sub EnviarCorreo_SinServidorOQueNoContesta_DevuelveFalseYNoEnvia(servidor As String, puerto As String)
        Dim carpeta As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"))
        AjustesDeCorreo(servidor, carpeta)
        MySettings.Puerto = puerto
        Dim antes = Recibidos()

        Dim envio = Threading.Tasks.Task.Run(Function() Enviar_Correo("Enlace contable", "texto", True))
        Assert.True(envio.Wait(30000))
        Assert.False(envio.Result)

        Assert.Equal(antes, Recibidos())
        Directory.Delete(carpeta, True)
    End Sub

End Class

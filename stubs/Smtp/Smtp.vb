' Sustituto de un servidor de correo: servidor SMTP en 127.0.0.1 (el protocolo lo hace el paquete SmtpServer) que
' acepta AUTH con cualquier usuario y guarda cada mensaje recibido como un fichero .eml en una carpeta.
' Uso: dotnet Smtp.dll <puerto> <carpeta>
Imports System.Buffers
Imports System.IO
Imports System.Net
Imports System.Threading
Imports SmtpServer
Imports SmtpServer.Authentication
Imports SmtpServer.ComponentModel
Imports SmtpServer.Protocol
Imports SmtpServer.Storage

Module Smtp
    Private Carpeta As String
    Private Contador As Integer

    Sub Main(args As String())
        Dim puerto As Integer = CInt(args(0))
        Carpeta = Path.GetFullPath(args(1))
        Directory.CreateDirectory(Carpeta)
        Dim opciones = New SmtpServerOptionsBuilder().ServerName("127.0.0.1").Endpoint(
            Sub(b) b.Endpoint(New IPEndPoint(IPAddress.Loopback, puerto)).AllowUnsecureAuthentication(True)).Build()
        Dim servicios As New ServiceProvider
        servicios.Add(New Autenticador)
        servicios.Add(New Buzon)
        Console.WriteLine("Servidor SMTP en 127.0.0.1:" & puerto & ", mensajes en " & Carpeta)
        Dim servidor As New SmtpServer.SmtpServer(opciones, servicios)
        servidor.StartAsync(CancellationToken.None).Wait()
    End Sub

    ''' <summary>Acepta cualquier usuario y contraseña.</summary>
    Private Class Autenticador
        Inherits UserAuthenticator

        Public Overrides Function AuthenticateAsync(context As ISessionContext, user As String, password As String, cancellationToken As CancellationToken) As Task(Of Boolean)
            Console.WriteLine("AUTH " & user)
            Return Task.FromResult(True)
        End Function
    End Class

    ''' <summary>Escribe el mensaje tal como llega en un .eml nuevo antes de responder 250.</summary>
    Private Class Buzon
        Inherits MessageStore

        Public Overrides Function SaveAsync(context As ISessionContext, transaction As IMessageTransaction, buffer As ReadOnlySequence(Of Byte), cancellationToken As CancellationToken) As Task(Of SmtpResponse)
            Dim fichero As String = Path.Combine(Carpeta, Now.ToString("yyyyMMdd-HHmmss-fff") & "-" & Interlocked.Increment(Contador) & ".eml")
            File.WriteAllBytes(fichero, buffer.ToArray())
            Console.WriteLine("Mensaje guardado: " & fichero)
            Return Task.FromResult(SmtpResponse.Ok)
        End Function
    End Class
End Module

' Sends the notification e-mail over SMTP with MailKit. Server, credentials and recipient come
' from the shared MySettings in Declaraciones, and the function returns False at once when any of
' them is blank. One MimeMessage and one BodyBuilder are reused on every pass. Each company gets
' its own subject, its own block of attachments from FicherosEnvio and its own SMTP connection,
' while A3con sends a single message.
Imports System.IO
Imports MailKit.Net.Smtp
Imports MimeKit


Module Correo
    Function Enviar_Correo(Asunto As String, TextoDelMensaje As String, EnviarFicheros As Boolean) As Boolean
        Dim numeroemp As Integer
        Dim k As Integer
        Dim i As Integer
        Dim EnvioCorrecto As Boolean
        Dim FicherosPorEmpresa As Integer
        Dim message As New MimeMessage()
        Dim Server As String
        Dim Port As Integer
        Dim UserName As String
        Dim Password As String

        If MySettings.Servidor = "" Or MySettings.Puerto = "" Or MySettings.Usuario = "" Or MySettings.Contraseña = "" Or MySettings.Correo = "" Then
            Return False
        End If

        Server = MySettings.Servidor
        ' A Puerto that is not a whole number makes CInt throw here, before any Try, so the
        ' exception reaches the caller instead of a False result.
        Port = CInt(MySettings.Puerto)
        UserName = MySettings.Usuario
        Password = MySettings.Contraseña

        message.From.Add(New MailboxAddress("Enlace contable Ágora", MySettings.CuentaEnvio))
        ' The configured address serves as both the display name and the address of the only
        ' recipient.
        message.To.Add(New MailboxAddress(MySettings.Correo, MySettings.Correo))
        Dim Builder As New BodyBuilder()
        Builder.TextBody = TextoDelMensaje

        ' For A3con one message is sent however many companies exist. For the rest the loop runs
        ' NumeroDeEmpresas times, and with zero companies nothing is sent and the function returns
        ' False.
        Select Case MySettings.AplicacionContable
            Case AplicacionContable.A3con
                numeroemp = 1
            Case Else
                numeroemp = Declaraciones.NumeroDeEmpresas
        End Select


        For i = 0 To numeroemp - 1

            ' The company name is appended after a space only in multi-company mode. Asunto
            ' "Traspaso" for index 1 gives "Traspaso " followed by
            ' ConfiguracionEmpresas(1).NombreDeLaEmpresa.
            If MySettings.ModoSociedad = Modo.MultiplesSociedades And MySettings.AplicacionContable <> Declaraciones.AplicacionContable.A3con Then
                message.Subject = Asunto & " " & ConfiguracionEmpresas(i).NombreDeLaEmpresa
            Else
                message.Subject = Asunto
            End If

            '''================================================================================
            '''BEGIN  /////BUSCAR LAS RUTAS DE LOS FICHEROS DE LOG ////

            Select Case MySettings.AplicacionContable
                ' A value outside these four cases leaves FicherosPorEmpresa as it was, which is 0
                ' on the first pass, so the loop below reads no slots.
                Case AplicacionContable.A3con
                    FicherosPorEmpresa = 1
                Case AplicacionContable.Contaplus
                    FicherosPorEmpresa = 2
                Case AplicacionContable.SaecData
                    FicherosPorEmpresa = 2
                Case AplicacionContable.Contasol
                    FicherosPorEmpresa = 6
            End Select
            If EnviarFicheros = True Then
                ' The builder is shared across companies, so clearing it here keeps the previous
                ' company's files off this message.
                Builder.Attachments.Clear()
                Try
                    ' Each company owns a block of FicherosPorEmpresa slots in FicherosEnvio.
                    ' With Contasol, company index 2 reads slots 12 to 17. Index 16 would
                    ' start at slot 96 and run past the upper bound of 99, which raises inside
                    ' this Try.
                    For k = i * FicherosPorEmpresa To (i * FicherosPorEmpresa) + FicherosPorEmpresa - 1
                        ' Empty slots are skipped, so a company may send fewer files than its
                        ' block size.
                        If FicherosEnvio(k) <> "" Then
                            ' A missing or locked file throws here. The Catch logs it, and the
                            ' message still goes out with the attachments added before the
                            ' failure.
                            Dim Adjunto = New MimePart() With {.Content = New MimeContent(System.IO.File.OpenRead(FicherosEnvio(k)), ContentEncoding.Default)}
                            Adjunto.ContentDisposition = New ContentDisposition(ContentDisposition.Attachment)
                            Adjunto.ContentTransferEncoding = ContentEncoding.Base64
                            Adjunto.FileName = Path.GetFileName(FicherosEnvio(k))
                            Builder.Attachments.Add(Adjunto)
                        End If
                    Next
                Catch ex As Exception
                    Errores_Log(ex.ToString)
                End Try
            End If
            '''================================================================================
            message.Body = Builder.ToMessageBody
            Try
                ' A new client connects and authenticates for each company, so one company's
                ' failure does not stop the next company's send.
                Dim client As New SmtpClient
                ' SSl is passed as the useSsl argument of MailKit's Connect.
                client.Connect(Server, Port, MySettings.SSl)
                client.Authenticate(UserName, Password)
                client.Send(message)
                client.Disconnect(True)
                ' Un envío fallido de una empresa anterior no se da por bueno.
                If i = 0 Then EnvioCorrecto = True
            Catch ex As Exception
                ' Sólo con la consola abierta: el servicio no tiene pantalla y el mensaje lo pararía.
                If System.Windows.Forms.Application.OpenForms.Count > 0 Then MsgBox("Error al enviar el correo" & vbCrLf & ex.ToString)
                Errores_Log(ex.ToString)
                EnvioCorrecto = False
            End Try
            ' Cierra los ficheros adjuntos de esta empresa.
            message.Body.Dispose()
        Next
        ' Devuelve False si falló el envío de cualquier empresa.
        Return EnvioCorrecto

    End Function

    Public Function IsValidEmail(Cuenta As String) As Boolean
        Return True
    End Function


End Module

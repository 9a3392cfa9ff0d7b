Imports System.IO
Imports System.Management
Imports System.Security.Cryptography
Imports MySql.Data.MySqlClient

''' <summary>
''' Lets the user see this machine's fingerprint, review the licences already loaded in the shared
''' DatosLicencias array, and activate a new serial number. A serial is decoded with SEP32; its
''' first two digits give the product and payment type, which are checked against the installation
''' type. CompruebaEstadoLicencia then queries the licence database, a signed XML activation file is
''' written next to the executable, and ActivaLaLicencia uploads that file's text and bumps the
''' server's activation counter. On success the licence is appended to DatosLicencias,
''' NumeroDeLicencias grows by one, and LlenoDataGrid redraws the grid from that shared state.
''' </summary>
Public Class frmLicencia
    Dim textoFichero As String

    ''' <summary>
    ''' Status code set by the caller before the form is shown; frmLicencia_Shown turns 2, 3, 4, 5
    ''' and 7 into a message, and any other value shows nothing.
    ''' </summary>
    Public EstadoLicencia As Integer

    Private Sub frmLicencia_Shown(sender As Object, e As System.EventArgs) Handles MyBase.Shown
        ' The fingerprint label is filled first because lblActivarLicencia_Click later reads
        ' lblIdEquipo.Text to sign the licence and write it into the activation file.
        lblIdEquipo.Text = HuellaCalculada
        Select Case EstadoLicencia
            Case 5
                MsgBox("El fichero de licencia está dañado. Póngase en contacto con el Servicio técnico")
            Case 3
                MsgBox("No coinciden las firmas. Póngase en contacto con el Servicio técnico")
            Case 2
                MsgBox("No coinciden la máquinas. Póngase en contacto con el Servicio técnico")
            Case 4
                MsgBox("No coincide la aplicacións. Póngase en contacto con el Servicio técnico")
            Case 7
                MsgBox("La licencia ha caducado. Póngase en contacto con el Servicio técnico")
        End Select

        LlenoDataGrid()
    End Sub

    Private Sub label_Salir_Click(sender As Object, e As EventArgs) Handles label_Salir.Click
        Me.Close()
    End Sub


    Private Sub lblIdEquipo_Click(sender As Object, e As EventArgs) Handles lblIdEquipo.Click
        ' Copies the fingerprint so the user can paste it when contacting support.
        Clipboard.SetText(lblIdEquipo.Text)
    End Sub

    Private Sub lblActivarLicencia_Click(sender As Object, e As EventArgs) Handles lblActivarLicencia.Click
        Dim DirFichero As String
        Dim ProductoLicencia As Integer
        Dim TipoPago As Integer
        Dim fcaducidad As String
        Dim TextoLicencia As String
        Dim ResultadoProceso As ErrorControlLicencia = 0
        Dim Encriptacion As SEP32
        Dim NumeroDeSerieSinFormato As String
        Dim FirmaDeLicencia As String


        ResultadoProceso = ErrorControlLicencia.ProcesoCorrecto

        Encriptacion = New SEP32

        ' The decoded serial is expected to start with two digits: the product code followed by
        ' the payment type. For example, a decoded value beginning "14" gives product 1 (point of
        ' sale) with payment 4 (annual).
        NumeroDeSerieSinFormato = Encriptacion.Desencripta(mtbNumeroDeSerie.Text)

        ProductoLicencia = NumeroDeSerieSinFormato.Substring(0, 1)
        TipoPago = NumeroDeSerieSinFormato.Substring(1, 1)

        ' Hub installations reject product 1. Standalone installations reject products 2, 3 and 4,
        ' so each licence must match the installation's layout.
        If (MySettings.TipoInstalacion = InstalacionTipo.Hub And ProductoLicencia = 1) Then
            MsgBox("El número de licencia es de instalación individual y usted tiene una versión centralizada", MsgBoxStyle.Critical, "¡Atención!")
            Exit Sub
        ElseIf (MySettings.TipoInstalacion = InstalacionTipo.Standalone And (ProductoLicencia = 2 Or ProductoLicencia = 3 Or ProductoLicencia = 4)) Then
            MsgBox("El número de licencia es de versión centralizada y usted tiene una versión individual", MsgBoxStyle.Critical, "¡Atención!")
            Exit Sub
        End If

        ' Products 3 and 4 are add-on modules, so at least one licence must already be loaded in
        ' DatosLicencias.
        If NumeroDeLicencias < 1 AndAlso (ProductoLicencia = 4 Or ProductoLicencia = 3) Then
            MsgBox("Para activar un módulo de local, antes debe activar una licencia", MsgBoxStyle.Critical, "¡Atención!")
            Exit Sub

        End If


        ' Refresh forces the notice to paint before the blocking database and SMTP calls that
        ' follow.
        labelAviso.Visible = True
        Refresh()

        ' Products 1 and 2 are stored as "lic_" files and modules 3 and 4 as "mod_" files. The
        ' prefix keeps its leading backslash so it can be appended to the directory path.
        Select Case ProductoLicencia
            Case 2
                DirFichero = "\lic_"
            Case 1
                DirFichero = "\lic_"
            Case 3
                DirFichero = "\mod_"
            Case 4
                DirFichero = "\mod_"
        End Select

        ' The expiration is counted from today using the payment type. For example, TipoPago 3
        ' gives six months ahead and the text "biannual". Perpetual licences use a fixed
        ' far-future string. Assigning a Date to the String variable formats it with the current
        ' culture.
        Select Case TipoPago
            Case 1
                fcaducidad = DateAdd(DateInterval.Month, 1, Now)
                TextoLicencia = "monthly"
            Case 2
                fcaducidad = DateAdd(DateInterval.Month, 3, Now)
                TextoLicencia = "quarterly"
            Case 3
                fcaducidad = DateAdd(DateInterval.Month, 6, Now)
                TextoLicencia = "biannual"
            Case 4
                fcaducidad = DateAdd(DateInterval.Month, 12, Now)
                TextoLicencia = "annual"
            Case 5
                fcaducidad = "2200-12-31"
                TextoLicencia = "perpetual"
        End Select

        ' The file lives beside the executable and is named from the serial exactly as typed. For
        ' example, product 1 with serial ABC gives <exe dir>\lic_ABC.xml.
        DirFichero = Path.GetDirectoryName(System.Reflection.Assembly.GetEntryAssembly.Location) & DirFichero & mtbNumeroDeSerie.Text & ".xml"

        ' The server check runs only after the local product and installation rules pass. Each of
        ' the failure codes handled below stops the activation, because the code afterwards
        ' continues only when the result is 0.
        ResultadoProceso = CompruebaEstadoLicencia(mtbNumeroDeSerie.Text)

        Select Case ResultadoProceso
            Case ErrorControlLicencia.NoExiste
                MsgBox("No existe el número de serie", MsgBoxStyle.Critical)
            Case ErrorControlLicencia.MaximoActivaciones
                MsgBox("No existen activaciones libres", MsgBoxStyle.Critical)
            Case ErrorControlLicencia.ErrorAlConsultar
                MsgBox("No se pudo comprobar el número de serie", MsgBoxStyle.Critical)
            Case ErrorControlLicencia.ProductoErroneo
                MsgBox("El número de licencia no se corresponde con la aplicación", MsgBoxStyle.Critical)
        End Select

        If ResultadoProceso = 0 Then

            ' The signature covers the serial, the fingerprint and the expiration together, so
            ' changing any of them in the file breaks the match against the signature.
            FirmaDeLicencia = ControlLicencias.Encrypt("<Serial>" & mtbNumeroDeSerie.Text & "<\Serial><Fingerprint>" & lblIdEquipo.Text & "<\Fingerprint><Expiration>" & fcaducidad & "<\Expiration>", "CLAVE_FIRMA_LICENCIA")


            ' A failure to create the file is reported here, but the flow still goes on to read
            ' that file and send it to the server.
            ResultadoProceso = ControlLicencias.CreaFicheroActivacion(DirFichero, mtbNumeroDeSerie.Text, lblIdEquipo.Text, "AgoraAccountingLink", FirmaDeLicencia, TextoLicencia, fcaducidad)

            If ResultadoProceso = ErrorControlLicencia.ErrorAlCrearFichero Then
                MsgBox("No se pudo crear el fichero de Licencia.")
            End If


            ' The whole text of the file just written is stored on the server. The update also
            ' counts one more activation for this serial.
            ResultadoProceso = ActivaLaLicencia(mtbNumeroDeSerie.Text, CargarFicheroDeLicencia(DirFichero))


            If ResultadoProceso = ErrorControlLicencia.ErrorAlActualizar Then
                MsgBox("No se pudo activar la Licencia.")
            End If

            ' When the server update fails, the local file is deleted so that no activation file
            ' exists for an activation the server did not record.
            If ResultadoProceso = ErrorControlLicencia.ErrorAlActualizar Then
                If File.Exists(DirFichero) Then
                    Try
                        File.Delete(DirFichero)

                    Catch Excep As Exception
                        Errores_Log(Excep.ToString)
                        Exit Sub
                    End Try
                End If
                labelAviso.Visible = False
                Refresh()
                Exit Sub
            End If

            ' The confirmation email runs after the server update. A send failure is only
            ' reported, and the licence still counts as activated.
            ResultadoProceso = EnviarCorreoActivacion(mtbNumeroDeSerie.Text)

            If ResultadoProceso = ErrorControlLicencia.ErrorAlEnviarCorreo Then
                MsgBox("Error al enviar confirmación.")
            End If

            labelAviso.Visible = False
            Refresh()

            ' Only product 3 increases the count of licensed premises; product 4 does not change
            ' it.
            If ProductoLicencia = 3 Then
                NumeroDeLocalesConLicencia = NumeroDeLocalesConLicencia + 1
            End If

            ' The new entry is written at index NumeroDeLicencias and the count is then
            ' incremented, keeping entries 0 to NumeroDeLicencias-1 filled for LlenoDataGrid.
            ' _Licencia keeps the decoded serial, while _NumeroDeSerie keeps the serial as typed.
            DatosLicencias(NumeroDeLicencias)._Estado = 0
            DatosLicencias(NumeroDeLicencias)._ExpirationDate = fcaducidad
            DatosLicencias(NumeroDeLicencias)._FicheroLicencia = DirFichero
            DatosLicencias(NumeroDeLicencias)._FirmaLicencia = FirmaDeLicencia
            DatosLicencias(NumeroDeLicencias)._HuellaLicencia = lblIdEquipo.Text
            DatosLicencias(NumeroDeLicencias)._Licencia = NumeroDeSerieSinFormato
            DatosLicencias(NumeroDeLicencias)._NumeroDeSerie = mtbNumeroDeSerie.Text
            DatosLicencias(NumeroDeLicencias)._Pago = TipoPago
            DatosLicencias(NumeroDeLicencias)._ProductoLicencia = ProductoLicencia

            NumeroDeLicencias = NumeroDeLicencias + 1

            LlenoDataGrid()
            MsgBox("Licencia activada correctamente")
            mtbNumeroDeSerie.Text = ""
        End If

        ' This final hide also covers the paths where the server check returned a failure code.
        labelAviso.Visible = False
        Refresh()
    End Sub

    ''' <summary>
    ''' Sends a plain-text notice naming the activated serial to the activation mailbox over SMTP on
    ''' port 587 with SSL. Only SmtpException is caught: it is shown, logged and returned as
    ''' ErrorAlEnviarCorreo. Any other exception reaches the caller.
    ''' </summary>
    Private Function EnviarCorreoActivacion(Licencia As String) As ErrorControlLicencia
        Dim resultado As ErrorControlLicencia
        Dim TextoCorreo As String
        Dim Cliente As System.Net.Mail.SmtpClient
        Dim Mensaje As System.Net.Mail.MailMessage

        TextoCorreo = "Licencia: " & Licencia & vbNewLine

        resultado = ErrorControlLicencia.ProcesoCorrecto
        Cliente = New System.Net.Mail.SmtpClient()
        Cliente.Host = "smtp.serviciodecorreo.es"
        Cliente.Port = "587"
        Cliente.EnableSsl = True
        Cliente.UseDefaultCredentials = False
        Cliente.Credentials = New System.Net.NetworkCredential("activaciones@empresa.example", "CAMBIAR_CONTRASENA")
        Cliente.DeliveryMethod = System.Net.Mail.SmtpDeliveryMethod.Network

        Mensaje = New System.Net.Mail.MailMessage()
        With Mensaje
            .To.Add("activaciones@empresa.example")
            .From = New System.Net.Mail.MailAddress("activaciones@empresa.example")
            ' The subject takes the serial from the text box rather than from the Licencia
            ' parameter. Both hold the same value when called from lblActivarLicencia_Click.
            .Subject = "Activación licencia - " & mtbNumeroDeSerie.Text.ToUpper
            .SubjectEncoding = System.Text.Encoding.UTF8
            .Body = TextoCorreo
            .BodyEncoding = System.Text.Encoding.UTF8
            .Priority = System.Net.Mail.MailPriority.Normal
            .IsBodyHtml = False
            ' Asks the server for a delivery status notice only if delivery fails.
            .DeliveryNotificationOptions = Net.Mail.DeliveryNotificationOptions.OnFailure
        End With

        Try
            Cliente.Send(Mensaje)
        Catch ex As System.Net.Mail.SmtpException
            MsgBox(ex.ToString, , "Error al enviar el correo")
            Errores_Log(ex.ToString)
            resultado = ErrorControlLicencia.ErrorAlEnviarCorreo
        End Try

        Mensaje = Nothing
        Cliente = Nothing

        Return resultado
    End Function

    ''' <summary>
    ''' Looks up one serial in the _licenses table. It returns NoExiste when there is no row,
    ''' MaximoActivaciones when the serial is already activated three or more times, ProductoErroneo
    ''' for a product outside 1 to 4, and ErrorAlConsultar when the query throws.
    ''' </summary>
    Private Function CompruebaEstadoLicencia(NumeroDeSerie As String) As ErrorControlLicencia
        Dim resultado As ErrorControlLicencia
        Dim conector As MySqlConnection
        Dim comando As MySqlCommand
        Dim datos As MySqlDataReader
        Dim FechaActivacion As Date
        Dim ProductoLicencia As Integer

        resultado = ErrorControlLicencia.ProcesoCorrecto

        conector = New MySqlConnection
        If AccesoSql.dbAbrirConexion(conector, _
                         "bdlicencias.empresa.example", _
                         "3306", _
                         "bdlicencias", _
                         "bdlicencias", _
                         "CAMBIAR_CONTRASENA") = True Then

            comando = New MySqlCommand
            comando.Connection = conector
            comando.CommandType = CommandType.Text
            ' The dates are converted to CHAR in SQL so that a zero date comes back as text that
            ' can be compared, instead of being converted to a Date by the reader.
            comando.CommandText = "SELECT `_license`, `_product`, convert(`_creationDate`, CHAR) as creationDate,convert(`_activationDate`, CHAR) as activationDate, `_activationNumber`, convert(`_expirationDate`, CHAR) as expirationDate, `_locked`, `_versionAgora`, `_versionAccountingLink`, `_licenseFile` FROM _licenses WHERE _license=@licencia;"
            comando.Parameters.AddWithValue("@licencia", NumeroDeSerie)
            Try
                datos = comando.ExecuteReader()
                If datos.Read Then
                    ' A zero activation date, meaning never activated, is replaced by the sentinel
                    ' date. A serial that was never activated therefore passes the limit test
                    ' below whatever its counter holds.
                    If CStr(datos("activationDate")) = "0000-00-00" Then
                        FechaActivacion = "31/12/1999"
                    Else
                        FechaActivacion = datos("activationDate")
                    End If

                    ' For example, a serial activated earlier with _activationNumber 3 is
                    ' rejected, while 2 lets one more activation through.
                    If (FechaActivacion > "31/12/1999" And datos("_activationNumber") >= 3) Then
                        resultado = ErrorControlLicencia.MaximoActivaciones
                    End If

                    ' The product check runs last, so an invalid product replaces a
                    ' MaximoActivaciones result.
                    ProductoLicencia = datos("_product")
                    If Not (ProductoLicencia = 2) And Not (ProductoLicencia = 1) And Not (ProductoLicencia = 3) And Not (ProductoLicencia = 4) Then
                        resultado = ErrorControlLicencia.ProductoErroneo
                    End If

                Else
                    resultado = ErrorControlLicencia.NoExiste
                End If

            Catch ex As Exception
                Errores_Log(ex.ToString)
                resultado = ErrorControlLicencia.ErrorAlConsultar
            End Try

            AccesoSql.dbCerrarConexion(conector)
        End If

        Return resultado
    End Function

    ''' <summary>
    ''' Marks the serial as activated on the server. It sets today as the activation date,
    ''' increments the activation counter, records the version numbers and stores the licence file
    ''' text. Failing to connect or a failed update both return ErrorAlActualizar.
    ''' </summary>
    Private Function ActivaLaLicencia(Licencia As String, ContenidoFichero As String) As ErrorControlLicencia
        Dim resultado As ErrorControlLicencia
        Dim conector As MySqlConnection
        Dim comando As MySqlCommand

        resultado = ErrorControlLicencia.ProcesoCorrecto

        conector = New MySqlConnection
        If AccesoSql.dbAbrirConexion(conector, _
                         "bdlicencias.empresa.example", _
                         "3306", _
                         "bdlicencias", _
                         "bdlicencias", _
                         "CAMBIAR_CONTRASENA") = True Then

            comando = New MySqlCommand
            comando.Connection = conector
            comando.CommandType = CommandType.Text
            comando.CommandText = "UPDATE `bdlicencias`.`_licenses` SET "
            comando.CommandText &= "_activationDate = '" & Today.Year & "-" & Today.Month & "-" & Today.Day & "', "
            comando.CommandText &= "_activationNumber = _activationNumber + 1, "
            ' The server expiration is always 31 December of the current year. It does not depend
            ' on the payment-based expiration written into the local file.
            comando.CommandText &= "_expirationDate = '" & Today.Year & "-" & "12-31', "
            comando.CommandText &= "_versionAgora = " & CompilacionAgora & ", "
            comando.CommandText &= "_versionAccountingLink = 3.2, "
            comando.CommandText &= "_licenseFile = @fichero "
            comando.CommandText &= "WHERE _license = @licencia"
            ' The file text and the serial are passed as parameters. The date and version values
            ' are concatenated into the SQL text.
            comando.Parameters.AddWithValue("@fichero", ContenidoFichero)
            comando.Parameters.AddWithValue("@licencia", Licencia)

            Try
                comando.ExecuteNonQuery()
            Catch ex As Exception
                Errores_Log(ex.ToString)
                resultado = ErrorControlLicencia.ErrorAlActualizar
            End Try

            AccesoSql.dbCerrarConexion(conector)
        Else
            resultado = ErrorControlLicencia.ErrorAlActualizar
        End If

        Return resultado

    End Function

    ''' <summary>
    ''' Returns the whole file as one string. It has no exception handling, so a missing or locked
    ''' file throws to the caller.
    ''' </summary>
    Public Function CargarFicheroDeLicencia(Fichero As String) As String
        Dim Archivo As StreamReader
        Dim TextoProvincias As String

        Archivo = New StreamReader(Fichero)
        TextoProvincias = Archivo.ReadToEnd
        Archivo.Close()

        Return TextoProvincias
    End Function

    ''' <summary>
    ''' Rebuilds the grid from DatosLicencias. Rows are cleared first and added in order, so row i
    ''' always matches licence i.
    ''' </summary>
    Private Sub LlenoDataGrid()
        Dim i As Integer

        dgvLicencias.Rows.Clear()

        For i = 0 To NumeroDeLicencias - 1
            dgvLicencias.Rows.Add()
            Select Case DatosLicencias(i)._ProductoLicencia
                Case 2
                    dgvLicencias.Rows(i).Cells("dgvcModulo").Value = "Central"
                Case 1
                    dgvLicencias.Rows(i).Cells("dgvcModulo").Value = "Punto de venta"
                Case 3
                    dgvLicencias.Rows(i).Cells("dgvcModulo").Value = "Local"
                Case 4
                    dgvLicencias.Rows(i).Cells("dgvcModulo").Value = "Multilocal"
                Case 0
                    dgvLicencias.Rows(i).Cells("dgvcModulo").Value = "No valida"
                    dgvLicencias.Rows(i).DefaultCellStyle.ForeColor = Color.Crimson
            End Select
            dgvLicencias.Rows(i).Cells("dgvcLicencia").Value = DatosLicencias(i)._NumeroDeSerie
            ' The raw payment code is written first. A code outside 0 to 5 is therefore displayed
            ' as the number itself.
            dgvLicencias.Rows(i).Cells("dgvcTipo").Value = DatosLicencias(i)._Pago
            Select Case DatosLicencias(i)._Pago
                Case 0
                    dgvLicencias.Rows(i).Cells("dgvcTipo").Value = "No valida"
                Case 1
                    dgvLicencias.Rows(i).Cells("dgvcTipo").Value = "Suscripción"
                Case 2
                    dgvLicencias.Rows(i).Cells("dgvcTipo").Value = "Suscripción"
                Case 3
                    dgvLicencias.Rows(i).Cells("dgvcTipo").Value = "Suscripción"
                Case 4
                    dgvLicencias.Rows(i).Cells("dgvcTipo").Value = "Suscripción"
                Case 5
                    dgvLicencias.Rows(i).Cells("dgvcTipo").Value = "Perpetua"
            End Select
            ' An empty expiration shows "Caducada". Perpetual licences (payment 5) show a blank
            ' cell. Any other value is parsed with CDate and shown as a short date.
            If (DatosLicencias(i)._ExpirationDate <> "") Then
                If DatosLicencias(i)._Pago = 5 Then
                    dgvLicencias.Rows(i).Cells("dgvcValidez").Value = ""
                Else
                    dgvLicencias.Rows(i).Cells("dgvcValidez").Value = CDate(DatosLicencias(i)._ExpirationDate).ToShortDateString
                End If
            Else
                dgvLicencias.Rows(i).Cells("dgvcValidez").Value = "Caducada"
            End If

            ' The colour is set again from the final cell texts, so a row turns crimson when
            ' either the module or the type is "No valida". This overrides the colour set for
            ' product 0 above.
            If (dgvLicencias.Rows(i).Cells("dgvcModulo").Value = "No valida" Or dgvLicencias.Rows(i).Cells("dgvcTipo").Value = "No valida") Then
                dgvLicencias.Rows(i).DefaultCellStyle.ForeColor = Color.Crimson
            Else
                dgvLicencias.Rows(i).DefaultCellStyle.ForeColor = Color.Black
            End If

            dgvLicencias.Refresh()
        Next i

    End Sub


End Class

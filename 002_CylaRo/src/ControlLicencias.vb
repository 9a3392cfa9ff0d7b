Imports System.IO
Imports System.Reflection
Imports System.Security.Cryptography
Imports System.Text
Imports System.Xml
Imports MySql.Data.MySqlClient
Imports System.Management
Imports System.Security.AccessControl
Imports Microsoft.Win32

''' <summary>
''' Module that checks licence files and signatures, renews licences against a MySQL licence server,
''' and sets the shared licence state that other code reads (DatosLicencias, NumeroDeLicencias,
''' NumeroDeLocalesConLicencia, GenerarCompras, HuellaCalculada).
''' </summary>
Module ControlLicencias

    ''' <summary>
    ''' Holds the owner details that XmlLicenciaAgora copies from an installed licence file and that
    ''' CreaFicheroActivacion writes back into the owner element of a new licence file.
    ''' </summary>
    Structure owner
        Dim fiscalName As String
        Dim businessName As String
        Dim cif As String
        Dim contact As String
        Dim phone As String
        Dim email As String
        Dim web As String
        Dim street As String
        Dim city As String
        Dim region As String
        Dim zipCode As String
    End Structure

    ''' <summary>
    ''' Reads one licence XML and returns False if it cannot be loaded, if any of the five nodes is
    ''' missing (SelectSingleNode gives Nothing, so InnerText throws and the exception is logged),
    ''' or if the module is not the expected product. The ByRef outputs are assigned only on
    ''' success, so after a failure the caller's variables keep whatever they held before.
    ''' </summary>
    Function XmlFicheroDeLicencia(ByVal Fichero As String, ByRef Huella As String, ByRef Firma As String, ByRef NumeroDeSerie As String, ByRef ExpirationDate As String) As Boolean
        Dim Machine As String
        Dim Signature As String
        Dim Serial As String
        Dim Producto As String
        Dim Expiracion As String

        Try
            Dim Datos As New XmlDocument()
            Datos.Load(Fichero)
            Serial = Datos.SelectSingleNode("/authorization/details/serial").InnerText
            Machine = Datos.SelectSingleNode("/authorization/details/machine").InnerText
            Producto = Datos.SelectSingleNode("/authorization/details/features/module").InnerText
            Expiracion = Datos.SelectSingleNode("/authorization/details/expiration").InnerText
            Signature = Datos.SelectSingleNode("/authorization/signature").InnerText
            ' A wrong product returns False without writing anything to the error log.
            If Producto <> "AgoraAccountingLink" Then Return False
        Catch ex As Exception
            Errores_Log(ex.ToString())
            Return False
        End Try

        Huella = Machine
        Firma = Signature
        NumeroDeSerie = Serial
        ExpirationDate = Expiracion
        Return True
    End Function
    ''' <summary>
    ''' Encodes the text as UTF-16 bytes, encrypts it with the algorithm from GetAlgorithm and
    ''' returns Base64. The key and IV both come from the secret and a fixed salt, so the same text
    ''' and secret always give the same output. VerificaLicencia relies on this to check a signature
    ''' by encrypting the text again and comparing the strings.
    ''' </summary>
    Public Function Encrypt(ByVal plainText As String, secretKey As String) As String
        Dim encrypted As String = Nothing
        Using msEncrypt = New MemoryStream()
            Dim rjAlg = GetAlgorithm(secretKey)
            Using csEncrypt = New CryptoStream(msEncrypt, rjAlg.CreateEncryptor(), CryptoStreamMode.Write)
                Dim toEncrypt = Encoding.Unicode.GetBytes(plainText)
                csEncrypt.Write(toEncrypt, 0, toEncrypt.Length)
                ' Writes the padded final block into the memory stream; without it the last block
                ' would be missing from ToArray.
                csEncrypt.FlushFinalBlock()
                encrypted = Convert.ToBase64String(msEncrypt.ToArray())
            End Using
        End Using

        Return encrypted
    End Function
    ''' <summary>
    ''' Reverses Encrypt: Base64 to ciphertext, decrypt, then UTF-16 text. The buffer is sized to
    ''' the ciphertext, and PKCS7 padding makes the ciphertext 1 to 16 bytes longer than the
    ''' plaintext, so the buffer always has room.
    ''' </summary>
    Public Function Decrypt(encryptedBytes As String, secretKey As String) As String
        Dim plainText As String = Nothing
        Using msEncrypt = New MemoryStream(Convert.FromBase64String(encryptedBytes))
            Dim rjAlg = GetAlgorithm(secretKey)
            Using csDecrypt = New CryptoStream(msEncrypt, rjAlg.CreateDecryptor(), CryptoStreamMode.Read)
                ' In VB the array bound is the upper index, so Length - 1 gives exactly Length
                ' bytes.
                Dim fromEncrypt As Byte() = New Byte(msEncrypt.Length - 1) {}
                Dim read As Integer = csDecrypt.Read(fromEncrypt, 0, msEncrypt.Length)
                ' Only the bytes actually returned by Read are decoded, so the padding space left
                ' in the buffer is not turned into characters.
                plainText = Encoding.Unicode.GetString(fromEncrypt, 0, read)
            End Using
        End Using

        Return plainText
    End Function
    ''' <summary>
    ''' Derives the IV and then the key from one PBKDF2 (Rfc2898DeriveBytes) stream, using the
    ''' secret and a fixed salt with the default iteration count. The IV takes the first 16 bytes
    ''' (BlockSize 128 / 8) and the key the next 32 (256 / 8). Swapping the two calls or changing
    ''' the salt would change both values and make every existing signature and ciphertext
    ''' unreadable.
    ''' </summary>
    Public Function GetAlgorithm(secretKey As String) As RijndaelManaged
        Dim salt As String = "En un lugar de la Mancha"
        Dim key As Rfc2898DeriveBytes = New Rfc2898DeriveBytes(secretKey, Encoding.Unicode.
    GetBytes(salt))
        Dim algorithm As RijndaelManaged = New RijndaelManaged()
        ' KeySize must be set before the key is derived, because it decides how many bytes are
        ' read for the key.
        algorithm.KeySize = 256
        algorithm.IV = key.GetBytes(algorithm.BlockSize / 8)
        algorithm.Key = key.GetBytes(algorithm.KeySize / 8)
        algorithm.Padding = PaddingMode.PKCS7
        Return algorithm
    End Function
    '*********************************************************
    Public Function VerificaLicencia() As ControlLicencia
        ' Holds the sum of every licence's _Estado. The sum is 0 only when all states are 0, and
        ' several non-zero states add together (for example 2 + 3 = 5).
        Dim ErrorCaducidad As Integer

        ' The formatted machine fingerprint is stored in HuellaCalculada. It has to be set here,
        ' before CompruebaCaducidad can call RenovarLaLicencia, which writes it into the renewed
        ' file and its signature.
        HuellaCalculada = FormateaCadena(HuellaDigital.GetUniqueID())
        ' LeeLicencias returns False only when scanning the folder threw an exception; finding no
        ' valid files is handled by the zero count below.
        If LeeLicencias() = False Then Return ControlLicencia.NoExisteElFichero
        ' With no accepted licence files, demo mode depends on how long ago the earliest ticket
        ' was recorded.
        If NumeroDeLicencias = 0 Then
            Try
                Dim FechaNueva As Date

                ConectaSqlServer()
                Dim MyComm As SqlClient.SqlCommand
                MyComm = myConn.CreateCommand()
                ' The earliest BusinessDay is taken as the first trading day.
                MyComm.CommandText = "SELECT TOP (1) BusinessDay FROM Ticket ORDER BY BusinessDay"
                Dim aReader As SqlClient.SqlDataReader
                aReader = MyComm.ExecuteReader()
                aReader.Read()
                ' If the Ticket table is empty, execution falls past this If and reaches the end
                ' of the function, which returns the enum's zero value.
                If aReader.HasRows Then
                    FechaNueva = aReader.Item("BusinessDay")
                    ' Example: a first ticket 40 days ago gives 40 > 30, so the result is
                    ' NoExisteElFichero; 10 days ago, or exactly 30, gives ModoDemo.
                    If DateDiff(DateInterval.DayOfYear, FechaNueva, Date.Today) > 30 Then
                        Errores_Log("Error de licencia. No existe el fichero")
                        Return ControlLicencia.NoExisteElFichero
                    Else
                        LineaLog("Licencia en modo demo")
                        Return ControlLicencia.ModoDemo
                    End If
                End If
                aReader.Close()
                DesconectaSqlServer()

            Catch ex As Exception
                Errores_Log(ex.ToString())
                Return ControlLicencia.ErrorAlLeerElFichero
            End Try
        Else
            ' The To bound is evaluated once, so setting NumeroDeLicencias to -1 inside the loop
            ' does not stop it; every entry is still checked.
            For i = 0 To NumeroDeLicencias - 1
                ' Re-reads each accepted file to refresh its fingerprint, signature, serial and
                ' expiration. If the file can no longer be parsed, the entry is not rechecked and
                ' its existing _Estado is added to the sum.
                If XmlFicheroDeLicencia(DatosLicencias(i)._FicheroLicencia, DatosLicencias(i)._HuellaLicencia, DatosLicencias(i)._FirmaLicencia, DatosLicencias(i)._NumeroDeSerie, DatosLicencias(i)._ExpirationDate) Then
                    ' Rebuilds the expected signature from the serial, the fingerprint of this
                    ' machine and the file's expiration. The text, including its markers and its
                    ' lack of spaces, must match byte for byte the text that produced the stored
                    ' signature.
                    FirmaCalculada = Encrypt("<Serial>" & DatosLicencias(i)._NumeroDeSerie & "<\Serial><Fingerprint>" &
                                             HuellaCalculada & "<\Fingerprint><Expiration>" & DatosLicencias(i)._ExpirationDate & "<\Expiration>", "YOUR_SIGNING_KEY")
                    ' A machine mismatch gives state 2. A signature mismatch, checked next,
                    ' replaces it with 3.
                    If HuellaCalculada <> DatosLicencias(i)._HuellaLicencia Then
                        Errores_Log("Error de licencia. No coindide la máquina - " & DatosLicencias(i)._NumeroDeSerie)
                        DatosLicencias(i)._Estado = 2
                    End If
                    If FirmaCalculada <> DatosLicencias(i)._FirmaLicencia Then
                        Errores_Log("Error de licencia. No coindide la firma - " & DatosLicencias(i)._NumeroDeSerie)
                        DatosLicencias(i)._Estado = 3
                    End If
                    ' For any payment type other than 5 (perpetual in RenovarLaLicencia), the
                    ' expiry check replaces any 2 or 3 set above with its own result.
                    If DatosLicencias(i)._Pago <> 5 Then DatosLicencias(i)._Estado = CompruebaCaducidad(DatosLicencias(i)._NumeroDeSerie, DatosLicencias(i)._ExpirationDate)
                End If

                ErrorCaducidad += DatosLicencias(i)._Estado
                If DatosLicencias(i)._Estado <> 0 Then
                    ' A value of -1 marks the licence set as invalid for the rest of the program.
                    NumeroDeLicencias = -1
                End If
            Next
            ' Purchases are generated only when every shop is covered. Example: 2 licensed shops
            ' out of 3 gives False.
            If NumeroDeLocalesConLicencia < NumeroDeLocales Then
                GenerarCompras = False
            Else
                GenerarCompras = True
            End If
            ' The summed state is converted implicitly to ControlLicencia.
            Return ErrorCaducidad
        End If
    End Function
    ''' <summary>
    ''' Splits a 32-character ID into eight groups of four joined by dashes. For 32 characters the
    ''' loop takes i = 0, 4, …, 24 (seven groups plus a dash each), and the final group is
    ''' characters 28–31, giving a 39-character string. Input shorter than 32 characters throws at
    ''' Substring(28, 4).
    ''' </summary>
    Public Function FormateaCadena(Texto As String) As String
        Dim Cadena As String = ""
        For i = 0 To Texto.Length - 8 Step 4
            Cadena = Cadena & Texto.Substring(i, 4) & "-"
        Next
        Cadena = Cadena & Texto.Substring(28, 4)
        Return Cadena
    End Function
    ''' <summary>
    ''' Returns LicenciaOk within 30 days after the file's expiry, then lets the server row override
    ''' that result. An expired server date triggers a renewal, a locked flag wins over everything
    ''' else, and a missing row or a read error sets its own code.
    ''' </summary>
    Public Function CompruebaCaducidad(ByVal NumeroDeSerie As String, ByVal FechaCaducidad As String) As ControlLicencia
        Dim ResultadoCaducidad As ControlLicencia
        Dim FechaCaducidad2 As DateTime
        Dim FechaCaducidadBaseDeDatos As DateTime
        ' The string is converted to a date with the current culture. This is outside the Try, so
        ' an unparseable value throws to the caller.
        FechaCaducidad2 = FechaCaducidad

        ' Example: a date 10 days past plus 30 is 20 days ahead, so the result is LicenciaOk.
        ' Otherwise the result stays at the enum's zero value.
        If FechaCaducidad2.AddDays(30) > Now Then
            ResultadoCaducidad = ControlLicencia.LicenciaOk
        End If

        Dim MyCon As New MySqlConnection
        ' If the server cannot be reached, only the local grace-period result is returned.
        If dbAbrirConexion(MyCon, "licenses.example", "3306", "licdb", "licdb", "YOUR_DB_PASSWORD") Then
            Dim MyComm = New MySqlCommand
            MyComm.Connection = MyCon
            MyComm.CommandType = CommandType.Text
            ' The dates are converted to CHAR so the reader returns strings that IsDate can test.
            MyComm.CommandText = "SELECT `_license`, `_product`, convert(`_creationDate`, CHAR) as creationDate,convert(`_activationDate`, CHAR) as activationDate, `_activationNumber`, convert(`_expirationDate`, CHAR) as expirationDate, `_locked`, `_versionAgora`, `_versionAccountingLink`, `_licenseFile` FROM _licenses WHERE _license=@license;"
            MyComm.Parameters.AddWithValue("@license", NumeroDeSerie)
            Try
                Dim aReader As MySqlDataReader
                aReader = MyComm.ExecuteReader()
                If aReader.Read() Then
                    ' A NULL or unparseable server expiration is treated as tomorrow, so it never
                    ' triggers a renewal.
                    If IsDate(aReader.Item("expirationDate")) = False Then
                        FechaCaducidadBaseDeDatos = Now.AddDays(1)
                    Else
                        FechaCaducidadBaseDeDatos = aReader.Item("expirationDate")
                    End If
                    If FechaCaducidadBaseDeDatos < Now Then
                        ' A zero return from RenovarLaLicencia means success; any other code
                        ' reports the licence as expired.
                        If RenovarLaLicencia(NumeroDeSerie, FechaCaducidadBaseDeDatos) = 0 Then
                            ResultadoCaducidad = ControlLicencia.LicenciaOk
                            LineaLog("Licencia renovada")
                        Else
                            ResultadoCaducidad = ControlLicencia.LicenciaCaducada
                            Errores_Log("No se pudo renovar la licencia")
                        End If
                    End If
                    ' Checked after the renewal, so a locked licence is reported as locked even if
                    ' it was just renewed.
                    If aReader.Item("_locked") Then
                        ResultadoCaducidad = ControlLicencia.LicenciaBloqueada
                        Errores_Log("Licencia bloqueada")
                    End If
                Else
                    ResultadoCaducidad = ControlLicencia.NoExisteLaLicencia
                    Errores_Log("No existe la licencia")
                End If
            Catch ex As Exception
                Errores_Log("Error al leer la licencia")
                Errores_Log(ex.ToString())
                ResultadoCaducidad = ControlLicencia.ErrorAlLeerLaLicencia
            End Try
            ' Reached whether or not the query threw, because the Catch does not return.
            dbCerrarConexion(MyCon)
        End If
        Return ResultadoCaducidad
    End Function
    ''' <summary>
    ''' Builds a fresh licence file for the serial using the server's expiry date and the current
    ''' fingerprint, then stores the new signature on the server. The first character of the serial
    ''' as given picks the file prefix, and the second character of the decoded serial picks the
    ''' licensing mode. Both are converted to Integer, so a non-digit throws.
    ''' </summary>
    Public Function RenovarLaLicencia(NumeroDeSerie As String, FechaCaducidadBaseDeDatos As Date) As ErrorControlLicencia
        Dim VarSer As New SEP32
        Dim Primero As Integer
        Dim Pago As Integer
        Dim FechaCaducidadLicencia As String
        Dim FicheroLicencia As String
        Dim ContenidoFichero As String
        Dim NumeroSerieFicheroYPagos As String
        Dim TipoPago As String
        Dim Directorio As String

        Dim Resultado As ErrorControlLicencia
        Resultado = ErrorControlLicencia.ProcesoCorrecto
        NumeroSerieFicheroYPagos = VarSer.Desencripta(NumeroDeSerie)
        Primero = NumeroDeSerie.Substring(0, 1)
        Pago = NumeroSerieFicheroYPagos.Substring(1, 1)
        ' 1 and 2 give lic_, 3 and 4 give mod_, and 0 gives 000_, matching the patterns
        ' LeeLicencias searches for. Any other value leaves Directorio as Nothing, so the file
        ' name has no prefix.
        Select Case Primero
            Case 2
                Directorio = "\lic_"
            Case 1
                Directorio = "\lic_"
            Case 3
                Directorio = "\mod_"
            Case 4
                Directorio = "\mod_"
            Case 0
                Directorio = "\000_"
        End Select

        ' Payment types 1–4 give monthly, quarterly, biannual and annual; 5 gives perpetual.
        ' TipoPago becomes the licensingMode element of the file.
        Select Case Pago
            Case 1
                FechaCaducidadLicencia = DateAdd(DateInterval.Month, 1, Now)
                TipoPago = "monthly"
            Case 2
                FechaCaducidadLicencia = DateAdd(DateInterval.Month, 3, Now)
                TipoPago = "quarterly"
            Case 3
                FechaCaducidadLicencia = DateAdd(DateInterval.Month, 6, Now)
                TipoPago = "biannual"
            Case 4
                FechaCaducidadLicencia = DateAdd(DateInterval.Month, 12, Now)
                TipoPago = "annual"
            Case 5
                FechaCaducidadLicencia = "perpetual"
                TipoPago = "perpetual"
        End Select

        ' The file is placed next to the running executable, for example <exe
        ' folder>\lic_<serial>.xml.
        FicheroLicencia = Path.GetDirectoryName(Assembly.GetEntryAssembly().Location) & Directorio & NumeroDeSerie & ".xml"
        ' The server's expiry date is converted to text with the current culture and used both in
        ' the signed text and, on the next line, as the file's expiration element.
        ContenidoFichero = Encrypt("<Serial>" & NumeroDeSerie & "<\Serial> <Fingerprint>" & HuellaCalculada & "<\Fingerprint> <Expiration>" & FechaCaducidadBaseDeDatos & "<\Expiration>", "YOUR_SIGNING_KEY")
        Resultado = CreaFicheroActivacion(FicheroLicencia, NumeroDeSerie, HuellaCalculada, "AgoraAccountingLink", ContenidoFichero, TipoPago, FechaCaducidadBaseDeDatos)
        ' On a file error the result is assigned to the function name and returned when the
        ' function ends. Otherwise the server update's result is returned.
        If Resultado = ErrorControlLicencia.ErrorAlCrearFichero Then
            LineaLog("No se pudo crear el fichero de Licencia.")
            RenovarLaLicencia = Resultado
        Else
            Resultado = ActualizaLaLicencia(NumeroDeSerie, ContenidoFichero)
            Return Resultado
        End If
    End Function
    ''' <summary>
    ''' Writes the layout that XmlFicheroDeLicencia reads: serial, machine, expiration and
    ''' features/module under authorization/details, and signature directly under authorization.
    ''' Owner data comes from XmlLicenciaAgora. maxPos and maxPda are always 1 and customer is
    ''' always empty. XmlWriter.Create replaces any existing file at the path.
    ''' </summary>
    Public Function CreaFicheroActivacion(Fichero As String, Serial As String, Machine As String, Aplicacion As String, Signature As String, ModoDeLicencia As String, CaducaElDia As String) As ErrorControlLicencia
        'http://www.exforsys.com/tutorials/c-language/creating-an-xml-file-using-c-sharp.html
        Dim Settings As New XmlWriterSettings

        ' aquí está la magia XML
        Dim Fiscello As owner

        Fiscello = XmlLicenciaAgora()

        Try
            Dim writer As XmlWriter = XmlWriter.Create(Fichero)
            writer.WriteStartElement("authorization")
            writer.WriteStartElement("details")
            writer.WriteStartElement("owner")
            writer.WriteElementString("fiscalName", Fiscello.fiscalName)
            writer.WriteElementString("businessName", Fiscello.businessName)
            writer.WriteElementString("cif", Fiscello.cif)
            writer.WriteElementString("contact", Fiscello.contact)
            writer.WriteElementString("phone", Fiscello.phone)
            writer.WriteElementString("email", Fiscello.email)
            writer.WriteElementString("web", Fiscello.web)
            writer.WriteStartElement("address")
            writer.WriteElementString("street", Fiscello.street)
            writer.WriteElementString("city", Fiscello.city)
            writer.WriteElementString("region", Fiscello.region)
            writer.WriteElementString("zipCode", Fiscello.zipCode)
            ' The first end closes address, the second closes owner.
            writer.WriteEndElement()
            writer.WriteEndElement()
            writer.WriteElementString("serial", Serial)
            writer.WriteElementString("machine", Machine)
            writer.WriteElementString("application", "Agora Profesional")
            writer.WriteElementString("customer", "")
            writer.WriteElementString("maxPos", "1")
            writer.WriteElementString("maxPda", "1")
            writer.WriteElementString("licensingMode", ModoDeLicencia)
            writer.WriteElementString("expiration", CaducaElDia)
            writer.WriteStartElement("features")
            writer.WriteElementString("module", Aplicacion)
            ' These three ends close features, details and, after the signature, authorization.
            writer.WriteEndElement()
            writer.WriteEndElement()
            writer.WriteElementString("signature", Signature)
            writer.WriteEndElement()
            writer.Flush()
            writer.Close()
            Return ErrorControlLicencia.ProcesoCorrecto
        Catch ex As Exception
            Errores_Log(ex.ToString())
            Return ErrorControlLicencia.ErrorAlCrearFichero
        End Try
    End Function
    ''' <summary>
    ''' Saves the new signature in _licenseFile for the serial, using parameters for both values.
    ''' ErrorAlActualizar is returned if the connection fails or the update throws. An update that
    ''' matches no row still reports success, because the affected count is not checked.
    ''' </summary>
    Private Function ActualizaLaLicencia(Licencia As String, ContenidoFichero As String) As ErrorControlLicencia
        Dim Resultado As ErrorControlLicencia

        Resultado = ErrorControlLicencia.ProcesoCorrecto

        Dim MyCon As New MySqlConnection
        If dbAbrirConexion(MyCon, "licenses.example", "3306", "licdb", "licdb", "YOUR_DB_PASSWORD") Then
            Dim MyComm = New MySqlCommand
            MyComm.Connection = MyCon
            MyComm.CommandType = CommandType.Text
            MyComm.CommandText = "UPDATE `licdb`.`_licenses` SET "
            MyComm.CommandText &= "_licenseFile = @licenseFile "
            MyComm.CommandText &= "WHERE _license = @license"
            MyComm.Parameters.AddWithValue("@licenseFile", ContenidoFichero)
            MyComm.Parameters.AddWithValue("@license", Licencia)

            Try
                MyComm.ExecuteNonQuery()
            Catch ex As Exception
                Errores_Log(ex.ToString())
                Resultado = ErrorControlLicencia.ErrorAlActualizar
            End Try
            dbCerrarConexion(MyCon)
        Else
            Resultado = ErrorControlLicencia.ErrorAlActualizar
        End If
        Return Resultado

    End Function
    ''' <summary>
    ''' Fills DatosLicencias from index 0 with accepted files from the executable's folder. First
    ''' come lic_ files whose product digit fits the installation type. Then, if at least one was
    ''' found and the type is 0, mod_ files are added. The function sets NumeroDeLicencias to the
    ''' number of entries and NumeroDeLocalesConLicencia to the number of shops covered. Example: a
    ''' hub with one product-2 lic_ file and two product-3 mod_ files gives 3 entries and 3 shops.
    ''' </summary>
    Public Function LeeLicencias() As Integer
        Dim i As Integer
        Dim Llicencias As Integer
        Dim HuellaLic As String
        Dim FirmaLic As String
        Dim NumeroSerie As String
        Dim Licencia As String
        Dim Producto As Integer
        Dim Pago As Integer
        Dim LicenciaCodificada As String
        Dim VarSer As New SEP32

        Try
            ' The same output variables are reused for every file, but they are read only when
            ' XmlFicheroDeLicencia returns True, which means they were just assigned.
            For Each foundFile As String In My.Computer.FileSystem.GetFiles(Path.GetDirectoryName(System.Reflection.Assembly.GetEntryAssembly().Location), FileIO.SearchOption.SearchTopLevelOnly, "lic_*.xml")
                If XmlFicheroDeLicencia(foundFile, HuellaLic, FirmaLic, NumeroSerie, LicenciaCodificada) Then
                    Licencia = VarSer.Desencripta(NumeroSerie)
                    ' Val reads the leading number of the decoded serial. A result of zero gives
                    ' product 0, which no branch below accepts.
                    If Val(Licencia) <> 0 Then
                        Producto = Licencia.Substring(0, 1)
                        Pago = Licencia.Substring(1, 1)
                    Else
                        Producto = 0
                        Pago = 0
                    End If
                    ' And binds tighter than Or, so this reads as (product 2 on a Hub) or (product
                    ' 1 on Standalone).
                    If Producto = 2 And MySettings.TipoInstalacion = InstalacionTipo.Hub Or Producto = 1 And MySettings.TipoInstalacion = InstalacionTipo.Standalone Then
                        DatosLicencias(i)._FicheroLicencia = foundFile
                        DatosLicencias(i)._FirmaLicencia = FirmaLic
                        DatosLicencias(i)._HuellaLicencia = HuellaLic
                        DatosLicencias(i)._NumeroDeSerie = NumeroSerie
                        DatosLicencias(i)._Licencia = Licencia
                        DatosLicencias(i)._ProductoLicencia = Producto
                        DatosLicencias(i)._Pago = Pago
                        i += 1
                        Llicencias += 1
                    End If
                End If
            Next
            ' mod_ files are considered only after at least one base licence has been accepted.
            If i > 0 Then
                If MySettings.TipoInstalacion = 0 Then
                    For Each foundFile As String In My.Computer.FileSystem.GetFiles(Path.GetDirectoryName(System.Reflection.Assembly.GetEntryAssembly().Location), FileIO.SearchOption.SearchTopLevelOnly, "mod_*.xml")
                        If XmlFicheroDeLicencia(foundFile, HuellaLic, FirmaLic, NumeroSerie, LicenciaCodificada) Then
                            Licencia = VarSer.Desencripta(NumeroSerie)
                            If Val(Licencia) <> 0 Then
                                Producto = Licencia.Substring(0, 1)
                                Pago = Licencia.Substring(1, 1)
                            Else
                                Producto = 0
                                Pago = 0
                            End If
                            If (Producto = 3 Or Producto = 4 Or Producto = 2) And MySettings.TipoInstalacion = InstalacionTipo.Hub Then
                                DatosLicencias(i)._FicheroLicencia = foundFile
                                DatosLicencias(i)._FirmaLicencia = FirmaLic
                                DatosLicencias(i)._HuellaLicencia = HuellaLic
                                DatosLicencias(i)._NumeroDeSerie = NumeroSerie
                                DatosLicencias(i)._Licencia = Licencia
                                DatosLicencias(i)._ProductoLicencia = Producto
                                DatosLicencias(i)._Pago = Pago
                                i += 1
                                ' Product 4 turns on multi-licensing instead of counting as a
                                ' shop. Products 2 and 3 each add one shop.
                                If Producto = 4 Then
                                    MultilicenciaActiva = True
                                Else
                                    Llicencias += 1
                                End If
                            End If
                        End If
                    Next
                Else
                    NumeroDeLocalesConLicencia = 1
                    Llicencias = 1
                End If
            End If
            NumeroDeLicencias = i
            NumeroDeLocalesConLicencia = Llicencias
            If MultilicenciaActiva Then
                ' Multi-licensing covers every shop, which makes GenerarCompras True in
                ' VerificaLicencia.
                NumeroDeLocalesConLicencia = NumeroDeLocales
            End If
            ' True converted to Integer is -1. VerificaLicencia only compares the result with
            ' False.
            Return True
        Catch ex As Exception
            Errores_Log(ex.ToString())
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Detects the installation type and edition from the installation folder. An empty path, a
    ''' missing settings file, a missing InstallationType node or a failure reading the executable's
    ''' version info all return ninguna. The detected type is delivered through
    ''' MySettings.TipoInstalacion, which is left unchanged if the text is neither Hub nor
    ''' Standalone.
    ''' </summary>
    Public Function LeeTipoDeInstalacion(RutaAgora As String) As InstalacionTipo

        If RutaAgora = "" Then
            Return InstalacionTipo.ninguna
        End If

        If System.IO.File.Exists(RutaAgora & "\Server.settings.xml") Then
            Try
                Dim Datos As New XmlDocument()
                Datos.Load(RutaAgora & "\Server.settings.xml")
                Dim InstallationType As XmlNode
                InstallationType = Datos.SelectSingleNode("ServerSettings/InstallationType")
                If InstallationType.InnerText = "Hub" Then
                    MySettings.TipoInstalacion = InstalacionTipo.Hub
                End If
                If InstallationType.InnerText = "Standalone" Then
                    MySettings.TipoInstalacion = InstalacionTipo.Standalone
                End If
                ' This runs after TipoInstalacion has been set, so if the executable is missing
                ' the type stays set even though ninguna is returned.
                Dim myFileVersionInfo As FileVersionInfo = FileVersionInfo.GetVersionInfo(RutaAgora & "\AgoraServer.exe")
                If myFileVersionInfo.ProductName = "Agora Retail" Then
                    MySettings.VersionAgora = 2
                ElseIf myFileVersionInfo.ProductName = "Agora Restaurant" Then
                    MySettings.VersionAgora = 1
                End If
            Catch ex As Exception
                Errores_Log(ex.ToString())
                Return InstalacionTipo.ninguna
            End Try
        Else
            Return InstalacionTipo.ninguna
        End If
        ' The success path returns True converted to the enum type, not the detected type.
        Return True
    End Function
    ''' <summary>
    ''' Returns the owner block of the first lic_*.xml in the fixed installation folder, skipping
    ''' the one file name given literally. A missing node or a missing folder is logged and returns
    ''' Nothing. If no file qualifies, the loop ends and the default owner, with every field
    ''' Nothing, is returned.
    ''' </summary>
    Public Function XmlLicenciaAgora() As owner
        Dim Resultado As owner
        Try
            For Each foundFile As String In My.Computer.FileSystem.GetFiles("C:\Program Files (x86)\IGT Microelectronics\Agora", FileIO.SearchOption.SearchTopLevelOnly, "lic_*.xml")
                If foundFile.Contains("lic_00000-00000-00000-00000-00000.xml") = False Then
                    Dim Datos As New XmlDocument()
                    Datos.Load(foundFile)
                    Dim node As XmlNode
                    node = Datos.SelectSingleNode("/authorization/details/owner/fiscalName")
                    Resultado.fiscalName = node.InnerText
                    node = Datos.SelectSingleNode("/authorization/details/owner/businessName")
                    Resultado.businessName = node.InnerText
                    node = Datos.SelectSingleNode("/authorization/details/owner/cif")
                    Resultado.cif = node.InnerText
                    node = Datos.SelectSingleNode("/authorization/details/owner/contact")
                    Resultado.contact = node.InnerText
                    node = Datos.SelectSingleNode("/authorization/details/owner/phone")
                    Resultado.phone = node.InnerText
                    node = Datos.SelectSingleNode("/authorization/details/owner/email")
                    Resultado.email = node.InnerText
                    node = Datos.SelectSingleNode("/authorization/details/owner/web")
                    Resultado.web = node.InnerText
                    node = Datos.SelectSingleNode("/authorization/details/owner/address/street")
                    Resultado.street = node.InnerText
                    node = Datos.SelectSingleNode("/authorization/details/owner/address/city")
                    Resultado.city = node.InnerText
                    node = Datos.SelectSingleNode("/authorization/details/owner/address/region")
                    Resultado.region = node.InnerText
                    node = Datos.SelectSingleNode("/authorization/details/owner/address/zipCode")
                    Resultado.zipCode = node.InnerText
                    Return Resultado
                End If
            Next
        Catch ex As Exception
            Errores_Log(ex.ToString())
            Return Nothing
        End Try
    End Function

End Module

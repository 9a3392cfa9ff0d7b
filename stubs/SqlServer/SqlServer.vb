' Sustituto del servidor SQL Server del punto de venta: habla el TDS que usa el SqlClient de Mono y pasa cada sentencia a SQLite.
' Uso: dotnet bin/SqlServer.dll <puerto> [script]. Crea la base "Agora" desde el script (agora.sql) y escucha en 127.0.0.1.
' Cada base que pide un login (Database=...) es un fichero datos/<nombre>.db, creado desde el mismo script la primera vez.
' Atiende el pre-login (sin cifrado), el login7 (cualquier usuario), los lotes SQL y el RPC sp_executesql con parámetros de texto.
Module SqlServer
    Private script As String
    Private carpeta As String
    Private ReadOnly cerrojo As New Object
    ' SQL_Latin1_General_CP1_CI_AS
    Private ReadOnly intercalacion As Byte() = {&H9, &H4, &HD0, &H0, &H34}

    Sub Main(args As String())
        Dim puerto As Integer = CInt(args(0))
        script = File.ReadAllText(If(args.Length > 1, args(1), Path.Combine(AppContext.BaseDirectory, "agora.sql")))
        carpeta = Path.Combine(AppContext.BaseDirectory, "datos")
        If Directory.Exists(carpeta) Then Directory.Delete(carpeta, True)
        Directory.CreateDirectory(carpeta)
        AbreBase("Agora").Dispose()
        Dim escucha As New TcpListener(IPAddress.Loopback, puerto)
        escucha.Start()
        Console.WriteLine("Escuchando en 127.0.0.1:" & puerto)
        Do
            Dim cliente As TcpClient = escucha.AcceptTcpClient()
            Dim hilo As New Thread(Sub() Atiende(cliente)) With {.IsBackground = True}
            hilo.Start()
        Loop
    End Sub

    ' Abre el fichero de la base pedida; si aún no existe, lo crea ejecutando el script.
    Private Function AbreBase(nombre As String) As SqliteConnection
        Dim fichero As String = Path.Combine(carpeta, If(nombre = "", "Agora", nombre).ToLowerInvariant() & ".db")
        SyncLock cerrojo
            Dim nueva As Boolean = Not File.Exists(fichero)
            Dim conexion As New SqliteConnection("Data Source=" & fichero)
            conexion.Open()
            If nueva Then
                Using comando As SqliteCommand = conexion.CreateCommand()
                    comando.CommandText = script
                    comando.ExecuteNonQuery()
                End Using
            End If
            Return conexion
        End SyncLock
    End Function

    ' Una conexión TDS: lee cada mensaje del cliente y le envía su respuesta.
    Private Sub Atiende(cliente As TcpClient)
        Dim conexion As SqliteConnection = Nothing
        Dim tamPaquete As Integer = 4096
        Try
            Using cliente
                Dim red As NetworkStream = cliente.GetStream()
                Do
                    Dim tipo As Byte
                    Dim m As Byte() = LeeMensaje(red, tipo)
                    If m Is Nothing Then Exit Do
                    Dim w As New BinaryWriter(New MemoryStream)
                    Select Case tipo
                        Case &H12
                            PreLogin(w)
                        Case &H10
                            tamPaquete = BitConverter.ToInt32(m, 8)
                            Dim baseDeDatos As String = Encoding.Unicode.GetString(m, BitConverter.ToUInt16(m, 68), BitConverter.ToUInt16(m, 70) * 2)
                            conexion = AbreBase(baseDeDatos)
                            Login(w, baseDeDatos, tamPaquete)
                        Case 1
                            Dim p As Integer = BitConverter.ToInt32(m, 0)
                            Ejecuta(conexion, Encoding.Unicode.GetString(m, p, m.Length - p), New List(Of SqliteParameter), False, w)
                        Case 3
                            Rpc(conexion, m, w)
                    End Select
                    Envia(red, CType(w.BaseStream, MemoryStream).ToArray(), tamPaquete)
                Loop
            End Using
        Catch ex As Exception
            Console.Error.WriteLine(ex.Message)
        Finally
            If conexion IsNot Nothing Then conexion.Dispose()
        End Try
    End Sub

    ' Junta los paquetes de un mensaje hasta el que lleva el fin de mensaje (estado 1). Nothing si el cliente cerró.
    Private Function LeeMensaje(red As Stream, ByRef tipo As Byte) As Byte()
        Dim datos As New MemoryStream
        Dim cabecera(7) As Byte
        Do
            If red.ReadAtLeast(cabecera, 8, False) < 8 Then Return Nothing
            tipo = cabecera(0)
            Dim cuerpo(cabecera(2) * 256 + cabecera(3) - 9) As Byte
            red.ReadExactly(cuerpo)
            datos.Write(cuerpo)
        Loop Until (cabecera(1) And 1) <> 0
        Return datos.ToArray()
    End Function

    ' Parte la respuesta en paquetes de tipo 4 (respuesta tabular) del tamaño acordado.
    Private Sub Envia(red As Stream, datos As Byte(), tamPaquete As Integer)
        Dim p As Integer = 0
        Dim id As Integer = 1
        Do
            Dim n As Integer = Math.Min(tamPaquete - 8, datos.Length - p)
            Dim ultimo As Byte = If(p + n >= datos.Length, 1, 0)
            red.Write({4, ultimo, CByte((n + 8) >> 8), CByte((n + 8) And &HFF), 0, 0, CByte(id Mod 256), 0})
            red.Write(datos, p, n)
            p += n
            id += 1
        Loop While p < datos.Length
    End Sub

    ' Respuesta al pre-login: versión 14.0, cifrado no admitido (2), instancia correcta, sin MARS.
    Private Sub PreLogin(w As BinaryWriter)
        w.Write(New Byte() {0, 0, 21, 0, 6, 1, 0, 27, 0, 1, 2, 0, 28, 0, 1, 4, 0, 29, 0, 1, &HFF,
                            14, 0, 0, 0, 0, 0, 2, 0, 0})
    End Sub

    ' Respuesta al login7: base en uso, LOGINACK de TDS 7.4, tamaño de paquete, intercalación y DONE.
    Private Sub Login(w As BinaryWriter, baseDeDatos As String, tamPaquete As Integer)
        Token(w, &HE3, Concatena({1}, BVarChar(baseDeDatos), BVarChar("master")))
        Token(w, &HAD, Concatena({1, &H74, 0, 0, 4}, BVarChar("SqlServer"), {14, 0, 0, 0}))
        Token(w, &HE3, Concatena({4}, BVarChar(CStr(tamPaquete)), BVarChar("4096")))
        Token(w, &HE3, Concatena({7, 5}, intercalacion, {0}))
        Done(w, &HFD, 0, 0, 0)
    End Sub

    ' RPC: sólo sp_executesql (ProcID 10 o por nombre): sentencia, declaraciones y valores de los parámetros.
    Private Sub Rpc(conexion As SqliteConnection, m As Byte(), w As BinaryWriter)
        Dim p As Integer = BitConverter.ToInt32(m, 0)
        Dim largo As Integer = BitConverter.ToUInt16(m, p)
        Dim procedimiento As String
        If largo = &HFFFF Then
            procedimiento = If(BitConverter.ToUInt16(m, p + 2) = 10, "sp_executesql", "#" & BitConverter.ToUInt16(m, p + 2))
            p += 4
        Else
            procedimiento = Encoding.Unicode.GetString(m, p + 2, largo * 2)
            p += 2 + largo * 2
        End If
        p += 2
        Dim valores As New List(Of SqliteParameter)
        Do While p < m.Length
            Dim nombre As String = Encoding.Unicode.GetString(m, p + 1, m(p) * 2)
            p += 2 + m(p) * 2
            valores.Add(New SqliteParameter(nombre, If(LeeTexto(m, p), DBNull.Value)))
        Loop
        If procedimiento.ToLowerInvariant() <> "sp_executesql" Then
            ErrorSql(w, "Procedimiento no admitido: " & procedimiento)
            Done(w, &HFE, 2, 0, 0)
        Else
            Ejecuta(conexion, valores(0).Value, valores.Skip(2).ToList(), True, w)
        End If
    End Sub

    ' Valor de un parámetro nvarchar (el de AddWithValue con un String), también el de longitud máxima, que llega en trozos.
    Private Function LeeTexto(m As Byte(), ByRef p As Integer) As String
        If m(p) <> &HE7 Then Throw New NotSupportedException("Tipo de parámetro no admitido: " & m(p))
        Dim maximo As Integer = BitConverter.ToUInt16(m, p + 1)
        p += 8
        Dim datos As New MemoryStream
        If maximo = &HFFFF Then
            Dim total As ULong = BitConverter.ToUInt64(m, p)
            p += 8
            If total = ULong.MaxValue Then Return Nothing
            Do
                Dim trozo As Integer = BitConverter.ToInt32(m, p)
                datos.Write(m, p + 4, trozo)
                p += 4 + trozo
                If trozo = 0 Then Exit Do
            Loop
        Else
            Dim largo As Integer = BitConverter.ToUInt16(m, p)
            p += 2
            If largo = &HFFFF Then Return Nothing
            datos.Write(m, p, largo)
            p += largo
        End If
        Return Encoding.Unicode.GetString(datos.ToArray())
    End Function

    ' Pasa la sentencia a SQLite (TOP n → LIMIT n) y devuelve cada conjunto de filas: int, datetime o nvarchar según la columna.
    Private Sub Ejecuta(conexion As SqliteConnection, sql As String, parametros As List(Of SqliteParameter), esRpc As Boolean, w As BinaryWriter)
        Dim fin As Byte = If(esRpc, &HFF, &HFD)
        Dim estado As Integer = 0
        Dim limite As Match = Regex.Match(sql, "^(\s*select\s+)top\s*\(?\s*(\d+)\s*\)?", RegexOptions.IgnoreCase)
        If limite.Success Then sql = limite.Groups(1).Value & sql.Substring(limite.Length) & " LIMIT " & limite.Groups(2).Value
        Try
            Using comando As SqliteCommand = conexion.CreateCommand()
                comando.CommandText = sql
                comando.Parameters.AddRange(parametros)
                Using lector As SqliteDataReader = comando.ExecuteReader()
                    Do
                        If lector.FieldCount > 0 Then
                            Dim tipos(lector.FieldCount - 1) As Char
                            w.Write(CByte(&H81))
                            w.Write(CUShort(lector.FieldCount))
                            For i As Integer = 0 To lector.FieldCount - 1
                                Dim declarado As String = lector.GetDataTypeName(i).ToUpperInvariant()
                                tipos(i) = If(declarado.Contains("INT"), "I"c, If(declarado.Contains("DATE") Or declarado.Contains("TIME"), "F"c, "T"c))
                                w.Write(0UI)
                                w.Write(CUShort(1))
                                Select Case tipos(i)
                                    Case "I"c : w.Write(New Byte() {&H26, 4})
                                    Case "F"c : w.Write(New Byte() {&H6F, 8})
                                    Case Else : w.Write(New Byte() {&HE7, &H40, &H1F}) : w.Write(intercalacion)
                                End Select
                                w.Write(BVarChar(lector.GetName(i)))
                            Next
                            Dim filas As Integer = 0
                            While lector.Read()
                                w.Write(CByte(&HD1))
                                For i As Integer = 0 To lector.FieldCount - 1
                                    If lector.IsDBNull(i) Then
                                        If tipos(i) = "T"c Then w.Write(UShort.MaxValue) Else w.Write(CByte(0))
                                    ElseIf tipos(i) = "I"c Then
                                        w.Write(CByte(4))
                                        w.Write(CInt(lector.GetInt64(i)))
                                    ElseIf tipos(i) = "F"c Then
                                        ' datetime: días desde 1900-01-01 y trescientosavos de segundo desde medianoche.
                                        Dim fecha As Date = lector.GetDateTime(i)
                                        w.Write(CByte(8))
                                        w.Write(CInt((fecha.Date - #1/1/1900#).TotalDays))
                                        w.Write(CUInt(Math.Round(fecha.TimeOfDay.TotalMilliseconds * 0.3)))
                                    Else
                                        Dim texto As Byte() = Encoding.Unicode.GetBytes(lector.GetString(i))
                                        w.Write(CUShort(texto.Length))
                                        w.Write(texto)
                                    End If
                                Next
                                filas += 1
                            End While
                            Done(w, fin, &H11, &HC1, filas)
                        End If
                    Loop While lector.NextResult()
                    If lector.RecordsAffected >= 0 Then Done(w, fin, &H11, 0, lector.RecordsAffected)
                End Using
            End Using
        Catch ex As Exception
            ErrorSql(w, ex.Message)
            estado = 2
        End Try
        If esRpc Then
            w.Write(CByte(&H79))
            w.Write(0)
            Done(w, &HFE, estado, 0, 0)
        Else
            Done(w, &HFD, estado, 0, 0)
        End If
    End Sub

    ' Token ERROR (clase 16) con el mensaje del motor, para que el cliente lance SqlException.
    Private Sub ErrorSql(w As BinaryWriter, mensaje As String)
        Dim texto As Byte() = Encoding.Unicode.GetBytes(mensaje)
        Token(w, &HAA, Concatena(BitConverter.GetBytes(50000), {1, 16}, BitConverter.GetBytes(CUShort(mensaje.Length)), texto,
                                 BVarChar("SqlServer"), {0}, BitConverter.GetBytes(1)))
    End Sub

    Private Sub Done(w As BinaryWriter, tipo As Byte, estado As Integer, orden As Integer, filas As Long)
        w.Write(tipo)
        w.Write(CUShort(estado))
        w.Write(CUShort(orden))
        w.Write(filas)
    End Sub

    ' Token de longitud variable: tipo, longitud de dos bytes y cuerpo.
    Private Sub Token(w As BinaryWriter, tipo As Byte, cuerpo As Byte())
        w.Write(tipo)
        w.Write(CUShort(cuerpo.Length))
        w.Write(cuerpo)
    End Sub

    Private Function BVarChar(texto As String) As Byte()
        Return Concatena({CByte(texto.Length)}, Encoding.Unicode.GetBytes(texto))
    End Function

    Private Function Concatena(ParamArray partes As Byte()()) As Byte()
        Return partes.SelectMany(Function(b) b).ToArray()
    End Function
End Module

' Sustituto de ais.exe, el exportador del punto de venta: escribe la exportación maestra o la de un día a partir de los ficheros de la carpeta Datos que tiene al lado.
Module Ais

    ' Órdenes que lanza el programa (Libreria.vb) y códigos de salida que espera:
    '   ais.exe --export-master "<fichero>" vats,series,paymentmethods,warehouses,workplacessummary
    '   ais.exe --export "<fichero>" <yyyy-MM-dd>
    ' 0 correcto, -1 parámetros incorrectos, -2 error en la exportación de ventas, -5 error en la de datos maestros.
    Function Main(Argumentos As String()) As Integer
        If Argumentos.Length <> 3 Then Return -1
        ' Bajo Mono las rutas llegan con las "\" que compone el programa, también la de este ejecutable
        ' (RutaAis & "\ais.exe"): se pasan a la ruta real.
        Dim Datos As String = Path.Combine(Path.GetDirectoryName(Reflection.Assembly.GetExecutingAssembly().Location.Replace("\"c, Path.DirectorySeparatorChar)), "Datos")
        Dim Fichero As String = Argumentos(1).Replace("\"c, Path.DirectorySeparatorChar)

        Select Case Argumentos(0)
            Case "--export-master"
                Return ExportaMaestro(Path.Combine(Datos, "Maestro.xml"), Fichero, Argumentos(2).ToLowerInvariant().Split(","c))
            Case "--export"
                Dim Fecha As Date
                If Not Date.TryParseExact(Argumentos(2), "yyyy-MM-dd", Globalization.CultureInfo.InvariantCulture, Globalization.DateTimeStyles.None, Fecha) Then Return -1
                Return ExportaVentas(Path.Combine(Datos, Fecha.ToString("yyyy-MM-dd") & ".xml"), Fichero)
            Case Else
                Return -1
        End Select
    End Function

    ' Escribe el maestro con sólo las secciones pedidas (el nombre de la sección en minúsculas).
    Private Function ExportaMaestro(Origen As String, Fichero As String, Entidades As String()) As Integer
        Try
            Dim Xml As New XmlDocument
            Xml.Load(Origen)
            For Each Seccion As XmlNode In Xml.DocumentElement.ChildNodes.Cast(Of XmlNode)().ToList()
                If Seccion.NodeType = XmlNodeType.Element AndAlso Not Entidades.Contains(Seccion.Name.ToLowerInvariant()) Then Xml.DocumentElement.RemoveChild(Seccion)
            Next
            Xml.Save(Fichero)
        Catch ex As Exception
            Console.Error.WriteLine(ex.Message)
            Return -5
        End Try
        Return 0
    End Function

    ' Un día sin fichero de ventas no tiene exportación.
    Private Function ExportaVentas(Origen As String, Fichero As String) As Integer
        Try
            File.Copy(Origen, Fichero, True)
        Catch ex As Exception
            Console.Error.WriteLine(ex.Message)
            Return -2
        End Try
        Return 0
    End Function

End Module

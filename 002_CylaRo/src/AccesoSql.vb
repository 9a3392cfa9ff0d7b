' Loads a SQL Server connection string from an NHibernate XML configuration file and uses it to
' open a shared connection. Through that connection it reads single values the rest of the program
' relies on: the earliest ticket business day, the earliest purchase invoice date, the latest
' completed closing, and the document type of a series. Each reader method opens through
' ConectaSqlServer, which rereads the file on every call, and on its normal path releases through
' DesconectaSqlServer. Errors inside the reader methods are logged with Errores_Log and become a
' False or default result rather than being propagated. Two further helpers open and close MySQL
' connections that the caller owns.
Option Explicit On

Imports System.Xml
Imports System.Data.SqlClient

Module AccesoSql
    'Subrutinas y Funciones para acceder con SqlServer
    Public Function XmlDatosSqlServer(ByVal Fichero As String) As String
        Dim ficheroXML As XmlDocument
        Dim properties As XmlNodeList
        Dim [property] As XmlNode
        Dim CadenaConexion As String

        Try
            ficheroXML = New XmlDocument()

            'cargamos el fichero XML
            ficheroXML.Load(Fichero)

            'creamos el administrador de nombres, necesario para poder recorrer el documento.
            Dim espacioNombres As New XmlNamespaceManager(ficheroXML.NameTable)

            'creamos un elemento en nuestro administrador de nombres. 
            'los dos puntos separan el prefijo "cfg", que usaremos para añadir a los elementos de Xpath y la URI
            espacioNombres.AddNamespace("cfg", "urn:nhibernate-configuration-2.2")
            Dim root As XmlNode = ficheroXML.DocumentElement
            ' The XPath needs the cfg prefix because the file puts its elements in the NHibernate
            ' namespace, and unprefixed names would match nothing. With no session-factory
            ' element, sessionFactory is Nothing and the next line throws, which ends in the catch
            ' with an empty string.
            Dim sessionFactory As XmlNode = root.SelectSingleNode("cfg:session-factory", espacioNombres)

            properties = sessionFactory.SelectNodes("cfg:property", espacioNombres)
            Dim uri As String = sessionFactory.NamespaceURI
            CadenaConexion = ""
            For Each [property] In properties
                ' Each property element is tested by its first attribute, so the name has to be
                ' written as the first attribute. If several properties match, the last one read
                ' wins; if none match, the empty initial value is returned.
                If [property].Attributes.Item(0).Value = "connection.connection_string" Then
                    ' FirstChild is the text node inside the element. An element with no content
                    ' has no child, so this line throws and ends in the catch.
                    CadenaConexion = [property].FirstChild.InnerText
                End If
            Next
        Catch ex As Exception
            ' Every failure is logged with this message, not only a missing file, and callers then
            ' get an empty connection string.
            Errores_Log("No se encontró el fichero " & Fichero)
            Return ""
        End Try
        Return CadenaConexion
    End Function

    ''' <summary>
    ''' Sets FechaPrimerTicket to the earliest ticket business day and raises
    ''' MySettings.UltimaFechaTraspasada to it when the stored date is earlier. A null day gives
    ''' today as the first ticket day. An empty table sets both dates to today, and no connection
    ''' sets only UltimaFechaTraspasada to today. It returns False only when an exception is raised,
    ''' so a failed connection still reports success.
    ''' </summary>
    Public Function LeePrimerTicket() As Boolean

        Try
            If ConectaSqlServer() Then
                Dim comm As SqlCommand = myConn.CreateCommand()
                comm.CommandText = "select top 1 BusinessDay from Ticket order by BusinessDay asc"
                Dim myReader As SqlDataReader = comm.ExecuteReader

                ' HasRows is checked before Read because reading a column with no current row
                ' would throw.
                If myReader.HasRows Then
                    myReader.Read()
                    If IsNothing(myReader.Item("BusinessDay")) = False And IsDBNull(myReader.Item("BusinessDay")) = False Then
                        FechaPrimerTicket = myReader.Item("BusinessDay")
                        ' Example: a stored date three days before the first ticket is moved up to
                        ' the first ticket day, while a stored date after it is kept.
                        If MySettings.UltimaFechaTraspasada < myReader.Item("BusinessDay") Then
                            MySettings.UltimaFechaTraspasada = myReader.Item("BusinessDay")
                        End If
                    Else
                        FechaPrimerTicket = Now.Date
                    End If
                Else
                    FechaPrimerTicket = Now.Date
                    MySettings.UltimaFechaTraspasada = Now.Date
                End If
                myReader.Close()
                DesconectaSqlServer()
            Else
                MySettings.UltimaFechaTraspasada = Now.Date
            End If
            Return True
        Catch ex As Exception
            Errores_Log(ex.ToString)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Sets FechaPrimeraCompra to the earliest purchase invoice date, or to today if that date is
    ''' null. Read runs before HasRows here, so with no invoices FechaPrimeraCompra keeps whatever
    ''' value it already had.
    ''' </summary>
    Public Function LeePrimeraCompra() As Boolean

        Try
            If ConectaSqlServer() Then
                Dim comm As SqlCommand = myConn.CreateCommand()
                comm.CommandText = "select top 1 Date from PurchaseInvoice order by Date asc"
                Dim myReader As SqlDataReader = comm.ExecuteReader
                myReader.Read()
                If myReader.HasRows Then
                    If IsNothing(myReader.Item("Date")) = False And IsDBNull(myReader.Item("Date")) = False Then
                        FechaPrimeraCompra = myReader.Item("Date")
                    Else
                        FechaPrimeraCompra = Now.Date
                    End If
                End If
                myReader.Close()
                DesconectaSqlServer()
            Else
                MySettings.UltimaFechaTraspasada = Now.Date
            End If
            Return True
        Catch ex As Exception
            Errores_Log(ex.ToString)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Its fallback uses FechaPrimerTicket, so LeePrimerTicket must run first. Only closings with a
    ''' CloseDate count, and the one with the latest business day wins. Without a connection or
    ''' without a closing, the fallback is the day before the first ticket.
    ''' </summary>
    Public Function LeeUltimoCierre() As Boolean
        Try
            If ConectaSqlServer() Then
                Dim comm As SqlCommand = myConn.CreateCommand()
                comm.CommandText = "SELECT TOP 1 BusinessDay, CloseDate FROM SystemCloseOut WHERE CloseDate is not NULL ORDER BY BusinessDay DESC"
                Dim myReader As SqlDataReader = comm.ExecuteReader
                myReader.Read()

                ' AndAlso stops before CloseDate is read when there is no row, since Item on an
                ' empty reader throws.
                If myReader.HasRows AndAlso (IsNothing(myReader.Item("CloseDate")) = False And IsDBNull(myReader.Item("CloseDate")) = False) Then
                    ' The row is chosen by its latest BusinessDay, but the value stored is its
                    ' CloseDate.
                    FechaDelUltimoCierre = myReader.Item("CloseDate")
                Else
                    ' Example: a first ticket on a Tuesday gives a Monday as the last closing.
                    FechaDelUltimoCierre = FechaPrimerTicket.AddDays(-1)
                End If
                myReader.Close()
                DesconectaSqlServer()
            Else
                FechaDelUltimoCierre = FechaPrimerTicket.AddDays(-1)
            End If
            Return True
        Catch ex As Exception
            Errores_Log(ex.ToString)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Maps a series name to the name of its document type. The enum default's name is returned if
    ''' the connection fails, if no series has that name (reading the column then throws into the
    ''' catch), or if the stored value matches no listed member.
    ''' </summary>
    Public Function ObtenerTipoDeDocumento(ByVal Serie As String) As String
        Dim TipoEnAgora As TipoDocumetoEnAgora

        Try
            If ConectaSqlServer() Then
                Dim comm As SqlCommand = myConn.CreateCommand()
                comm.CommandText = "SELECT Id, Name, DocumentType FROM Serie WHERE Name = @Serie"
                ' If(Serie, "") hands AddWithValue an empty string instead of Nothing. A parameter
                ' left without a value makes the command fail when it executes.
                comm.Parameters.AddWithValue("@Serie", If(Serie, ""))
                Dim myReader As SqlDataReader = comm.ExecuteReader
                myReader.Read()

                ' The column value is compared with each member's underlying number. A match
                ' assigns that same member, and a value that matches no member leaves the default
                ' in place.
                Select Case myReader.Item("DocumentType")
                    Case TipoDocumetoEnAgora.BasicInvoice
                        TipoEnAgora = TipoDocumetoEnAgora.BasicInvoice
                    Case TipoDocumetoEnAgora.StandardInvoice
                        TipoEnAgora = TipoDocumetoEnAgora.StandardInvoice
                    Case TipoDocumetoEnAgora.DeliveryNote
                        TipoEnAgora = TipoDocumetoEnAgora.DeliveryNote
                    Case TipoDocumetoEnAgora.BasicRefund
                        TipoEnAgora = TipoDocumetoEnAgora.BasicRefund
                    Case TipoDocumetoEnAgora.StandardRefund
                        TipoEnAgora = TipoDocumetoEnAgora.StandardRefund
                    Case TipoDocumetoEnAgora.SalesOrder
                        TipoEnAgora = TipoDocumetoEnAgora.SalesOrder
                    Case TipoDocumetoEnAgora.IncomingOrder
                        TipoEnAgora = TipoDocumetoEnAgora.IncomingOrder
                    Case TipoDocumetoEnAgora.IncomingDeliveryNote
                        TipoEnAgora = TipoDocumetoEnAgora.IncomingDeliveryNote
                    Case TipoDocumetoEnAgora.PurchaseInvoice
                        TipoEnAgora = TipoDocumetoEnAgora.PurchaseInvoice
                End Select
                myReader.Close()

                DesconectaSqlServer()
            End If
            Return TipoEnAgora.ToString()
        Catch ex As Exception
            Errores_Log(ex.ToString)
        End Try
        ' Reached only after an exception, so it returns the default or whatever had been assigned
        ' before the throw.
        Return TipoEnAgora.ToString()
    End Function
    ''' <summary>
    ''' Replaces myConn with a new connection built from the connection_string in hibernate.cfg.xml
    ''' under MySettings.RutaAis, read afresh on each call. The connection is assigned before Open,
    ''' so after a logged failure myConn still refers to an unopened connection while False is
    ''' returned. A True result should be paired with DesconectaSqlServer.
    ''' </summary>
    Public Function ConectaSqlServer() As Boolean
        myConn = New SqlConnection(XmlDatosSqlServer(MySettings.RutaAis & "\hibernate.cfg.xml"))
        Try
            myConn.Open()
        Catch ex As Exception
            Errores_Log(ex.ToString)

            Return False
        End Try
        Return True
    End Function
    ''' <summary>
    ''' Closes the shared connection and clears the reference. It expects myConn to be set, so it
    ''' belongs after a ConectaSqlServer call.
    ''' </summary>
    Public Sub DesconectaSqlServer()
        myConn.Close()
        myConn = Nothing
    End Sub
    ''' <summary>
    ''' Builds the connection string of the caller's MySqlConnection from the server, port, database
    ''' and credentials, then opens it. Conexion must already be an instance, because only its
    ''' properties are set. The zero-datetime options make the MySQL connector return all-zero dates
    ''' as DateTime.MinValue instead of failing. On failure it logs the error, shows a critical
    ''' message box and returns False.
    ''' </summary>
    Public Function dbAbrirConexion(ByRef Conexion As MySql.Data.MySqlClient.MySqlConnection, ByVal Servidor As String, ByVal Puerto As String, ByVal BaseDeDatos As String, ByVal Usuario As String, ByVal Password As String) As Boolean

        Try
            Conexion.ConnectionString = "Database=" & BaseDeDatos & ";Port=" & Puerto & ";Data Source=" & Servidor _
                & ";User Id=" & Usuario & ";Password=" & Password & "; Allow Zero Datetime=True;Convert Zero Datetime=True"
            Conexion.ConnectionString = "Server=" & Servidor & ";Port=" & Puerto & ";Database=" & BaseDeDatos _
                & ";Uid=" & Usuario & ";Pwd=" & Password & "; Allow Zero Datetime=True;Convert Zero Datetime=True"
            Conexion.Open()
        Catch ex As Exception
            Errores_Log(ex.ToString)
            MsgBox(ex.Message, MsgBoxStyle.Critical, "Error al conectar a la base de datos")
            Return False
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Closes and disposes the caller's connection. False means Close or Dispose threw, and the
    ''' error has been logged.
    ''' </summary>
    Public Function dbCerrarConexion(ByRef dbConexion As MySql.Data.MySqlClient.MySqlConnection) As Boolean
        Try
            dbConexion.Close()
            dbConexion.Dispose()
        Catch ex As Exception
            Errores_Log(ex.ToString)
            Return False
        End Try
        Return True
    End Function

End Module

' Exports point-of-sale data into accounting formats one day at a time, using the external
' integration executable found under MySettings.RutaAis. ProcesaFechas walks an inclusive date
' range and calls GeneraFecha for each day. GeneraFecha gets that day's XML from the executable,
' or reuses the file already on disk, and passes it to the XmlGeneral or XmlA3con builders. The
' builders share one entry counter, passed ByRef, across every location and every day. After the
' last day, the per-company exports for the configured accounting application run once, and the
' shared Subcuentas array is reset. The log helpers append to date-named files beside the entry
' assembly.
Imports System.IO
Imports System.Management
Imports System.Security
Imports System.ServiceProcess
Imports System.Xml
Imports System.Xml.Serialization
Imports MySql.Data.MySqlClient
Imports SpreadsheetLight
Imports CylaRo.Declaraciones
Module Libreria

    ''' <summary>
    ''' Runs the executable with --export-master to write garnonor.xml for the listed master tables,
    ''' waits for it and then parses the file. It returns True only when the exit code is 0 and
    ''' XmlDatosGenerales succeeds. Any exception, such as the executable being missing, is logged
    ''' and gives False.
    ''' </summary>
    Public Function GeneraDatosGenerales() As Boolean

        Dim ProcessInfo As New ProcessStartInfo
        ProcessInfo.FileName = MySettings.RutaAis & "\ais.exe"
        ProcessInfo.WindowStyle = ProcessWindowStyle.Hidden
        ' Chr(34) wraps the output path in double quotes, so a working folder that contains spaces
        ' is still passed as a single argument.
        ProcessInfo.Arguments = "--export-master " & Chr(34) & MySettings.CarpetaDeTrabajo & "\garnonor.xml" & Chr(34) & " vats,series,paymentmethods,warehouses,workplacessummary"

        Try

            LineaLog("Inicio GeneraDatosGenerales")

            Dim process As Process = Process.Start(ProcessInfo)
            ' ExitCode can only be read after the process ends, so this call blocks until the
            ' export finishes.
            process.WaitForExit()
            Select Case process.ExitCode
                Case -5
                    Errores_Log("Error en Servicio de integración. Error al realizar exportación de datos maestros.")
                Case -1
                    Errores_Log("Error en Servicio de integración. Parámetros de linea de comandos incorrectos")
            End Select

            ' VB's Or does not short-circuit, so XmlDatosGenerales reads garnonor.xml even when the
            ' exit code is non-zero. Success needs both exit code 0 and a successful parse.
            If process.ExitCode <> 0 Or XmlDatosGenerales(MySettings.CarpetaDeTrabajo & "\garnonor.xml") = False Then

                LineaLog("Error en el Servicio de integración")
                Return False
            Else
                LineaLog("Acabó correcto el Servicio de integración")
            End If

            LineaLog("Fin GeneraDatosGenerales")
        Catch ex As Exception
            Errores_Log(ex.ToString)
            Return False
        End Try

        Return True

    End Function

    ''' <summary>
    ''' Produces one day's accounting data. Fechaventas is the yyyy-MM-dd string from ProcesaFechas
    ''' and also names the XML file. NumeroAsientoInicial is passed ByRef to every builder, so
    ''' whatever value one builder leaves becomes the next builder's start and goes back to the
    ''' caller.
    ''' </summary>
    Public Function GeneraFecha(Fechaventas As String, ByRef NumeroAsientoInicial As Integer, Optional ModeDebug As Boolean = False) As Boolean

        Dim ProcessInfo As New ProcessStartInfo
        Dim resultado As Integer

        Dim Fichero As String = MySettings.CarpetaDeTrabajo & "\" & Fechaventas & ".xml"

        ' The export runs only when the day's file is missing or BorrarFicheros is set. Otherwise
        ' the existing file is reused and resultado keeps its default of 0, so a cached file
        ' counts as a successful export.
        If Not File.Exists(Fichero) Or BorrarFicheros Then
            'Proceso la fecha 
            ProcessInfo.FileName = MySettings.RutaAis & "\ais.exe"
            ProcessInfo.WindowStyle = ProcessWindowStyle.Hidden
            ProcessInfo.Arguments = "--export " & Chr(34) & Fichero & Chr(34) & " " & Fechaventas

            Dim process As Process = Process.Start(ProcessInfo)
            process.WaitForExit()
            resultado = process.ExitCode
            process.Dispose()

        End If

        ' Only -2 and -1 get a specific message. Any other non-zero code goes unlogged here but
        ' still makes the function return False further down.
        Select Case resultado
            Case -2
                Errores_Log("Error en Servicio de integración. Error al realizar exportación de ventas.")
            Case -1
                Errores_Log("Error en Servicio de integración. Parámetros de linea de comandos incorrectos")
        End Select

        Dim UsoLocales As Integer

        ' UsoLocales is the smaller of the configured and licensed location counts. For example, 5
        ' configured and 3 licensed locations means only indexes 0 to 2 are processed. Demo mode
        ' ignores the licence and uses every configured location.
        If NumeroDeLocales < NumeroDeLocalesConLicencia Then
            UsoLocales = NumeroDeLocales
        Else
            UsoLocales = NumeroDeLocalesConLicencia
        End If

        If ModoDemo Then
            UsoLocales = NumeroDeLocales
        End If


        If ModeDebug = True Then Debug_log("--------------- Generacion fecha: " & Fechaventas & " ----------------")

        If resultado = 0 Then

            ' These three applications share the XmlGeneral builders. Every other application
            ' takes the Else branch, which makes the same calls on XmlA3con.
            If MySettings.AplicacionContable = AplicacionContable.Contaplus Or MySettings.AplicacionContable = AplicacionContable.Contasol Or MySettings.AplicacionContable = AplicacionContable.SaecData Then

                'Preparo los datos XML con Tickets o todas 
                For i As Integer = 0 To UsoLocales - 1

                    ' Locations with an empty IdLocal are skipped. Sales are built only when both
                    ' the global TraspasoVentas flag and the location's own TraspasarVentas flag
                    ' are set.
                    If ConfiguracionLocales(i).IdLocal <> "" Then

                        If TraspasoVentas And ConfiguracionLocales(i).TraspasarVentas = True Then
                            If ModeDebug = True Then Debug_log("Local " & i)
                            ' Tickets are written one by one or grouped. In either case the order
                            ' is tickets, ticket refunds, then standard invoices and refunds, and
                            ' because the entry counter is shared this order fixes the entry
                            ' numbers.
                            If ConfiguracionLocales(i).TicketsAgrupados = False Then

                                Dim Tickets As New XmlGeneral
                                Tickets.XML_BasicInvoices(Fichero, NumeroAsientoInicial, i)

                                Dim AbonoTickets As New XmlGeneral
                                AbonoTickets.XML_BasicRefunds(Fichero, NumeroAsientoInicial, i)
                            Else

                                Dim Tickets As New XmlGeneral
                                Tickets.XML_BasicInvoicesGrouped(Fichero, NumeroAsientoInicial, i)

                                Dim AbonoTickets As New XmlGeneral
                                AbonoTickets.XML_BasicRefundsGrouped(Fichero, NumeroAsientoInicial, i)
                            End If
                            '2.SimplifiedInvoices with customer assigned
                            Dim Facturas As New XmlGeneral
                            Facturas.XML_StandardInvoices(Fichero, NumeroAsientoInicial, i)

                            Dim Abonos As New XmlGeneral
                            Abonos.XML_StandardRefunds(Fichero, NumeroAsientoInicial, i)
                        End If

                    End If
                Next i

                'creamos las compras
                If TraspasoCompras And GenerarCompras Then
                    ' Purchases are built once per day, not once per location, and only after all
                    ' locations' sales. This means purchase entries take numbers after the sales
                    ' entries.
                    Dim Compras As New XmlGeneral
                    Compras.XML_PurchaseInvoice(Fichero, NumeroAsientoInicial)
                End If

            Else

                'Preparo los datos XML con Tickets o todas 
                For i As Integer = 0 To UsoLocales - 1
                    ' This loop follows the same filters and call order as the loop above, so a
                    ' change to one branch usually needs the same change in the other.
                    If ConfiguracionLocales(i).IdLocal <> "" Then
                        If TraspasoVentas And ConfiguracionLocales(i).TraspasarVentas = True Then


                            If ConfiguracionLocales(i).TicketsAgrupados = False Then
                                '1.basicInvoices
                                Dim Tickets As New XmlA3con
                                Tickets.XML_BasicInvoices(Fichero, NumeroAsientoInicial, i)

                                Dim AbonoTickets As New XmlA3con
                                AbonoTickets.XML_BasicRefunds(Fichero, NumeroAsientoInicial, i)
                            Else
                                '1.basicInvoices
                                Dim Tickets As New XmlA3con
                                Tickets.XML_BasicInvoicesGrouped(Fichero, NumeroAsientoInicial, i)
                                Dim AbonoTickets As New XmlA3con
                                AbonoTickets.XML_BasicRefundsGrouped(Fichero, NumeroAsientoInicial, i)
                            End If


                            '2.SimplifiedInvoices with customer assigned
                            Dim Facturas As New XmlA3con
                            Facturas.XML_StandardInvoices(Fichero, NumeroAsientoInicial, i)

                            Dim Abonos As New XmlA3con
                            Abonos.XML_StandardRefunds(Fichero, NumeroAsientoInicial, i)
                        End If

                    End If
                Next i
                'creamos las compras
                If TraspasoCompras And GenerarCompras Then
                    Dim Compras As New XmlA3con
                    Compras.XML_PurchaseInvoice(Fichero, NumeroAsientoInicial)
                End If

            End If

            ' True depends only on the exit code: a day where no location qualified still counts
            ' as processed.
            Return True
        Else
            Return False
        End If

    End Function

    ''' <summary>
    ''' Both dates are inclusive. If HastaFecha is earlier than DesdeFecha, NumeroDeDias is
    ''' negative, the loop never runs, no export happens and the function returns 0.
    ''' </summary>
    Public Function ProcesaFechas(ByVal DesdeFecha As Date, ByVal HastaFecha As Date, Optional ModeDebug As Boolean = False) As Integer

        ' NumeroDeAsiento is the running entry number for the whole range. It starts at 1 and is shared by
        ' every day. The function returns NumeroDeAsiento - 1, the number of entries made (0 when none).
        Dim NumeroDeAsiento As Integer = 1
        Dim fecha As String

        ' This discards the previous run's contents and leaves 100 empty slots, indexes 0 to 99.
        ReDim FicherosEnvio(99)

        HoraDeInicio = Now

        LineaLog("Hora de inicio: " & HoraDeInicio)

        ' DateDiff counts the day boundaries crossed. For example, from the 1st to the 3rd of a
        ' month gives 2, so the loop runs for i = 0, 1, 2, which is three days.
        Dim NumeroDeDias As Long = DateDiff(DateInterval.Day, DesdeFecha, HastaFecha)
        LineaLog("Dias a procesar - " & NumeroDeDias + 1)

        ' Contasol.Fila is set back to 1 once per run, before any day is processed, not once per
        ' day.
        Contasol.Fila = 1

        If ModeDebug = True Then
            Debug_log("---------- Procesa fechas ----------------")
            Debug_log("Dias: " & NumeroDeDias)
        End If

        For i As Long = 0 To NumeroDeDias

            ' The yyyy-MM-dd text serves as both the executable's date argument and the XML file
            ' name, and CDate parses it back for the status message.
            fecha = DateAdd(DateInterval.Day, i, DesdeFecha).ToString("yyyy-MM-dd")
            LineaLog("Fecha de Ventas - " + fecha)
            Mensaje = "Procesando " & CDate(fecha)
            If ModeDebug = True Then Debug_log("Genera Fecha: " & fecha & " Asiento número: " & NumeroDeAsiento)
            If GeneraFecha(fecha, NumeroDeAsiento, ModeDebug) Then
                If ModeDebug = True Then Debug_log("Fecha traspasada: " & fecha & " Asiento número: " & NumeroDeAsiento)
                ' UltimaFechaTraspasada moves only on a successful day. A failed day leaves it
                ' alone, but a later successful day still moves it past the failed one.
                MySettings.UltimaFechaTraspasada = CDate(fecha)
            Else
                If ModeDebug = True Then Debug_log("No hay ventas o se ha producido un error al procesarlas- " & fecha)
                LineaLog("No hay ventas o se ha producido un error al procesarlas- " & fecha)
            End If

        Next

        If ModeDebug = True Then Debug_log("Si asientonumero > 0 " & NumeroDeAsiento)

        ' The accounting exports run once, after every day has been processed. They are skipped
        ' entirely when the counter never moved from 1, meaning no entry was numbered.
        If NumeroDeAsiento > 1 Then 'Si hay un asiento

            Select Case MySettings.AplicacionContable
                Case AplicacionContable.Contaplus

                    If ModeDebug = True Then Debug_log("Contaplus - Numero de empresas" & NumeroDeEmpresas)

                    ' For each company, entries are exported first and then accounts. Subcuentas
                    ' is then replaced by an empty array with MaximoDeSubcuentas + 1 elements, so
                    ' accounts collected for one company do not carry into the next.
                    For i As Integer = 0 To NumeroDeEmpresas - 1 Step 1

                        'Exporta asientos
                        Mensaje = "Exportando asientos. Empresa - " & ConfiguracionEmpresas(i).IdEmpresa
                        ExportaAsientosContaplus(ConfiguracionEmpresas(i).IdEmpresa, i)

                        Mensaje = "Exportando subcuentas. Empresa - " & ConfiguracionEmpresas(i).IdEmpresa
                        ExportaSubcuentasContaplus(ConfiguracionEmpresas(i).IdEmpresa, i)

                        Subcuentas = New SubCuenta(MaximoDeSubcuentas) {}

                    Next

                    Exit Select

                Case AplicacionContable.SaecData

                    ' This follows the same per-company pattern, entries then accounts, followed
                    ' by a reset of Subcuentas.
                    For i As Integer = 0 To NumeroDeEmpresas - 1 Step 1
                        Mensaje = "Exportando asientos. Empresa - " & ConfiguracionEmpresas(i).IdEmpresa
                        ExportaAsientosSage50(ConfiguracionEmpresas(i).IdEmpresa, i)
                        ExportaSubcuentasSage50(ConfiguracionEmpresas(i).IdEmpresa, i)
                        Subcuentas = New SubCuenta(MaximoDeSubcuentas) {}
                    Next

                Case AplicacionContable.Contasol

                    If ModeDebug = True Then Debug_log("ContaSol - Numero de empresas" & NumeroDeEmpresas)

                    ' For each company there are six exports in a fixed order: output VAT, input
                    ' VAT, entries, accounts, customers and suppliers. Subcuentas is reset after
                    ' the last of them.
                    For i As Integer = 0 To NumeroDeEmpresas - 1 Step 1

                        'iva repercutido
                        Mensaje = "Exportando Iva Repercutido. Empresa - " & ConfiguracionEmpresas(i).IdEmpresa
                        LineaLog("Exportando Iva Repercutido. Empresa - " & ConfiguracionEmpresas(i).IdEmpresa)
                        ExportaIvaRepercutidoContasol(ConfiguracionEmpresas(i).IdEmpresa, i)

                        'iva soportado
                        Mensaje = "Exportando Iva Soportado. Empresa - " & ConfiguracionEmpresas(i).IdEmpresa
                        LineaLog("Exportando Iva Soportado. Empresa - " & ConfiguracionEmpresas(i).IdEmpresa)
                        ExportaIvaSoportadoContasol(ConfiguracionEmpresas(i).IdEmpresa, i)

                        'Exporta asientos
                        Mensaje = "Exportando asientos. Empresa - " & ConfiguracionEmpresas(i).IdEmpresa
                        LineaLog("Exportando asientos. Empresa - " & ConfiguracionEmpresas(i).IdEmpresa)
                        ExportaAsientosContasol(ConfiguracionEmpresas(i).IdEmpresa, i)

                        'Exporta cuentas
                        Mensaje = "Exportando subcuentas. Empresa - " & ConfiguracionEmpresas(i).IdEmpresa
                        LineaLog("Exportando subcuentas. Empresa - " & ConfiguracionEmpresas(i).IdEmpresa)
                        ExportaSubcuentasContasol(ConfiguracionEmpresas(i).IdEmpresa, i)

                        'Exporta clientes
                        Mensaje = "Exportando Clientes. Empresa - " & ConfiguracionEmpresas(i).IdEmpresa
                        LineaLog("Exportando Clientes. Empresa - " & ConfiguracionEmpresas(i).IdEmpresa)
                        ExportaClientesContasol(ConfiguracionEmpresas(i).IdEmpresa, i)

                        'Exporta proveedores
                        Mensaje = "Exportando Proveedores. Empresa - " & ConfiguracionEmpresas(i).IdEmpresa
                        LineaLog("Exportando Proveedores. Empresa - " & ConfiguracionEmpresas(i).IdEmpresa)
                        ExportaProveedoresContasol(ConfiguracionEmpresas(i).IdEmpresa, i)


                        Subcuentas = New SubCuenta(MaximoDeSubcuentas) {}

                    Next

                    Exit Select

                Case AplicacionContable.A3con 'A3con


                    If ModeDebug = True Then Debug_log("A3 ")
                    Mensaje = "Exportando asientos."
                    ' This application gets one export set for all companies rather than a loop
                    ' over ConfiguracionEmpresas.
                    ExportaAsientosA3()

                    Mensaje = "Exportando subcuentas."
                    ExportaSubcuentasA3con()

                    Subcuentas = New SubCuenta(MaximoDeSubcuentas) {}

                    Exit Select
            End Select

        End If

        HoraDeFinalizacion = Now

        If ModeDebug = True Then Debug_log("/---------- Procesa fechas ----------------")

        LineaLog("Hora de Finalización: " & HoraDeFinalizacion)
        Dim CalcHora As TimeSpan = HoraDeFinalizacion.Subtract(HoraDeInicio)

        ' The components are not zero-padded, so 1 hour 5 minutes 3 seconds prints as "1:5:3".
        ' Whole days in the TimeSpan are not shown.
        Dim Result As String = String.Format("{0}:{1}:{2}", CalcHora.Hours, CalcHora.Minutes, CalcHora.Seconds)

        LineaLog("Tiempo de Proceso: " & Result)

        Return NumeroDeAsiento - 1
    End Function

    ''' <summary>
    ''' Appends a tab-separated, timestamped line to Garnonor_&lt;date&gt;.log beside the entry
    ''' assembly, opening and closing the file on every call.
    ''' </summary>
    Public Sub LineaLog(ByVal Texto As String)
        Try
            ' DatePart gives numbers without zero padding, so month 3 and day 5 are written as
            ' "35" after the year.
            Dim Fichero As String = DatePart(DateInterval.Year, Now) & DatePart(DateInterval.Month, Now) & DatePart(DateInterval.Day, Now)
            Dim sw As New StreamWriter(Path.GetDirectoryName(System.Reflection.Assembly.GetEntryAssembly().Location) & "\Garnonor_" & Fichero & ".log", True)
            sw.WriteLine(Now & vbTab & Texto)
            sw.Flush()
            sw.Close()
        Catch ex As Exception
            ' If writing fails, the exception text goes to the error log instead.
            Errores_Log(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' This has the same layout as LineaLog but writes to Error_&lt;date&gt;.log. It has no Try, so
    ''' a write failure here propagates to the caller, including out of the Catch blocks in LineaLog
    ''' and SumaLog.
    ''' </summary>
    Public Sub Errores_Log(ByVal Texto As String)
        Dim Fichero As String = DatePart(DateInterval.Year, Now) & DatePart(DateInterval.Month, Now) & DatePart(DateInterval.Day, Now)
        Dim sw As New StreamWriter(Path.GetDirectoryName(System.Reflection.Assembly.GetEntryAssembly().Location) & "\Error_" & Fichero & ".log", True)
        sw.WriteLine(Now & vbTab & Texto)
        sw.Flush()
        sw.Close()
    End Sub

    Public Sub Debug_log(ByVal Texto As String)
        Dim Fichero As String = DatePart(DateInterval.Year, Now) & DatePart(DateInterval.Month, Now) & DatePart(DateInterval.Day, Now)
        ' Writes the same format to Debug_<date>.log. Callers write here only when their ModeDebug
        ' argument is True.
        Dim sw As New StreamWriter(Path.GetDirectoryName(System.Reflection.Assembly.GetEntryAssembly().Location) & "\Debug_" & Fichero & ".log", True)
        sw.WriteLine(Now & vbTab & Texto)
        sw.Flush()
        sw.Close()
    End Sub

    ''' <summary>
    ''' Appends the raw text to Sumas.txt with no timestamp and no date in the file name, so the
    ''' file keeps growing across runs.
    ''' </summary>
    Public Sub SumaLog(ByVal Texto As String)
        Try
            Dim sw As New StreamWriter(Path.GetDirectoryName(System.Reflection.Assembly.GetEntryAssembly().Location) & "\Sumas.txt", True)
            sw.WriteLine(Texto)

            sw.Flush()
            sw.Close()
        Catch ex As Exception
            Errores_Log(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Return Nothing gives the enum's default value of 0 whatever state the service is in, so
    ''' callers cannot learn the status from the result.
    ''' </summary>
    Public Function IniciarServicio() As ServiceControllerStatus
        Dim myServiceController As ServiceController


        Try
            myServiceController = New ServiceController()
            myServiceController.ServiceName = "Garnonor"

            ' Start is requested only when the "Garnonor" service is stopped or paused. Errors are
            ' logged and not rethrown.
            If myServiceController.Status = ServiceControllerStatus.Stopped Or myServiceController.Status = ServiceControllerStatus.Paused Then
                myServiceController.Start()
            End If
        Catch ex As Exception
            Errores_Log(ex.ToString)
        End Try

        Return Nothing
    End Function

    ''' <summary>
    ''' Builds an account code from Prefijo, a location part and an Id part, with the location and
    ''' Id widths taken from DigitosPlanContable. For example, with Local 4, Prefijo "430", 8 digits
    ''' and Id "27", the location width is 2 and the Id width is 3, which gives "04" and "027" and
    ''' the result "43004027".
    ''' </summary>
    Public Function GeneraCuentaContable(Local As Integer, Prefijo As String, DigitosPlanContable As Integer, Id As String) As String
        Dim Ncuentas, Nlocal As Integer
        Dim Longitudcuentas As Integer

        Dim CuentaCompleta As String

        ' A plan length of 0 is treated as 8 digits, and the problem is logged against the
        ' location.
        If DigitosPlanContable = 0 Then DigitosPlanContable = 8 : LineaLog("Error en la definición de las cuentas del local " & Local)

        Select Case DigitosPlanContable
            Case 6
                Nlocal = 1
                Ncuentas = 2
            Case 7
                Nlocal = 1
                Ncuentas = 3
            Case 8
                Nlocal = 2
                Ncuentas = 3
            Case 9
                Nlocal = 2
                Ncuentas = 4
            Case Else
                Nlocal = 3
                Ncuentas = DigitosPlanContable - 6
        End Select

        ' PadLeft never truncates, so Local 123 with a width of 2 stays "123" and the code comes
        ' out one digit longer than the plan.
        Dim Culocal As String = Local.ToString.PadLeft(Nlocal, "0")

        Longitudcuentas = DigitosPlanContable - Prefijo.Length

        If Val(Id) <= 500000000 Then
            CuentaCompleta = Prefijo & Culocal & Id.PadLeft(Ncuentas, "0")
        End If

        ' This range overlaps the first one from 100000000 to 500000000, and this later assignment
        ' wins. The Id's first character is dropped and the remaining value is padded to fill the
        ' plan. For example, Prefijo "430" with 8 digits leaves width 5, and Id "100000025" gives
        ' 25, then "00025", then "43000025".
        If Val(Id) >= 100000000 And Val(Id) < 2000000000 Then
            CuentaCompleta = Prefijo & Val(Id.Substring(1, Id.Length() - 1)).ToString.PadLeft(Longitudcuentas, "0")
        End If

        ' Here the Id carries its own location. Characters 1 to 3 give the location and the rest
        ' gives the account number. For example, Id "2005000012" with 8 digits gives "05" and
        ' "012", so Prefijo "430" produces "43005012". An Id of exactly 2000000000 matches no
        ' branch, so Nothing is returned.
        If Val(Id) > 2000000000 Then
            Longitudcuentas = Longitudcuentas - 2
            Culocal = Val(Id.Substring(1, 3)).ToString.PadLeft(Nlocal, "0")

            Dim Cuid As String = Val(Id.Substring(4, Id.Length() - 4)).ToString.PadLeft(Ncuentas, "0")
            CuentaCompleta = Prefijo & Culocal & Cuid
        End If


        Return CuentaCompleta

    End Function

End Module

Imports System.IO

Module Sage50
    ''' <summary>
    ''' Writes one semicolon-separated line for each filled slot of the shared Subcuentas array into
    ''' a CSV in the working folder, then records the file path for sending. It reads only what
    ''' ExportaAsientosSage50 has stored in Subcuentas, so it must run after that method for the
    ''' accounts used in the entries to appear.
    ''' </summary>
    Public Sub ExportaSubcuentasSage50(EmpresaContable As String, Empresa As String)
        Dim Registro As String
        Dim FicheroSub As String
        ' In multi-company mode each accounting company gets its own file, e.g.
        ' "Subcuentas_02.csv" for EmpresaContable "02". Otherwise one shared file name is reused.
        If MySettings.ModoSociedad = Modo.MultiplesSociedades Then
            FicheroSub = MySettings.CarpetaDeTrabajo & "\Subcuentas_" & EmpresaContable & ".csv"
        Else
            FicheroSub = MySettings.CarpetaDeTrabajo & "\Subcuentas.csv"
        End If
        ' The old file is removed first because it is opened in Append mode below. If deletion
        ' fails, the user sees the message, it is logged, and nothing is written or registered.
        If File.Exists(FicheroSub) Then
            Try
                File.Delete(FicheroSub)
            Catch ex As Exception
                MsgBox(ex.Message)
                LineaLog(ex.Message)
                Exit Sub
            End Try
        End If
        ' File number 2 stays open until FileClose below, and other writers are locked out
        ' meanwhile.
        FileOpen(2, FicheroSub, OpenMode.Append, OpenAccess.Write, OpenShare.LockWrite)
        ' Slots are filled contiguously from index 0, so the first empty Id marks the end of the
        ' data.
        For C = 0 To MaximoDeSubcuentas
            If Subcuentas(C).Id = "" Then Exit For
            Registro = Subcuentas(C).Id
            ' Commas and semicolons are stripped from each text field so that no value can split
            ' into extra columns.
            Registro = Registro & ";" & Subcuentas(C).Title.ToUpper.Replace(",", "").Replace(";", "")
            ' The tax identifier also loses hyphens, spaces and dots, e.g. "b-12.345 678" becomes
            ' "B12345678".
            Registro = Registro & ";" & UCase(Subcuentas(C).Cif).Replace(",", "").Replace(";", "").Replace("-", "").Replace(" ", "").Replace(".", "")
            Registro = Registro & ";" & UCase(Subcuentas(C).Street).Replace(",", "").Replace(";", "")
            Registro = Registro & ";" & UCase(Subcuentas(C).City).Replace(",", "").Replace(";", "")
            Registro = Registro & ";" & UCase(Subcuentas(C).Region).Replace(",", "").Replace(";", "")
            Registro = Registro & ";" & UCase(Subcuentas(C).ZipCode).Replace(",", "").Replace(";", "")

            ' These twelve separators, plus the one written before the email, leave twelve empty
            ' columns between postal code and email.
            Registro = Registro & ";;;;;;;;;;;;"
            ' Email is lowercased rather than uppercased. ExportaAsientosSage50 stores an empty
            ' email, so for accounts registered there this column stays empty.
            Registro = Registro & ";" & Subcuentas(C).Email.ToLower.Replace(",", "").Replace(";", "")
            Registro = Registro & ";"
            ' The last three columns are fixed: an empty one, "1" and "ES". No separator follows
            ' the final value.
            Registro = Registro & ";1"
            Registro = Registro & ";ES"

            ' Print writes the text without adding a line break, so the CRLF is appended by hand.
            Registro = Registro & vbCrLf
            Print(2, Registro)
        Next
        FileClose(2)
        ' Subaccount files go in the odd slot Empresa*2+1 and journal files in the even slot
        ' Empresa*2, e.g. Empresa 3 uses slots 7 and 6. Empresa arrives as a String and is
        ' converted implicitly for the arithmetic.
        FicherosEnvio(Empresa * 2 + 1) = FicheroSub
    End Sub
    ''' <summary>
    ''' Writes a journal CSV with one long semicolon-separated line per entry line (Apunte) of the
    ''' given accounting company. It also registers each account used in Subcuentas for the later
    ''' subaccount export, and logs how many lines and entries were written.
    ''' </summary>
    Public Sub ExportaAsientosSage50(EmpresaContable As String, Empresa As Integer)
        Dim Registro As String
        ' C counts entries and L counts lines written.
        Dim C As Integer = 0
        Dim L As Integer = 0
        ' Starts at 0. C only increases when an entry number differs from the previous line's, so
        ' lines of one entry are expected to arrive consecutively.
        Dim NumeroAsientoAnt As Integer
        Dim Departamento As String = Nothing
        Dim Proyecto As String = Nothing
        Dim s As Integer
        Dim Fichero As String

        If MySettings.ModoSociedad = Modo.MultiplesSociedades Then
            Fichero = MySettings.CarpetaDeTrabajo & "\Diario_" & EmpresaContable & ".csv"
        Else
            Fichero = MySettings.CarpetaDeTrabajo & "\Diario.csv"
        End If

        ' Unlike the subaccount export, a failed deletion is only logged. The method returns
        ' without writing or recording the path.
        If File.Exists(Fichero) Then
            Try
                File.Delete(Fichero)
            Catch ex As Exception
                Errores_Log(ex.ToString)
                Exit Sub
            End Try
        End If
        FileOpen(1, Fichero, OpenMode.Append, OpenAccess.Write, OpenShare.LockWrite)

        LineaLog("Asientos Sage50 - Inicio del proceso")

        For Each Apunte In Asientos
            ' Lines of other accounting companies are skipped entirely, so they affect neither the
            ' file, the counters nor Subcuentas.
            If Apunte.EmpresaContable = EmpresaContable Then
                If Not IsNothing(Apunte.DepartamentoProyecto) Then
                    ' DepartamentoProyecto is split at its first comma: "D1,P7" gives department
                    ' "D1" and project "P7", and "D1,P7,X" gives project "P7,X". With no comma, or
                    ' with a comma at position 0, both stay empty.
                    s = Apunte.DepartamentoProyecto.IndexOf(",")
                    If s > 0 Then
                        Departamento = Apunte.DepartamentoProyecto.Substring(0, s)
                        Proyecto = Apunte.DepartamentoProyecto.Substring(s + 1, Apunte.DepartamentoProyecto.Length - (s + 1))
                    Else
                        Departamento = ""
                        Proyecto = ""
                    End If
                Else
                    Departamento = ""
                    Proyecto = ""
                End If

                ' Columns are positional, so each appended piece must stay in place, including the
                ' fixed "0.00", "0", "FALSE" and empty values. Adding or removing one shifts every
                ' later column.
                Registro = Apunte.NumeroDeAsiento & ";"
                Registro = Registro & Apunte.FechaContable & ";"
                Registro = Registro & Apunte.Cuenta & ";"
                Registro = Registro & Apunte.ContrapartidaDeIva & ";"
                Registro = Registro & "0.00;"
                Registro = Registro & Apunte.Concepto & ";"
                Registro = Registro & "0.00;"
                Registro = Registro & Apunte.Documento & ";"
                Registro = Registro & "0.00;"
                ' A decimal comma from the current culture is turned into a dot.
                Registro = Registro & Apunte.TipoDeIva.ToString.Replace(",", ".") & ";"
                Registro = Registro & "0.00;"
                ' Only customer and supplier lines get series plus document number here. Tax lines
                ' get the same value further down.
                If Apunte.TipoDeApunte = Apuntes.TiposDeApunte.Cliente Or Apunte.TipoDeApunte = Apuntes.TiposDeApunte.Proveedor Then
                    Registro = Registro & Apunte.Serie & Apunte.Documento & ";"
                Else
                    Registro = Registro & ";"
                End If
                Registro = Registro & Departamento & ";"
                Registro = Registro & Proyecto & ";"
                Registro = Registro & ";"
                Registro = Registro & "0;"
                Registro = Registro & "0;"
                Registro = Registro & "0;"
                Registro = Registro & "0.000000;"
                Registro = Registro & "0.00;"
                Registro = Registro & "0.00;"
                Registro = Registro & ";"
                Registro = Registro & Apunte.Serie & ";"
                Registro = Registro & ";"
                Registro = Registro & ";"
                Registro = Registro & "0.00;"
                Registro = Registro & "2;"
                ' "##0.00" always gives two decimals and no thousands grouping. For example,
                ' 1234.5 becomes "1234,50" under a comma culture and then "1234.50".
                Registro = Registro & Apunte.ImporteDebe.ToString("##0.00").Replace(",", ".") & ";"
                Registro = Registro & Apunte.ImporteHaber.ToString("##0.00").Replace(",", ".") & ";"
                Registro = Registro & Apunte.BaseImponible.ToString("##0.00").Replace(",", ".") & ";"
                Registro = Registro & "FALSE;"
                Registro = Registro & "0;"

                ' Corrective invoices carry the corrected invoice reference, the base amount twice
                ' and TRUE. The base amount is unformatted here, so 100.5 stays "100.5". Other
                ' operations get fixed zero placeholders in the same six columns.
                If Apunte.TipoDeOperacion = Apuntes.TiposDeOperacion.FacturaRectificativa Then
                    Registro = Registro & ";"
                    Registro = Registro & Apunte.FacturaRectificada & ";"
                    Registro = Registro & Apunte.BaseImponible.ToString.Replace(",", ".") & ";"
                    Registro = Registro & Apunte.BaseImponible.ToString.Replace(",", ".") & ";"
                    Registro = Registro & "TRUE;"
                    Registro = Registro & ";"
                Else
                    Registro = Registro & ";"
                    Registro = Registro & "0;"
                    Registro = Registro & "0.0;"
                    Registro = Registro & "0.0;"
                    Registro = Registro & "FALSE;"
                    Registro = Registro & ";"
                End If
                Registro = Registro & "E;"
                Registro = Registro & "FALSE;"
                Registro = Registro & "0;"
                Registro = Registro & "FALSE;"
                Registro = Registro & ";"
                Registro = Registro & ";"
                Registro = Registro & "FALSE;"
                Registro = Registro & ";"
                Registro = Registro & ";"
                Registro = Registro & ";"
                Registro = Registro & ";"
                Registro = Registro & "0.00;"
                Registro = Registro & "0.00;"
                Registro = Registro & "0;"
                Registro = Registro & "0.00;"
                Registro = Registro & ";"
                Registro = Registro & ";"
                Registro = Registro & ";"
                ' Each listed operation type maps to a fixed one-letter code. Ordinary operations
                ' and unlisted types leave the column empty.
                Select Case Apunte.TipoDeOperacion
                    Case Apuntes.TiposDeOperacion.OperacionHabitual
                        Registro = Registro & ";"
                    Case Apuntes.TiposDeOperacion.ResumenDeTickets
                        Registro = Registro & "B;"
                    Case Apuntes.TiposDeOperacion.FacturaConVariosIvas
                        Registro = Registro & "C;"
                    Case Apuntes.TiposDeOperacion.FacturaRectificativa
                        Registro = Registro & "D;"
                    Case Apuntes.TiposDeOperacion.Tickets
                        Registro = Registro & "J;"
                    Case Apuntes.TiposDeOperacion.Compras
                        Registro = Registro & "P;"
                    Case Else
                        Registro = Registro & ";"
                End Select

                ' For ticket summaries the count is derived from the range, e.g. tickets 101 to
                ' 150 give 150 - 101 + 1 = 50. Other operations leave these three columns empty.
                If Apunte.TipoDeOperacion = Apuntes.TiposDeOperacion.ResumenDeTickets Then
                    Registro = Registro & (Apunte.HastaNumero - Apunte.DesdeNumero + 1) & ";"
                    Registro = Registro & Apunte.DesdeNumero & ";"
                    Registro = Registro & Apunte.HastaNumero & ";"
                Else
                    Registro = Registro & ";"
                    Registro = Registro & ";"
                    Registro = Registro & ";"
                End If
                Registro = Registro & "1;"
                ' Tax identifier and fiscal name are written only for tax lines, cleaned the same
                ' way as in the subaccount export.
                If Apunte.TipoDeApunte = Apuntes.TiposDeApunte.IvaCompras Or Apunte.TipoDeApunte = Apuntes.TiposDeApunte.IvaVentas Then
                    Registro = Registro & UCase(Apunte.Cif).Replace(",", "").Replace(";", "").Replace("-", "").Replace(" ", "").Replace(".", "") & ";"
                    Registro = Registro & UCase(Apunte.FiscalName).Replace(",", "").Replace(";", "") & ";"
                Else
                    Registro = Registro & ";"
                    Registro = Registro & ";"
                End If
                Registro = Registro & ";"
                Registro = Registro & "FALSE;"
                Registro = Registro & ";"
                Registro = Registro & "FALSE;"
                ' The Boolean is concatenated as its text form, "True" or "False".
                Registro = Registro & Apunte.CobroEnMetalico & ";"
                If Apunte.CobroEnMetalico = True Then
                    ' For cash collection the amount is debit plus credit, written unformatted
                    ' with the decimal comma turned into a dot.
                    Registro = Registro & (Apunte.ImporteDebe + Apunte.ImporteHaber).ToString.Replace(",", ".") & ";"
                    Registro = Registro & Apunte.AccountCode & ";"
                Else
                    Registro = Registro & "0.00;"
                    Registro = Registro & ";"
                End If
                Registro = Registro & "0;"
                If Apunte.TipoDeApunte = Apuntes.TiposDeApunte.IvaCompras Or Apunte.TipoDeApunte = Apuntes.TiposDeApunte.IvaVentas Then
                    Registro = Registro & Apunte.Serie & Apunte.Documento & ";"
                Else
                    Registro = Registro & ";"
                End If
                ' Sales tax lines get "E", purchase tax lines get "R", and all other lines get an
                ' empty column.
                Select Case Apunte.TipoDeApunte
                    Case Apuntes.TiposDeApunte.IvaVentas
                        Registro = Registro & "E;"
                    Case Apuntes.TiposDeApunte.IvaCompras
                        Registro = Registro & "R;"
                    Case Else
                        Registro = Registro & ";"
                End Select
                Registro = Registro & ";"
                Registro = Registro & ";"
                Registro = Registro & "FALSE;"
                If Apunte.CobroEnMetalico = True Then
                    ' Takes the first four characters of FechaContable, so the date text must have
                    ' at least four characters or Substring throws.
                    Registro = Registro & Apunte.FechaContable.Substring(0, 4) & ";"
                Else
                    Registro = Registro & "0;"
                End If
                Registro = Registro & ";"
                Registro = Registro & ";"
                Registro = Registro & ";"
                Registro = Registro & "0.00;"
                Registro = Registro & ";"
                Registro = Registro & ";"
                Registro = Registro & ";"
                Registro = Registro & "0.00;"
                Registro = Registro & ";"
                Registro = Registro & "0;"
                Registro = Registro & "FALSE;"
                Registro = Registro & "0;"
                Registro = Registro & ";"
                Registro = Registro & "0;"
                Registro = Registro & "0;"
                Registro = Registro & "0;"
                Registro = Registro & "FALSE;"
                Registro = Registro & ";"
                Registro = Registro & "0.00;"
                Registro = Registro & ";"
                Registro = Registro & "0.00;"
                Registro = Registro & "0;"
                Registro = Registro & ";"
                Registro = Registro & "FALSE;"
                Registro = Registro & ";"
                Registro = Registro & ";"
                Registro = Registro & "FALSE;"
                Registro = Registro & ";"
                Registro = Registro & "0;"
                Registro = Registro & "0;"
                Registro = Registro & "0;"
                Registro = Registro & ";"
                Registro = Registro & "0;"
                Registro = Registro & ""
                Registro = Registro & "0;"
                Registro = Registro & "FALSE;"
                Registro = Registro & "FALSE;"
                Registro = Registro & "0;"
                Registro = Registro & ";"
                Registro = Registro & "0;"
                Registro = Registro & "01;"
                Registro = Registro & ";"
                Registro = Registro & ";"
                ' These codes include a leading space. Operation types not listed here append
                ' nothing at this position, not even a separator.
                Select Case Apunte.TipoDeOperacion
                    Case Apuntes.TiposDeOperacion.OperacionHabitual, Apuntes.TiposDeOperacion.FacturaConVariosIvas
                        Registro = Registro & " 1;"
                    Case Apuntes.TiposDeOperacion.ResumenDeTickets, Apuntes.TiposDeOperacion.ResumenDeRectificativas
                        Registro = Registro & " 4;"
                    Case Apuntes.TiposDeOperacion.FacturaRectificativa
                        Registro = Registro & " 7;"
                    Case Apuntes.TiposDeOperacion.Tickets
                        Registro = Registro & " 2;"
                    Case Apuntes.TiposDeOperacion.Compras
                        Registro = Registro & " 1;"
                End Select
                ' The ticket range is written for every operation type, not only for ticket
                ' summaries.
                Registro = Registro & Apunte.DesdeNumero & ";"
                Registro = Registro & Apunte.HastaNumero & ";"
                If Apunte.TipoDeOperacion = Apuntes.TiposDeOperacion.FacturaRectificativa Then
                    Registro = Registro & "2;"
                Else
                    Registro = Registro & ";"
                End If
                Registro = Registro & ";"
                Registro = Registro & ";"
                Registro = Registro & ";"
                ' The accounting date appears a second time here.
                Registro = Registro & Apunte.FechaContable & ";"
                Registro = Registro & ";"
                Registro = Registro & "2;"
                Registro = Registro & "2;"
                Registro = Registro & ";"
                Registro = Registro & ";"
                Registro = Registro & ";"
                Registro = Registro & ";"
                Registro = Registro & ";"
                Registro = Registro & ";"
                Registro = Registro & ";"
                Registro = Registro & ";"
                Registro = Registro & ";"
                Registro = Registro & ";"
                Registro = Registro & ";"
                Registro = Registro & ""
                ' Print adds no line break, so a CRLF ends each line.
                Registro = Registro & vbCrLf
                Print(1, Registro)
                ' Registers the account in Subcuentas by scanning slots 0 to 998. The scan stops
                ' at the first slot with the same Id (already registered) or at the first empty
                ' slot, which it fills. This keeps Ids unique and the filled slots contiguous, as
                ' ExportaSubcuentasSage50 expects. For example, with slots 0 to 2 holding 4300,
                ' 4000 and 7000, account 5720 lands in slot 3. The first line using an account
                ' decides its stored details.
                Dim Indice As Integer = 0
                Do
                    If Subcuentas(Indice).Id = Apunte.Cuenta Then
                        Exit Do
                    End If
                    If Subcuentas(Indice).Id = "" Then
                        ' If all 999 scanned slots hold other accounts, the account is not stored.
                        ' This method never clears Subcuentas, so earlier registrations remain.
                        Subcuentas(Indice).Id = Apunte.Cuenta
                        Subcuentas(Indice).Account = Apunte.AccountCode
                        Subcuentas(Indice).Title = Apunte.TituloCuenta
                        Subcuentas(Indice).FiscalName = Apunte.FiscalName
                        Subcuentas(Indice).Cif = Apunte.Cif
                        Subcuentas(Indice).Email = ""
                        Subcuentas(Indice).Street = Apunte.Street
                        Subcuentas(Indice).City = Apunte.City
                        Subcuentas(Indice).Region = Apunte.Region
                        Subcuentas(Indice).ZipCode = Apunte.ZipCode
                        Subcuentas(Indice).Local = Apunte.Local
                        Subcuentas(Indice).EmpresaContable = EmpresaContable
                        Exit Do
                    End If
                    Indice += 1
                Loop While Indice <= 998
                ' L counts every written line, while C counts changes of entry number. For
                ' example, entry numbers 5, 5, 6, 5 give L = 4 and C = 3.
                L += 1
                If Apunte.NumeroDeAsiento <> NumeroAsientoAnt Then
                    NumeroAsientoAnt = Apunte.NumeroDeAsiento
                    C += 1
                End If
            End If
        Next
        FileClose(1)

        'Guardamos la ruta del fichero de envio
        FicherosEnvio(Empresa * 2) = Fichero
        LineaLog("Asientos Sage50 - Exportados: " & L & " apuntes en " & C & " asientos")
    End Sub
End Module

Module Contaplus

    ''' <summary>
    ''' The file lists only what Subcuentas holds at the time of the call. Accounts gathered by
    ''' ExportaAsientosContaplus appear only if that export ran first.
    ''' </summary>
    Sub ExportaSubcuentasContaplus(EmpresaContable As String, Empresa As String)

        Dim Sb As String, FicheroCsv As String, CarpetaTrabajo As String

        ' With several companies, each one gets its own subfolder, so files with the same name do
        ' not overwrite each other. CreateDirectory does nothing when the folder already exists.
        If MySettings.ModoSociedad = Modo.MultiplesSociedades Then
            System.IO.Directory.CreateDirectory(MySettings.CarpetaDeTrabajo & "\" & EmpresaContable)
            CarpetaTrabajo = MySettings.CarpetaDeTrabajo & "\" & EmpresaContable
        Else
            CarpetaTrabajo = MySettings.CarpetaDeTrabajo
        End If
        FicheroCsv = "Subcuentas.csv"
        ' Deleting first and then opening in Append mode means each run starts from an empty file.
        ' LockWrite keeps other writers out until FileClose.
        If System.IO.File.Exists(CarpetaTrabajo & "\" & FicheroCsv) Then System.IO.File.Delete(CarpetaTrabajo & "\" & FicheroCsv)
        ' File number 2 is used here and number 1 is used for the journal, so the two files can be
        ' open at the same time.
        FileOpen(2, CarpetaTrabajo & "\" & FicheroCsv, OpenMode.Append, OpenAccess.Write, OpenShare.LockWrite)
        ' The list ends at the first empty Id, so entries must be packed from index 0. An entry
        ' with an empty Title is skipped, but the scan goes on.
        For i = 0 To MaximoDeSubcuentas
            If Subcuentas(i).Id = "" Then Exit For
            If Not Subcuentas(i).Title = "" Then
                Sb = Subcuentas(i).Id '1
                ' Semicolons are removed from the text so that every line keeps the same number of
                ' columns. Commas are removed as well.
                Sb += ";" & Subcuentas(i).Title.ToUpper.Replace(",", "").Replace(";", "") '2
                ' The CIF also loses dashes, spaces and dots, so differently written tax IDs come
                ' out the same. UCase gives "" for the missing CIF and address of a ticket customer.
                Sb += ";" & UCase(Subcuentas(i).Cif).Replace(",", "").Replace(";", "").Replace("-", "").Replace(" ", "").Replace(".", "") '3
                Sb += ";" & UCase(Subcuentas(i).Street).Replace(",", "").Replace(";", "") '4
                Sb += ";" & UCase(Subcuentas(i).City).Replace(",", "").Replace(";", "") '5
                Sb += ";" & UCase(Subcuentas(i).Region).Replace(",", "").Replace(";", "") '6
                Sb += ";" & UCase(Subcuentas(i).ZipCode).Replace(",", "").Replace(";", "") '7
                Sb += ";FALSE" '8
                Sb += ";" '9
                Sb += ";FALSE" '10
                Sb += ";FALSE" '11
                Sb += ";G" '12
                Sb += ";" '13
                Sb += ";" '14
                Sb += ";" '15
                Sb += ";FALSE" '16
                Sb += ";" '17
                Sb += ";" & Subcuentas(i).TipoDeIva.Replace(",", ".") '18
                Sb += ";0.00" '19
                Sb += ";" '20
                Sb += ";" & Subcuentas(i).Email.ToLower.Replace(",", "").Replace(";", "") '21
                Sb += ";" & Subcuentas(i).Title.ToUpper.Replace(",", "").Replace(";", "") '22
                Sb += ";0" '23
                ' These are fixed values for the remaining columns, 24 to 61, and they are the
                ' same on every line.
                Sb += ";;;;FALSE;FALSE;FALSE;FALSE;FALSE;0.00;0;FALSE;FALSE;FALSE;;FALSE;FALSE;0;;;0;;FALSE;FALSE;;" '24 a 61
                ' Print adds no line end of its own, so each record is ended here.
                Sb += vbNewLine
                Print(2, Sb)
            End If
        Next
        FileClose(2)
        ' The account file takes the odd slot after this company's journal slot. Empresa must
        ' parse as a number, for example "3" gives slot 7.
        FicherosEnvio(CInt(CDbl(Empresa) * 2 + 1)) = CarpetaTrabajo & "\" & FicheroCsv

    End Sub
    Sub ExportaAsientosContaplus(EmpresaContable As String, Empresa As Integer)

        Dim Sb As String
        Dim n As Integer = 0
        Dim k As Integer = 0
        Dim kp As Integer
        Dim DepartamentoProyecto As String
        Dim Departamento As String
        Dim Proyecto As String
        Dim i As Integer
        Dim FicheroCsv As String
        Dim CarpetaTrabajo As String

        If MySettings.ModoSociedad = Modo.MultiplesSociedades Then
            System.IO.Directory.CreateDirectory(MySettings.CarpetaDeTrabajo & "\" & EmpresaContable)
            CarpetaTrabajo = MySettings.CarpetaDeTrabajo & "\" & EmpresaContable
        Else
            CarpetaTrabajo = MySettings.CarpetaDeTrabajo
        End If
        FicheroCsv = "Diario.csv"
        If System.IO.File.Exists(CarpetaTrabajo & "\" & FicheroCsv) Then System.IO.File.Delete(CarpetaTrabajo & "\" & FicheroCsv)
        FileOpen(1, CarpetaTrabajo & "\" & FicheroCsv, OpenMode.Append, OpenAccess.Write, OpenShare.LockWrite)
        LineaLog("Asientos contaplus - Inicio del proceso")
        For Each ApunteActual In Asientos
            Try
                ' Asientos holds the entries of every company. Only those of this company are
                ' written.
                If ApunteActual.EmpresaContable = EmpresaContable Then
                    ' Sin DepartamentoProyecto, Departamento y Proyecto van vacíos. A comma at
                    ' position 0, or no comma at all, gives two empty fields. For example,
                    ' "10,OBRA" splits into "10" and "OBRA".
                    ' Any later commas stay in Proyecto.
                    If Not IsNothing(ApunteActual.DepartamentoProyecto) Then
                        i = ApunteActual.DepartamentoProyecto.IndexOf(",")
                        If i > 0 Then
                            Departamento = ApunteActual.DepartamentoProyecto.Substring(0, i)
                            Proyecto = ApunteActual.DepartamentoProyecto.Substring(i + 1, ApunteActual.DepartamentoProyecto.Length - (i + 1))
                        Else
                            Departamento = ""
                            Proyecto = ""
                        End If
                    Else
                        Departamento = ""
                        Proyecto = ""
                    End If
                    Sb = ApunteActual.NumeroDeAsiento & ";" '1 Asiento
                    Sb += ApunteActual.FechaContable & ";" '2 Fecha contable
                    Sb += ApunteActual.Cuenta & ";" '3 Cuenta del apunte
                    Sb += ApunteActual.ContrapartidaDeIva & ";" '4 Contrapartida del apunte
                    Sb += "0.00;" '5 Importe de la contrapartida

                    Sb += ApunteActual.Concepto & ";" '6 Concepto del apunte
                    Sb += "0.00;" '7 Euros
                    Sb += ApunteActual.Documento & ";" '8 Numero de documento

                    Sb += "0.00;" '9 Importe de la contrapartida de Iva

                    ' The VAT rate is written with a dot as the decimal separator, whatever the
                    ' culture.
                    Sb += ApunteActual.TipoDeIva.ToString.Replace(",", ".") & ";" '10 Tipo de Iva del apunte

                    Sb += "0.00;" '11 Importe de la contrapartida de Irpf
                    If ApunteActual.TipoDeApunte = Apuntes.TiposDeApunte.Cliente Or ApunteActual.TipoDeApunte = Apuntes.TiposDeApunte.Proveedor Then
                        ' Serie and Documento are joined with no separator, for example "A" and
                        ' "123" give "A123".
                        Sb += ApunteActual.Serie & ApunteActual.Documento & ";" '12 Factura
                    Else
                        Sb += ";" '12 Factura
                    End If

                    Sb += Departamento & ";" '13 Departamento
                    Sb += Proyecto & ";" '14 Proyecto
                    Sb += ";" '15 Responsable
                    Sb += "0;" '16 Tipo de Retención
                    Sb += "0;" '17 Amortización
                    Sb += "0;" '18 Amortización Acumulada
                    Sb += "0.000000;" '19 Coeficiente de Amortización
                    Sb += "0.00;" '20 Imposte Dolares
                    Sb += "0.00;" '21 Factura en formato intracomunitario
                    Sb += ";" '22 Fecha del operación intracomunitaria
                    Sb += ApunteActual.Serie & ";" '23 Seria de las retenciones
                    Sb += ";" '24 Fecha de la retención 
                    Sb += ";" '25 Cod. Terreno
                    Sb += "0.00;" '26 Cod. Planta
                    Sb += "2;" '27  Tipo de cuenta
                    ' ToString follows the current culture, so the comma is replaced to force a
                    ' dot as the decimal separator. "##0.00" always gives two decimals and no
                    ' grouping, for example 1234.5 gives "1234.50".
                    Sb += ApunteActual.ImporteDebe.ToString("##0.00").Replace(",", ".") & ";" '28 Importe en debe
                    Sb += ApunteActual.ImporteHaber.ToString("##0.00").Replace(",", ".") & ";" '29 Importe en Haber
                    Sb += ApunteActual.BaseImponible.ToString("##0.00").Replace(",", ".") & ";" '30 Base imponible
                    Sb += "FALSE;" '31 Asiento de Corrección
                    Sb += "0;" '32 Moneda
                    ' Both branches add six separators, so every column after this point stays in
                    ' the same place whatever the operation type. A refund writes Serie and the
                    ' refunded invoice in field 33 and its date in field 38.
                    If ApunteActual.TipoDeOperacion = Apuntes.TiposDeOperacion.FacturaRectificativa Then
                        Sb += ApunteActual.Serie
                        Sb += ApunteActual.FacturaRectificada & ";" '33 Factura rectificada
                        Sb += ApunteActual.BaseImponible.ToString("##0.00").Replace(",", ".") & ";" '34 Base imponible rectificada
                        Sb += ApunteActual.BaseImponible.ToString("##0.00").Replace(",", ".") & ";" ' 35 Contrapartida
                        Sb += "TRUE;" '36 Registro de facturas rectificadas
                        Sb += ";" & ApunteActual.FechaContable & ";" '37 Fecha de la operación rectificada
                    Else
                        Sb += ";" '33 Factura rectificada
                        Sb += "0;" '34 Base imponible rectificada
                        Sb += "0.0;" ' 35 Contrapartida
                        Sb += "0.0;" '36 Registro de facturas rectificadas
                        Sb += "FALSE;" '37 Fecha de la operación rectificada
                        Sb += ";"
                    End If
                    Sb += "E;" '38 Clave de Factura
                    Sb += "FALSE;" '39 Prorrata
                    Sb += "0;" '40 Id Categoria
                    Sb += "FALSE;" '41 Fecha de Pago
                    Sb += ";" '42 Vto de Irpf
                    Sb += ";" '43 Perc Compens FdV
                    Sb += "FALSE;" '44 Given Serie 347
                    Sb += ";" '45 Id Concepto Modelo 349
                    Sb += ";" '46 Id Cta de Transferencia
                    Sb += ";" '47 Id Cta Transferencia Genérica
                    Sb += ";" '48 Id Cpto BaseImponible
                    Sb += ";" '49 Id_cpto_Base_Arancel
                    Sb += "0.00;" '50 Base IVA Deducible
                    Sb += "0.00;" '51 Cuota Deducible
                    Sb += "0;" '52 Porcentaje Deducible
                    Sb += "0.00;" '53 Porcentaje IVa No Deducible
                    Sb += ";" '54 Porcentaje IVa No Deducible
                    Sb += ";" ' 55 Aplicación Iva
                    Sb += ";" ' 56 Factor de Venta
                    Select Case ApunteActual.TipoDeOperacion
                        Case Apuntes.TiposDeOperacion.OperacionHabitual
                            Sb += ";" '57 Tipo de Operación
                        Case Apuntes.TiposDeOperacion.ResumenDeTickets
                            Sb += "B;" '57 Tipo de Operación
                        Case Apuntes.TiposDeOperacion.ResumenDeRectificativas
                            Sb += "B;" '57 Tipo de Operación
                        Case Apuntes.TiposDeOperacion.FacturaConVariosIvas
                            Sb += "C;" '57 Tipo de Operación
                        Case Apuntes.TiposDeOperacion.FacturaRectificativa
                            Sb += "D;" '57 Tipo de Operación
                        Case Apuntes.TiposDeOperacion.Tickets
                            Sb += "J;" '57 Tipo de Operación
                        Case Apuntes.TiposDeOperacion.Compras
                            Sb += "P;" '57 Tipo de Operación
                        Case Else
                            Sb += ";" '57 Tipo de Operación
                    End Select
                    If ApunteActual.TipoDeOperacion = Apuntes.TiposDeOperacion.ResumenDeTickets Or ApunteActual.TipoDeOperacion = Apuntes.TiposDeOperacion.ResumenDeRectificativas Then
                        ' The count includes both ends of the range: invoices 101 to 150 give 50.
                        Sb += (ApunteActual.HastaNumero - ApunteActual.DesdeNumero + 1) & ";" '58 Numero de Repeticiones
                        Sb += ApunteActual.DesdeNumero & ";" '59 Número de factura desde
                        Sb += ApunteActual.HastaNumero & ";" '60 Número de factura a
                    Else
                        Sb += ";" '58 Numero de Repeticiones
                        Sb += ";" '59 Número de factura desde
                        Sb += ";" '60 Número de factura hasta
                    End If
                    Sb += "1;" '61  1=el apunte NO se generó automaticamente

                    If ApunteActual.TipoDeApunte = Apuntes.TiposDeApunte.IvaCompras Or ApunteActual.TipoDeApunte = Apuntes.TiposDeApunte.IvaVentas Then
                        If ApunteActual.Cif <> "" Then
                            Sb += ApunteActual.Cif.ToUpper.Replace(",", "").Replace(";", "").Replace("-", "").Replace(" ", "").Replace(".", "") & ";" '62  CIF
                        Else
                            Sb += ";" '62 CIF
                        End If
                        If ApunteActual.FiscalName <> "" Then
                            Sb += ApunteActual.FiscalName.ToUpper.Replace(",", "").Replace(";", "") & ";" '63 Nombre fiscal
                        Else
                            Sb += ";"
                        End If
                    Else
                        Sb += ";" '62 CIF
                        Sb += ";" '63 Nombre fiscal
                    End If


                    Sb += ";" '64 Actividad
                    Sb += "FALSE;" '65  Retencion de garantía
                    Sb += ";" '66 Importe de garantía
                    Sb += "FALSE;" '67 Facturas emitidas con autorización de terceros

                    Sb += ApunteActual.CobroEnMetalico & ";" '69 Cobro en metálico
                    If ApunteActual.CobroEnMetalico Then
                        ' This amount has no fixed format, so 12.5 is written as "12.5", not
                        ' "12.50".
                        Sb += (ApunteActual.ImporteDebe + ApunteActual.ImporteHaber).ToString.Replace(",", ".") & ";" '70 Importe a cobrar en metálico
                        Sb += ApunteActual.AccountCode & ";" '71 Cuenta de cobro/pago en metálico
                    Else
                        Sb += "0.00;" '70 Importe a cobrar en metálico
                        Sb += ";" '71 Cuenta de cobro/pago en metálico
                    End If
                    Sb += "0;" '72 Serie de las facturas
                    If ApunteActual.TipoDeApunte = Apuntes.TiposDeApunte.IvaCompras Or ApunteActual.TipoDeApunte = Apuntes.TiposDeApunte.IvaVentas Then
                        Sb += ApunteActual.Serie & ApunteActual.Documento & ";" '73 Factura-rectificada
                    Else
                        Sb += ";" '73 Factura-rectificada
                    End If
                    Select Case ApunteActual.TipoDeApunte
                        Case Apuntes.TiposDeApunte.IvaVentas
                            Sb += "E;" '74 Tipo de libro de los asientos
                        Case Apuntes.TiposDeApunte.IvaCompras
                            Sb += "R;" '74 Tipo de libro de los asientos
                        Case Else
                            Sb += ";" '74 Tipo de libro de los asientos
                    End Select
                    Sb += ";" '75 Tipo de Factura
                    Sb += ";" '76 Descripcion de la operación
                    Sb += "FALSE;" '77 Libro de bienes de Inversion
                    If ApunteActual.CobroEnMetalico Then
                        ' The first four characters of FechaContable are written as the year, so
                        ' the date must begin with the year. A value shorter than four characters
                        ' throws, and the Catch handles it.
                        Sb += ApunteActual.FechaContable.Substring(0, 4) & ";" '78 Ejercicio del cierre del balance
                    Else
                        Sb += "0;" '78 Ejercicio del cierre del balance
                    End If
                    Sb += ";" '79  Descripción del cierre del balance
                    Sb += ";" '80 TipoRiesgoRRC
                    Sb += ";" '81 DescriptionOperationRRC
                    Sb += "0.00;" '82 ImportaRRC
                    Sb += ";" '83 Nombre comunitario de la retención
                    Sb += ";" '84 Código puerta de acceso
                    Sb += ";" '85 Factura de arrendamiento financiero
                    Sb += "0.00;" '86  Importe de las cuotas de leasing
                    Sb += ";" '87 NumeroProveedor347
                    Sb += "0;"
                    Sb += "FALSE;"
                    Sb += "0;"
                    Sb += ";"
                    Sb += "0;"
                    Sb += "0;"
                    Sb += "0;"
                    Sb += "FALSE;"
                    Sb += ";"
                    Sb += "0.00;"
                    Sb += ";"
                    Sb += "0.00;"
                    Sb += "0;"
                    Sb += ";"
                    Sb += "FALSE;"
                    Sb += ";"
                    Sb += ";"
                    Sb += "FALSE;"
                    Sb += ";"
                    Sb += "0;"
                    Sb += "0;"
                    Sb += "0;"
                    Sb += ";"
                    Sb += "0;"
                    Sb += vbNullString
                    Sb += "0;"
                    Sb += "FALSE;"
                    Sb += "FALSE;"
                    Sb += "0;"
                    Sb += ";"
                    Sb += "0;"
                    Sb += "07;"
                    Sb += ";"
                    Sb += ";"
                    Select Case ApunteActual.TipoDeOperacion
                        Case Apuntes.TiposDeOperacion.OperacionHabitual, Apuntes.TiposDeOperacion.FacturaConVariosIvas
                            Sb += " 1;" '112 Opreration Key
                        Case Apuntes.TiposDeOperacion.ResumenDeTickets
                            Sb += " 4;" '112 Opreration Key
                        Case Apuntes.TiposDeOperacion.ResumenDeRectificativas
                            Sb += " 4;" '112 Opreration Key
                        Case Apuntes.TiposDeOperacion.FacturaRectificativa
                            Sb += " 7;" '112 Opreration Key
                        Case Apuntes.TiposDeOperacion.Tickets
                            Sb += " 4;" '112 Opreration Key
                        Case Apuntes.TiposDeOperacion.Compras
                            Sb += " 1;" '112 Opreration Key
                    End Select
                    If ApunteActual.TipoDeOperacion = Apuntes.TiposDeOperacion.ResumenDeRectificativas Or ApunteActual.TipoDeOperacion = Apuntes.TiposDeOperacion.ResumenDeTickets Then
                        Sb += ApunteActual.DesdeNumero & ";" '113 First invoice number - 
                        Sb += ApunteActual.HastaNumero & ";" '114 Last issued invoice number - 
                    Else
                        Sb += ";" '113 First invoice number - 
                        Sb += ";" '114 Last issued invoice number - 
                    End If
                    If ApunteActual.TipoDeOperacion = Apuntes.TiposDeOperacion.FacturaRectificativa Or ApunteActual.TipoDeOperacion = Apuntes.TiposDeOperacion.ResumenDeRectificativas Then
                        Sb += "2;" '115 Rectification Type 1 = Incremental, 2 = Selective, 3 = By substitution, 4 = Integral
                    Else
                        Sb += ";" '115 Rectification Type
                    End If
                    Sb += ";" '116 Rectificative Baseamount (ImpteBaseRectif)
                    Sb += ";" '117 ImpteIvaRectif
                    Sb += ";" '118 Rectificative CuotaRECArg
                    Sb += ApunteActual.FechaContable & ";" '119 Rectficadas - Fecha
                    Sb += ";" '120 Fecha Entregas Bienes L10
                    Sb += ";" '121 ClaveExencion
                    Sb += ";" '122  SubClaveExencion
                    Sb += ";" '123 AplicaMultinota
                    Sb += ";" '124 ImporteMultaOracion
                    Sb += ";" '125 ImporteMultasOA
                    Sb += ";" '126 ImporteMultaOtraAdministracion
                    Sb += ";" '127 Cod. Final Operarcion Sometida
                    Sb += ";" '128 Operación de seguros
                    Sb += ";" '129 Nombre 347
                    Sb += ";" '130 Efecto movable
                    Sb += ";" '131 CantidadEfectoMovable
                    Sb += ";" '132 NaturalezaRegistroRRC
                    Sb += ";" '133 NombreClienteRRC
                    Sb += vbNullString '135  Numero de enlace con la tabla de asientos de IVA
                    Sb += vbNewLine

                    Print(1, Sb)

                    ' Each account seen in the journal is added to Subcuentas once, in the first
                    ' empty slot. The first entry for an account supplies its title and address.
                    ' This loop writes at most slot 998. When every slot up to 998 holds another
                    ' Id, the account is not recorded.
                    For i = 0 To 998
                        ' A match ends the search, so an account already listed is never added
                        ' twice.
                        If Subcuentas(i).Id = ApunteActual.Cuenta Then Exit For
                        If Subcuentas(i).Id = "" Then
                            Subcuentas(i).Id = ApunteActual.Cuenta
                            Subcuentas(i).Account = ApunteActual.AccountCode
                            Subcuentas(i).Title = ApunteActual.TituloCuenta
                            Subcuentas(i).FiscalName = ApunteActual.FiscalName
                            Subcuentas(i).Cif = ApunteActual.Cif
                            ' New accounts are stored with no e-mail, so column 21 is empty for
                            ' them.
                            Subcuentas(i).Email = ""
                            Subcuentas(i).Street = ApunteActual.Street
                            Subcuentas(i).City = ApunteActual.City
                            Subcuentas(i).Region = ApunteActual.Region
                            Subcuentas(i).ZipCode = ApunteActual.ZipCode
                            Subcuentas(i).Local = ApunteActual.Local
                            Subcuentas(i).EmpresaContable = EmpresaContable
                            Subcuentas(i).TipoDeIva = ApunteActual.TipoDeIva
                            Exit For
                        End If
                    Next
                    ' k counts lines written. n counts journal entries by a change in
                    ' NumeroDeAsiento, so lines of one entry must be consecutive. Numbers 5,5,6,5
                    ' give n = 3. kp starts at 0, so an entry numbered 0 at the start is not
                    ' counted.
                    k = k + 1
                    If ApunteActual.NumeroDeAsiento <> kp Then
                        kp = ApunteActual.NumeroDeAsiento
                        n = n + 1
                    End If
                End If
            Catch ex As Exception
                ' An exception ends the handling of this entry. A line already printed stays in
                ' the file. The account is not recorded, and the counters do not move.
                Errores_Log(ex.ToString)
            End Try
        Next
        FileClose(1)
        ' The journal file goes in slot Empresa * 2 and the accounts file in slot Empresa * 2 + 1,
        ' so each company owns two adjacent slots. For company 3 these are 6 and 7.
        FicherosEnvio(Empresa * 2) = CarpetaTrabajo & "\" & FicheroCsv
        LineaLog("Asientos contaplus - Exportados: " & k & " apuntes en " & n & " asientos")

    End Sub

End Module

' Sustituto del servicio WMI de Windows para HuellaDigital: GetObject("winmgmts:...") con ExecQuery e InstancesOf.
' Sólo las clases que lee HuellaDigital (Win32_Processor.ProcessorId, Win32_BaseBoard.SerialNumber), leídas de esta
' máquina (/proc/cpuinfo, /sys/class/dmi/id); el valor que no se puede leer queda vacío.
Imports System.IO

Module Wmi

    ''' <summary>
    ''' Se enlaza antes que el GetObject de Microsoft.VisualBasic (que bajo Mono no crea el objeto WMI).
    ''' Cualquier otro nombre sigue yendo al de Microsoft.VisualBasic.
    ''' </summary>
    Public Function GetObject(PathName As String) As Object
        If PathName.StartsWith("winmgmts:", StringComparison.OrdinalIgnoreCase) Then Return New ServicioWmi
        Return Interaction.GetObject(PathName)
    End Function

    ''' <summary>Contenido de un fichero sin espacios a los lados, o "" si no se puede leer.</summary>
    Friend Function LeeValor(Fichero As String) As String
        Try
            Return File.ReadAllText(Fichero).Trim
        Catch ex As Exception
            Return ""
        End Try
    End Function

End Module

Friend Class ServicioWmi

    Public Function ExecQuery(Consulta As String) As Object
        Return InstancesOf(Consulta.Substring(Consulta.ToLower.LastIndexOf(" from ") + 6).Trim)
    End Function

    Public Function InstancesOf(Clase As String) As Object
        Select Case Clase.ToLower
            Case "win32_processor"
                ' Un Win32_Processor por zócalo (physical id) de /proc/cpuinfo.
                Dim procesadores As New List(Of Object)
                Dim zocalos As New List(Of String)
                For Each bloque In LeeValor("/proc/cpuinfo").Replace(vbCr, "").Split({vbLf & vbLf}, StringSplitOptions.RemoveEmptyEntries)
                    Dim campos As New Dictionary(Of String, String)
                    For Each linea In bloque.Split(CChar(vbLf))
                        If linea.Contains(":") Then campos(linea.Substring(0, linea.IndexOf(":")).Trim) = linea.Substring(linea.IndexOf(":") + 1).Trim
                    Next
                    Dim zocalo As String = If(campos.ContainsKey("physical id"), campos("physical id"), "")
                    If Not zocalos.Contains(zocalo) Then
                        zocalos.Add(zocalo)
                        procesadores.Add(New Win32_Processor(campos))
                    End If
                Next
                Return procesadores
            Case "win32_baseboard"
                Return New List(Of Object) From {New Win32_BaseBoard}
        End Select
        Throw New NotSupportedException("Clase WMI no disponible en el sustituto: " & Clase)
    End Function

End Class

Friend Class Win32_Processor

    ''' <summary>Como lo da WMI: los 32 bits de EDX y los de EAX de CPUID 1, en hexadecimal.</summary>
    Public ReadOnly Property ProcessorId As String = ""

    Sub New(Campos As Dictionary(Of String, String))
        Dim familia, modelo, paso As Integer
        If Not (Campos.ContainsKey("cpu family") AndAlso Integer.TryParse(Campos("cpu family"), familia) AndAlso
                Campos.ContainsKey("model") AndAlso Integer.TryParse(Campos("model"), modelo) AndAlso
                Campos.ContainsKey("stepping") AndAlso Integer.TryParse(Campos("stepping"), paso)) Then Return
        Dim eax As Integer = paso Or (modelo And &HF) << 4 Or Math.Min(familia, 15) << 8 Or (modelo >> 4) << 16 Or Math.Max(familia - 15, 0) << 20
        ' Nombres que da Linux a cada bit de EDX ("-" los reservados).
        Dim nombres() As String = "fpu vme de pse tsc msr pae mce cx8 apic - sep mtrr pge mca cmov pat pse36 pn clflush - dts acpi mmx fxsr sse sse2 ss ht tm ia64 pbe".Split(" "c)
        Dim banderas() As String = If(Campos.ContainsKey("flags"), Campos("flags"), "").Split(" "c)
        Dim edx As UInteger = 0
        For bit = 0 To 31
            If banderas.Contains(nombres(bit)) Then edx = edx Or (1UI << bit)
        Next
        ProcessorId = edx.ToString("X8") & eax.ToString("X8")
    End Sub

End Class

Friend Class Win32_BaseBoard

    Public ReadOnly Property SerialNumber As String = LeeValor("/sys/class/dmi/id/board_serial")

End Class

' Builds a machine fingerprint. GetUniqueID joins the processor id, the motherboard serials, the
' first network interface's MAC and a disk serial, in that order. It hashes the text with MD5 and
' returns the hash as 32 uppercase hex characters, so a change in any part, or in the join order,
' gives a different result.
Imports System.Security.Cryptography
Imports System.Net.NetworkInformation
Imports System.Management

Module HuellaDigital
    Public Function GetMacAddress() As String
        Dim macAddress As String = ""
        Dim AllNetworkInterface As NetworkInterface() = NetworkInterface.GetAllNetworkInterfaces
        Dim TotalNetwork As Integer = 0
        For Each fff As NetworkInterface In AllNetworkInterface
            TotalNetwork += 1
            ' Only the first interface in enumeration order is used, whatever its type or state.
            If TotalNetwork = 1 Then
                Dim physicalAddress As PhysicalAddress = fff.GetPhysicalAddress
                macAddress &= physicalAddress.ToString
            End If
        Next
        Return macAddress
    End Function

    Public Function GetVolumeSerial() As String
        Dim diskClass As New System.Management.ManagementClass("Win32_PhysicalMedia")
        Dim disks As ManagementObjectCollection = diskClass.GetInstances
        Dim mStrSerial As String = ""
        For Each disk As ManagementObject In disks
            Try
                If disk("MediaType") = 29 AndAlso disk("SerialNumber").ToString.Trim = "" Then
                    mStrSerial = disk("SerialNumber")
                    Return mStrSerial
                End If

            Catch ex As Exception
                ' A failure on one disk is logged and the scan moves on; when no disk matches, the
                ' result is an empty string.
                Errores_Log(ex.ToString)
            End Try
        Next
        Return mStrSerial
    End Function

    Public Function GetUniqueID() As String
        Dim uniqueid As String = GetCpuId() & GetMotherBoardId() & GetMacAddress() & GetVolumeSerial()
        Dim md5 As System.Security.Cryptography.MD5 = System.Security.Cryptography.MD5.Create()
        Dim inputBytes As Byte() = System.Text.Encoding.UTF8.GetBytes(uniqueid)
        Dim hash As Byte() = md5.ComputeHash(inputBytes)

        Dim sb As New System.Text.StringBuilder()
        For i As Integer = 0 To hash.Length - 1
            ' X2 writes each of the 16 hash bytes as two uppercase hex digits, giving 32
            ' characters.
            sb.Append(hash(i).ToString("X2"))
        Next
        Dim BB As String
        BB = sb.ToString

        Return BB
    End Function

    Private Function GetMotherBoardId() As String
        Dim MyWMI As Object = GetObject("WinMgmts:")
        Dim MotherBoardId As String = ""
        For Each MB As Object In MyWMI.InstancesOf("Win32_BaseBoard")
            MotherBoardId &= ", " & MB.SerialNumber
        Next
        If MotherBoardId.Length > 0 Then
            ' Serials are joined with ", ", and dropping the first two characters removes the
            ' leading separator, so boards "A" and "B" give "A, B".
            MotherBoardId = MotherBoardId.Substring(2)
        End If
        Return MotherBoardId
    End Function


    Private Function GetCpuId() As String
        Dim strComputer = "." 'define PC to read or "." for local machine
        Dim objWMIService = GetObject("winmgmts:{impersonationLevel=impersonate}!\\" & strComputer & "\root\cimv2")

        Dim colItems = objWMIService.ExecQuery("Select * from " & "Win32_Processor")

        Dim strProcessor As String = ""
        For Each objItem In colItems
            ' With several processors only the last ProcessorId is kept.
            strProcessor = objItem.ProcessorId

        Next

        Return strProcessor
    End Function

End Module

' Stand-in for WMI scripting (COM "WbemScripting.SWbemLocator"), for the console's USB memory
' screen. It answers only the WQL that the console writes:
'   SELECT * FROM <class> [WHERE <property>=<value> | <property><><value>]
'   ASSOCIATORS OF {<class>.DeviceID='<id>'} WHERE AssocClass = <association>
' A plugged-in USB memory is a folder under the folder named by the environment variable
' WB_USB_ROOT, with a file "<folder>.usb" beside it holding the lines SerialNumber=, Manufacturer=
' and Model=. Where Windows reports a drive ("E:"), this reports the folder's path. Dismount on its
' Win32_Volume ejects it: the file beside it becomes "<folder>.usb.ejected".
' What is asked about this PC comes from Linux (/etc/os-release, /proc, /sys, /etc/passwd), and is
' empty where Linux has no such thing (SID, antivirus).

<Runtime.InteropServices.ProgId("WbemScripting.SWbemLocator")>
Public Class SWbemLocator
    ''' <summary>
    ''' strServer is ignored, so every connection reaches this machine, whereas WMI's ConnectServer
    ''' connects to the computer named there.
    ''' </summary>
    Public Function ConnectServer(Optional ByVal strServer As String = ".", Optional ByVal strNamespace As String = "root\cimv2") As SWbemServices
        Return New SWbemServices(strNamespace)
    End Function
End Class

Public Class SWbemServices
    Private m_strNamespace As String

    Friend Sub New(ByVal strNamespace As String)
        m_strNamespace = If(strNamespace, "")
    End Sub

    Public Function ExecQuery(ByVal strQuery As String) As SWbemObjectSet
        Dim m As Text.RegularExpressions.Match
        m = Text.RegularExpressions.Regex.Match(strQuery, "^\s*ASSOCIATORS\s+OF\s+\{\s*(\w+)\.DeviceID\s*=\s*['""](.*)['""]\s*\}\s+WHERE\s+AssocClass\s*=\s*(\w+)\s*$", Text.RegularExpressions.RegexOptions.IgnoreCase)
        If m.Success Then Return New SWbemObjectSet(Associators(m.Groups(3).Value, m.Groups(2).Value))

        m = Text.RegularExpressions.Regex.Match(strQuery, "^\s*SELECT\s+\*\s+FROM\s+(\w+)(?:\s+WHERE\s+(\w+)\s*(=|<>)\s*(?:'([^']*)'|(\w+)))?\s*$", Text.RegularExpressions.RegexOptions.IgnoreCase)
        ' A query outside the two accepted forms throws ArgumentException at once. WMI instead
        ' reports a bad query as a COM error.
        If Not m.Success Then Throw New ArgumentException("WQL not understood: " & strQuery)
        Dim items As List(Of Object) = Instances(m.Groups(1).Value)
        If m.Groups(2).Success Then
            Dim strValue As String = If(m.Groups(4).Success, m.Groups(4).Value, m.Groups(5).Value)
            Dim bEqual As Boolean = (m.Groups(3).Value = "=")
            items = items.FindAll(Function(o) bEqual = String.Equals(CStr(CallByName(o, m.Groups(2).Value, CallType.Get)), strValue, StringComparison.OrdinalIgnoreCase))
        End If
        Return New SWbemObjectSet(items)
    End Function

    Private Function Instances(ByVal strClass As String) As List(Of Object)
        Dim items As New List(Of Object)
        If m_strNamespace.ToLower.EndsWith("securitycenter2") Then Return items ' no antivirus registry on Linux
        Select Case strClass.ToLower
            Case "win32_diskdrive"
                For Each stick As UsbMemory In UsbMemory.PluggedIn()
                    items.Add(New Win32_DiskDrive With {.DeviceID = stick.DiskID, .InterfaceType = "USB", .SerialNumber = stick.Serial, .Manufacturer = stick.Maker, .Model = stick.Model})
                Next
                For Each strDir As String In Directory.GetDirectories("/sys/block")
                    Dim strName As String = Path.GetFileName(strDir)
                    If Not Directory.Exists(strDir & "/device") OrElse ReadSys(strDir & "/removable") = "1" OrElse strName.StartsWith("loop") Then Continue For
                    Dim strSerial As String = ReadSys(strDir & "/serial")
                    If strSerial = "" Then strSerial = ReadSys(strDir & "/device/serial")
                    items.Add(New Win32_DiskDrive With {.DeviceID = "/dev/" & strName, .InterfaceType = "SCSI", .SerialNumber = strSerial, .Manufacturer = ReadSys(strDir & "/device/vendor"), .Model = ReadSys(strDir & "/device/model")})
                Next
            Case "win32_volume"
                For Each stick As UsbMemory In UsbMemory.PluggedIn()
                    items.Add(New Win32_Volume(stick))
                Next
            Case "win32_operatingsystem"
                Dim strCaption As String = ""
                For Each strLine As String In ReadLines("/etc/os-release")
                    If strLine.StartsWith("PRETTY_NAME=") Then strCaption = strLine.Substring(12).Trim(""""c)
                Next
                items.Add(New Win32_OperatingSystem With {.Caption = strCaption, .Version = ReadSys("/proc/sys/kernel/osrelease")})
            Case "win32_bios"
                items.Add(New Win32_BIOS With {.Manufacturer = ReadSys("/sys/class/dmi/id/bios_vendor"), .SMBIOSBIOSVersion = ReadSys("/sys/class/dmi/id/bios_version"), .SerialNumber = ReadSys("/sys/class/dmi/id/product_serial")})
            Case "win32_networkadapterconfiguration"
                If Directory.Exists("/sys/class/net") Then
                    For Each strDir As String In Directory.GetDirectories("/sys/class/net")
                        Dim strMAC As String = ReadSys(strDir & "/address").ToUpper
                        If strMAC = "" OrElse strMAC = "00:00:00:00:00:00" Then Continue For
                        ' IPEnabled is True for any interface whose operstate is not "down". In
                        ' WMI it tells whether TCP/IP is bound and enabled on the adapter.
                        items.Add(New Win32_NetworkAdapterConfiguration With {.MACAddress = strMAC, .IPEnabled = (ReadSys(strDir & "/operstate") <> "down")})
                    Next
                End If
            Case "win32_useraccount"
                For Each strLine As String In ReadLines("/etc/passwd")
                    Dim token() As String = strLine.Split(":"c)
                    If token.Length > 1 Then items.Add(New Win32_UserAccount With {.Name = token(0), .SID = ""})
                Next
            Case Else
                Throw New ArgumentException("WMI class not served: " & strClass)
        End Select
        Return items
    End Function

    Private Function Associators(ByVal strAssoc As String, ByVal strID As String) As List(Of Object)
        Dim items As New List(Of Object)
        For Each stick As UsbMemory In UsbMemory.PluggedIn()
            Select Case strAssoc.ToLower
                Case "win32_diskdrivetodiskpartition"
                    If stick.DiskID = strID Then items.Add(New Win32_DiskPartition With {.DeviceID = stick.PartitionID})
                Case "win32_logicaldisktopartition"
                    If stick.PartitionID = strID Then items.Add(New Win32_LogicalDisk With {.DeviceID = stick.Folder})
            End Select
        Next
        Return items
    End Function

    Private Shared Function ReadSys(ByVal strFile As String) As String
        Try
            If File.Exists(strFile) Then Return File.ReadAllText(strFile).Trim()
        Catch ex As Exception
        End Try
        Return ""
    End Function

    Private Shared Function ReadLines(ByVal strFile As String) As String()
        If File.Exists(strFile) Then Return File.ReadAllLines(strFile)
        Return New String() {}
    End Function
End Class

''' <summary>
''' Only enumeration is offered here. WMI's SWbemObjectSet also has Count and ItemIndex, which this
''' class lacks.
''' </summary>
Public Class SWbemObjectSet
    Implements IEnumerable

    Private m_items As List(Of Object)

    Friend Sub New(ByVal items As List(Of Object))
        m_items = items
    End Sub

    Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
        Return m_items.GetEnumerator()
    End Function
End Class

''' <summary>A plugged-in memory: a folder under WB_USB_ROOT with "folder.usb" beside it.</summary>
Friend Class UsbMemory
    Public Folder As String
    Public Serial As String = ""
    Public Maker As String = ""
    Public Model As String = ""
    Public DiskID As String
    Public PartitionID As String

    Public Shared Function PluggedIn() As List(Of UsbMemory)
        Dim list As New List(Of UsbMemory)
        Dim strRoot As String = Environment.GetEnvironmentVariable("WB_USB_ROOT")
        If String.IsNullOrEmpty(strRoot) OrElse Not Directory.Exists(strRoot) Then Return list
        Dim files() As String = Directory.GetFiles(strRoot, "*.usb")
        Array.Sort(files, StringComparer.Ordinal)
        For Each strInfo As String In files
            Dim stick As New UsbMemory
            stick.Folder = strInfo.Substring(0, strInfo.Length - 4)
            If Not Directory.Exists(stick.Folder) Then Continue For
            For Each strLine As String In File.ReadAllLines(strInfo)
                Dim i As Integer = strLine.IndexOf("="c)
                If i < 0 Then Continue For
                Select Case strLine.Substring(0, i).Trim.ToLower
                    Case "serialnumber" : stick.Serial = strLine.Substring(i + 1).Trim
                    Case "manufacturer" : stick.Maker = strLine.Substring(i + 1).Trim
                    Case "model" : stick.Model = strLine.Substring(i + 1).Trim
                End Select
            Next
            stick.DiskID = "\\.\PHYSICALDRIVE_USB" & list.Count
            stick.PartitionID = String.Format("Disk #USB{0}, Partition #0", list.Count)
            list.Add(stick)
        Next
        Return list
    End Function
End Class

Public Class Win32_DiskDrive
    Public Property DeviceID As String
    Public Property InterfaceType As String
    Public Property SerialNumber As String
    Public Property Manufacturer As String
    Public Property Model As String
End Class

Public Class Win32_DiskPartition
    Public Property DeviceID As String
End Class

Public Class Win32_LogicalDisk
    Public Property DeviceID As String
End Class

Public Class Win32_Volume
    Private m_stick As UsbMemory

    Friend Sub New(ByVal stick As UsbMemory)
        m_stick = stick
    End Sub

    Public ReadOnly Property DriveLetter As String
        Get
            Return m_stick.Folder
        End Get
    End Property

    ''' <summary>Ejects the memory: it leaves the plugged-in list. Returns 0 on success.</summary>
    Public Function Dismount(ByVal Force As Boolean, ByVal Permanent As Boolean) As Integer
        ' Force and Permanent are ignored, and any failure gives 1. WMI's Win32_Volume.Dismount
        ' honors both arguments and returns distinct codes for different failures.
        Try
            File.Move(m_stick.Folder & ".usb", m_stick.Folder & ".usb.ejected")
            Return 0
        Catch ex As Exception
            Return 1
        End Try
    End Function
End Class

Public Class Win32_OperatingSystem
    Public Property Caption As String
    Public Property Version As String
End Class

Public Class Win32_BIOS
    Public Property Manufacturer As String
    Public Property SMBIOSBIOSVersion As String
    Public Property SerialNumber As String
End Class

Public Class Win32_NetworkAdapterConfiguration
    Public Property MACAddress As String
    Public Property IPEnabled As Boolean
End Class

Public Class Win32_UserAccount
    Public Property Name As String
    Public Property SID As String
End Class

' Stand-in for WMI (System.Management), which throws NotImplementedException on Mono. Compiled as
' source into the projects that query WMI; it answers the classes they ask for from this machine
' (/proc, /sys, /etc, Environment, Dns). Only "SELECT ... FROM Class" queries and
' "Class.Key=""Value""" object paths are understood.
Imports System.IO
Imports System.Net
Imports System.Net.NetworkInformation
Imports System.Text.RegularExpressions

Namespace Global.System.Management

    Friend Class ManagementObject
        Implements IDisposable

        Private values As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
        Private ReadOnly objectPath As String

        Friend Sub New(properties As Dictionary(Of String, Object))
            values = properties
        End Sub

        Public Sub New(path As String)
            objectPath = path
        End Sub

        ''' <summary>Loads the instance named by the object path given to New.</summary>
        Public Sub [Get]()
            ' When no instance matches, or the path does not fit the pattern, the object stays
            ' empty in this stub, unlike System.Management, whose Get throws ManagementException.
            Dim m As Match = Regex.Match(objectPath, "^(\w+)\.(\w+)=""?([^""]*)""?$")
            For Each instance In Wmi.Instances(m.Groups(1).Value)
                If String.Equals(CStr(instance(m.Groups(2).Value)), m.Groups(3).Value, StringComparison.OrdinalIgnoreCase) Then
                    values = instance
                    Exit For
                End If
            Next
        End Sub

        ''' <summary>
        ''' A property missing from the instance gives Nothing in this stub, unlike
        ''' System.Management, which throws ManagementException.
        ''' </summary>
        Default Public ReadOnly Property Item(propertyName As String) As Object
            Get
                Dim value As Object = Nothing
                values.TryGetValue(propertyName, value)
                Return value
            End Get
        End Property

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

    Friend Class ManagementObjectCollection
        Implements IEnumerable(Of ManagementObject), IDisposable

        Private ReadOnly objects As List(Of ManagementObject)

        Friend Sub New(className As String)
            objects = Wmi.Instances(className).Select(Function(v) New ManagementObject(v)).ToList()
        End Sub

        Public Function GetEnumerator() As IEnumerator(Of ManagementObject) Implements IEnumerable(Of ManagementObject).GetEnumerator
            Return objects.GetEnumerator()
        End Function

        Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            Return objects.GetEnumerator()
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

    Friend Class ManagementObjectSearcher
        Implements IDisposable

        Private ReadOnly className As String

        Public Sub New(queryString As String)
            ' Only the class after FROM is kept: this stub ignores a WHERE clause and returns
            ' every instance of the class, unlike WMI, which filters them.
            className = Regex.Match(queryString, "\bFROM\s+(\w+)", RegexOptions.IgnoreCase).Groups(1).Value
        End Sub

        Public Function [Get]() As ManagementObjectCollection
            Return New ManagementObjectCollection(className)
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

    Friend Class ManagementClass
        Implements IDisposable

        Private ReadOnly className As String

        Public Sub New(path As String)
            className = path
        End Sub

        Public Function GetInstances() As ManagementObjectCollection
            Return New ManagementObjectCollection(className)
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

    ''' <summary>The instances of each WMI class, read from this machine.</summary>
    Friend Module Wmi

        Friend Function Instances(className As String) As List(Of Dictionary(Of String, Object))
            Dim result As New List(Of Dictionary(Of String, Object))
            ' An unknown class gives an empty list in this stub, unlike WMI, which throws
            ' ManagementException for an invalid class.
            Select Case className.ToLowerInvariant()
                Case "win32_operatingsystem"
                    result.Add(Instance("Name", OsName(), "Version", Environment.OSVersion.Version.ToString(), "CSName", Environment.MachineName,
                                        "WindowsDirectory", Environment.GetFolderPath(Environment.SpecialFolder.Windows)))
                Case "win32_computersystem"
                    ' TotalPhysicalMemory is a string here, while WMI returns it as a UInt64.
                    result.Add(Instance("Manufacturer", ReadText("/sys/class/dmi/id/sys_vendor"), "Model", ReadText("/sys/class/dmi/id/product_name"),
                                        "SystemType", If(Environment.Is64BitOperatingSystem, "x64-based PC", "X86-based PC"), "TotalPhysicalMemory", MemoryBytes().ToString()))
                Case "win32_physicalmemory"
                    ' One instance holds the whole memory size, where WMI gives one instance per
                    ' memory module.
                    result.Add(Instance("Capacity", MemoryBytes()))
                Case "win32_processor"
                    result.Add(Instance("Name", CpuInfo("model name")))
                Case "win32_networkadapterconfiguration"
                    Dim addresses As String() = (From n In NetworkInterface.GetAllNetworkInterfaces()
                                                 Where n.OperationalStatus = OperationalStatus.Up AndAlso n.NetworkInterfaceType <> NetworkInterfaceType.Loopback
                                                 From a In n.GetIPProperties().UnicastAddresses Select address = a.Address.ToString()).ToArray()
                    If addresses.Length = 0 Then addresses = Dns.GetHostAddresses(Dns.GetHostName()).Select(Function(a) a.ToString()).ToArray()
                    ' One instance carries every address, where WMI gives one instance per
                    ' adapter.
                    result.Add(Instance("IPEnabled", addresses.Length > 0, "IPAddress", addresses))
                Case "win32_physicalmedia"
                    If Directory.Exists("/sys/block") Then
                        For Each serialFile In Directory.GetDirectories("/sys/block").Select(Function(d) Path.Combine(d, "device/serial")).Where(Function(f) File.Exists(f))
                            result.Add(Instance("SerialNumber", ReadText(serialFile)))
                        Next
                    End If
                Case "win32_logicaldisk"
                    Dim machineId As String = ReadText("/etc/machine-id")
                    result.Add(Instance("DeviceID", "C:", "VolumeSerialNumber", If(machineId.Length >= 8, machineId.Substring(0, 8).ToUpperInvariant(), Nothing)))
                Case "win32_process"
                    Dim runtime As String = ReadLink("/proc/self/exe")
                    For Each p In Process.GetProcesses()
                        Dim commandLine As String = ReadText("/proc/" & p.Id & "/cmdline").Replace(ControlChars.NullChar, " "c).Trim()
                        Dim exePath As String = ReadLink("/proc/" & p.Id & "/exe")
                        ' A managed program runs inside mono: its path is the first .exe on the command line,
                        ' from the folder the process was started in.
                        Dim program As String = commandLine.Split(" "c).FirstOrDefault(Function(a) a.EndsWith(".exe", StringComparison.OrdinalIgnoreCase))
                        If exePath = runtime AndAlso program IsNot Nothing Then exePath = Path.GetFullPath(Path.Combine(ReadLink("/proc/" & p.Id & "/cwd"), program))
                        result.Add(Instance("ProcessId", CUInt(p.Id), "ExecutablePath", exePath, "CommandLine", commandLine))
                    Next
            End Select
            Return result
        End Function

        Private Function Instance(ParamArray namesAndValues As Object()) As Dictionary(Of String, Object)
            Dim values As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
            For i As Integer = 0 To namesAndValues.Length - 1 Step 2
                values(CStr(namesAndValues(i))) = namesAndValues(i + 1)
            Next
            Return values
        End Function

        Private Declare Function ReadSymbolicLink Lib "libc" Alias "readlink" (path As String, buffer As Byte(), size As IntPtr) As IntPtr

        ''' <summary>The target of a symbolic link, such as a process's /proc/ID/cwd; empty when it can't be read.</summary>
        Private Function ReadLink(link As String) As String
            Dim buffer(4095) As Byte
            Dim length As Integer = ReadSymbolicLink(link, buffer, New IntPtr(buffer.Length)).ToInt32()
            Return If(length > 0, Text.Encoding.UTF8.GetString(buffer, 0, length), String.Empty)
        End Function

        Private Function ReadText(fileName As String) As String
            Try
                Return File.ReadAllText(fileName).Trim()
            Catch ex As Exception
                Return String.Empty
            End Try
        End Function

        Private Function OsName() As String
            Dim prettyName = File.ReadLines("/etc/os-release").FirstOrDefault(Function(l) l.StartsWith("PRETTY_NAME="))
            Return If(prettyName Is Nothing, Environment.OSVersion.VersionString, prettyName.Substring(12).Trim(""""c))
        End Function

        Private Function CpuInfo(key As String) As String
            Dim line = ReadText("/proc/cpuinfo").Split(ControlChars.Lf).FirstOrDefault(Function(l) l.StartsWith(key))
            Return If(line Is Nothing, String.Empty, line.Substring(line.IndexOf(":"c) + 1).Trim())
        End Function

        Private Function MemoryBytes() As ULong
            Dim line = ReadText("/proc/meminfo").Split(ControlChars.Lf).FirstOrDefault(Function(l) l.StartsWith("MemTotal:"))
            Return If(line Is Nothing, 0UL, CULng(Regex.Match(line, "\d+").Value) * 1024UL)
        End Function
    End Module
End Namespace

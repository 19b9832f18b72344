' Collects a snapshot of the local machine's OS, hardware and network details through WMI queries,
' all inside the constructor, and caches each as a string for the read-only properties and
' FormattedInfo. The constructor runs its queries in a fixed order: operating system, computer
' system, processor, memory modules, then the first IP-enabled adapter. An exception at any step
' skips the rest, so those fields stay Nothing and only the message is traced. Read values after
' construction, then call Dispose to release the stored searchers.
Imports System.Management
Imports System.Text

Public Class SystemInfo
    Implements IDisposable



    Private objOS As ManagementObjectSearcher
    Private objCS As ManagementObjectSearcher
    Private objDrive As ManagementObjectSearcher
    Private objMgmtLocalDrive As ManagementObject
    ''' <summary>
    ''' Reused as the loop variable by the operating-system and computer-system loops, so after
    ''' construction it holds the last object either loop saw.
    ''' </summary>
    Private objMgmt As ManagementObject

    Private m_strComputerName As String
    Private m_strManufacturer As String
    Private m_StrModel As String
    Private m_strOSName As String
    Private m_strOSVersion As String
    Private m_strSystemType As String
    Private m_strTPM As String
    Private m_strWindowsDir As String
    ''' <summary>
    ''' Holds the IPAddress array of the first IP-enabled adapter, or Nothing if none was found.
    ''' </summary>
    Private ipAddresses() As String
    Private m_strIPAddress As String
    Private m_strProcessor As String
    Private m_strTIM As String

    ''' <summary>
    ''' Writes one label-value line per cached field, with no newline after the last one. Processor
    ''' and installed memory are left out. Fields left Nothing by a failed constructor appear as
    ''' empty text.
    ''' </summary>
    Public Function FormattedInfo(Optional ByVal shuttleName As String = "") As String
        Dim sb As New StringBuilder
        sb.Append("Computer Name: " & m_strComputerName & ControlChars.NewLine)
        sb.Append("IP Address:" & m_strIPAddress & ControlChars.NewLine)
        sb.Append("Manufacturer : " & m_strManufacturer & ControlChars.NewLine)
        sb.Append("Model: " & m_StrModel & ControlChars.NewLine)
        sb.Append("OS Name: " & m_strOSName & ControlChars.NewLine)
        sb.Append("OS Version: " & m_strOSVersion & ControlChars.NewLine)
        sb.Append("System Type: " & m_strSystemType & ControlChars.NewLine)
        sb.Append("Total Physical Memory : " & m_strTPM & ControlChars.NewLine)
        sb.Append("Windows Directory: " & m_strWindowsDir)

        Return sb.ToString
    End Function


    Public Sub New()
        Try
            'retrieve the Win32_OperatingSystem fields
            objOS = New ManagementObjectSearcher("SELECT * " & _
                                                 "FROM Win32_OperatingSystem")
            'retrieve the Win32_ComputerSystem fields
            objCS = New ManagementObjectSearcher("SELECT * " & _
                                                 "FROM Win32_ComputerSystem")

            'Iterate through the ManagementObjectSearcher object to
            'initialize the Win32_OperatingSystem object
            For Each objMgmt In objOS.Get()
                ' If a property comes back null, ToString throws, the Catch below is reached, and
                ' every later step is skipped.
                m_strOSName = objMgmt("name").ToString
                m_strOSVersion = objMgmt("version").ToString
                m_strComputerName = objMgmt("csname").ToString
                m_strWindowsDir = objMgmt("windowsdirectory").ToString
            Next

            'Iterate through the ManagementObjectSearcher object to
            'initialize the Win32_ComputerSystem object
            For Each objMgmt In objCS.Get()
                ' When several instances are returned, each loop pass overwrites the fields, so
                ' the last instance's values are kept.
                m_strManufacturer = objMgmt("manufacturer").ToString
                m_StrModel = objMgmt("model").ToString
                m_strSystemType = objMgmt("systemtype").ToString
                m_strTPM = objMgmt("totalphysicalmemory").ToString
            Next

            For Each objMgmt In New ManagementObjectSearcher("SELECT * FROM Win32_Processor").Get()
                ' On a machine reporting two processors, only the second name is kept.
                m_strProcessor = objMgmt("name").ToString
            Next
            ' Installed memory is the sum of the memory modules' capacities, in bytes.
            m_strTIM = New ManagementObjectSearcher("SELECT * FROM Win32_PhysicalMemory").Get().Sum(Function(m) CDec(m("capacity"))).ToString

            Dim mc As New ManagementClass("Win32_NetworkAdapterConfiguration")
            Using mc
                For Each mo As ManagementObject In mc.GetInstances()
                    ' The property comes back as an Object, so this comparison with True is
                    ' late-bound.
                    If mo("IPEnabled") = True Then
                        ipAddresses = mo("IPAddress")
                        Exit For
                    End If
                Next
            End Using

            ' The first entry of the adapter's IPAddress array is kept, the IPv4 address where it
            ' lists one ahead of its IPv6 ones. If no adapter is IP-enabled, ipAddresses stays
            ' Nothing and the Length call raises, which lands in the Catch below.
            For i As Short = 0 To ipAddresses.Length - 1
                m_strIPAddress = ipAddresses(i).ToString
                Exit For
            Next
        Catch ex As Exception
            ' The object is still created, holding whatever fields were filled before the failure.
            Trace.WriteLine(ex.Message)
        End Try

    End Sub


    ''' <summary>
    ''' None of the properties declares a type, so each returns an Object that holds the cached
    ''' String or Nothing.
    ''' </summary>
    Public ReadOnly Property ComputerName()
        Get
            Return m_strComputerName
        End Get
    End Property


    Public ReadOnly Property IPAddress()
        Get
            Return m_strIPAddress
        End Get
    End Property


    Public ReadOnly Property Processor()
        Get
            Return m_strProcessor
        End Get
    End Property


    ''' <summary>
    ''' The value is the sum of the capacities as text; for example, two modules of 8589934592 bytes
    ''' give "17179869184".
    ''' </summary>
    Public ReadOnly Property TotalInstalledMemory()
        Get
            Return m_strTIM
        End Get
    End Property


    Public ReadOnly Property Manufacturer()
        Get
            Return m_strManufacturer
        End Get
    End Property


    Public ReadOnly Property Model()
        Get
            Return m_StrModel
        End Get
    End Property


    Public ReadOnly Property OsName()
        Get
            Return m_strOSName
        End Get
    End Property


    Public ReadOnly Property OSVersion()
        Get
            Return m_strOSVersion
        End Get
    End Property


    Public ReadOnly Property SystemType()
        Get
            Return m_strSystemType
        End Get
    End Property


    ''' <summary>
    ''' This is the Win32_ComputerSystem figure, in bytes, kept separate from the installed-module
    ''' sum.
    ''' </summary>
    Public ReadOnly Property TotalPhysicalMemory()
        Get
            Return m_strTPM
        End Get
    End Property


    Public ReadOnly Property WindowsDirectory()
        Get
            Return m_strWindowsDir
        End Get
    End Property


    Private disposedValue As Boolean ' To detect redundant calls

    ' IDisposable
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        ' The flag makes a second call do nothing, so the searchers are disposed at most once.
        If Not Me.disposedValue Then
            If disposing Then

                objOS.Dispose()
                objCS.Dispose()
                ' This searcher gets a null check, unlike the two above, which the constructor
                ' always assigns.
                If objDrive IsNot Nothing Then objDrive.Dispose()

            End If

        End If
        ' The flag is set even when disposing is False, so a later Dispose(True) will not release
        ' the searchers.
        Me.disposedValue = True
    End Sub

#Region " IDisposable Support "
    ' Do not change or add Overridable to these methods.
    ' Put cleanup code in Dispose(ByVal disposing As Boolean) above.
    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        ' This runs after cleanup, so the garbage collector does not call a finalizer for an
        ' object that is already disposed.
        GC.SuppressFinalize(Me)
    End Sub
#End Region

End Class

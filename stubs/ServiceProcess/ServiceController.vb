' Stand-in for the Windows Service Control Manager's client, System.ServiceProcess.ServiceController,
' which throws NotImplementedException on Mono. Compiled as source into the projects that control
' services. The services of this suite run in Debian's mono-service: this class finds a service's
' program by its name in this program's folder, starts it with mono-service (its lock file beside
' it), stops, pauses and continues it with SIGTERM, SIGUSR1 and SIGUSR2, and reports Stopped,
' Running or Paused from the lock file and the process. A stopped service reads StopPending until
' mono-service, its OnStop done, removes the lock file: the point where a Windows service reports
' Stopped. Its process can end later, or linger while a transfer hangs in Mono's HttpWebRequest.
Imports System.IO
Imports System.Xml

Namespace Global.System.ServiceProcess

    Friend Class ServiceController
        Implements IDisposable

        ''' <summary>Service names (less the AtlasServiceKey) and their programs.</summary>
        Private Shared ReadOnly Programs As New Dictionary(Of String, String) From {
            {"AtlasConnect", "AtlasConnectService.exe"}, {"AtlasCompressService", "AtlasCompressService.exe"}, {"ACUpdateService", "ACUpdateService.exe"}}

        Public Property MachineName As String = "."
        Public Property ServiceName As String

        Public Sub New()
        End Sub

        Public Sub New(ByVal name As String)
            ServiceName = name
        End Sub

        Private Shared ReadOnly Property Folder As String
            Get
                Return AppDomain.CurrentDomain.BaseDirectory
            End Get
        End Property

        Private Shared Function ServiceKey() As String
            Dim config As New XmlDocument
            config.Load(Path.Combine(Folder, "AtlasConnectService.exe.config"))
            Dim key = config.SelectSingleNode("configuration/appSettings/add[@key='AtlasServiceKey']/@value")
            Return If(key Is Nothing, String.Empty, key.Value.Trim())
        End Function

        ''' <summary>The service's program; InvalidOperationException when there is none, as for an unknown service.</summary>
        Private ReadOnly Property Program As String
            Get
                Dim key As String = ServiceKey()
                For Each entry In Programs
                    If String.Equals(entry.Key & key, ServiceName, StringComparison.OrdinalIgnoreCase) AndAlso File.Exists(Path.Combine(Folder, entry.Value)) Then
                        Return Path.Combine(Folder, entry.Value)
                    End If
                Next
                Throw New InvalidOperationException("Service " & ServiceName & " was not found on computer '" & MachineName & "'.")
            End Get
        End Property

        Private ReadOnly Property LockFile As String
            Get
                Return Path.ChangeExtension(Program, ".lock")
            End Get
        End Property

        Public ReadOnly Property DisplayName As String
            Get
                Return ServiceName
            End Get
        End Property

        Public ReadOnly Property Status As ServiceControllerStatus
            Get
                Dim id As Integer = ProcessId()
                If id = 0 Then Return ServiceControllerStatus.Stopped
                If id = Stopping() Then Return ServiceControllerStatus.StopPending
                Return If(File.Exists(LockFile & ".paused"), ServiceControllerStatus.Paused, ServiceControllerStatus.Running)
            End Get
        End Property

        Public ReadOnly Property CanStop As Boolean
            Get
                Return Status <> ServiceControllerStatus.Stopped
            End Get
        End Property

        Public ReadOnly Property CanPauseAndContinue As Boolean
            Get
                Return Status <> ServiceControllerStatus.Stopped
            End Get
        End Property

        ''' <summary>The running service's process id from mono-service's lock file, or 0.</summary>
        Private Function ProcessId() As Integer
            Dim id As Integer
            Try
                If Integer.TryParse(File.ReadAllText(LockFile).Trim(), id) AndAlso Directory.Exists("/proc/" & id) Then Return id
            Catch ex As IOException
                ' No lock file: mono-service removes it as the service stops.
            End Try
            Return 0
        End Function

        ''' <summary>The process that Stop signalled, from the lock file's ".stopping" beside it, or 0.</summary>
        Private Function Stopping() As Integer
            Dim id As Integer
            If File.Exists(LockFile & ".stopping") Then Integer.TryParse(File.ReadAllText(LockFile & ".stopping"), id)
            Return id
        End Function

        Public Sub Refresh()
        End Sub

        Public Sub Start()
            If ProcessId() <> 0 Then Throw New InvalidOperationException("An instance of the service is already running.")
            File.Delete(LockFile)
            File.Delete(LockFile & ".paused")
            Dim startInfo As New ProcessStartInfo("mono-service", "-l:""" & LockFile & """ -d:""" & Folder & """ """ & Program & """") With {.UseShellExecute = False}
            startInfo.EnvironmentVariables("MONO_IOMAP") = "all"
            Process.Start(startInfo).WaitForExit()
        End Sub

        Public Sub [Stop]()
            File.WriteAllText(LockFile & ".stopping", ProcessId().ToString())
            Signal("TERM")
            File.Delete(LockFile & ".paused")
        End Sub

        Public Sub Pause()
            Signal("USR1")
            File.WriteAllText(LockFile & ".paused", String.Empty)
        End Sub

        Public Sub [Continue]()
            Signal("USR2")
            File.Delete(LockFile & ".paused")
        End Sub

        Private Sub Signal(ByVal name As String)
            Dim id As Integer = ProcessId()
            If id = 0 Then Throw New InvalidOperationException("Service " & ServiceName & " is not running.")
            Process.Start("kill", "-" & name & " " & id).WaitForExit()
        End Sub

        Public Sub WaitForStatus(ByVal desiredStatus As ServiceControllerStatus)
            Do While Status <> desiredStatus
                Threading.Thread.Sleep(250)
            Loop
        End Sub

        Public Shared Function GetServices(ByVal machineName As String) As ServiceController()
            Dim key As String = ServiceKey()
            Return (From entry In Programs Where File.Exists(Path.Combine(Folder, entry.Value)) Select New ServiceController(entry.Key & key)).ToArray()
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class
End Namespace

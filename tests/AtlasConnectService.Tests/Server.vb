Imports System.IO
Imports System.Net
Imports System.Net.Sockets

''' <summary>
''' The AtlasConnect server stand-in on a free port of this machine, with its own data folder.
''' </summary>
Public NotInheritable Class Server
    Implements IDisposable

    ''' <summary>
    ''' The shell process that runs the start script; Dispose kills it and waits up to five seconds
    ''' for it to end.
    ''' </summary>
    Private ReadOnly serverProcess As Process
    ''' <summary>
    ''' Set before the constructor body runs, so the folder already exists when its path reaches the
    ''' script as ACSERVER_DATA_DIR; tests plant and read server files here.
    ''' </summary>
    Public ReadOnly DataFolder As String = NewFolder()
    Public ReadOnly Url As String

    Public Sub New(version As String)
        ' Resolved three folders above the test's output folder, so it depends on that output
        ' layout.
        Dim site = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "..", "stubs", "AtlasConnectServer"))
        ' Port 0 makes the system pick a free loopback port; the listener is stopped at once so
        ' the start script can bind that same port.
        Dim listener As New TcpListener(IPAddress.Loopback, 0)
        listener.Start()
        Dim port = CType(listener.LocalEndpoint, IPEndPoint).Port
        listener.Stop()
        Url = "http://localhost:" & port & "/FileTransfer.asmx"
        ' The script path is quoted so that spaces in it survive; UseShellExecute False is needed
        ' for EnvironmentVariables to reach the process.
        Dim start As New ProcessStartInfo("sh", """" & site & "/start.sh"" " & port) With {.UseShellExecute = False}
        start.EnvironmentVariables("ACSERVER_DATA_DIR") = DataFolder
        start.EnvironmentVariables("ACSERVER_VERSION") = version
        serverProcess = Process.Start(start)
        AddHandler AppDomain.CurrentDomain.DomainUnload, Sub() Dispose()
        ' Polls for up to 60 seconds until a GET on Url returns a non-empty body; a refused
        ' connection raises WebException and counts as not ready yet.
        WaitFor(Function()
                    Try
                        Using client As New WebClient
                            Return client.DownloadString(Url).Length > 0
                        End Using
                    Catch ex As WebException
                        Return False
                    End Try
                End Function, 60)
    End Sub

    Public Shared Function NewFolder() As String
        Dim folder = Path.Combine(Path.GetTempPath(), "acservice-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(folder)
        Return folder
    End Function

    ''' <summary>Polls condition until it holds or the seconds run out; returns its last answer.</summary>
    Public Shared Function WaitFor(condition As Func(Of Boolean), seconds As Integer) As Boolean
        ' The condition is checked before the clock, so one that already holds returns True at
        ' once, and even with 0 seconds it is called once; with 60 seconds and 250 ms sleeps it is
        ' tried about 240 times.
        Dim watch = Stopwatch.StartNew()
        Do Until condition()
            If watch.Elapsed.TotalSeconds > seconds Then Return False
            Threading.Thread.Sleep(250)
        Loop
        Return True
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        Try
            serverProcess.Kill()
            serverProcess.WaitForExit(5000)
        Catch ex As InvalidOperationException
            ' Already stopped.
        End Try
    End Sub
End Class

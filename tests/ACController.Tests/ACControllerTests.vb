Imports System.IO
Imports System.ServiceProcess
Imports CyveLor
Imports Xunit

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' All tests share one ServiceHost fixture, so the AtlasConnectTest service is started once for the
''' class and stopped when the fixture is disposed. The assembly attribute runs the tests one at a
''' time because they share that service, its lock file and its log.
''' </summary>
Public Class ACControllerTests
    Implements IClassFixture(Of ServiceHost)

    ''' <summary>
    ''' Expected FormDriver.Shown results: tooltip, colour name of pixel (8,8), then the enabled
    ''' flags of Stop, Pause, Continue, Start. So "1100" means Stop and Pause enabled, "0001" only
    ''' Start and "0010" only Continue.
    ''' </summary>
    Private Const Running = "AtlasConnectTest Service Running|ff2e8b57|1100"
    Private Const Stopped = "AtlasConnectTest Service Stopped|ffb22222|0001"
    Private Const Paused = "AtlasConnectTest Service Paused|ffdaa520|0010"

    ''' <summary>
    ''' The fixture is taken only so that xUnit creates it. Members reach the service through
    ''' ServiceHost's shared members.
    ''' </summary>
    Public Sub New(host As ServiceHost)
    End Sub

    ''' <summary>
    ''' Requests the status and then waits for it, so each test starts from a known state whatever
    ''' the last test left behind.
    ''' </summary>
    Private Shared Sub Ensure(status As ServiceControllerStatus)
        Utils.ManageWindowsService(ServiceHost.ServiceName, status)
        Utils.WaitForWindowsService(ServiceHost.ServiceName, status)
    End Sub

    ''' <summary>
    ''' Returns "" while the log does not exist, for example right after ServiceHost deletes the
    ''' Logs folder. Assert.Contains then fails instead of the read throwing.
    ''' </summary>
    Private Shared Function Log() As String
        Dim file = Path.Combine(ServiceHost.Folder, "Logs", "AtlasConnect.log")
        Return If(IO.File.Exists(file), IO.File.ReadAllText(file), "")
    End Function

    <Fact>
    Public Sub TheIconTooltipAndMenuFollowTheService()
        Ensure(ServiceControllerStatus.Running)
        Using controller As New Controller
            ' The program's own first tick makes the tray window.
            Assert.True(ServiceHost.WaitFor(Function() controller.Driver.TrayOnFormThread, 10))
            ' Calls the timer handler directly, so the icon reflects the service now instead of up
            ' to 5 seconds later.
            controller.Driver.Tick()
            Assert.Equal(Running, controller.Driver.Shown())
            ' The service is stopped from outside the program, so only the next tick can show the
            ' change.
            Ensure(ServiceControllerStatus.Stopped)
            controller.Driver.Tick()
            Assert.Equal(Stopped, controller.Driver.Shown())
            ' No manual tick follows, so this step checks that the program's own timer picks up
            ' the restart.
            Ensure(ServiceControllerStatus.Running)
            ' The program's own timer shows the change within its 5 seconds.
            Assert.True(ServiceHost.WaitFor(Function() controller.Driver.Shown() = Running, 10))
        End Using
    End Sub

    <Fact>
    Public Sub TheMenuStopsStartsPausesAndContinuesTheService()
        Ensure(ServiceControllerStatus.Running)
        Using controller As New Controller
            Dim driver = controller.Driver
            ' Read from the lock file before any click, so step 228 can prove that Start made a
            ' new process.
            Dim firstId = ServiceHost.ServiceProcessId()
            driver.Click("Pause")
            ' Click waits through Form.Invoke, so the ".paused" file already exists when it
            ' returns, and the status reads Paused at once.
            Assert.Equal(ServiceControllerStatus.Paused, Utils.WindowsServiceStatus(ServiceHost.ServiceName))
            driver.Tick()
            Assert.Equal(Paused, driver.Shown())
            ' Stop and Start act only on a running or a stopped service.
            driver.Click("Stop")
            ' Stop and Start have just been clicked on a paused service, and the status must still
            ' be Paused.
            driver.Click("Start")
            Assert.Equal(ServiceControllerStatus.Paused, Utils.WindowsServiceStatus(ServiceHost.ServiceName))
            driver.Click("Continue")
            driver.Tick()
            Assert.Equal(Running, driver.Shown())

            driver.Click("Stop")
            Assert.True(ServiceHost.WaitFor(Function() Not Directory.Exists("/proc/" & firstId), 15))
            Assert.Contains("stopped service: AtlasConnectTest", Log())
            driver.Tick()
            Assert.Equal(Stopped, driver.Shown())
            driver.Click("Start")
            Assert.True(ServiceHost.WaitFor(Function() Utils.WindowsServiceStatus(ServiceHost.ServiceName) = ServiceControllerStatus.Running, 30))
            ' A different id shows that mono-service started a fresh process rather than resuming
            ' the old one.
            Assert.NotEqual(firstId, ServiceHost.ServiceProcessId())
            Assert.Contains("started service: AtlasConnectTest", Log())
        End Using
    End Sub

    <Fact>
    Public Sub AboutShowsTheVersionAndExitEndsTheProgram()
        Ensure(ServiceControllerStatus.Running)
        Using controller As New Controller
            ' wait:=False is needed because About opens a modal box that would block Invoke.
            ' MessageBoxText closes the box and ends the pending call.
            controller.Driver.Click("About", wait:=False)
            Dim about = controller.Driver.MessageBoxText()
            Assert.Contains("Version: " & GetType(ServiceController.ACController).Assembly.GetName().Version.ToString(), about)
            Assert.Contains("Service: AtlasConnectTest", about)
            controller.Driver.Click("Exit", wait:=False)
            Assert.True(controller.Ended(10))
            ' Ending the tray program must leave the service running.
            Assert.Equal(ServiceControllerStatus.Running, Utils.WindowsServiceStatus(ServiceHost.ServiceName))
        End Using
    End Sub

    <Fact>
    Public Sub StartedFromAnotherFolderItShowsTheService()
        Ensure(ServiceControllerStatus.Running)
        ' Runs as a separate mono process whose working directory is the temp folder, away from
        ' its own files. The test passes if the process is still alive after 10 seconds.
        Using program = Process.Start(New ProcessStartInfo("mono", Path.Combine(ServiceHost.Folder, "ACController.exe")) With {.UseShellExecute = False, .WorkingDirectory = Path.GetTempPath()})
            Try
                ' Its first tick, 5 seconds in, loads the icon.
                Assert.False(program.WaitForExit(10000))
            Finally
                ' The program never exits by itself, so it is killed even when the assertion
                ' fails.
                program.Kill()
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub ASecondCopyEndsItself()
        Dim start = Function() Process.Start(New ProcessStartInfo("mono", "ACController.exe") With {.UseShellExecute = False, .WorkingDirectory = ServiceHost.Folder})
        Using first = start()
            Try
                ' The first copy's own check is over by then.
                Threading.Thread.Sleep(5000)
                Using second = start()
                    ' The second copy must end within 20 seconds while the first keeps running.
                    Assert.True(second.WaitForExit(20000))
                End Using
                Assert.False(first.HasExited)
            Finally
                first.Kill()
            End Try
        End Using
    End Sub
End Class

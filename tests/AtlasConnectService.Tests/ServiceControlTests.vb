Imports System.IO
Imports System.ServiceProcess
Imports CyveLor
Imports Xunit

Public Class ServiceControlTests
    Implements IClassFixture(Of ServiceHost)

    Private ReadOnly host As ServiceHost

    Public Sub New(host As ServiceHost)
        Me.host = host
    End Sub

    <Fact>
    Public Sub TheServicePausesContinuesAndStops()
        Dim controller As New ServiceController(ServiceHost.ServiceName)
        Assert.Equal(ServiceControllerStatus.Running, controller.Status)
        Assert.True(controller.CanPauseAndContinue)

        ' A pushed file shows that the service has started its shuttles and can take signals.
        Dim file = host.Drop("Plain", "early.txt", "early")
        Assert.True(Server.WaitFor(Function() Not IO.File.Exists(file), 30))

        controller.Pause()
        Assert.Equal(ServiceControllerStatus.Paused, Utils.WindowsServiceStatus(ServiceHost.ServiceName))
        Threading.Thread.Sleep(1500)
        file = host.Drop("Plain", "late.txt", "late")
        Threading.Thread.Sleep(3000)
        Assert.True(IO.File.Exists(file))

        controller.Continue()
        Assert.True(Server.WaitFor(Function() Not IO.File.Exists(file), 30))

        Utils.ManageWindowsService(ServiceHost.ServiceName, ServiceControllerStatus.Stopped)
        Utils.WaitForWindowsService(ServiceHost.ServiceName, ServiceControllerStatus.Stopped)
        Assert.False(controller.CanStop)
    End Sub
End Class

Imports System.IO
Imports System.ServiceProcess
Imports CyveLor
Imports Xunit

''' <summary>
''' xUnit gives this class its own ServiceHost, made before its first test and disposed after its
''' last.
''' </summary>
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

        ' The pause comes while a push, eight bytes a call, is under way; it ends, and no other starts.
        Dim early = host.Drop("Plain", "early.txt", New String("e"c, 800))
        Dim incoming = Path.Combine(host.Server.DataFolder, ".server", "incoming")
        ' A file under the server's incoming folder shows that the first chunks have arrived.
        Assert.True(Server.WaitFor(Function() Directory.Exists(incoming) AndAlso Directory.GetFiles(incoming, "*", SearchOption.AllDirectories).Length > 0, 30))

        controller.Pause()
        Assert.Equal(ServiceControllerStatus.Paused, Utils.WindowsServiceStatus(ServiceHost.ServiceName))
        Dim file = host.Drop("Plain", "late.txt", "late")
        ' Measured while still paused: early.txt leaving the push folder means the push under way
        ' was allowed to finish.
        Dim pushEnded = Server.WaitFor(Function() Not IO.File.Exists(early), 60)
        ' late.txt must still be there after three paused seconds, showing that no new push began.
        Threading.Thread.Sleep(3000)
        Dim stayed = IO.File.Exists(file)

        ' Continued first: the host stops only a running service.
        controller.Continue()
        Assert.True(pushEnded)
        Assert.True(stayed)
        ' Once continued, late.txt is pushed and leaves the push folder.
        Assert.True(Server.WaitFor(Function() Not IO.File.Exists(file), 30))

        Utils.ManageWindowsService(ServiceHost.ServiceName, ServiceControllerStatus.Stopped)
        Utils.WaitForWindowsService(ServiceHost.ServiceName, ServiceControllerStatus.Stopped)
        ' The service is Stopped by now, and a stopped service cannot be stopped again.
        Assert.False(controller.CanStop)
    End Sub
End Class

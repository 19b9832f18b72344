Imports System.IO
Imports System.ServiceProcess
Imports CyveLor
Imports Xunit

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' The assembly-wide CollectionBehavior keeps this class and ServiceControlTests from running at
''' once; each has its own ServiceHost, yet both use one service name and one config file.
''' </summary>
Public Class ServiceTests
    Implements IClassFixture(Of ServiceHost)

    Private ReadOnly host As ServiceHost

    Public Sub New(host As ServiceHost)
        Me.host = host
    End Sub

    ''' <summary>
    ''' Waits up to 60 seconds for the file to appear.
    ''' </summary>
    Private Function Arrives(filePath As String) As Boolean
        Return Server.WaitFor(Function() File.Exists(filePath), 60)
    End Function

    <Fact>
    Public Sub FilesArePushedRenamedAndArchivedThenPulledBack()
        host.Drop("Plain", "report.txt", "pushed")
        ' Plain pushes report.txt as report.hl7, and the pull brings that name and the same text
        ' back.
        Assert.True(Arrives(Path.Combine(host.Folder("Plain", "Pull"), "report.hl7")))
        Assert.Equal("pushed", File.ReadAllText(Path.Combine(host.Folder("Plain", "Pull"), "report.hl7")))
        ' waiting.dat was put on the server by ServiceHost before the service started.
        Assert.True(Arrives(Path.Combine(host.Folder("Plain", "Pull"), "waiting.dat")))
        ' Archive mode 3: archived files are zipped once their folder holds the threshold's count.
        Assert.True(Server.WaitFor(Function() Directory.GetFiles(host.Folder("Plain", "Archive"), "*.zip").Length > 0, 60))
    End Sub

    <Fact>
    Public Sub FilesAreCompressedBeforePushAndDecompressedAfterPull()
        host.Drop("Zipped", "batch.txt", "zipped")
        Assert.True(Arrives(Path.Combine(host.Folder("Zipped", "Pull"), "batch.txt")))
        ' With DECOMPRESS_AFTER_PULL the pulled zip is unpacked and removed, leaving only
        ' batch.txt.
        Assert.Empty(Directory.GetFiles(host.Folder("Zipped", "Pull"), "*.zip"))
        ' Offline's server was out of reach when the service started its shuttles.
        host.Drop("Offline", "queued.txt", "queued")
        ' Offline points at port 1, where nothing listens, so its compressed batch stays in its
        ' push folder as a zip.
        Assert.True(Server.WaitFor(Function() Directory.GetFiles(host.Folder("Offline", "Push"), "*.zip").Length > 0, 60))
    End Sub

    <Fact>
    Public Sub AShuttleWithoutPushPulls()
        Directory.CreateDirectory(Path.Combine(host.Server.DataFolder, "PULLONLY"))
        ' PULLONLY is the shuttle's REMOTE_PULL_FOLDER, so a file placed there on the server is
        ' pulled though the shuttle never pushes.
        File.WriteAllText(Path.Combine(host.Server.DataFolder, "PULLONLY", "only.txt"), "pulled")
        Assert.True(Arrives(Path.Combine(host.Folder("PullOnly", "Pull"), "only.txt")))
    End Sub

    <Fact>
    Public Sub DocumentsGoThroughTheXdsRepository()
        host.Drop("Xds", "cda.xml", "<ClinicalDocument />")
        ' The Xds shuttle's three endpoints all point at the server's Xds.ashx, and the document
        ' comes back under its own name.
        Assert.True(Arrives(Path.Combine(host.Folder("Xds", "Pull"), "cda.xml")))
    End Sub

    <Fact>
    Public Sub TheClientsSystemInfoIsSentAtStart()
        Dim info = Path.Combine(host.Server.DataFolder, ".server", "clientinfo.xml")
        Assert.True(Arrives(info))
        ' The information the service sends at start names its shuttles, Plain among them.
        Assert.Contains("<Shuttle>Plain</Shuttle>", File.ReadAllText(info))
    End Sub

    <Fact>
    Public Sub FailingShuttlesAreLoggedAndTheOthersRun()
        Dim log = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Logs", "AtlasConnect.log")
        ' Both failures must be logged, BadPassword's login and NoFolder's missing folder, while
        ' the service stays Running.
        Assert.True(Server.WaitFor(Function() File.Exists(log) AndAlso File.ReadAllText(log).Contains("Invalid Password for the User") AndAlso File.ReadAllText(log).Contains("missing does not exist for Shuttle: NoFolder"), 60))
        Assert.Equal(ServiceControllerStatus.Running, Utils.WindowsServiceStatus(ServiceHost.ServiceName))
    End Sub
End Class

Imports System.IO
Imports System.IO.Compression
Imports System.ServiceProcess
Imports CyveLor
Imports Xunit

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Tests share one CompressHost and run one at a time, because both services and the server folders
''' persist between them.
''' </summary>
Public Class CompressServiceTests
    Implements IClassFixture(Of CompressHost)

    Private ReadOnly host As CompressHost

    Public Sub New(host As CompressHost)
        Me.host = host
    End Sub

    ''' <summary>A zip written elsewhere and moved whole into the server's CMPPULL folder, for CmpPull to pull.</summary>
    Private Sub Publish(name As String, entries As String())
        host.Drop(Path.Combine(host.Server.DataFolder, "CMPPULL"), name,
            Sub(file)
                Using zip = ZipFile.Open(file, ZipArchiveMode.Create)
                    For Each entry In entries
                        ' Each entry's content is its own name, so step 583 can check that y.txt
                        ' holds "y.txt".
                        Using writer As New StreamWriter(zip.CreateEntry(entry).Open())
                            writer.Write(entry)
                        End Using
                    Next
                End Using
            End Sub)
    End Sub

    <Fact>
    Public Sub TheServiceFollowsTheAtlasConnectService()
        Assert.Equal(ServiceControllerStatus.Running, Utils.WindowsServiceStatus(CompressHost.CompressName))
        ' One start line from the compress service shows that CmpPush is running under the
        ' fixture.
        Assert.True(Server.WaitFor(Function() host.CompressLog("{CompressBeforePush Shuttle Started : CmpPush}") = 1, 40))

        ' Only the client service is stopped. CmpPush must log that it stopped, while the compress
        ' service itself stays Running (step 557).
        Utils.ManageWindowsService(CompressHost.ClientName, ServiceControllerStatus.Stopped)
        Utils.WaitForWindowsService(CompressHost.ClientName, ServiceControllerStatus.Stopped)
        Assert.True(Server.WaitFor(Function() host.CompressLog("{CompressBeforePush Shuttle Stopped : CmpPush}") = 1, 40))

        Utils.ManageWindowsService(CompressHost.ClientName, ServiceControllerStatus.Running)
        Utils.WaitForWindowsService(CompressHost.ClientName, ServiceControllerStatus.Running)
        ' A second start line, counted from the cleared log, proves the shuttle restarted along
        ' with the client.
        Assert.True(Server.WaitFor(Function() host.CompressLog("{CompressBeforePush Shuttle Started : CmpPush}") = 2, 40))
        Assert.Equal(ServiceControllerStatus.Running, Utils.WindowsServiceStatus(CompressHost.CompressName))
    End Sub

    <Fact>
    Public Sub FilesAreZippedTwoAtATimeAndTheZipsPushed()
        ' Three files against MAX_FILES_TO_COMPRESS of 2 need at least two zips.
        For Each name In {"a.txt", "b.txt", "c.txt"}
            host.Drop(host.Folder("CmpPush", "Push"), name, Sub(file) IO.File.WriteAllText(file, name))
        Next
        Dim pushed = Path.Combine(host.Server.DataFolder, "CMPPUSH")
        ' Yields one array of entry names per queued zip in the server's CMPPUSH folder.
        Dim entries = Function() Directory.GetFiles(pushed, "Queued_*.zip").Select(Function(z)
                                                                                   Using zip = ZipFile.OpenRead(z)
                                                                                       Return zip.Entries.Select(Function(e) e.Name).ToArray()
                                                                                   End Using
                                                                               End Function).ToArray()
        ' The AtlasConnect service compresses the same folder too; a tick of each at once may zip a file twice.
        Assert.True(Server.WaitFor(Function() Directory.Exists(pushed) AndAlso entries().SelectMany(Function(z) z).Distinct().Count() = 3, 60))
        ' No zip may hold more than two files.
        Assert.All(entries(), Sub(zip) Assert.InRange(zip.Length, 1, 2))
        ' Duplicates are removed first, since a file may appear in two zips. The .txt names must
        ' all have become .hl7.
        Assert.Equal({"a.hl7", "b.hl7", "c.hl7"}, entries().SelectMany(Function(z) z).Distinct().OrderBy(Function(n) n))
        ' Every dropped file must leave the push folder once pushed.
        Assert.True(Server.WaitFor(Function() Directory.GetFiles(host.Folder("CmpPush", "Push")).Length = 0, 30))
    End Sub

    <Fact>
    Public Sub APulledZipIsExtractedIntoThePullFolder()
        Publish("pulled.zip", {"x.txt", "y.txt"})
        Dim pull = host.Folder("CmpPull", "Pull")
        Assert.True(Server.WaitFor(Function() File.Exists(Path.Combine(pull, "x.txt")) AndAlso File.Exists(Path.Combine(pull, "y.txt")), 60))
        Assert.Equal("y.txt", File.ReadAllText(Path.Combine(pull, "y.txt")))
        ' After extraction, the zip itself must not remain in the pull folder.
        Assert.True(Server.WaitFor(Function() Directory.GetFiles(pull, "*.zip").Length = 0, 10))
    End Sub

    <Fact>
    Public Sub EmptyAndCorruptZipsGoToACErrorAndTheServiceGoesOn()
        Publish("empty.zip", {})
        ' A text file with a .zip name is the corrupt case, next to a valid zip with no entries.
        host.Drop(Path.Combine(host.Server.DataFolder, "CMPPULL"), "corrupt.zip", Sub(file) IO.File.WriteAllText(file, "not a zip"))
        Dim acError = Path.Combine(host.Folder("CmpPull", "Pull"), "ACError")
        Assert.True(Server.WaitFor(Function() File.Exists(Path.Combine(acError, "empty.zip")) AndAlso File.Exists(Path.Combine(acError, "corrupt.zip")), 60))

        ' A valid zip published afterwards must still be extracted, showing the shuttle carries on
        ' after both failures.
        Publish("after.zip", {"after.txt"})
        Assert.True(Server.WaitFor(Function() File.Exists(Path.Combine(host.Folder("CmpPull", "Pull"), "after.txt")), 60))
    End Sub
End Class

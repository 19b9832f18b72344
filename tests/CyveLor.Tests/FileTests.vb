Imports System.IO
Imports System.IO.Compression
Imports Xunit

Public Class FileTests
    Private Shared Function Touch(folder As String, name As String, Optional text As String = "data") As String
        Dim filePath = Path.Combine(folder, name)
        File.WriteAllText(filePath, text)
        Return filePath
    End Function

    <Fact>
    Public Sub FilesAreCompressedBeforePushAndDecompressedAfterPull()
        Dim folder = NewFolder(), archive = NewFolder()
        Touch(folder, "a.txt")
        Touch(folder, "b.txt")
        Touch(folder, "empty.txt", "")
        Utils.InitializeLogger("AtlasConnect", "test")
        Utils.CompressBeforePush(folder, archive, "*.*", "\.txt$", ".hl7", 10, ".creating", "1", 1000, "S1", 0, IsServiceMode:=False, loopWaitTime:=1)

        Dim zip = Assert.Single(Directory.GetFiles(folder))
        Assert.Matches("Queued_\d{8}_\d{9}\.zip$", zip)
        Using archiveFile = ZipFile.OpenRead(zip)
            Assert.Equal({"a.hl7", "b.hl7"}, archiveFile.Entries.Select(Function(e) e.FullName).OrderBy(Function(n) n).ToArray())
        End Using
        ' A file that stays empty is archived locally instead of being zipped.
        Assert.True(File.Exists(Path.Combine(archive, "empty.txt")))

        Utils.DecompressAfterPull(folder, "\.hl7$", ".dat", "S1", "proc")
        Assert.Equal({"a.dat", "b.dat"}, Directory.GetFileSystemEntries(folder).Select(Function(f) Path.GetFileName(f)).OrderBy(Function(n) n).ToArray())
    End Sub

    <Fact>
    Public Sub AnEmptyPulledArchiveGoesToTheErrorFolder()
        Dim folder = NewFolder()
        Using ZipFile.Open(Path.Combine(folder, "empty.zip"), ZipArchiveMode.Create)
        End Using
        Utils.DecompressAfterPull(folder, "", "", "S1", "proc")
        Assert.True(File.Exists(Path.Combine(folder, "ACError", "empty.zip")))
        Assert.False(Directory.Exists(Path.Combine(folder, "temp")))
    End Sub

    <Fact>
    Public Sub ArchiveModesMoveDeleteOrDateTheFile()
        Dim folder = NewFolder(), archive = NewFolder()
        Utils.ArchiveFile("S1", "AtlasConnect", Path.Combine(archive, "sub", "one.txt"), Touch(folder, "one.txt"), "1")
        Assert.True(File.Exists(Path.Combine(archive, "sub", "one.txt")))

        Dim deleted = Touch(folder, "two.txt")
        Utils.ArchiveFile("S1", "AtlasConnect", Path.Combine(archive, "two.txt"), deleted, "2")
        Assert.False(File.Exists(deleted))

        Dim kept = Touch(folder, "six.txt")
        Utils.ArchiveFile("S1", "AtlasConnect", Path.Combine(archive, "six.txt"), kept, "6")
        Assert.True(File.Exists(kept))

        Utils.ArchiveFile("S1", "AtlasConnect", archive & "\three.txt", Touch(folder, "three.txt"), "0")
        Assert.True(File.Exists(Path.Combine(archive, Date.Today.ToString("yyyyMMdd"), "three.txt")))
    End Sub

    <Fact>
    Public Sub FilesAreListedWithoutExcludedExtensions()
        Dim folder = NewFolder()
        Dim older = Touch(folder, "b.txt")
        File.SetLastWriteTime(older, Date.Now.AddHours(-1))
        Touch(folder, "a.txt")
        Touch(folder, "c.tmp")
        Dim creating = Touch(folder, "d.creating")

        Assert.Equal({"a.txt", "b.txt", "c.tmp"}, Utils.GetFile(folder, "*.*").Select(Function(f) Path.GetFileName(f)))
        Assert.Equal({"b.txt", "a.txt"}, Utils.GetFileWithExcludeList(folder, "*.*", {".tmp", ".creating"}, True).Select(Function(f) Path.GetFileName(f)))
        Assert.Equal({"a.txt"}, Utils.GetFileWithExcludeList(folder, "*.*", {".tmp", ".creating"}, False, 1).Select(Function(f) Path.GetFileName(f)))
        Assert.Equal({creating}, Utils.GetCreatingFile(folder, ".creating"))
    End Sub

    <Fact>
    Public Sub FilesAreRenamedAndMovedOverAnExistingOne()
        Assert.Equal("a.hl7", Utils.RenameFileEx("a.txt", "\.txt$", ".hl7"))
        Assert.Equal("a.dat", Utils.RenameFileEx("a.dat", "\.txt$", ".hl7"))

        Dim folder = NewFolder()
        Dim target = Path.Combine(folder, "new", "a.txt")
        Utils.MoveFileToDirectory(Touch(folder, "a.txt", "first"), target, New TraceSource("test"))
        Utils.MoveFileToDirectory(Touch(folder, "a.txt", "second"), target, New TraceSource("test"))
        Assert.Equal("second", File.ReadAllText(target))
    End Sub
End Class

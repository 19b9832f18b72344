Imports System.IO
Imports System.IO.Compression
Imports Xunit

Public Class FileTests
    ''' <summary>
    ''' Writes text, "data" by default, and returns the file's full path.
    ''' </summary>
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
        ' .txt names become .hl7 through \.txt$ and .hl7, with up to 10 files in one batch.
        Utils.CompressBeforePush(folder, archive, "*.*", "\.txt$", ".hl7", 10, ".creating", "1", 1000, "S1", 0, IsServiceMode:=False, loopWaitTime:=1)

        ' The zip is all that remains in the folder: the two text files went into it and the empty
        ' one went to the archive.
        Dim zip = Assert.Single(Directory.GetFiles(folder))
        Assert.Matches("Queued_\d{8}_\d{9}\.zip$", zip)
        Using archiveFile = ZipFile.OpenRead(zip)
            Assert.Equal({"a.hl7", "b.hl7"}, archiveFile.Entries.Select(Function(e) e.FullName).OrderBy(Function(n) n).ToArray())
        End Using
        ' A file that stays empty is archived locally instead of being zipped.
        Assert.True(File.Exists(Path.Combine(archive, "empty.txt")))

        ' Unpacks the zip, renaming its .hl7 entries to .dat, and removes the zip.
        Utils.DecompressAfterPull(folder, "\.hl7$", ".dat", "S1", "proc")
        Assert.Equal({"a.dat", "b.dat"}, Directory.GetFileSystemEntries(folder).Select(Function(f) Path.GetFileName(f)).OrderBy(Function(n) n).ToArray())
    End Sub

    ''' <summary>
    ''' The ServiceController stand-in finds the client service "AtlasConnect" by its program in
    ''' this folder: with no lock file it reads Stopped, with a lock file and its ".stopping" naming
    ''' a live process (this one) StopPending. With no names, all three are removed.
    ''' </summary>
    Private Shared Sub SetClientService(ParamArray files As String())
        For Each name In {"AtlasConnectService.exe", "AtlasConnectService.lock", "AtlasConnectService.lock.stopping"}
            ' Each named file is written with this process's id, so it names a live process; every
            ' other one is deleted.
            If files.Contains(name) Then File.WriteAllText(Path.Combine(BaseDirectory, name), Process.GetCurrentProcess().Id.ToString()) Else File.Delete(Path.Combine(BaseDirectory, name))
        Next
    End Sub

    <Fact>
    Public Sub AStoppedClientServiceEndsTheBatchAndTheFilesNotZippedStay()
        Dim folder = NewFolder()
        For Each name In {"a.txt", "b.txt", "c.txt"}
            Touch(folder, name)
        Next
        WriteServiceConfig(Encrypted("ID-1"))
        ' Only the program file is present, so the client service reads Stopped.
        SetClientService("AtlasConnectService.exe")
        Try
            ' A stopped client service ends the batch after its first file.
            Utils.CompressBeforePush(folder, NewFolder(), "*.*", "", "", 10, ".creating", "1", 1000, "S1", 0, loopWaitTime:=0)
        Finally
            ' Restored in Finally so later tests see no client service.
            SetClientService()
        End Try
        Using archiveFile = ZipFile.OpenRead(Directory.GetFiles(folder, "Queued_*.zip").Single())
            Assert.Equal({"a.txt"}, archiveFile.Entries.Select(Function(e) e.FullName).ToArray())
        End Using
        Assert.True(File.Exists(Path.Combine(folder, "b.txt")) And File.Exists(Path.Combine(folder, "c.txt")))
    End Sub

    <Fact>
    Public Sub MessagesAreZippedWithTheirAttachmentsFromTheAttachmentFolderOnly()
        Dim folder = NewFolder(), attachments = Path.Combine(NewFolder(), "att")
        Directory.CreateDirectory(attachments)
        Touch(attachments, "a.pdf")
        Touch(attachments, "b.pdf")
        ' outside.pdf lies in the attachment folder's parent, where m1's ..\outside.pdf reference
        ' leads.
        Dim outside = Touch(Path.GetDirectoryName(attachments), "outside.pdf")
        ' m1 names two attachments in its last field, split by ^: a.pdf and ..\outside.pdf.
        Touch(folder, "m1.hl7", "MSH|^~\&|a|b|c|d|e|f|g|h|i|j|k|a.pdf^..\outside.pdf")
        Touch(folder, "m2.hl7", "MSH|^~\&|a|b|c|d|e|f|g|h|i|j|k|b.pdf")
        WriteServiceConfig(Encrypted("ID-1"))
        ' The client service is stopping, so the batch ends after the first message.
        SetClientService("AtlasConnectService.exe", "AtlasConnectService.lock", "AtlasConnectService.lock.stopping")
        Try
            Utils.CompressArchiveWithAttachment(folder, attachments, "*.hl7", 2, ".creating")
        Finally
            SetClientService()
        End Try
        Dim zip = Directory.GetFiles(folder, "Archive_*.zip").Single()
        Using archiveFile = ZipFile.OpenRead(zip)
            ' Only a.pdf joined m1; ..\outside.pdf was not taken because it lies outside the
            ' attachment folder.
            Assert.Equal({"a.pdf", "m1.hl7"}, archiveFile.Entries.Select(Function(e) e.FullName).OrderBy(Function(n) n).ToArray())
        End Using
        ' OrderBy on EndsWith(".hl7") sorts False before True, so the zip comes first and m2.hl7
        ' second.
        Assert.Equal({zip, Path.Combine(folder, "m2.hl7")}, Directory.GetFiles(folder).OrderBy(Function(f) f.EndsWith(".hl7")))
        ' a.pdf left the attachment folder with its message; b.pdf stays for m2, which was not
        ' zipped.
        Assert.Equal({Path.Combine(attachments, "b.pdf")}, Directory.GetFiles(attachments))
        Assert.True(File.Exists(outside))

        ' A new archive gets the file also when no attachments are given.
        Dim zipFolder = NewFolder()
        ' Nothing as attachments still gives an archive holding the message alone.
        Utils.SendWithAttachmentToZip(Touch(folder, "m3.hl7"), Nothing, Path.Combine(zipFolder, "20240101.zip"), 10)
        ' The zip name asked for gains _1 before its extension.
        Using archiveFile = ZipFile.OpenRead(Path.Combine(zipFolder, "20240101_1.zip"))
            Assert.Equal({"m3.hl7"}, archiveFile.Entries.Select(Function(e) e.FullName).ToArray())
        End Using
    End Sub

    <Fact>
    Public Sub APulledArchiveIsExtractedWithoutRenameAndAnEmptyOneGoesToTheErrorFolder()
        Dim folder = NewFolder()
        Using ZipFile.Open(Path.Combine(folder, "empty.zip"), ZipArchiveMode.Create)
        End Using
        Using archiveFile = ZipFile.Open(Path.Combine(folder, "data.zip"), ZipArchiveMode.Create)
            ZipFileExtensions.CreateEntryFromFile(archiveFile, Touch(NewFolder(), "x.txt"), "x.txt")
        End Using
        ' Empty match and rename expressions keep entry names as they are.
        Utils.DecompressAfterPull(folder, "", "", "S1", "proc")
        ' An archive with no entries is moved into an ACError subfolder of the pull folder.
        Assert.True(File.Exists(Path.Combine(folder, "ACError", "empty.zip")))
        Assert.Equal("data", File.ReadAllText(Path.Combine(folder, "x.txt")))
        ' No temp folder remains in the pull folder afterwards.
        Assert.False(Directory.Exists(Path.Combine(folder, "temp")))
    End Sub

    <Fact>
    Public Sub ArchiveModesMoveDeleteOrDateTheFile()
        Dim folder = NewFolder(), archive = NewFolder()
        ' Mode "1" moves the file, creating the missing sub folder of the target.
        Utils.ArchiveFile("S1", "AtlasConnect", Path.Combine(archive, "sub", "one.txt"), Touch(folder, "one.txt"), "1")
        Assert.True(File.Exists(Path.Combine(archive, "sub", "one.txt")))

        Dim deleted = Touch(folder, "two.txt")
        Utils.ArchiveFile("S1", "AtlasConnect", Path.Combine(archive, "two.txt"), deleted, "2")
        ' Mode "2" deletes the source.
        Assert.False(File.Exists(deleted))

        Dim kept = Touch(folder, "six.txt")
        Utils.ArchiveFile("S1", "AtlasConnect", Path.Combine(archive, "six.txt"), kept, "6")
        ' Mode "6" leaves the source in place.
        Assert.True(File.Exists(kept))

        Utils.ArchiveFile("S1", "AtlasConnect", archive & "\three.txt", Touch(folder, "three.txt"), "0")
        ' Mode "0" files it under a folder named for today as yyyyMMdd inside the archive folder,
        ' even though the target was joined with a backslash.
        Assert.True(File.Exists(Path.Combine(archive, Date.Today.ToString("yyyyMMdd"), "three.txt")))

        ' A move that fails to the last try throws, and leaves the archive lock free for a writer.
        Assert.ThrowsAny(Of IOException)(Sub() Utils.ArchiveFile("S1", "AtlasConnect", Path.Combine(archive, "gone.txt"), Path.Combine(folder, "gone.txt"), "1", 1000, 0, 0))
        Task.Run(Sub()
                     ' Taken on another thread, so a lock still held by the test thread would make
                     ' it time out after 1000 ms; Wait rethrows any failure as AggregateException.
                     Utils.SystemWideLock.AcquireWriterLock(1000)
                     Utils.SystemWideLock.ReleaseWriterLock()
                 End Sub).Wait()
    End Sub

    <Fact>
    Public Sub FilesAreListedWithoutExcludedExtensions()
        Dim folder = NewFolder()
        Dim older = Touch(folder, "b.txt")
        ' b.txt is made an hour older than a.txt.
        File.SetLastWriteTime(older, Date.Now.AddHours(-1))
        Touch(folder, "a.txt")
        Touch(folder, "c.tmp")
        Dim creating = Touch(folder, "d.creating")

        ' d.creating is left out even without an exclude list, and the test expects the names in
        ' this order.
        Assert.Equal({"a.txt", "b.txt", "c.tmp"}, Utils.GetFile(folder, "*.*").Select(Function(f) Path.GetFileName(f)))
        ' True lists the oldest first, b.txt then a.txt, with .tmp and .creating excluded.
        Assert.Equal({"b.txt", "a.txt"}, Utils.GetFileWithExcludeList(folder, "*.*", {".tmp", ".creating"}, True).Select(Function(f) Path.GetFileName(f)))
        ' False with a limit of 1 returns only a.txt, the newer file.
        Assert.Equal({"a.txt"}, Utils.GetFileWithExcludeList(folder, "*.*", {".tmp", ".creating"}, False, 1).Select(Function(f) Path.GetFileName(f)))
        ' Returns full paths, not bare names.
        Assert.Equal({creating}, Utils.GetCreatingFile(folder, ".creating"))
    End Sub

    <Fact>
    Public Sub FilesAreRenamedAndMovedOverAnExistingOne()
        ' A regex replace on the name; a name the pattern misses comes back unchanged.
        Assert.Equal("a.hl7", Utils.RenameFileEx("a.txt", "\.txt$", ".hl7"))
        Assert.Equal("a.dat", Utils.RenameFileEx("a.dat", "\.txt$", ".hl7"))

        Dim folder = NewFolder()
        Dim target = Path.Combine(folder, "new", "a.txt")
        ' The first move creates the missing "new" folder.
        Utils.MoveFileToDirectory(Touch(folder, "a.txt", "first"), target, New TraceSource("test"))
        Utils.MoveFileToDirectory(Touch(folder, "a.txt", "second"), target, New TraceSource("test"))
        ' The second move replaces the file already at the target.
        Assert.Equal("second", File.ReadAllText(target))
    End Sub
End Class

Imports System.IO
Imports System.IO.Compression
Imports AtlasConnectEncryption
Imports Xunit

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' ZalveTor.exe's command line, run through its Main against the server stand-in.
''' </summary>
Public Class CommandLineTests
    Implements IClassFixture(Of ServerFixture)

    ''' <summary>
    ''' xUnit builds the fixture once for the class, so every test here talks to one running server
    ''' and shares its data folder.
    ''' </summary>
    Private ReadOnly server As Server

    Public Sub New(fixture As ServerFixture)
        server = fixture.Server
    End Sub

    ''' <summary>
    ''' Console.Out is swapped for a StringWriter so that everything Main prints can be searched.
    ''' Finally puts the previous writer back even when Main throws. Console.Out is process-wide, so
    ''' this capture depends on the assembly's disabled test parallelization.
    ''' </summary>
    Private Function Run(ParamArray args As String()) As String
        Dim output As New StringWriter
        Dim console As TextWriter = System.Console.Out
        System.Console.SetOut(output)
        Try
            Program.Main(args)
        Finally
            System.Console.SetOut(console)
        End Try
        Return output.ToString()
    End Function

    Private Function Transfer(mode As String, ParamArray more As String()) As String
        ' The mode, the server URL and the acuser/acpass credentials are put first, so each call
        ' only adds the parameters its mode needs.
        Return Run({"/MODE", mode, "/URL", server.Url, "/USERID", "acuser", "/USERPWD", "acpass"}.Concat(more).ToArray())
    End Function

    Private Function Stored(name As String) As String
        ' Files sent to acuser, or waiting for acuser, are looked up directly under ACUSER in the
        ' server's data folder, with no INBOX or OUTBOX level.
        Return Path.Combine(server.DataFolder, "ACUSER", name)
    End Function

    <Fact>
    Public Sub FilesArePushedListedAndPulled()
        Dim folder = Server.NewFolder(), pulled = Server.NewFolder()
        File.WriteAllText(Path.Combine(folder, "one.txt"), "one")
        ' With ARCHIVEMODE 1 the pushed file must end up in an Archive subfolder beside it, which
        ' the next assert checks.
        Assert.Contains("Total Files Pushed: 1", Transfer("PUSH", "/FILEPATH", Path.Combine(folder, "one.txt"), "/REMOTEFOLDER", "\ACUSER\INBOX", "/ARCHIVEMODE", "1"))
        Assert.True(File.Exists(Path.Combine(folder, "Archive", "one.txt")))

        Assert.Contains("one.txt", Transfer("LIST", "/FILEEXT", "*.txt"))

        ' The pull's own parameters come before /MODE, which the usage text allows.
        Assert.Contains("Total Files Pulled: 1", Run("/LOCALDIR", pulled, "/REMOTEFOLDER", "\ACUSER\OUTBOX", "/REMOTEFILENAME", "one.txt", "/MODE", "PULL", "/URL", server.Url, "/USERID", "acuser", "/USERPWD", "acpass"))
        Assert.Equal("one", File.ReadAllText(Path.Combine(pulled, "one.txt")))
        ' The pulled file is gone from the server's store afterwards, so a pull takes the file
        ' away rather than copying it.
        Assert.False(File.Exists(Stored("one.txt")))
    End Sub

    <Fact>
    Public Sub AFolderIsCompressedBeforePushAndDecompressedAfterPull()
        Dim folder = Server.NewFolder(), pulled = Server.NewFolder()
        File.WriteAllText(Path.Combine(folder, "a.txt"), "a")
        File.WriteAllText(Path.Combine(folder, "b.txt"), "b")
        File.WriteAllText(Path.Combine(folder, "c.dat"), "c")
        ' Only the two .txt files match the search pattern, so the queued zip holds just those,
        ' and c.dat stays in the folder untouched.
        Transfer("PUSH", "/FILEPATH", folder, "/SEARCHPATTERN", "*.txt", "/COMPRESS", "1", "/REMOTEFOLDER", "\ACUSER\INBOX")
        ' Assert.Single returns the one match and fails if the push queued no zip or more than
        ' one.
        Dim zip = Assert.Single(Directory.GetFiles(Path.Combine(server.DataFolder, "ACUSER"), "Queued_*.zip"))
        Using archive = ZipFile.OpenRead(zip)
            Assert.Equal({"a.txt", "b.txt"}, archive.Entries.Select(Function(e) e.Name).OrderBy(Function(n) n).ToArray())
        End Using
        Assert.True(File.Exists(Path.Combine(folder, "c.dat")))

        ' The zip is unpacked into the local folder, and the exact-array assert below means the
        ' zip itself must not remain beside a.txt and b.txt.
        Transfer("PULL", "/LOCALDIR", pulled, "/REMOTEFOLDER", "\ACUSER\OUTBOX", "/SEARCHPATTERN", "*.zip", "/DECOMPRESS", "1")
        Assert.Equal({"a.txt", "b.txt"}, Directory.GetFiles(pulled).Select(Function(f) Path.GetFileName(f)).OrderBy(Function(n) n).ToArray())
    End Sub

    <Fact>
    Public Sub AConfiguredShuttleIsTested()
        Dim push = Server.NewFolder(), pull = Server.NewFolder()
        File.WriteAllText(Path.Combine(push, "shuttled.txt"), "s")
        ' The values are flat pairs, a key at each even index and its value at the next one. Only
        ' the password is stored encrypted.
        Dim values = {"URL", server.Url, "USER_NAME", "acuser", "USER_PASSWORD", Encryption.Encrypt("acpass"), "FILE_CHUNK_SIZE", "1000", "PUSH_FILES", "True",
                      "PUSH_DIRECTORY", push, "PUSH_SEARCH_PATTERN", "*.*", "ARCHIVE_MODE", "2", "ARCHIVE_DIRECTORY", push & "\Archive", "PULL_FILES", "True", "PULL_DIRECTORY", pull, "PULL_SEARCH_PATTERN", "*.*", "PULL_TEMP_EXT", ".creating", "PULL_MATCH_EXPR", "^([\w-]+)(\.)(\w+)", "PULL_FILE_EXPR", "$1$2$3"}
        ' There are 30 entries, so values.Length \ 2 is 15, and pair i takes values(2 * i) as its
        ' key and values(2 * i + 1) as its value.
        Dim adds = String.Concat(Enumerable.Range(0, values.Length \ 2).Select(Function(i) "<add key=""" & values(2 * i) & """ value=""" & values(2 * i + 1) & """ />"))
        Dim config = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "atlasconnectservice.exe.config")
        ' This replaces the fixture's config with one that names S1 as the only shuttle and holds
        ' its section.
        File.WriteAllText(config, "<configuration><appSettings><add key=""SHUTTLES"" value=""S1"" /><add key=""SHUTTLE_INSTALL_ID"" value=""" & Encryption.Encrypt("ID-1") & """ /></appSettings><S1>" & adds & "</S1></configuration>")

        Assert.Contains("Shuttle S1 executed successfully.", Run("/MODE", "TESTSHUTTLE", "/SHUTTLE", "S1"))
        Assert.Equal("s", File.ReadAllText(Path.Combine(pull, "shuttled.txt")))
        ' GetFiles lists files only, so the Archive subfolder that ARCHIVE_MODE 2 may use does not
        ' count. The pushed file has to be gone from the folder's top level.
        Assert.Empty(Directory.GetFiles(push))

        ' A failing shuttle reports the server's own message.
        File.WriteAllText(config, File.ReadAllText(config).Replace(Encryption.Encrypt("acpass"), Encryption.Encrypt("wrong")))
        ' The replacement only matches because Encrypt gives the same text for the same input each
        ' time.
        Assert.Contains("Invalid Password for the User", Run("/MODE", "TESTSHUTTLE", "/SHUTTLE", "S1"))
    End Sub

    <Fact>
    Public Sub HelpAndBadArgumentsAreAnsweredWithAMessage()
        ' Each call checks a different answer: help text, a trailing /URL with no value, a pull
        ' without its folders, a push to another user's folder, an unknown mode and a wrong
        ' password.
        Assert.Contains("/MODE – Mode of execution of the command", Run("/?"))
        Assert.Contains("Error in parsing parameters and values", Run("/MODE", "LIST", "/URL"))
        Assert.Contains("One or more required parameters are missing", Run("/MODE", "PULL", "/URL", server.Url))
        Assert.Contains("does not have access to ""\ACOTHER\INBOX""", Transfer("PUSH", "/FILEPATH", "x.txt", "/REMOTEFOLDER", "\ACOTHER\INBOX"))
        Assert.Contains("Invalid mode selected.", Run("/MODE", "FOO"))
        Assert.Contains("Invalid Password for the User", Run("/MODE", "LIST", "/URL", server.Url, "/USERID", "acuser", "/USERPWD", "wrong"))
    End Sub
End Class

Public NotInheritable Class ServerFixture
    Implements IDisposable

    Public ReadOnly Server As New Server("4.1.0.0")

    ''' <summary>The client programs read the service's config beside them.</summary>
    Public Sub New()
        ' An empty SHUTTLES value means no shuttle is configured; tests that need a shuttle
        ' overwrite this file.
        File.WriteAllText(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "atlasconnectservice.exe.config"),
            "<configuration><appSettings><add key=""SHUTTLES"" value="""" /><add key=""SHUTTLE_INSTALL_ID"" value=""" & Encryption.Encrypt("ID-1") & """ /></appSettings></configuration>")
    End Sub

    ''' <summary>
    ''' Disposal stops the shared server only after every test in the class has run.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        Server.Dispose()
    End Sub
End Class

Imports System.IO
Imports System.ServiceProcess
Imports AtlasConnectEncryption
Imports CyveLor

''' <summary>
''' The AtlasConnect service as a client machine runs it: its program and config in this test's
''' folder, started through the Service Control Manager stand-in (mono-service) against a server
''' stand-in. Shuttles: Plain (push and pull), Zipped (compress before push, decompress after
''' pull), Xds (IHE push and pull), PullOnly (no push interval), Offline (compress before push, no
''' server at its URL), BadPassword and NoFolder (both fail to run).
''' </summary>
Public NotInheritable Class ServiceHost
    Implements IDisposable

    ''' <summary>
    ''' The name every test passes to ServiceController and to the Utils service calls.
    ''' </summary>
    Public Const ServiceName As String = "AtlasConnectTest"
    Public ReadOnly Server As New Server("4.1.0.0")
    ''' <summary>
    ''' Every shuttle keeps its Push, Pull and Archive folders here, as
    ''' Root/&lt;shuttle&gt;/&lt;kind&gt;.
    ''' </summary>
    Public ReadOnly Root As String = Server.NewFolder()
    ''' <summary>
    ''' Read from the service's lock file once it runs; Dispose uses it to wait for, or kill, the
    ''' service process.
    ''' </summary>
    Private ReadOnly serviceProcessId As Integer

    Public Sub New()
        ' Each shuttle starts from the defaults in Shuttle and its pairs override them; Plain, for
        ' one, turns report.txt into report.hl7 on push through \.txt$ and .hl7, which
        ' ServiceTests expects in Plain's Pull folder.
        Dim shuttles As New Dictionary(Of String, Dictionary(Of String, String)) From {
            {"Plain", Shuttle("acuser", "acpass", "Plain", {"ARCHIVE_MODE", "3", "THRESHOLD_LIMIT_TO_ARCHIVE", "1", "PUSH_MATCH_EXPR", "\.txt$", "PUSH_FILE_EXPR", ".hl7"})},
            {"Zipped", Shuttle("acpower", "acpower1", "Zipped", {"REMOTE_PUSH_FOLDER", "ZIPPED", "REMOTE_PULL_FOLDER", "ZIPPED", "COMPRESS_BEFORE_PUSH", "True", "MAX_FILES_TO_COMPRESS", "10", "DECOMPRESS_AFTER_PULL", "True", "PULL_SEARCH_PATTERN", "*.zip"})},
            {"Xds", Shuttle("acpower", "acpower1", "Xds", {"REMOTE_PUSH_FOLDER", "XDS", "REMOTE_PULL_FOLDER", "XDS", "ENABLE_XDS_PUSH", "True", "ENABLE_XDS_PULL", "True",
                "PROVIDE_AND_REGISTER_DOCUMENTSET", XdsUrl, "REGISTRY_STORED_QUERY", XdsUrl, "RETRIEVE_DOCUMENTSET", XdsUrl})},
            {"BadPassword", Shuttle("acuser", "wrong", "BadPassword", {})},
            {"PullOnly", Shuttle("acpower", "acpower1", "PullOnly", {"PUSH_FILES", "False", "PUSH_PROCESS_INTERVAL", "0", "REMOTE_PULL_FOLDER", "PULLONLY"})},
            {"Offline", Shuttle("acother", "acother1", "Offline", {"URL", "http://127.0.0.1:1/FileTransfer.asmx", "COMPRESS_BEFORE_PUSH", "True", "MAX_FILES_TO_COMPRESS", "10", "PULL_FILES", "False"})},
            {"NoFolder", Shuttle("acother", "acother1", "NoFolder", {"PUSH_DIRECTORY", Path.Combine(Root, "missing")})}}
        ' Only values go through SecurityElement.Escape, so an ampersand in a URL or an angle
        ' bracket still gives valid XML; keys are written as they are.
        Dim adds = Function(values As IEnumerable(Of KeyValuePair(Of String, String))) String.Concat(values.Select(Function(v) "<add key=""" & v.Key & """ value=""" & Security.SecurityElement.Escape(v.Value) & """ />"))
        ' SHUTTLES lists the shuttle section names joined by commas, such as "Plain,Zipped,...";
        ' the install id is stored encrypted.
        Dim appSettings As New Dictionary(Of String, String) From {
            {"SHUTTLES", String.Join(",", shuttles.Keys)}, {"AtlasServiceKey", "Test"}, {"SHUTTLE_INSTALL_ID", Encryption.Encrypt("INSTALL-7")},
            {"LOOP_WAIT_TIME", "1"}, {"Activate_IHE_ITI", "True"}, {"NO_PROXY", "True"}, {"DEFAULT_PROXY", "False"}, {"MANUAL_PROXY", "False"}}
        ' Written beside the test assembly before the service starts; each shuttle gets a
        ' NameValueSectionHandler section declaration and an element of the same name holding its
        ' add entries.
        File.WriteAllText(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "atlasconnectservice.exe.config"),
            "<?xml version=""1.0"" encoding=""utf-8""?><configuration><configSections>" &
            String.Concat(shuttles.Keys.Select(Function(s) "<section name=""" & s & """ type=""System.Configuration.NameValueSectionHandler"" />")) &
            "</configSections><appSettings>" & adds(appSettings) & "</appSettings>" &
            String.Concat(shuttles.Select(Function(s) "<" & s.Key & ">" & adds(s.Value) & "</" & s.Key & ">")) & "</configuration>")

        ' Puts waiting.dat in the server's ACUSER folder so that Plain, which logs in as acuser,
        ' has a file to pull.
        Directory.CreateDirectory(Path.Combine(Server.DataFolder, "ACUSER"))
        File.WriteAllText(Path.Combine(Server.DataFolder, "ACUSER", "waiting.dat"), "from the server")
        Dim log = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Logs", "AtlasConnect.log")
        ' Counts the log lines naming NoFolder's missing folder; a log left by an earlier start
        ' may already hold some, so the wait below needs the count to grow past before.
        Dim noFolderStarts = Function() If(File.Exists(log), File.ReadLines(log).Count(Function(l) l.Contains("does not exist for Shuttle: NoFolder")), 0)
        Dim before = noFolderStarts()
        Utils.ManageWindowsService(ServiceName, ServiceControllerStatus.Running)
        Utils.WaitForWindowsService(ServiceName, ServiceControllerStatus.Running)
        ' mono-service takes signals once OnStart has started every shuttle; NoFolder, the last, logs its missing folder.
        If Not Server.WaitFor(Function() noFolderStarts() > before, 60) Then Throw New TimeoutException("The service did not start its shuttles.")
        ' The lock file holds the service's process id as text; Trim drops any trailing newline.
        serviceProcessId = CInt(File.ReadAllText(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "AtlasConnectService.lock")).Trim())
    End Sub

    Public ReadOnly Property XdsUrl As String
        Get
            Return Server.Url.Replace("FileTransfer.asmx", "Xds.ashx")
        End Get
    End Property

    ''' <summary>Drops a file into a shuttle's push folder whole, as a client application would.</summary>
    Public Function Drop(shuttleName As String, name As String, text As String) As String
        ' Written under Root first and then moved, so the service never lists a partly written
        ' file; Push lies under Root, so the move stays on one volume.
        Dim written = Path.Combine(Root, name)
        File.WriteAllText(written, text)
        Dim dropped = Path.Combine(Folder(shuttleName, "Push"), name)
        File.Move(written, dropped)
        Return dropped
    End Function

    Public Function Folder(shuttleName As String, kind As String) As String
        ' Only builds the path; Shuttle creates the folders.
        Return Path.Combine(Root, shuttleName, kind)
    End Function

    Private Function Shuttle(user As String, password As String, name As String, extra As String()) As Dictionary(Of String, String)
        Dim values As New Dictionary(Of String, String) From {
            {"URL", Server.Url}, {"USER_NAME", user}, {"USER_PASSWORD", password}, {"SITE_ID", "Site1"}, {"FILE_CHUNK_SIZE", "8"},
            {"PUSH_FILES", "True"}, {"PUSH_DIRECTORY", Folder(name, "Push")}, {"PUSH_SEARCH_PATTERN", "*.*"}, {"PUSH_PROCESS_INTERVAL", "1"}, {"PUSH_HOLD_DOWN_LOOP", "1"},
            {"PUSH_MATCH_EXPR", "^([\w-]+)(\.)(\w+)"}, {"PUSH_FILE_EXPR", "$1$2$3"}, {"ARCHIVE_MODE", "0"}, {"ARCHIVE_DIRECTORY", Folder(name, "Archive")},
            {"PULL_FILES", "True"}, {"PULL_DIRECTORY", Folder(name, "Pull")}, {"PULL_SEARCH_PATTERN", "*.*"}, {"PULL_PROCESS_INTERVAL", "1"}, {"PULL_HOLD_DOWN_LOOP", "1"},
            {"PULL_MATCH_EXPR", "^([\w-]+)(\.)(\w+)"}, {"PULL_FILE_EXPR", "$1$2$3"}, {"PULL_TEMP_EXT", ".creating"}}
        ' extra is a flat list of key, value pairs read two at a time; an empty list, as for
        ' BadPassword, keeps every default.
        For i As Integer = 0 To extra.Length - 1 Step 2
            values(extra(i)) = extra(i + 1)
        Next
        Directory.CreateDirectory(values("PULL_DIRECTORY"))
        ' Skipped for NoFolder, whose PUSH_DIRECTORY points at Root/missing, so that folder stays
        ' absent and the service logs it.
        If name <> "NoFolder" Then Directory.CreateDirectory(values("PUSH_DIRECTORY"))
        Return values
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        Try
            Utils.ManageWindowsService(ServiceName, ServiceControllerStatus.Stopped)
            Utils.WaitForWindowsService(ServiceName, ServiceControllerStatus.Stopped)
            ' mono-service removes its lock file at once; its process is given a while to end.
            If Not Server.WaitFor(Function() Not Directory.Exists("/proc/" & serviceProcessId), 15) Then Process.GetProcessById(serviceProcessId).Kill()
        Finally
            ' Runs even when stopping the service throws, so the server is still killed.
            Server.Dispose()
        End Try
    End Sub
End Class

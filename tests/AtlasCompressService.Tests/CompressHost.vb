Imports System.IO
Imports System.ServiceProcess
Imports AtlasConnectEncryption
Imports CyveLor

''' <summary>
''' The compress service beside the AtlasConnect service, as on a client machine: both programs and
''' their config in this test's folder, started through the Service Control Manager stand-in
''' (mono-service) against a server stand-in. Shuttles: CmpPush (compress before push, two files a
''' zip, .txt entries renamed .hl7) and CmpPull (decompress after pull).
''' </summary>
Public NotInheritable Class CompressHost
    Implements IDisposable

    Public Const Key As String = "CmpTest"
    Public Const ClientName As String = "AtlasConnect" & Key
    Public Const CompressName As String = "AtlasCompressService" & Key
    Public ReadOnly Server As New Server("4.1.0.0")
    ''' <summary>
    ''' Every shuttle's Push, Pull and Archive folder and every Drop staging file lives under this
    ''' folder.
    ''' </summary>
    Public ReadOnly Root As String = Server.NewFolder()

    Public Sub New()
        Dim shuttles As New Dictionary(Of String, Dictionary(Of String, String)) From {
            {"CmpPush", Shuttle("CmpPush", {"PUSH_FILES", "True", "COMPRESS_BEFORE_PUSH", "True", "MAX_FILES_TO_COMPRESS", "2", "REMOTE_PUSH_FOLDER", "CMPPUSH", "PUSH_MATCH_EXPR", "\.txt$", "PUSH_FILE_EXPR", ".hl7", "DEBUG_MODE", "True"})},
            {"CmpPull", Shuttle("CmpPull", {"PULL_FILES", "True", "DECOMPRESS_AFTER_PULL", "True", "REMOTE_PULL_FOLDER", "CMPPULL", "PULL_SEARCH_PATTERN", "*.zip"})}}
        ' Builds <add> elements. SecurityElement.Escape keeps values such as the encrypted install
        ' id valid inside XML attributes.
        Dim adds = Function(values As IEnumerable(Of KeyValuePair(Of String, String))) String.Concat(values.Select(Function(v) "<add key=""" & v.Key & """ value=""" & Security.SecurityElement.Escape(v.Value) & """ />"))
        ' SHUTTLES joins the shuttle names with commas. Each name also gets a
        ' NameValueSectionHandler entry in configSections and its own element of adds.
        Dim appSettings As New Dictionary(Of String, String) From {
            {"SHUTTLES", String.Join(",", shuttles.Keys)}, {"AtlasServiceKey", Key}, {"SHUTTLE_INSTALL_ID", Encryption.Encrypt("INSTALL-8")}, {"LOOP_WAIT_TIME", "1"}, {"NO_PROXY", "True"}, {"DEFAULT_PROXY", "False"}, {"MANUAL_PROXY", "False"}}
        Dim config = "<?xml version=""1.0"" encoding=""utf-8""?><configuration><configSections>" &
            String.Concat(shuttles.Keys.Select(Function(s) "<section name=""" & s & """ type=""System.Configuration.NameValueSectionHandler"" />")) &
            "</configSections><appSettings>" & adds(appSettings) & "</appSettings>" &
            String.Concat(shuttles.Select(Function(s) "<" & s.Key & ">" & adds(s.Value) & "</" & s.Key & ">")) & "</configuration>"
        File.WriteAllText(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "atlasconnectservice.exe.config"), config)
        ' Clearing old logs lets CompressLog's counts (1, then 2) cover only this run.
        If Directory.Exists(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Logs")) Then Directory.Delete(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Logs"), True)
        For Each name In {ClientName, CompressName}
            Utils.ManageWindowsService(name, ServiceControllerStatus.Running)
            Utils.WaitForWindowsService(name, ServiceControllerStatus.Running)
        Next
    End Sub

    ''' <summary>
    ''' For example, Folder("CmpPush", "Push") gives Root/CmpPush/Push.
    ''' </summary>
    Public Function Folder(shuttleName As String, kind As String) As String
        Return Path.Combine(Root, shuttleName, kind)
    End Function

    ''' <summary>Moves a file written elsewhere whole into folder.</summary>
    Public Function Drop(folder As String, name As String, write As Action(Of String)) As String
        ' The file is written at Root level, outside every watched folder, then moved, so a
        ' service never sees it half-written. File.Move throws if the target name already exists.
        Dim written = Path.Combine(Root, name)
        write(written)
        Directory.CreateDirectory(folder)
        File.Move(written, Path.Combine(folder, name))
        Return Path.Combine(folder, name)
    End Function

    ''' <summary>The compress service's own lines of the shared log.</summary>
    Public Function CompressLog(text As String) As Integer
        Dim log = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Logs", "AtlasConnect.log")
        If Not File.Exists(log) Then Return 0
        ' Only lines carrying the compress service's name between tabs are counted, because both
        ' services share one log.
        Return File.ReadAllLines(log).Count(Function(l) l.Contains(vbTab & CompressName & vbTab) AndAlso l.Contains(text))
    End Function

    ''' <summary>
    ''' extra holds key/value pairs in turn (even index key, odd index value) and overrides the
    ''' defaults. For example, CmpPush replaces PUSH_MATCH_EXPR with "\.txt$". An odd-length array
    ''' throws at extra(i + 1).
    ''' </summary>
    Private Function Shuttle(name As String, extra As String()) As Dictionary(Of String, String)
        Dim values As New Dictionary(Of String, String) From {
            {"URL", Server.Url}, {"USER_NAME", "acpower"}, {"USER_PASSWORD", "acpower1"}, {"SITE_ID", "Site1"}, {"FILE_CHUNK_SIZE", "1048576"},
            {"PUSH_FILES", "False"}, {"PUSH_DIRECTORY", Folder(name, "Push")}, {"PUSH_SEARCH_PATTERN", "*.*"}, {"PUSH_PROCESS_INTERVAL", "2"}, {"PUSH_HOLD_DOWN_LOOP", "1"},
            {"PUSH_MATCH_EXPR", "^([\w-]+)(\.)(\w+)"}, {"PUSH_FILE_EXPR", "$1$2$3"}, {"ARCHIVE_MODE", "0"}, {"ARCHIVE_DIRECTORY", Folder(name, "Archive")},
            {"PULL_FILES", "False"}, {"PULL_DIRECTORY", Folder(name, "Pull")}, {"PULL_SEARCH_PATTERN", "*.*"}, {"PULL_PROCESS_INTERVAL", "2"}, {"PULL_HOLD_DOWN_LOOP", "1"},
            {"PULL_MATCH_EXPR", "^([\w-]+)(\.)(\w+)"}, {"PULL_FILE_EXPR", "$1$2$3"}, {"PULL_TEMP_EXT", ".creating"}}
        For i As Integer = 0 To extra.Length - 1 Step 2
            values(extra(i)) = extra(i + 1)
        Next
        ' Only the push and pull folders are created here; the archive folder is not.
        Directory.CreateDirectory(values("PUSH_DIRECTORY"))
        Directory.CreateDirectory(values("PULL_DIRECTORY"))
        Return values
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        Try
            ' Stops in reverse start order, compress service first. Each id is read before
            ' stopping, because mono-service removes the lock file as the service stops.
            For Each name In {CompressName, ClientName}
                Dim lockFile = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, If(name = ClientName, "AtlasConnectService.lock", "AtlasCompressService.lock"))
                Dim id = If(File.Exists(lockFile), CInt(File.ReadAllText(lockFile).Trim()), 0)
                Utils.ManageWindowsService(name, ServiceControllerStatus.Stopped)
                Utils.WaitForWindowsService(name, ServiceControllerStatus.Stopped)
                ' mono-service removes its lock file at once; its process is given a while to end.
                If id <> 0 AndAlso Not Server.WaitFor(Function() Not Directory.Exists("/proc/" & id), 15) Then Process.GetProcessById(id).Kill()
            Next
        Finally
            Server.Dispose()
        End Try
    End Sub
End Class

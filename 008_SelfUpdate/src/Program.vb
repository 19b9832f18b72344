Imports System.IO.Compression
Imports System.Xml

''' <summary>
''' SelfUpdate.exe, started from the program folder by ACUpdateService (TaskClientUpdate) as
''' SelfUpdate "updateType" "updateFileName" to apply a downloaded update, and by
''' Utils.UpgradeConfig as SelfUpdate "restart" to restart the client's services.
''' </summary>
Module Program
    ''' <summary>
    ''' The folder of SelfUpdate.exe; the update zip, the service config, the backup and the log all
    ''' resolve from it.
    ''' </summary>
    Private ReadOnly applicationPath As String = Path.GetDirectoryName(Reflection.Assembly.GetExecutingAssembly().Location)

    Function Main(ByVal args() As String) As Integer
        ' This list is read before anything is stopped, so only services running at the start are
        ' stopped and later started again; a service that was already stopped stays stopped.
        Dim services As List(Of String) = RunningServices()
        ' A single "restart" argument stops and then starts those services and returns 0, since
        ' ManageServices logs each failure instead of throwing.
        If args.Length = 1 AndAlso args(0) = "restart" Then
            ManageServices(services, ServiceControllerStatus.Stopped)
            ManageServices(services, ServiceControllerStatus.Running)
            Return 0
        End If

        Try
            ' args(0) is only logged; with fewer than two arguments this line throws inside Try,
            ' so the run logs the error and returns 1.
            WriteUpdateLog("SelfUpdate started. Update type: " & args(0) & "; Update file: " & args(1))
            ManageServices(services, ServiceControllerStatus.Stopped)
            WriteUpdateLog("Stopped services: " & String.Join(", ", services))
            ' The backup sits inside the program folder, named ACBackup_ plus the time to the
            ' second; CopyFolder skips ACBackup_ folders so the backup does not copy into itself.
            Dim backupFolder As String = applicationPath & "\ACBackup_" & DateTime.Now.ToString("yyyyMMddHHmmss")
            CopyFolder(applicationPath, backupFolder)
            WriteUpdateLog("Backed up " & applicationPath & " to " & backupFolder)
            Using zip As ZipArchive = ZipFile.OpenRead(applicationPath & "\" & args(1))
                For Each entry As ZipArchiveEntry In zip.Entries
                    ' FullName keeps the entry's folders, so an entry "bin/a.dll" lands at
                    ' applicationPath\bin\a.dll and overwrites any file there.
                    Dim target As String = Path.Combine(applicationPath, entry.FullName)
                    Directory.CreateDirectory(Path.GetDirectoryName(target))
                    ' A directory entry has an empty Name; only its folder is created, by the line
                    ' above.
                    If entry.Name <> String.Empty Then entry.ExtractToFile(target, True)
                Next
                WriteUpdateLog("Extracted " & zip.Entries.Count & " entries of " & args(1) & " to " & applicationPath)
            End Using
            ManageServices(services, ServiceControllerStatus.Running)
            WriteUpdateLog("Started services: " & String.Join(", ", services))
            WriteUpdateLog("Auto update completed successfully.")
            Return 0
        Catch ex As Exception
            WriteUpdateLog(Utils.GetExceptionString(ex))
            WriteUpdateLog("Auto update failed.")
            ' Services are started again after any failure, and 1 tells the caller the update did
            ' not complete.
            ManageServices(services, ServiceControllerStatus.Running)
            Return 1
        End Try
    End Function

    ''' <summary>The client's services (AtlasConnect, AtlasCompressService, ACUpdateService, each with the AtlasServiceKey) that are running now.</summary>
    Private Function RunningServices() As List(Of String)
        Dim config As New XmlDocument
        config.Load(applicationPath & "\AtlasConnectService.exe.config")
        Dim key As XmlNode = config.SelectSingleNode("configuration/appSettings/add[@key='AtlasServiceKey']/@value")
        ' Without the AtlasServiceKey setting the suffix is empty, and the plain service names are
        ' looked up.
        Dim serviceKey As String = If(key Is Nothing, String.Empty, key.Value.Trim())
        ' Each base name gets the key appended, so key "2" gives "AtlasConnect2"; the list keeps
        ' this order, so stopping and starting go AtlasConnect, AtlasCompressService,
        ' ACUpdateService.
        Return (From name In {"AtlasConnect", "AtlasCompressService", "ACUpdateService"}
                Where Utils.WindowsServiceExists(name & serviceKey) AndAlso Utils.WindowsServiceStatus(name & serviceKey) = ServiceControllerStatus.Running
                Select name & serviceKey).ToList()
    End Function

    ''' <summary>
    ''' Each service is changed and waited on before the next one; a failure is logged and the loop
    ''' goes on.
    ''' </summary>
    Private Sub ManageServices(ByVal services As List(Of String), ByVal status As ServiceControllerStatus)
        For Each service As String In services
            Try
                Utils.ManageWindowsService(service, status)
                Utils.WaitForWindowsService(service, status)
            Catch ex As Exception
                WriteUpdateLog("Service " & service & " could not be set to " & status.ToString() & ": " & ex.Message)
            End Try
        Next
    End Sub

    ''' <summary>Copies the program folder, less the earlier backups and the logs.</summary>
    Private Sub CopyFolder(ByVal source As String, ByVal target As String)
        Directory.CreateDirectory(target)
        For Each file As String In Directory.GetFiles(source)
            IO.File.Copy(file, Path.Combine(target, Path.GetFileName(file)), True)
        Next
        For Each folder As String In Directory.GetDirectories(source)
            Dim name As String = Path.GetFileName(folder)
            ' The ACBackup_ test is case-sensitive, while the Logs test is not.
            If Not name.StartsWith("ACBackup_") AndAlso Not name.Equals("Logs", StringComparison.OrdinalIgnoreCase) Then CopyFolder(folder, Path.Combine(target, name))
        Next
    End Sub

    ''' <summary>Appends to the update log that ACUpdateService sends to the update server.</summary>
    Private Sub WriteUpdateLog(ByVal message As String)
        ' The folder is created on every call so that the first write of a run cannot fail for a
        ' missing folder.
        Directory.CreateDirectory(applicationPath & "\Logs\Update")
        IO.File.AppendAllText(applicationPath & "\Logs\Update\AutoUpdateLogs.log", DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss:fff") & " | " & message & Environment.NewLine)
    End Sub
End Module

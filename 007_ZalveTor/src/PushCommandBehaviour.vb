' Pushes a local file, or every eligible file in a local directory, to a remote folder, optionally
' compressing first, and then writes a summary log. ExecuteCommand checks the path, wires the push
' client's chunk and file events, and fills defaults through ValidateOptionalParams. It then picks
' one of four routes, depending on whether compression is on and whether the path is a file or a
' directory. Zero-length files are never sent: ZeroKbFileHandler archives them locally and records
' a message. The event handlers and ZeroKbFileHandler fill the two instance fields, which the
' Finally block of ExecuteCommand turns into the log, while chunk sizes add to TotalFileSize for
' WriteStatistics.
Imports CyveLor
Imports CyveLor.Utils
Imports NorteTor
Imports System.IO

Public Class PushCommandBehaviour
    Inherits CommandBase

    ''' <summary>
    ''' Gathers one line per zero-length file from ZeroKbFileHandler; ExecuteCommand adds it to the
    ''' final log after the pushed-file list.
    ''' </summary>
    Private zeroKbMessageList As New Text.StringBuilder
    ''' <summary>
    ''' Filled by Push_FilePushed each time the push client reports a finished file; its count
    ''' becomes the "Total Files Pushed" figure.
    ''' </summary>
    Private transferredFileList As New List(Of String)

#Region "Methods"

    ''' <summary>
    ''' Implements base class method
    ''' </summary>
    ''' <remarks></remarks>
    Protected Overrides Sub GetRequiredParamItems()
        ' Maps each parameter name to its required or optional status; Hashtable.Add throws on a
        ' duplicate key, so each name may appear only once.
        Dim paramList As New Hashtable
        paramList.Add(Param_Mode, Status_Required)
        paramList.Add(Param_Url, Status_Required)
        paramList.Add(Param_UserId, Status_Required)
        paramList.Add(Param_UserPwd, Status_Required)
        paramList.Add(Param_FilePath, Status_Required)
        paramList.Add(Param_ChunkSize, Status_Optional)
        paramList.Add(Param_RemoteFolder, Status_Required)
        paramList.Add(Param_SearchPattern, Status_Optional)
        paramList.Add(Param_MatchPattern, Status_Optional)
        paramList.Add(Param_RenameExpr, Status_Optional)
        paramList.Add(Param_ArchiveMode, Status_Optional)
        paramList.Add(Param_Compress, Status_Optional)
        paramList.Add(Param_MaxFileCompress, Status_Optional)
        paramList.Add(Param_EncrDecrLevel, Status_Optional)
        RequiredParamItems = paramList
    End Sub

    ''' <summary>
    ''' Executes push handler and monitors events
    ''' </summary>
    ''' <remarks></remarks>
    Protected Overloads Overrides Sub ExecuteCommand()

        Dim strMessage As String = String.Empty
        Dim strBuilderLog As New Text.StringBuilder
        Dim filesPushed As String = String.Empty
        Dim isFileExists As Boolean = True
        Dim exceptionMessage As String = String.Empty
        Try
            ' A path ending in .creating is refused before any handler is attached or any file is
            ' touched.
            If Path.GetExtension(UserConfig.PushDirectory).ToLower = ".creating" Then
                Throw New ACHandledException("Pushing the files with ""*.creating"" Extension is not allowed.")
            End If

            ' Handlers are attached before any transfer starts, so every chunk adds to
            ' TotalFileSize and every finished file reaches transferredFileList.
            AddHandler pushClient.FileChunkPushed, AddressOf Me.Push_OnFileChunkPushed
            AddHandler pushClient.FilePushed, AddressOf Me.Push_FilePushed

            ' Validate User if PowerUser
            If (IsPowerUser Is Nothing) Then
                ' The power-user check runs only while IsPowerUser is still Nothing, so a value
                ' set earlier is kept; ValidateOptionalParams relies on it for the remote folder
                ' rule.
                Me.IsPowerUser = Transfer.IsPowerUser(Me.ClientConfig, UserConfig, shuttleParams)
            End If

            ' Must run before the branch below, since it may reset CompressBeforePush, ArchiveMode
            ' and the patterns; when ParamsAndValues is Nothing it changes nothing and UserConfig
            ' is used as given.
            ValidateOptionalParams()
            ' The path may name a file or a directory; FileInfo.Exists is false for a directory,
            ' which sends it on to the DirectoryInfo check.
            Dim orgFile As New FileInfo(UserConfig.PushDirectory)

            ' Compression applies only when enabled and the path does not already end in .zip, so
            ' a .zip file is pushed as it is.
            If UserConfig.CompressBeforePush AndAlso Not Path.GetExtension(UserConfig.PushDirectory).ToLower = ".zip" Then
                If orgFile.Exists Then
                    CompressAndPushSelectedFile(orgFile)
                Else
                    Dim orgDirectory As New DirectoryInfo(UserConfig.PushDirectory)
                    If orgDirectory.Exists Then
                        CompressAndPushFilesFromDirectory(orgDirectory)
                    Else
                        ' The path is neither a file nor a directory, so nothing is pushed and the
                        ' Finally block logs that it does not exist instead of giving a file
                        ' count.
                        isFileExists = False
                    End If
                End If
            Else
                If orgFile.Exists Then
                    PushSelectedFile(orgFile)
                Else
                    Dim orgDirectory As New DirectoryInfo(UserConfig.PushDirectory)
                    If orgDirectory.Exists Then
                        PushFilesFromDirectory(orgDirectory)
                    Else
                        isFileExists = False
                    End If
                End If

                ' Only on the uncompressed route, and only for archive modes "3" or "4", is the
                ' archive directory processed after the push.
                If UserConfig.ArchiveMode = "3" Or UserConfig.ArchiveMode = "4" Then
                    Utils.ArchiveFile(UserConfig.SectionName, Me.ACRunningProcess, UserConfig.PushArchiveDirectory, "", _
                                UserConfig.ArchiveMode, 1000, 100, 2000)
                End If
            End If
        Catch ex As Exception
            ' Marks the log as incomplete, then rethrows the original exception; the Finally block
            ' still writes whatever was pushed before the failure.
            exceptionMessage = "Error: All files not pushed."
            Throw
        Finally

            ' The log is built in a fixed order: the missing-path notice or the pushed-file list
            ' with its total, then the zero-length notices, then the error line.
            If Not isFileExists Then
                strBuilderLog.AppendLine("File or Directory does not exist.")
            Else
                If transferredFileList.Count > 0 Then
                    strBuilderLog.AppendLine("Files pushed successfully." + vbCrLf)
                    For Each file As String In transferredFileList
                        strBuilderLog.AppendLine(file)
                    Next
                End If
                strBuilderLog.AppendLine(vbCrLf + "Total Files Pushed: " & transferredFileList.Count)
            End If

            If zeroKbMessageList.Length > 0 Then
                If strBuilderLog.Length > 0 Then
                    strBuilderLog.AppendLine(vbCrLf)
                End If
                strBuilderLog.AppendLine(zeroKbMessageList.ToString)
            End If

            If exceptionMessage <> String.Empty Then
                strBuilderLog.AppendLine(vbCrLf & exceptionMessage)
            End If

            ' Writes only if something was gathered; any run where the path existed yields at
            ' least the total line.
            If strBuilderLog.Length > 0 Then
                Me.OnWriteLog(strBuilderLog.ToString)
            End If

        End Try
    End Sub
    ''' <summary>
    ''' Implememntation of Archive and Compression before Push
    ''' </summary>
    ''' <param name="orgFile"></param>
    ''' <remarks></remarks>
    Private Sub CompressAndPushSelectedFile(ByVal orgFile As FileInfo)
        Dim pushFileLocation As String = String.Empty
        Dim tempDir As String = String.Empty

        ' For a single file the archive folder is always reset to an Archive folder beside the
        ' file.
        GetArchiveDirectory(True)
        ' pushFileLocation is taken from the backslash-split pieces of PushDirectory and is where
        ' CompressAndPushFiles moves the finished zips.
        pushFileLocation = GetDelimitedPiece(UserConfig.PushDirectory, "\", _
                                    CountDelimitedPieces(UserConfig.PushDirectory, "\"), _
                                    CountDelimitedPieces(UserConfig.PushDirectory, "\") - 1) & "\"
        ' Set to *.* so the loop in CompressAndPushFiles matches the moved file whatever pattern
        ' was configured.
        UserConfig.PushSearchPattern = "*.*"
        ' A zero-length file is archived instead; tempDir then stays empty, Directory.Exists is
        ' false for it, and CompressAndPushFiles does nothing.
        If orgFile.Length = 0 Then
            ZeroKbFileHandler(UserConfig.PushDirectory, UserConfig.PushArchiveDirectory)
        Else
            Dim prefixFile As String = GetDelimitedPiece(UserConfig.PushDirectory, "\", _
                                                    CountDelimitedPieces(UserConfig.PushDirectory, "\"), _
                                                    0)

            ' tempDir is a temp subfolder built from the same path pieces as pushFileLocation; the
            ' file is moved there, not copied, so it leaves its source folder before compression.
            tempDir = GetDelimitedPiece(UserConfig.PushDirectory, "\", _
                                    CountDelimitedPieces(UserConfig.PushDirectory, "\"), _
                                    CountDelimitedPieces(UserConfig.PushDirectory, "\") - 1) & "\temp"

            If Not Directory.Exists(tempDir) Then
                Directory.CreateDirectory(tempDir)
            End If
            File.Move(UserConfig.PushDirectory, tempDir & "\" & prefixFile)
        End If
        CompressAndPushFiles(tempDir, pushFileLocation)

    End Sub
    ''' <summary>
    ''' Compress and push task for directory which contains files
    ''' </summary>
    ''' <param name="orgDirectory"></param>
    ''' <remarks></remarks>
    Private Sub CompressAndPushFilesFromDirectory(ByVal orgDirectory As DirectoryInfo)
        Dim pushFileLocation As String = String.Empty
        Dim tempDir As String = String.Empty

        ' For a directory the archive folder keeps any configured value and is defaulted only when
        ' empty.
        GetArchiveDirectory(False)
        pushFileLocation = UserConfig.PushDirectory & "\"
        Dim fileCount As Integer = orgDirectory.GetFiles.Count
        ' .7z is excluded here along with .creating and .tmp, unlike in PushFilesFromDirectory.
        Dim fileExtensions As String() = {".creating", ".tmp", ".7z"}
        For Each item As String In GetFileWithExcludeList(UserConfig.PushDirectory, UserConfig.PushSearchPattern, fileExtensions, True, fileCount)
            ' Each matched file is either archived as zero-length or moved into a temp subfolder;
            ' tempDir keeps the value from the last moved file and is the only folder compressed
            ' below, and if no file is moved it stays empty and nothing is compressed.
            If File.ReadAllBytes(item).Length = 0 Then
                ZeroKbFileHandler(item, UserConfig.PushArchiveDirectory)
            Else
                Dim prefixFile As String = GetDelimitedPiece(item, "\", _
                                                    CountDelimitedPieces(item, "\"), _
                                                    0)

                tempDir = GetDelimitedPiece(item, "\", _
                                        CountDelimitedPieces(item, "\"), _
                                        CountDelimitedPieces(item, "\") - 1) & "\temp"

                If Not Directory.Exists(tempDir) Then
                    Directory.CreateDirectory(tempDir)
                End If
                File.Move(item, tempDir & "\" & prefixFile)
            End If
        Next
        CompressAndPushFiles(tempDir, pushFileLocation)
    End Sub
    ''' <summary>
    ''' Compress and transfer file handler
    ''' </summary>
    ''' <param name="tempDir"></param>
    ''' <param name="pushDirectory"></param>
    ''' <remarks></remarks>
    Private Sub CompressAndPushFiles(ByVal tempDir As String, ByVal pushDirectory As String)
        Dim compressedFiles As String()
        Dim movedToFile As String = String.Empty
        If Directory.Exists(tempDir) Then
            ' The loop ends only when no file matching PushSearchPattern is left in tempDir, so
            ' each pass must take files out of it; every pass compresses, moves the resulting zips
            ' to pushDirectory and pushes them through a new Push object.
            While Directory.GetFiles(tempDir, UserConfig.PushSearchPattern).Count > 0
                Utils.CompressBeforePush(tempDir, _
                                        UserConfig.PushArchiveDirectory, _
                                        UserConfig.PushSearchPattern, _
                                        UserConfig.PushMatchPattern, _
                                        UserConfig.PushRenPattern, _
                                        UserConfig.MaxFilesToCompress, _
                                        UserConfig.PullTempExt, _
                                        UserConfig.TempArchiveMode, _
                                        1000, _
                                        UserConfig.SectionName, _
                                        3, _
                                        ClientConfig.ACClientServiceName, _
                                        ClientConfig.ACCompressServiceName, _
                                        True, _
                                        False, _
                                        2000)

                ' Zips found in tempDir are moved by name into pushDirectory; File.Move throws if
                ' a file of that name already exists there.
                compressedFiles = Utils.GetFile(tempDir, "*.zip", True, 5000)
                movedToFile = String.Empty

                For Each item As String In compressedFiles
                    If File.Exists(item) Then
                        movedToFile = pushDirectory & Path.GetFileName(item)
                        File.Move(item, movedToFile)
                    End If
                Next

                Dim pushTransfer As New Push(UserConfig, Me.ClientConfig)
                pushTransfer.PushFiles(pushClient)

            End While

            ' Directory.Delete without recursion fails on a non-empty folder, so tempDir is
            ' removed only when it is empty.
            If Directory.GetFiles(tempDir).Count = 0 Then
                Directory.Delete(tempDir)
            End If

        End If
    End Sub
    ''' <summary>
    ''' Push a selected file
    ''' </summary>
    ''' <param name="orgFile"></param>
    ''' <remarks></remarks>
    Private Sub PushSelectedFile(ByVal orgFile As FileInfo)

        GetArchiveDirectory(True)
        ' A zero-length file is archived rather than pushed; otherwise the single file goes
        ' through one ClientPushFile call.
        If orgFile.Length = 0 Then
            ZeroKbFileHandler(UserConfig.PushDirectory, UserConfig.PushArchiveDirectory)
        Else
            Dim pushTransfer As New Push(UserConfig, Me.ClientConfig)
            pushTransfer.ClientPushFile(pushClient, UserConfig.PushDirectory)
        End If
    End Sub

    ''' <summary>
    ''' Push files from directory doing
    ''' </summary>
    ''' <param name="orgDirectory"></param>
    ''' <remarks></remarks>
    Private Sub PushFilesFromDirectory(ByVal orgDirectory As DirectoryInfo)
        GetArchiveDirectory(False)
        Dim fileCount As Integer = orgDirectory.GetFiles.Count
        ' Unlike the compressed route, .7z files are not excluded here.
        Dim fileExtensions As String() = {".creating", ".tmp"}

        Dim fileList As String() = GetFileWithExcludeList(UserConfig.PushDirectory, UserConfig.PushSearchPattern, fileExtensions, True, fileCount)

        ' One Push object serves every file in the list.
        Dim pushTransfer As New Push(UserConfig, Me.ClientConfig)

        For Each item As String In fileList
            If File.ReadAllBytes(item).Length = 0 Then
                ZeroKbFileHandler(item, UserConfig.PushArchiveDirectory)
            Else
                pushTransfer.ClientPushFile(pushClient, item)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Write statistics of the command execution like total files count, speed and size.
    ''' </summary>
    ''' <remarks></remarks>
    Protected Overrides Sub WriteStatistics()
        TotalTransferSpeed = 0
        ' Speed is TotalFileSize divided by TransactionTimeDifference times 1024, rounded to two
        ' places; for example, 2048000 and 10 give 2048000 / 10240 = 200, and with no bytes
        ' counted the division is skipped and 0 is logged.
        If TotalFileSize > 0 Then
            TotalTransferSpeed = Math.Round(TotalFileSize / (TransactionTimeDifference * 1024), 2)
        End If
        OnWriteLog("Total Transfered Speed: " & TotalTransferSpeed.ToString & " KB/s")

    End Sub

    ''' <summary>
    ''' Event handler for FileChunkPushed
    ''' </summary>
    ''' <param name="CurrentSize"></param>
    ''' <param name="FileName"></param>
    ''' <param name="OrgFileSize"></param>
    ''' <remarks></remarks>
    Private Sub Push_OnFileChunkPushed(ByVal CurrentSize As Long, ByVal FileName As String, ByVal OrgFileSize As Long)
        ' CurrentSize is formatted with the "N" numeric format, the piece split on "." is kept and
        ' converted with CDbl, and the result is added to the running TotalFileSize before the
        ' event is passed on through OnFileChunkPushed.
        Me.TotalFileSize += CDbl(GetDelimitedPiece(CurrentSize.ToString("N"), ".", 1, 0))
        Me.OnFileChunkPushed(CurrentSize, FileName, OrgFileSize)
    End Sub

    ''' <summary>
    ''' Event handler for FilePushed
    ''' </summary>
    ''' <param name="filePath"></param>
    ''' <remarks></remarks>
    Private Sub Push_FilePushed(ByVal filePath As String)
        Me.transferredFileList.Add(filePath)
    End Sub

    ''' <summary>
    ''' Handles zero kb file
    ''' </summary>
    ''' <param name="filePath">File full path which is having 0 kb in size</param>
    ''' <param name="archiveDirectory">Archive folder of the file</param>
    ''' <remarks></remarks>
    Private Sub ZeroKbFileHandler(ByVal filePath As String, ByVal archiveDirectory As String)
        Dim archivedPath As String = GetDelimitedPiece(filePath, "\", 0, CountDelimitedPieces(filePath, "\") - 1) & "\ARCHIVE\" & GetDelimitedPiece(filePath, "\", CountDelimitedPieces(filePath, "\"), 0)
        'Using Path.GetFileName here instead of function P because for file which doesn't have extension the function P is not working
        archivedPath = archiveDirectory & "\" & System.IO.Path.GetFileName(filePath)

        ' The target is the archive folder plus the file name, so C:\out\a.txt with archive
        ' C:\out\Archive gives C:\out\Archive\a.txt; the message goes both into zeroKbMessageList
        ' for the final log and to WriteToALog.
        Utils.ArchiveFile(UserConfig.SectionName, Me.ACRunningProcess, archivedPath, filePath, UserConfig.TempArchiveMode, 1000, 100, 2000)
        Dim message As String = """" & filePath & """ is a 0 kb file and moved to local archive without pushing."
        zeroKbMessageList.AppendLine(message)
        localParams = New LogLocalParams(UserConfig.SectionName & ": " + message, Nothing, LogTypes.Information, FileTransferMode.None, "", "", "", 0L, Event_Code.Information, Severity_Level.Information)

        Utils.WriteToALog(localParams, shuttleParams, 2000)
    End Sub

    ''' <summary>
    ''' Set Archive folder if not set
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub GetArchiveDirectory(ByVal isFile As Boolean)

        ' A file always gets an Archive folder beside it, so C:\out\a.txt gives C:\out\Archive; a
        ' directory gets PushDirectory\Archive only when none is set.
        If isFile Then
            UserConfig.PushArchiveDirectory = System.IO.Path.GetDirectoryName(UserConfig.PushDirectory) & "\Archive"
        Else
            If UserConfig.PushArchiveDirectory = String.Empty Then
                UserConfig.PushArchiveDirectory = UserConfig.PushDirectory & "\" & "Archive"
            End If
        End If
    End Sub

    ''' <summary>
    ''' Sets optional values to its default value if not to set in param list
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub ValidateOptionalParams()
        ' With no parameter list, as when ShuttleCommandBehaviour runs this command, no default is
        ' applied and the UserConfig values stand; otherwise each absent optional parameter gets a
        ' default.
        If ParamsAndValues Is Nothing Then
        Else
            If Not (ParamsAndValues.ContainsKey(Param_SearchPattern)) Then
                UserConfig.PushSearchPattern = "*.*"
            End If

            If Not (ParamsAndValues.ContainsKey(Param_ChunkSize)) Then
                UserConfig.FileChunkSize = 100000
            End If

            If Not (ParamsAndValues.ContainsKey(Param_MatchPattern)) Then
                UserConfig.PushMatchPattern = "^([\w-]+)(\.)(\w+)"
            End If

            If Not (ParamsAndValues.ContainsKey(Param_RenameExpr)) Then
                UserConfig.PushRenPattern = "$1$2$3"
            End If

            If Not (ParamsAndValues.ContainsKey(Param_ArchiveMode)) Then
                UserConfig.ArchiveMode = 0
            End If

            If Not (ParamsAndValues.ContainsKey(Param_Compress)) Then
                UserConfig.CompressBeforePush = False
            End If

            If Not (ParamsAndValues.ContainsKey(Param_MaxFileCompress)) Then
                UserConfig.MaxFilesToCompress = 5000
            End If

            'US2189: Set the values of PushEncryptDecrypt and PushEncryptionLevel attributes to default 
            If Not (ParamsAndValues.ContainsKey(Param_EncrDecrLevel)) Then
                UserConfig.PushEncryptDecrypt = Utils.EncryptDecrypt.None
                UserConfig.PushEncryptionLevel = ""
            End If

            'US2194: Set the default value of /REMOTEFOLDER parameter if it is not specified in param list
            If Not (ParamsAndValues.ContainsKey(Param_RemoteFolder)) Then
                ' A missing remote folder defaults to the user's own inbox, so user1 gives
                ' \USER1\INBOX; a given folder must equal that path, compared in upper case,
                ' unless the user is a power user, or the command stops with an error.
                UserConfig.RemotePushFolder = "\" & UserConfig.UserName.ToUpper() & "\INBOX"
            ElseIf Not IsPowerUser AndAlso UserConfig.RemotePushFolder.ToUpper() <> "\" & UserConfig.UserName.ToUpper() & "\INBOX" Then
                'US2194: Throw error if powerusercheck is false and remote folder is other than UserId/INBOX
                Throw (New ACHandledException("User """ & UserConfig.UserName & """ does not have access to """ & UserConfig.RemotePushFolder.ToUpper() & """. Where """ & _
                                       UserConfig.UserName & """ is the value specified in /USERID and """ & UserConfig.RemotePushFolder.ToUpper() & """ is the value in /REMOTEFOLDER."))
            End If
        End If
    End Sub

#End Region

End Class

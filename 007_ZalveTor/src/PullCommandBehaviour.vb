' Implements the pull mode on CommandBase. It declares the mode's parameters, rejects a remote
' name ending in ".creating" and fills unset options with defaults, then pulls either one named
' remote file or every file matching the search pattern. Events from the Pull object and
' pullClient feed two collectors, the list of pulled paths and a message buffer. The Finally block
' turns both into one summary log, written on success and on failure. Chunk events add to
' TotalFileSize, which WriteStatistics divides by the elapsed time.
Imports System.IO
Imports System.Text
Imports NorteTor
Imports CyveLor
Imports CyveLor.Utils

Public Class PullCommandBehaviour
    Inherits CommandBase


    ''' <summary>
    ''' Messages raised by WritePullMessage, appended to the summary after the file list.
    ''' </summary>
    Dim zeroKbMessageList As New StringBuilder
    ''' <summary>
    ''' Paths reported by FilePulled; their count is the total logged at the end.
    ''' </summary>
    Dim transferredFileList As New List(Of String)
    Protected Overrides Sub GetRequiredParamItems()
        Dim params As New Hashtable
        params.Add(Param_Mode, Status_Required)
        params.Add(Param_Url, Status_Required)
        params.Add(Param_UserId, Status_Required)
        params.Add(Param_UserPwd, Status_Required)
        params.Add(Param_RemoteFileName, Status_Optional)
        params.Add(Param_RemoteFolder, Status_Required)
        params.Add(Param_LocalDir, Status_Required)
        params.Add(Param_ChunkSize, Status_Optional)
        params.Add(Param_MatchPattern, Status_Optional)
        params.Add(Param_RenameExpr, Status_Optional)
        params.Add(Param_EncrDecrLevel, Status_Optional)
        params.Add(Param_Decompress, Status_Optional)
        params.Add(Param_SearchPattern, Status_Optional)
        RequiredParamItems = params
    End Sub

    Protected Overrides Sub ExecuteCommand()

        Dim sb As New StringBuilder
        Dim ErrorMessage As String = String.Empty
        Dim objPull As Pull
        Try

            ' Checked before any object is created; the extension test ignores case, so
            ' "data.CREATING" is refused too.
            If ParamsAndValues IsNot Nothing AndAlso ParamsAndValues.Item(Param_RemoteFileName) IsNot Nothing AndAlso Path.GetExtension(ParamsAndValues.Item(Param_RemoteFileName)).ToLower() = ".creating" Then
                Throw New ACHandledException("Pulling the files with ""*.creating""  Extension is not allowed.")
            End If
            objPull = New Pull(UserConfig, ClientConfig)
            AddHandler objPull.WritePullMessage, AddressOf Pull_WriteMessage
            AddHandler objPull.FileChunkPulled, AddressOf Pull_OnFileChunkPulled
            ' The pulled-file handler is attached to pullClient, not objPull, and both pull calls
            ' below receive pullClient.
            AddHandler pullClient.FilePulled, AddressOf Pull_FilePulled

            ' The power-user answer is fetched only when not already set, and reused otherwise.
            If IsPowerUser Is Nothing Then
                IsPowerUser = Transfer.IsPowerUser(ClientConfig, UserConfig, ShuttleParams)
            End If
            ValidateOptionalParams()

            ' ValidateOptionalParams adds an empty remote-name entry when none was given, so a
            ' blank name falls through to the pattern-based PullFiles.
            If ParamsAndValues IsNot Nothing AndAlso String.IsNullOrWhiteSpace(ParamsAndValues.Item(Param_RemoteFileName)) = False Then
                objPull.ClientPullFile(pullClient, ParamsAndValues.Item(Param_RemoteFileName).ToString())
            Else
                objPull.PullFiles(pullClient)
            End If
            ' Runs once more after the whole pull, in addition to the run after each file in
            ' Pull_FilePulled.
            DecompressFile()
        Catch
            ErrorMessage = "Error: All files not pulled."
            Throw
        Finally
            If transferredFileList.Count > 0 Then
                sb.AppendLine("Files pulled successfully." + vbNewLine)
                For Each item As String In transferredFileList
                    sb.AppendLine(item)
                Next
            End If
            ' The total line is appended even when no file arrived, so a failed run still logs
            ' "Total Files Pulled: 0" followed by the error line.
            sb.AppendLine(Environment.NewLine + "Total Files Pulled: " + transferredFileList.Count.ToString())
            If zeroKbMessageList.Length > 0 Then
                If sb.Length > 0 Then
                    sb.AppendLine(Environment.NewLine)
                End If
                sb.AppendLine(zeroKbMessageList.ToString())
            End If

            If ErrorMessage <> String.Empty Then
                sb.AppendLine(Environment.NewLine + ErrorMessage)
            End If
            If sb.Length > 0 Then
                OnWriteLog(Environment.NewLine + sb.ToString())
            End If
        End Try
    End Sub

    Private Sub Pull_OnFileChunkPulled(CurrentSize As Long, FileName As String, OrgFileSize As Long)
        ' CurrentSize is formatted with "N", split at "." by GetDelimitedPiece, and the selected
        ' piece is added to the running total; the original numbers are passed on unchanged.
        TotalFileSize += Utils.GetDelimitedPiece(CurrentSize.ToString("N"), ".", 1, 0)
        OnFileChunkPulled(CurrentSize, FileName, OrgFileSize)
    End Sub

    Private Sub Pull_FilePulled(FilePath As String)
        ' Decompression runs before the path is recorded, so an exception there leaves that file
        ' out of the summary.
        DecompressFile()
        transferredFileList.Add(FilePath)
    End Sub

    Private Sub Pull_WriteMessage(message As String)
        zeroKbMessageList.AppendLine(message)
    End Sub

    Private Sub DecompressFile()
        If UserConfig.DecompressAfterPull = True Then
            Utils.DecompressAfterPull(UserConfig.PullDirectory, UserConfig.PullMatchPattern, UserConfig.PullRenPattern, "AtlasConnect", "AtlasConnect", "*.zip", 1, "")
        End If
    End Sub


    Protected Overrides Sub WriteStatistics()
        TotalTransferSpeed = 0
        If TotalFileSize > 0 Then
            ' Worked example: a total of 2,048,000 over a time difference of 10 gives 2048000 /
            ' 10240 = 200.00; with no data the division is skipped and 0 is logged.
            TotalTransferSpeed = Math.Round(TotalFileSize / (TransactionTimeDifference * 1024), 2)
        End If
        OnWriteLog("Total Transfered Speed: " + TotalTransferSpeed.ToString() + " KB/s")
    End Sub



    Private Sub ValidateOptionalParams()
        Try
            ' Without a table no defaults are applied, and the UserConfig values are left as they
            ' are.
            If ParamsAndValues Is Nothing Then
                Exit Sub
            End If
            ' Defaults apply only when a name is absent from the table; a name given with an empty
            ' value keeps whatever the helper stored.
            If Not ParamsAndValues.ContainsKey(Param_RemoteFileName) Then
                ParamsAndValues.Add(Param_RemoteFileName, String.Empty)
            End If
            If Not ParamsAndValues.ContainsKey(Param_SearchPattern) Then
                UserConfig.PullSearchPattern = "*.*"
            End If
            If Not ParamsAndValues.ContainsKey(Param_ChunkSize) Then
                UserConfig.FileChunkSize = 100000
            End If
            If Not ParamsAndValues.ContainsKey(Param_MatchPattern) Then
                UserConfig.PullMatchPattern = "^([\w-]+)(\.)(\w+)"
            End If
            If Not ParamsAndValues.ContainsKey(Param_RenameExpr) Then
                UserConfig.PullRenPattern = "$1$2$3"
            End If
            If Not ParamsAndValues.ContainsKey(Param_EncrDecrLevel) Then
                UserConfig.PullEncryptDecrypt = EncryptDecrypt.None
                UserConfig.PullEncryptionLevel = ""
            End If
            If Not ParamsAndValues.ContainsKey(Param_Decompress) Then
                UserConfig.DecompressAfterPull = False
            End If

            ' With no remote folder the user's own outbox is used; otherwise only power users may
            ' name another folder, compared without regard to case.
            If Not ParamsAndValues.ContainsKey(Param_RemoteFolder) Then
                UserConfig.RemotePullFolder = "\" + UserConfig.UserName.ToUpper() + "\OUTBOX"
            Else
                If Not IsPowerUser AndAlso UserConfig.RemotePullFolder.ToUpper() <> "\" + UserConfig.UserName.ToUpper() + "\OUTBOX" Then
                    Throw New ACHandledException("User """ & ParamsAndValues.Item(Param_UserId) & """ does not have access to """ & UserConfig.RemotePullFolder.ToUpper() & """. Where """ & UserConfig.UserName & """ is the value " & "specified in /USERID and """ & _
                        UserConfig.RemotePullFolder.ToUpper() & """ is the value in /REMOTEFOLDER.")
                End If
            End If
        Catch
            Throw
        End Try
    End Sub

End Class

' Implements the listing mode on CommandBase. It declares which parameters the mode takes, applies
' defaults and access checks, then fetches the remote folder's file names and logs them with a
' count. The power-user flag is fetched before validation because it decides whether a folder
' other than the user's own outbox is allowed.
Imports System.Text
Imports NorteTor
Imports CyveLor
Imports CyveLor.Utils

Public Class ListCommandBehaviour
    Inherits CommandBase

    Protected Overrides Sub GetRequiredParamItems()
        Dim params As New Hashtable
        params.Add(Param_Mode, Status_Required)
        params.Add(Param_Url, Status_Required)
        params.Add(Param_UserId, Status_Required)
        params.Add(Param_UserPwd, Status_Required)
        params.Add(Param_FileExt, Status_Optional)
        params.Add(Param_RemoteFolder, Status_Optional)
        RequiredParamItems = params
    End Sub

    Protected Overrides Sub ExecuteCommand()

        Dim isPowerUser As Boolean = False
        Dim sb As New StringBuilder
        Try
            isPowerUser = Transfer.IsPowerUser(ClientConfig, UserConfig, ShuttleParams)
            ValidateOptionalParams(isPowerUser)
            ' Servers taking this branch return names as a string array; otherwise the outbox
            ' listing comes back as a DataSet whose first table holds the names in the FILE
            ' column.
            If UserConfig.Is408AndAboveServer Then
                Dim arrFile As String() = Transfer.DirectoryListing(ClientConfig, UserConfig, isPowerUser)
                sb.AppendLine("List of Files in " + UserConfig.RemotePullFolder + vbNewLine)
                For Each f As String In arrFile
                    sb.AppendLine(f)
                Next
                sb.AppendLine(vbNewLine + "Total Files Listed: " + arrFile.Length.ToString)
                arrFile = Nothing
            Else
                Dim ds As DataSet = Transfer.OutboxDirectoryListing(ClientConfig, UserConfig)
                sb.AppendLine("List of Files in " + UserConfig.RemotePullFolder + vbNewLine)
                For Each row As DataRow In ds.Tables(0).Rows
                    sb.AppendLine(row("FILE"))
                Next
                sb.AppendLine(vbNewLine + "Total Files Listed: " + ds.Tables(0).Rows.Count.ToString)
                ds = Nothing
            End If
        Finally
            ' If the listing call throws, nothing has been appended yet, so no partial log is
            ' written and the exception still propagates.
            If sb.Length > 0 Then
                OnWriteLog(vbNewLine + sb.ToString)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Left empty: listing has no transfer statistics to report.
    ''' </summary>
    Protected Overrides Sub WriteStatistics()
    End Sub

    Private Sub ValidateOptionalParams(isPowerUser As Boolean)
        If String.IsNullOrEmpty(UserConfig.PullSearchPattern) Then
            UserConfig.PullSearchPattern = "*.*"
        End If
        If String.IsNullOrEmpty(UserConfig.RemotePullFolder) Then
            ' The default folder is the user's outbox with the name upper-cased; for example, user
            ' "abc" gives "\ABC\OUTBOX".
            UserConfig.RemotePullFolder = "\" + UserConfig.UserName.ToUpper() + "\OUTBOX"
        Else
            ' The comparison ignores case, so "\abc\outbox" passes for user "abc", while any other
            ' folder is refused unless the user is a power user.
            If isPowerUser = False AndAlso UserConfig.RemotePullFolder.ToUpper() <> "\" + UserConfig.UserName.ToUpper() + "\OUTBOX" Then
                Throw New ACHandledException("User """ + UserConfig.UserName + """ does not have access to """ + UserConfig.RemotePullFolder + """. Where """ + UserConfig.UserName + """ is the value specified in /USERID and """ + UserConfig.RemotePullFolder + """ is the value in /REMOTEFOLDER.")
            End If
        End If

    End Sub
End Class

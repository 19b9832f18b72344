' Keeps the configuration form's controls consistent with each other and records when settings
' have been edited. Event handlers react to selection and check changes by enabling, disabling or
' filling dependent controls, and most of them set DataChanged. Settings_Changed covers many plain
' inputs but skips marking while PreventDataChange is True, which code sets around programmatic
' selections. Opening the power-user tab checks the entered credentials remotely and, for a power
' user, fills the remote folder lists from the returned users. BuildShuttleList reads or appends
' the comma-separated SHUTTLES entry in the service config file beside the executable, and
' ClearValues resets the form's fields to defaults.
Imports System.Collections.Specialized
Imports System.Management
Imports System.Windows.Forms
Imports System.Data
Imports System.Security.Cryptography
Imports Microsoft.Win32
Imports Atlas.IHE
Imports System.Xml
Imports System.ComponentModel
Imports System.ServiceProcess
Imports System.Configuration

Partial Public Class Configuration
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Archive mode index 2 means the push archive directory is unused, so the box gets a
    ''' placeholder and its browse button is disabled. Any other mode re-enables browsing and, if a
    ''' push directory exists and the archive box is empty or still holds the placeholder, defaults
    ''' it to a subfolder of the push directory. For example, a push directory C:\Out gives
    ''' C:\Out\Archive.
    ''' </summary>
    Private Sub cboArchiveMode_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboArchiveMode.SelectedIndexChanged
        CyveLor.Utils.AtlasTraceDebug("Entered cboArchiveMode_SelectedIndexChanged: Configuration")

        ' The threshold box is used only by the mode at index 3; when disabled it keeps its text.
        If cboArchiveMode.SelectedIndex = 3 Then
            txtThresholdLimitToArchive.Enabled = True
        Else
            txtThresholdLimitToArchive.Enabled = False
        End If
        If cboArchiveMode.SelectedIndex = 2 Then
            btnPushArchiveDirectory.Enabled = False
            ' The "NOT USED" test below recognises this placeholder, so rewording it would stop
            ' the default archive path from replacing it.
            txtPushArchiveDirectory.Text = "NOT USED – Files Deleted After Push"
        Else
            btnPushArchiveDirectory.Enabled = True
            If txtPushDirectory.Text.Trim <> String.Empty Then
                If txtPushArchiveDirectory.Text.Trim = String.Empty OrElse txtPushArchiveDirectory.Text.Trim.IndexOf("NOT USED") > -1 Then
                    txtPushArchiveDirectory.Text = txtPushDirectory.Text & "\Archive"
                End If
            End If
        End If
        DataChanged = True
        CyveLor.Utils.AtlasTraceDebug("End cboArchiveMode_SelectedIndexChanged: Configuration")
    End Sub

    ''' <summary>
    ''' The handler only acts when the selected tab's caption is exactly "Power User Settings". The
    ''' power-user controls are disabled before the remote check, so they stay locked if the check
    ''' fails or the user is not a power user.
    ''' </summary>
    Private Sub tbcServiceConf_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tbcServiceConf.SelectedIndexChanged

        Dim PowerUserSettings As NorteTor.Config.ServiceConfig
        Dim thisUser As NorteTor.Config.IShuttleConfig
        Dim RemoteUsers As DataSet
        Dim RemoteUserRow As DataRow
        Dim mPullDirectory As String
        Dim mPushDirectory As String

        Try


            If tbcServiceConf.SelectedTab.Text = "Power User Settings" Then

                PowerUserSettings = New NorteTor.Config.ServiceConfig
                'Power user variables

                gbPowerUser.Enabled = False
                cboRemPullFldr.Enabled = False
                cboRemPushFldr.Enabled = False
                btnDefaults.Enabled = False

                ' All three connection fields must be non-empty before any remote call. Otherwise
                ' the user is sent back to the tab at index 1.
                If txtUserName.Text.Length <> 0 And txtPassword.Text.Length <> 0 And txtTransferUrl.Text.Length <> 0 Then
                    Try
                        thisUser = New NorteTor.Config.UserConfig
                        thisUser.UserName = txtUserName.Text.Trim
                        thisUser.Password = txtPassword.Text.Trim
                        thisUser.URL = txtTransferUrl.Text.Trim
                        thisUser.SectionName = CType(cboShuttles.SelectedItem, String)

                        ' SiteID is read from the new UserConfig but is not assigned in this
                        ' method.
                        m_ShuttleParams = New CyveLor.LogShuttleParams(thisUser.UserName, thisUser.SectionName,
                                                                                thisUser.SiteID, m_ClientConfig.ACClientServiceName, False, "")

                        ' A non-power user gets editable combos that are preset to their own
                        ' folders, pulling from OUTBOX and pushing to INBOX. The power-user
                        ' controls stay disabled.
                        If NorteTor.Transfer.IsPowerUser(PowerUserSettings, thisUser, m_ShuttleParams) = False Then

                            cboRemPullFldr.DropDownStyle = ComboBoxStyle.DropDown
                            cboRemPushFldr.DropDownStyle = ComboBoxStyle.DropDown
                            cboRemPullFldr.Text = "\" & Trim(txtUserName.Text) & "\OUTBOX"
                            cboRemPushFldr.Text = "\" & Trim(txtUserName.Text) & "\INBOX"

                            Exit Sub
                        End If


                        gbPowerUser.Enabled = True
                        cboRemPullFldr.Enabled = True
                        cboRemPushFldr.Enabled = True
                        btnDefaults.Enabled = True
                        ' The current folder texts are captured before the lists are cleared and
                        ' the combos become DropDownList, so the earlier choice can be reselected
                        ' from the rebuilt items.
                        mPullDirectory = String.Empty
                        mPushDirectory = String.Empty
                        If cboRemPullFldr.Text <> String.Empty Then mPullDirectory = cboRemPullFldr.Text
                        If cboRemPushFldr.Text <> String.Empty Then mPushDirectory = cboRemPushFldr.Text


                        cboRemPullFldr.Items.Clear()
                        cboRemPushFldr.Items.Clear()

                        cboRemPullFldr.DropDownStyle = ComboBoxStyle.DropDownList
                        cboRemPushFldr.DropDownStyle = ComboBoxStyle.DropDownList

                        RemoteUsers = NorteTor.Transfer.GetUsers(PowerUserSettings, thisUser)
                        ' Select with an empty filter and "USER" as the sort returns every row
                        ' ordered by user. Each user adds INBOX and OUTBOX entries to both lists.
                        ' For example, users ann and bob give \ann\INBOX, \ann\OUTBOX, \bob\INBOX
                        ' and \bob\OUTBOX.
                        For Each RemoteUserRow In RemoteUsers.Tables(0).Select("", "USER")
                            cboRemPullFldr.Items.Add("\" & RemoteUserRow.Item("USER") & "\INBOX")
                            cboRemPullFldr.Items.Add("\" & RemoteUserRow.Item("USER") & "\OUTBOX")
                            cboRemPushFldr.Items.Add("\" & RemoteUserRow.Item("USER") & "\INBOX")
                            cboRemPushFldr.Items.Add("\" & RemoteUserRow.Item("USER") & "\OUTBOX")
                        Next

                        ' Below preselect the Pull and Push Remote Folders
                        For rowIndex As Integer = 0 To cboRemPullFldr.Items.Count - 1
                            ' The comparison upper-cases both sides. With no earlier choice, the
                            ' target is the user's own OUTBOX: user ann gives "\ANN\OUTBOX", which
                            ' matches the item \ann\OUTBOX. PreventDataChange stops
                            ' Settings_Changed from treating this programmatic selection as an
                            ' edit. If nothing matches, no item is selected.
                            If cboRemPullFldr.Items(rowIndex).ToString.ToUpper = IIf(mPullDirectory = String.Empty,
                                                                                    "\" & Trim(txtUserName.Text).ToUpper & "\OUTBOX",
                                                                                    mPullDirectory.ToUpper) Then
                                Me.PreventDataChange = True
                                cboRemPullFldr.SelectedIndex = rowIndex
                                Me.PreventDataChange = False
                                Exit For
                            End If
                        Next
                        ' This mirrors the pull selection, except that the default target is the
                        ' user's own INBOX.
                        For rowIndex As Integer = 0 To cboRemPushFldr.Items.Count - 1
                            If cboRemPushFldr.Items(rowIndex).ToString.ToUpper = IIf(mPushDirectory = String.Empty,
                                                                                    "\" & Trim(txtUserName.Text).ToUpper & "\INBOX",
                                                                                    mPushDirectory.ToUpper) Then
                                Me.PreventDataChange = True
                                cboRemPushFldr.SelectedIndex = rowIndex
                                Me.PreventDataChange = False
                                Exit For
                            End If
                        Next
                    Catch ex As Exception
                        ' A failure in the remote calls returns the user to tab index 1, with the
                        ' power-user controls still disabled from the start of this path.
                        MsgBox(ex.Message)
                        tbcServiceConf.SelectedIndex = 1
                    End Try
                Else
                    MsgBox("Please configure the connection settings" & vbNewLine & "before entering the Power User Settings.")
                    tbcServiceConf.SelectedIndex = 1
                End If
            End If

        Catch ex As Exception

            MsgBox(ex.Message)

        End Try

    End Sub

    ''' <summary>
    ''' A new user name invalidates any folder lists built for the previous user, so the power-user
    ''' controls are locked and the lists are emptied until the tab is opened again.
    ''' </summary>
    Private Sub txtUserName_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtUserName.TextChanged

        gbPowerUser.Enabled = False
        btnDefaults.Enabled = False
        If cboRemPullFldr.Text.Length <> 0 Or cboRemPushFldr.Text.Length <> 0 Then
            'Power user variables
            cboRemPullFldr.Text = ""
            cboRemPushFldr.Text = ""
            cboRemPullFldr.Items.Clear()
            cboRemPushFldr.Items.Clear()
        End If
        DataChanged = True

    End Sub

    ''' <summary>
    ''' All three log checkboxes are cleared first so that exactly one ends up checked. Index 0
    ''' selects exception logging, index 1 selects transfer and exception logging, and any other
    ''' index, including -1, selects debug logging.
    ''' </summary>
    Private Sub cboLogMode_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboLogMode.SelectedIndexChanged
        chkExcepLog.Checked = False
        chkTransExLog.Checked = False
        chkDebug.Checked = False
        If cboLogMode.SelectedIndex = 0 Then
            chkExcepLog.Checked = True
        ElseIf cboLogMode.SelectedIndex = 1 Then
            chkTransExLog.Checked = True
        Else
            chkDebug.Checked = True
        End If
        DataChanged = True
    End Sub

    ''' <summary>
    ''' Handles many controls. A control marks the form dirty through this path
    ''' only if it is listed here, and only while PreventDataChange is False.
    ''' </summary>
    Private Sub Settings_Changed(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkPushFiles.CheckedChanged,
        chkPullFiles.CheckedChanged, chkTransExLog.CheckedChanged, chkDebug.CheckedChanged, chkExcepLog.CheckedChanged, txtTransferUrl.TextChanged, txtPassword.TextChanged,
        txtExceptionMailTo.TextChanged, txtExceptionMailFrom.TextChanged, txtExceptionMailServer.TextChanged, txtXdsTemplate.TextChanged, chkAlwaysSequential.CheckedChanged,
        optPullDecryptFile.CheckedChanged, optPushDecryptFile.CheckedChanged, optPullEncryptNone.CheckedChanged, optPushEncryptNone.CheckedChanged, cboPushEncryptionLevel.SelectedIndexChanged, cboPullEncryptionLevel.SelectedIndexChanged, chkEncryptConfig.CheckedChanged,
        txtPushHoldDownLoop.TextChanged, txtPushSearchPattern.TextChanged, txtMaxFilesToCompress.TextChanged, txtThresholdLimitToArchive.TextChanged, txtPushFileExpr.TextChanged, txtPushMatchPattern.TextChanged, txtPushDirectory.TextChanged, txtPushInterval.TextChanged,
        txtPullHoldDownLoop.TextChanged, txtPullSearchPattern.TextChanged, txtInterval.TextChanged, txtPullFileExpr.TextChanged, txtPullDir.TextChanged, txtPullExt.TextChanged, txtPullMatchPattern.TextChanged,
        cboRemPushFldr.SelectedIndexChanged, cboRemPullFldr.SelectedIndexChanged, txtRSQUrl.TextChanged, txtRDSUrl.TextChanged, txtPARUrl.TextChanged, txtEmailUserName.TextChanged, txtEmailPassword.TextChanged, txtInstallID.TextChanged, txtSiteID.TextChanged, txtSitePhoneNo.TextChanged, txtPrimSiteContact.TextChanged,
        txtPushArchiveDirectory.TextChanged
        ' This only ever sets DataChanged to True. Nothing here resets it.
        If Not Me.PreventDataChange Then DataChanged = True
    End Sub

    ''' <summary>
    ''' Compressing before push forces no encryption and locks the three encryption choices.
    ''' Unchecking unlocks them whatever their earlier state.
    ''' </summary>
    Private Sub chkCompressBeforePush_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles chkCompressBeforePush.CheckedChanged
        If chkCompressBeforePush.Checked Then
            optPushEncryptNone.Checked = True
            optPushEncryptNone.Enabled = False
            optPushEncryptFile.Enabled = False
            optPushDecryptFile.Enabled = False
        Else
            optPushEncryptNone.Enabled = True
            optPushEncryptFile.Enabled = True
            optPushDecryptFile.Enabled = True
        End If

        DataChanged = True
    End Sub

    ''' <summary>
    ''' This is the pull counterpart: decompressing after pull forces no encryption and locks the
    ''' pull encryption choices.
    ''' </summary>
    Private Sub chkDecompressAfterPull_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles chkDecompressAfterPull.CheckedChanged
        If chkDecompressAfterPull.Checked Then
            optPullEncryptNone.Checked = True
            optPullEncryptNone.Enabled = False
            optPullEncryptFile.Enabled = False
            optPullDecryptFile.Enabled = False
        Else
            optPullEncryptNone.Enabled = True
            optPullEncryptFile.Enabled = True
            optPullDecryptFile.Enabled = True
        End If

        DataChanged = True
    End Sub

    Private Sub chkEnableXdsPush_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles chkEnableXdsPush.CheckedChanged
        If chkEnableXdsPush.Checked Then
            ' Unchecking compression here runs its handler, which re-enables the push encryption
            ' options. That is why they are forced back to disabled further down in this branch.
            chkCompressBeforePush.Checked = False
            chkCompressBeforePush.Enabled = False
            txtMaxFilesToCompress.Enabled = False
            txtXdsTemplate.Enabled = True
            btnXdsTemplateBrowse.Enabled = True

            optPushEncryptNone.Checked = True
            optPushEncryptNone.Enabled = False
            optPushEncryptFile.Enabled = False
            optPushDecryptFile.Enabled = False
        Else
            chkCompressBeforePush.Enabled = True
            txtMaxFilesToCompress.Enabled = True
            ' Turning XDS push off also discards the chosen template path.
            txtXdsTemplate.Text = String.Empty
            txtXdsTemplate.Enabled = False
            btnXdsTemplateBrowse.Enabled = False

            'can only enable options if CompressBeforePush is unchecked
            If Not chkCompressBeforePush.Checked Then
                optPushEncryptNone.Enabled = True
                optPushEncryptFile.Enabled = True
                optPushDecryptFile.Enabled = True
            End If
        End If


        DataChanged = True
    End Sub

    Private Sub chkEnableXdsPull_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles chkEnableXdsPull.CheckedChanged
        If chkEnableXdsPull.Checked Then
            ' As on the push side, unchecking decompression runs its handler and re-enables the
            ' options first. The lines below then lock them again.
            chkDecompressAfterPull.Checked = False
            chkDecompressAfterPull.Enabled = False

            optPullEncryptNone.Checked = True
            optPullEncryptNone.Enabled = False
            optPullEncryptFile.Enabled = False
            optPullDecryptFile.Enabled = False
        Else
            chkDecompressAfterPull.Enabled = True

            optPullEncryptNone.Enabled = True
            optPullEncryptFile.Enabled = True
            optPullDecryptFile.Enabled = True
        End If

        DataChanged = True
    End Sub

    Public ReadOnly Property PullRenPattern() As String
        Get
            ' This returns the stored PULL_FILE_EXPR setting, not the current contents of the pull
            ' expression text box.
            Return mSettings("PULL_FILE_EXPR")
        End Get
    End Property

    ''' <summary>
    ''' With no argument, the SHUTTLES value is split on commas into mShuttleList. An empty value
    ''' gives one empty entry. With an argument, the name is appended and the file is saved. For
    ''' example, "A,B" plus "C" becomes "A,B,C", and an empty value becomes just "C". Appending does
    ''' not refresh mShuttleList. Only the first appSettings element is searched.
    ''' </summary>
    Private Sub BuildShuttleList(Optional ByVal AddShuttle As String = "")
        CyveLor.Utils.AtlasTraceDebug("Entered BuildShuttleList: Configuration")

        Dim xmlDoc As New XmlDocument()
        xmlDoc.Load(Application.StartupPath & "\atlasconnectservice.exe.config")
        For Each node As XmlNode In xmlDoc.GetElementsByTagName("appSettings")(0).ChildNodes
            If node.LocalName.ToLower = "add" AndAlso node.Attributes("key").Value = "SHUTTLES" Then
                If AddShuttle = "" Then
                    mShuttleList = node.Attributes("value").Value.Split(","c)
                ElseIf node.Attributes("value").Value <> "" Then
                    node.Attributes("value").Value = node.Attributes("value").Value & "," & AddShuttle
                Else
                    node.Attributes("value").Value = AddShuttle
                End If
            End If
        Next

        ' The file is written back only when a shuttle was added. A plain read leaves it
        ' untouched.
        If AddShuttle <> "" Then
            xmlDoc.Save(Application.StartupPath & "\atlasconnectservice.exe.config")
        End If

        CyveLor.Utils.AtlasTraceDebug("End BuildShuttleList: Configuration")

    End Sub

    ''' <summary>
    ''' Many assignments here raise other handlers. Setting the log mode checks the exception box,
    ''' and unchecking compression or XDS re-enables the encryption options. Those handlers also set
    ''' DataChanged, because PreventDataChange is not raised here.
    ''' </summary>
    Private Sub ClearValues()
        CyveLor.Utils.AtlasTraceDebug("Entered ClearValues: Configuration")

        txtChunkSize.Text = ""
        txtExceptionMailFrom.Text = ""
        txtExceptionMailServer.Text = ""
        txtExceptionMailTo.Text = ""

        chkEnableSsl.Checked = False
        chkEnableSmtpAuthentication.Checked = False
        txtMailServerPort.Value = 0
        txtEmailUserName.Text = ""
        txtEmailPassword.Text = ""

        chkEncryptConfig.Checked = False
        txtInterval.Text = ""
        txtPassword.Text = ""
        txtPullDir.Text = ""
        txtPullExt.Text = ""
        txtPullSearchPattern.Text = ""
        txtPushDirectory.Text = ""
        txtPushArchiveDirectory.Text = ""
        txtPushInterval.Text = ""
        txtPushSearchPattern.Text = ""
        txtTransferUrl.Text = ""
        txtPARUrl.Text = ""
        txtRSQUrl.Text = ""
        txtRDSUrl.Text = ""
        txtXdsTemplate.Text = ""
        txtUserName.Text = ""
        ' The explicit checkbox values below repeat what the log mode handler sets for index 0, so
        ' they also hold when the index was already 0 and the handler did not fire.
        cboLogMode.SelectedIndex = 0
        chkDebug.Checked = False
        chkTransExLog.Checked = False
        chkExcepLog.Checked = True
        chkPullFiles.Checked = False
        chkDecompressAfterPull.Checked = False
        chkEnableXdsPull.Checked = False
        chkPushFiles.Checked = False
        chkAlwaysSequential.Checked = False
        chkCompressBeforePush.Checked = False
        chkEnableXdsPush.Checked = False
        cboRemPullFldr.Items.Clear()
        cboRemPushFldr.Items.Clear()
        cboRemPullFldr.Text = ""
        cboRemPushFldr.Text = ""
        ' The default pattern captures a word, a dot and a word, and "$1$2$3" joins them back
        ' together, so names are unchanged. For example, report.txt gives report, . and txt, which
        ' rebuilds report.txt.
        txtPullMatchPattern.Text = "(^\w+)(\.)(\w+)"
        txtPushMatchPattern.Text = "(^\w+)(\.)(\w+)"
        txtMaxFilesToCompress.Text = CStr(5000)
        txtThresholdLimitToArchive.Text = CStr(1000)
        txtPushHoldDownLoop.Text = CStr(100)
        txtPullHoldDownLoop.Text = CStr(100)
        txtPullFileExpr.Text = "$1$2$3"
        txtPushFileExpr.Text = "$1$2$3"

        optPushEncryptNone.Checked = True
        ' An index of -1 leaves no encryption level selected.
        cboPushEncryptionLevel.SelectedIndex = -1
        cboPullEncryptionLevel.SelectedIndex = -1

        optPullEncryptNone.Checked = True
        ' If this changes the archive index, its handler puts the placeholder text into the push
        ' archive box, replacing the blank set above.
        cboArchiveMode.SelectedIndex = 2 'don't archive
        txtThresholdLimitToArchive.Enabled = False
        chkEncryptConfig.Checked = False

        CyveLor.Utils.AtlasTraceDebug("End ClearValues: Configuration")
    End Sub

End Class

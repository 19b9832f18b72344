' Manages shuttles in the configuration form: it creates, deletes and switches shuttles, fills in
' defaults, picks folders and checks numeric fields. Shuttle names are kept in the comma-separated
' SHUTTLES value under appSettings in the service's config file. Each shuttle also has a section
' declaration and an element of the same name under configuration, and the new and delete handlers
' edit that file directly with XmlDocument. After either change, BuildShuttleList and
' LoadShuttleCBO refill the combo box. The ShuttleChanged flag controls whether
' cboShuttles_SelectedIndexChanged loads anything, and that handler clears the flag together with
' DataChanged.
Imports System.Xml
Imports System.Windows.Forms.DialogResult
Imports System.Xml.XPath
Imports AtlasConnectEncryption.Crypto
Imports CyveLor.CyveLor
Imports CyveLor
Imports NorteTor.Config
Imports System.Text.RegularExpressions
Imports System.Configuration
Imports System.ServiceProcess
Imports System.Net.Mail

Partial Public Class Configuration
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Gets a name and an optional source shuttle from the NewShuttle dialog and rejects names that
    ''' are invalid or already used. It then registers the shuttle and selects it, puts default
    ''' values into the form, and, if a source was chosen, loads that shuttle's values over the
    ''' defaults.
    ''' </summary>
    Private Sub btnNew_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnNew.Click
        CyveLor.Utils.AtlasTraceDebug("Entered btnNew_Click: Configuration")
        Try
            Dim sShuttleName As String = ""
            Dim sCopyFromShuttle As String = ""
            Dim objNewShuttleDialog As New NewShuttle()
            objNewShuttleDialog.cboCopyFromShuttle.Items.Clear()
            ' The blank first entry lets the user choose no source. A NullReferenceException from
            ' an unset mShuttleList is swallowed, so the dialog still opens with only the blank
            ' entry.
            Try
                objNewShuttleDialog.cboCopyFromShuttle.Items.Add("")
                For Each s As String In mShuttleList
                    If s <> "" Then
                        objNewShuttleDialog.cboCopyFromShuttle.Items.Add(s)
                    End If
                Next
            Catch ex As NullReferenceException
            End Try
            ' The handler goes on or stops based only on the trimmed name text. An empty name ends
            ' it at the next test, whichever button closed the dialog.
            objNewShuttleDialog.ShowDialog(Me)
            sShuttleName = objNewShuttleDialog.txtNewShuttle.Text.Trim
            sCopyFromShuttle = objNewShuttleDialog.cboCopyFromShuttle.Text.Trim
            objNewShuttleDialog = Nothing

            If sShuttleName = String.Empty Then
                Exit Sub
            Else
                ' The pattern matches any character that is not an ASCII letter or digit. "Site1"
                ' passes, while "Site_1" or "Site 1" is rejected; leading and trailing spaces were
                ' already trimmed, so only inner spaces reach this test.
                Dim pattern As String = "[^a-zA-Z0-9]"
                Dim rx As New Regex(pattern, RegexOptions.Singleline)

                If rx.Match(sShuttleName).Success Then
                    MsgBox("Shuttle Name cannot allow Special Characters", MsgBoxStyle.Information)
                    Exit Sub
                End If
                ' A name starting with a digit, such as "1Site", is rejected. The name is later
                ' used as an element name under configuration, as btnDelete_Click shows.
                If IsNumeric(sShuttleName.Substring(0, 1)) Then
                    MsgBox("Shuttle Name should start with a Alphabet", MsgBoxStyle.Information)
                    Exit Sub
                End If
                Dim objXmlDoc As New Xml.XmlDocument
                ' The config file is read fresh from the application folder, so the duplicate
                ' check compares against what is saved on disk.
                objXmlDoc.Load(Application.StartupPath + "\atlasconnectservice.exe.config")
                Try
                    For Each node As XmlNode In objXmlDoc.GetElementsByTagName("appSettings")(0).ChildNodes
                        If node.LocalName.ToLower = "add" Then
                            If node.Attributes("key").Value = "SHUTTLES" Then
                                Dim Shuttles As String() = node.Attributes("value").Value.Split(CChar(","))
                                For searchIDX As Integer = 0 To Shuttles.Length - 1
                                    ' The comparison ignores case, so "site1" clashes with an
                                    ' existing "Site1". Entries come from a plain comma split with
                                    ' no trimming, so an entry stored with spaces around it would
                                    ' not match.
                                    If Shuttles(searchIDX).ToUpper = sShuttleName.ToUpper Then
                                        MsgBox("Shuttle Name cannot allow Duplicate Names", MsgBoxStyle.Information)
                                        Exit Sub
                                    End If
                                Next
                            End If
                        End If
                    Next
                Finally
                End Try
                ' Order matters here. The new name is listed and its section is added first.
                ' ShuttleChanged is then set so that assigning SelectedItem after the list is
                ' rebuilt and the combo is refilled raises SelectedIndexChanged and loads the new
                ' shuttle.
                tbcServiceConf.SelectedIndex = 1
                BuildShuttleList(sShuttleName)
                AddConfigSection(sShuttleName)
                ShuttleChanged = True
                BuildShuttleList("")
                LoadShuttleCBO()
                cboShuttles.SelectedItem = sShuttleName

                ' These defaults overwrite whatever that load put into the controls. 100000 is the
                ' largest chunk size that txtChunkSize_Validating accepts without a warning, and
                ' 5000, 1000 and 100 are the upper limits of their own validators.
                chkAlwaysSequential.Checked = True
                cboLogMode.SelectedIndex = 0
                txtChunkSize.Text = "100000"
                txtPushInterval.Text = "60"
                txtInterval.Text = "60"
                txtPullExt.Text = ".creating"
                txtTransferUrl.Text = "https://[Server Name]/atlasconnect/filetransfer.asmx"
                txtPARUrl.Text = "https://[Server Name]/atlasconnect/IheMtomEncService.svc"
                txtRSQUrl.Text = "https://[Server Name]/atlasconnect/IheTextEncService.svc"
                txtRDSUrl.Text = "https://[Server Name]/atlasconnect/IheMtomEncService.svc"

                ' The default pattern captures a base name of word characters and hyphens, a dot,
                ' and an extension. "$1$2$3" puts the three groups back together, so
                ' "report-1.txt" maps to "report-1.txt" unchanged.
                txtPullMatchPattern.Text = "^([\w-]+)(\.)(\w+)"
                txtPushMatchPattern.Text = "^([\w-]+)(\.)(\w+)"
                txtMaxFilesToCompress.Text = CStr(5000)
                txtThresholdLimitToArchive.Text = CStr(1000)
                txtPushHoldDownLoop.Text = CStr(100)
                txtPullHoldDownLoop.Text = CStr(100)
                optPullEncryptNone.Checked = True
                optPushEncryptNone.Checked = True
                txtPullFileExpr.Text = "$1$2$3"
                txtPushFileExpr.Text = "$1$2$3"
                ' Index 2 is the archive mode for which cmdPushDirectory_Click does not derive an
                ' archive folder, and the threshold box is disabled to match it.
                cboArchiveMode.SelectedIndex = 2
                txtThresholdLimitToArchive.Enabled = False
                ' HandleConfigFile is called with False for the selected new shuttle while the
                ' defaults are in place, and only then does ValidateIheITIActivated run.
                HandleConfigFile(False, CStr(cboShuttles.SelectedItem))
                ValidateIheITIActivated()
                ' For a copy, the source shuttle's values are loaded over the defaults. Push and
                ' pull are then unchecked, so the copy starts with both transfers turned off.
                If Not sCopyFromShuttle = String.Empty Then
                    'getting the Source Values
                    HandleConfigFile(True, sCopyFromShuttle)
                    chkPushFiles.Checked = False
                    chkPullFiles.Checked = False
                End If
            End If
        Catch ex As Exception
            ' Any failure, such as a config file that is missing or cannot be parsed, shows only
            ' the exception text. Steps that already ran are not undone.
            MsgBox(ex.Message)
        End Try
        CyveLor.Utils.AtlasTraceDebug("End btnNew_Click: Configuration")
    End Sub

    ''' <summary>
    ''' After the user confirms, the handler backs up the config file. It then removes the shuttle's
    ''' element, its SHUTTLES entry and its section declaration, saves the file, and refreshes the
    ''' list and the form.
    ''' </summary>
    Private Sub btnDelete_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnDelete.Click
        CyveLor.Utils.AtlasTraceDebug("Entered btnDelete_Click: Configuration")
        Try
            If MessageBox.Show("The selected shuttle will be permanently deleted. Are you sure you want to delete the shuttle?", "Alert Message", MessageBoxButtons.YesNo) = System.Windows.Forms.DialogResult.Yes Then
                Dim copyconfigfile As New IO.FileInfo(Application.StartupPath & "\AtlasConnectService.exe.config")
                ' The backup is named with a timestamp of date, hours, minutes and milliseconds.
                ' CopyTo without overwrite throws if that name already exists, and the outer Catch
                ' then stops the delete before any edit is made.
                copyconfigfile.CopyTo(Application.StartupPath & "\AtlasConnectService.exe.config." + String.Format("{0:yyyyMMdd_HHmmfff}", DateTime.Now))
                Dim objXmlDoc As New Xml.XmlDocument
                objXmlDoc.Load(Application.StartupPath + "\atlasconnectservice.exe.config")
                ' The element named after the shuttle directly under configuration is removed only
                ' when it exists.
                If objXmlDoc.SelectSingleNode("configuration/" & cboShuttles.SelectedItem) IsNot Nothing Then
                    objXmlDoc.SelectSingleNode("configuration").RemoveChild(objXmlDoc.SelectSingleNode("configuration/" & cboShuttles.SelectedItem))
                End If
                Try
                    For Each node As XmlNode In objXmlDoc.GetElementsByTagName("appSettings")(0).ChildNodes
                        If node.LocalName.ToLower() = "add" Then
                            If (node.Attributes("key").Value() = "SHUTTLES") Then
                                Dim Shuttles As String() = node.Attributes("value").Value.Split(CChar(","))
                                Dim KeptShuttles As String()
                                ' The kept array holds one fewer item than the list, because
                                ' exactly one entry is expected to match. For "A,B,C", deleting B
                                ' gives a two-item array joined as "A,C". This comparison is
                                ' case-sensitive, unlike the one in btnNew_Click.
                                ReDim KeptShuttles(Shuttles.Length - 2)
                                Dim idx As Integer = 0
                                For Each s As String In Shuttles
                                    If s <> cboShuttles.SelectedItem Then
                                        KeptShuttles(idx) = s
                                        idx += 1
                                    End If
                                Next
                                node.Attributes("value").Value = Join(KeptShuttles, ",")
                                Exit For
                            End If
                        End If
                    Next
                Finally

                End Try
                ' Only the first section element whose name attribute matches is removed. The loop
                ' stops there, so it does not go on over the node list it has just changed.
                For Each node As XmlNode In objXmlDoc.GetElementsByTagName("section")
                    If node.Attributes("name").Value = cboShuttles.SelectedItem Then
                        node.ParentNode.RemoveChild(node)
                        Exit For
                    End If
                Next
                ' A single Save writes all three removals together, and the timestamped backup
                ' keeps the earlier content.
                objXmlDoc.Save(Application.StartupPath + "\atlasconnectservice.exe.config")
                _configChanged = True
                ' ShuttleChanged is set so that selecting index 0 below loads the first remaining
                ' shuttle through cboShuttles_SelectedIndexChanged.
                ShuttleChanged = True
                BuildShuttleList("")
                LoadShuttleCBO()
                If cboShuttles.Items.Count > 0 Then
                    cboShuttles.SelectedIndex = 0
                Else
                    ' With no shuttles left, the values are cleared and the setting groups are
                    ' disabled. cboShuttles_SelectedIndexChanged enables them again once the combo
                    ' has items.
                    cboShuttles.SelectedIndex = -1
                    ClearValues()
                    gbException.Enabled = False
                    gbGeneralSettings.Enabled = False
                    gbPull.Enabled = False
                    gbPushSettings.Enabled = False
                    gbClientInfo.Enabled = False
                    gbPowerUser.Enabled = False
                    pnlOtherConfig.Enabled = False
                End If
                ' DataChanged is reset so that the refresh caused by the delete is not later
                ' treated as unsaved edits.
                DataChanged = False
            End If
        Catch ex As Exception
            ' Every failure shows the same generic message. If it happens before Save, the config
            ' file on disk is unchanged.
            MsgBox("Error Deleting Shuttle")
        End Try
        CyveLor.Utils.AtlasTraceDebug("End btnDelete_Click: Configuration")
    End Sub

    ''' <summary>
    ''' URL, user name and password must all be non-blank after trimming; otherwise the user is sent
    ''' to tab 1. For a power user, both remote folder combos are filled from the server's user list
    ''' and preselected.
    ''' </summary>
    Private Sub btnDefaults_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnDefaults.Click
        Try
            If (Trim(txtTransferUrl.Text).Length <> 0 And Trim(txtUserName.Text).Length <> 0 And Trim(txtPassword.Text).Length <> 0) Then
                Dim objConfig As NorteTor.Config.IShuttleConfig = New NorteTor.Config.UserConfig()
                objConfig.UserName = txtUserName.Text.Trim
                objConfig.Password = txtPassword.Text.Trim
                objConfig.URL = txtTransferUrl.Text.Trim
                ' The parameters are built from a fresh UserConfig. Only the user name, password
                ' and URL come from the form, so SectionName and SiteID are whatever that object
                ' holds after construction.
                m_ShuttleParams = New LogShuttleParams(objConfig.UserName, objConfig.SectionName, objConfig.SiteID, m_ClientConfig.ACClientServiceName, False, "")

                ' For a user who is not a power user, the remote folder combos are left exactly as
                ' they were.
                If (NorteTor.Transfer.IsPowerUser(m_ClientConfig, objConfig, m_ShuttleParams)) Then
                    ' DropDownList limits the remote folders to the entries added below.
                    cboRemPullFldr.DropDownStyle = ComboBoxStyle.DropDownList
                    cboRemPushFldr.DropDownStyle = ComboBoxStyle.DropDownList
                    cboRemPullFldr.Items.Clear()
                    cboRemPushFldr.Items.Clear()
                    Dim ds As DataSet = NorteTor.Transfer.GetUsers(m_ClientConfig, objConfig)
                    For Each row As DataRow In ds.Tables(0).Rows
                        ' Each returned user adds two entries to both combos; for example, user
                        ' "abc" adds "\abc\INBOX" and "\abc\OUTBOX".
                        cboRemPullFldr.Items.Add("\" & row("USER") & "\INBOX")
                        cboRemPullFldr.Items.Add("\" & row("USER") & "\OUTBOX")
                        cboRemPushFldr.Items.Add("\" & row("USER") & "\INBOX")
                        cboRemPushFldr.Items.Add("\" & row("USER") & "\OUTBOX")
                    Next row

                    Dim pullIndex As Integer
                    For pullIndex = 0 To cboRemPullFldr.Items.Count - 1
                        ' The current user's OUTBOX is preselected for pull and their INBOX for
                        ' push, using an exact, case-sensitive match. If the user is not in the
                        ' returned list, the selection stays unchanged.
                        If cboRemPullFldr.Items.Item(pullIndex).ToString = "\" + Trim(txtUserName.Text) + "\OUTBOX" Then
                            cboRemPullFldr.SelectedIndex = pullIndex
                            Exit For
                        End If
                    Next

                    Dim pushIndex As Integer
                    For pushIndex = 0 To cboRemPushFldr.Items.Count - 1
                        If cboRemPushFldr.Items.Item(pushIndex).ToString = "\" + Trim(txtUserName.Text) + "\INBOX" Then
                            cboRemPushFldr.SelectedIndex = pushIndex
                            Exit For
                        End If
                    Next
                End If


            Else
                MsgBox("Please complete the Common Parameters")
                txtUserName.Focus()
                tbcServiceConf.SelectedIndex = 1
            End If
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Matches on a substring of the process name, so any process whose name contains the given
    ''' text counts. The first hit returns True.
    ''' </summary>
    Public Function IsProcessOpen(name As String) As Boolean
        For Each clsProcess In Process.GetProcesses()
            If clsProcess.ProcessName.Contains(name) Then
                Return True
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' Starts the log viewer from the application base directory with the argument "AC", unless a
    ''' process with a matching name is already running.
    ''' </summary>
    Private Sub btnALogViewer_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

        Try
            Dim appPath As String = AppDomain.CurrentDomain.BaseDirectory + "\" + "ALogViewer.exe"
            Dim startInfo As New System.Diagnostics.ProcessStartInfo(appPath, "AC")
            If Not IsProcessOpen("ALogViewer") Then
                Process.Start(startInfo)
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Shows the proxy settings dialog modally and disposes it once it closes.
    ''' </summary>
    Private Sub btnConfigProxySettings_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnConfigProxySettings.Click
        Dim dlgProxy As ProxySettings = Nothing
        Try
            dlgProxy = New ProxySettings()
            dlgProxy.ShowDialog(Me)
            dlgProxy.Dispose()
        Finally
            If dlgProxy IsNot Nothing Then
                dlgProxy = Nothing
            End If
        End Try
    End Sub

    ''' <summary>
    ''' The folder dialog opens at the current push folder. When the archive mode is not index 2,
    ''' the archive folder is derived as push folder plus "\Archive", so "C:\Push" gives
    ''' "C:\Push\Archive". An empty archive box is filled without asking; a different one is
    ''' replaced only if the user confirms.
    ''' </summary>
    Private Sub cmdPushDirectory_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdPushDirectory.Click
        With fbdDialog
            .SelectedPath = txtPushDirectory.Text
            .ShowDialog()
            txtPushDirectory.Text = .SelectedPath
            If (cboArchiveMode.SelectedIndex <> 2) Then
                Dim strMatchArchiveDirectory As String = .SelectedPath & "\Archive"
                If txtPushArchiveDirectory.Text.Trim = String.Empty Then
                    txtPushArchiveDirectory.Text = strMatchArchiveDirectory
                Else
                    If txtPushArchiveDirectory.Text <> strMatchArchiveDirectory Then
                        If MsgBox("Archive directory will be re-evaluated. Do you wish to proceed?", _
                                  MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then
                            txtPushArchiveDirectory.Text = strMatchArchiveDirectory
                        End If
                    Else
                        txtPushArchiveDirectory.Text = strMatchArchiveDirectory
                    End If
                End If
            End If
        End With
    End Sub

    Private Sub btnPushArchiveDirectory_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnPushArchiveDirectory.Click
        With fbdDialog
            .SelectedPath = txtPushArchiveDirectory.Text
            .ShowDialog()
            ' The archive folder is refused only when it exactly equals a non-empty push folder.
            ' The comparison is a plain string match, so a difference in case or a trailing
            ' separator gets past it.
            If ((txtPushDirectory.Text.Trim <> String.Empty) And (txtPushDirectory.Text = .SelectedPath)) Then
                MsgBox("Archive directory cannot be same as the push directory", MsgBoxStyle.Critical, "Configuration Error")
            Else
                txtPushArchiveDirectory.Text = .SelectedPath
            End If
        End With
    End Sub

    Private Sub cmdPullDirectory_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdPullDirectory.Click
        With fbdDialog
            .SelectedPath = txtPullDir.Text
            .ShowDialog()
            txtPullDir.Text = .SelectedPath
        End With
    End Sub

    ''' <summary>
    ''' One handler serves all four regex help buttons. It opens the help file by a relative path,
    ''' and if that launch throws, it offers the online help instead.
    ''' </summary>
    Private Sub btnRegexHelp_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnRegexHelp4.Click, btnRegexHelp3.Click, btnRegexHelp2.Click, btnRegexHelp.Click
        Try
            Process.Start("Regex.chm")
        Catch ex As Exception
            If MsgBox("Regular Expressions file is not available. Press OK to go to web help file. Press CANCEL to exit.", MsgBoxStyle.Information + MsgBoxStyle.OkCancel, "Regular Expressions help") = MsgBoxResult.Ok Then
                Process.Start("http://www.regular-expressions.info")
            End If
        End Try
    End Sub

    Private Sub txtPushInterval_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles txtPushInterval.Validating
        CyveLor.Utils.AtlasTraceDebug("Entered txtPushInterval_Validating: Configuration")
        ' IsNumeric accepts decimals, and CLng rounds halves to even, so "60.5" is stored as "60"
        ' and "61.5" as "62". Setting Cancel keeps focus in the box until the value is numeric.
        If Not IsNumeric(txtPushInterval.Text) Then
            MsgBox("The Push Interval must be a numeric integer.", MsgBoxStyle.Exclamation, "Validation Error")
            e.Cancel = True
        Else
            txtPushInterval.Text = CStr(CLng(txtPushInterval.Text))
        End If
        CyveLor.Utils.AtlasTraceDebug("End txtPushInterval_Validating: Configuration")
    End Sub

    Private Sub txtInterval_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles txtInterval.Validating
        CyveLor.Utils.AtlasTraceDebug("Entered txtInterval_Validating: Configuration")
        If Not IsNumeric(txtInterval.Text) Then
            MsgBox("The Pull Interval must be a numeric integer.", MsgBoxStyle.Exclamation, "Validation Error")
            e.Cancel = True
        Else
            txtInterval.Text = CStr(CLng(txtInterval.Text))
        End If
        CyveLor.Utils.AtlasTraceDebug("End txtInterval_Validating: Configuration")
    End Sub

    ''' <summary>
    ''' The range check runs on the rounded value, so "0.4" becomes 0 and is rejected, while
    ''' "5000.4" becomes 5000 and passes. Accepted text is rewritten as a plain integer, so "12.0"
    ''' becomes "12".
    ''' </summary>
    Private Sub txtMaxFilesToCompress_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles txtMaxFilesToCompress.Validating
        CyveLor.Utils.AtlasTraceDebug("Entered txtMaxFilesToCompress_Validating: Configuration")
        If Not IsNumeric(txtMaxFilesToCompress.Text) Then
            MsgBox("The Max Files to Compress must be a numeric integer between 1 and 5000.", MsgBoxStyle.Exclamation, "Validation Error")
            e.Cancel = True
        ElseIf CLng(txtMaxFilesToCompress.Text) < 1 Or CLng(txtMaxFilesToCompress.Text) > 5000 Then
            MsgBox("The Max Files to Compress must be a numeric integer between 1 and 5000.", MsgBoxStyle.Exclamation, "Validation Error")
            e.Cancel = True
        Else
            txtMaxFilesToCompress.Text = CStr(CLng(txtMaxFilesToCompress.Text))
        End If
        CyveLor.Utils.AtlasTraceDebug("End txtMaxFilesToCompress_Validating: Configuration")
    End Sub

    ''' <summary>
    ''' Same rule as the max-files check, with an allowed range of 1 to 100.
    ''' </summary>
    Private Sub txtPushHoldDownLoop_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles txtPushHoldDownLoop.Validating
        CyveLor.Utils.AtlasTraceDebug("Entered txtPushHoldDownLoop_Validating: Configuration")
        If Not IsNumeric(txtPushHoldDownLoop.Text) Then
            MsgBox("The Push Hold Down Loop must be a numeric integer between 1 and 100.", MsgBoxStyle.Exclamation, "Validation Error")
            e.Cancel = True
        ElseIf CLng(txtPushHoldDownLoop.Text) < 1 Or CLng(txtPushHoldDownLoop.Text) > 100 Then
            MsgBox("The Push Hold Down Loop must be a numeric integer between 1 and 100.", MsgBoxStyle.Exclamation, "Validation Error")
            e.Cancel = True
        Else
            txtPushHoldDownLoop.Text = CStr(CLng(txtPushHoldDownLoop.Text))
        End If
        CyveLor.Utils.AtlasTraceDebug("End txtPushHoldDownLoop_Validating: Configuration")
    End Sub

    ''' <summary>
    ''' Same rule as the push hold-down check, with an allowed range of 1 to 100.
    ''' </summary>
    Private Sub txtPullHoldDownLoop_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles txtPullHoldDownLoop.Validating
        CyveLor.Utils.AtlasTraceDebug("Entered txtPullHoldDownLoop_Validating: Configuration")
        If Not IsNumeric(txtPullHoldDownLoop.Text) Then
            MsgBox("The Pull Hold Down Loop must be a numeric integer between 1 and 100.", MsgBoxStyle.Exclamation, "Validation Error")
            e.Cancel = True
        ElseIf CLng(txtPullHoldDownLoop.Text) < 1 Or CLng(txtPullHoldDownLoop.Text) > 100 Then
            MsgBox("The Pull Hold Down Loop must be a numeric integer between 1 and 100.", MsgBoxStyle.Exclamation, "Validation Error")
            e.Cancel = True
        Else
            txtPullHoldDownLoop.Text = CStr(CLng(txtPullHoldDownLoop.Text))
        End If
        CyveLor.Utils.AtlasTraceDebug("End txtPullHoldDownLoop_Validating: Configuration")
    End Sub

    ''' <summary>
    ''' Accepts rounded values from 1 to 1000 and rewrites accepted text as a plain integer.
    ''' </summary>
    Private Sub txtThresholdLimitToArchive_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles txtThresholdLimitToArchive.Validating
        CyveLor.Utils.AtlasTraceDebug("Entered txtThresholdLimitToArchive_Validating: Configuration")
        If Not IsNumeric(txtThresholdLimitToArchive.Text) Then
            MsgBox("The Max Files to Compress must be a numeric", MsgBoxStyle.Exclamation, "Validation Error")
            e.Cancel = True
        ElseIf CLng(txtThresholdLimitToArchive.Text) < 1 Or CLng(txtThresholdLimitToArchive.Text) > 1000 Then
            MsgBox("The Threshold Limit must be a numeric integer between 1 and 1000.", MsgBoxStyle.Exclamation, "Validation Error")
            e.Cancel = True
        Else
            txtThresholdLimitToArchive.Text = CStr(CLng(txtThresholdLimitToArchive.Text))
        End If
        CyveLor.Utils.AtlasTraceDebug("End txtThresholdLimitToArchive_Validating: Configuration")
    End Sub

    ''' <summary>
    ''' Each edit clears the warned flag, so the size limit in txtChunkSize_Validating applies
    ''' again, and marks the form as changed.
    ''' </summary>
    Private Sub txtChunkSize_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtChunkSize.TextChanged
        mblnWarnedChunkSize = False
        DataChanged = True
    End Sub

    Private Sub txtChunkSize_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles txtChunkSize.Validating
        CyveLor.Utils.AtlasTraceDebug("Entered txtChunkSize_Validating: Configuration")
        If Not IsNumeric(txtChunkSize.Text) Then
            MsgBox("The Chunk Size must be a numeric integer.", MsgBoxStyle.Exclamation, "Validation Error")
            e.Cancel = True
        Else
            txtChunkSize.Text = CStr(CLng(txtChunkSize.Text))
            ' The value is normalized first, so "150000.2" becomes "150000", exceeds the limit
            ' while the flag is clear, and is rejected with focus kept. "100000" passes.
            If CDbl(txtChunkSize.Text) > 100000 AndAlso Not mblnWarnedChunkSize Then
                MsgBox("Chunk Size should not be more than 100,000 bytes.", MsgBoxStyle.Exclamation, "Validation Error")
                e.Cancel = True
            End If
        End If
        CyveLor.Utils.AtlasTraceDebug("End txtChunkSize_Validating: Configuration")
    End Sub

    ''' <summary>
    ''' Does nothing unless ShuttleChanged is set. It loads the selected shuttle, or nothing when no
    ''' item is selected, refreshes the XDS push state and enables the groups. CurrentShuttle is
    ''' recorded only after the load, so the revert in SelectionChangeCommitted returns to the last
    ''' loaded shuttle.
    ''' </summary>
    Private Sub cboShuttles_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboShuttles.SelectedIndexChanged
        CyveLor.Utils.AtlasTraceDebug("Entered cboShuttles_SelectedIndexChanged: Configuration")
        If (ShuttleChanged) Then
            If (cboShuttles.SelectedItem Is Nothing) Then
                HandleConfigFile(True, "")
            Else
                HandleConfigFile(True, CStr(cboShuttles.SelectedItem))
                chkEnableXdsPush_CheckedChanged(chkEnableXdsPush, Nothing)
            End If

            If cboShuttles.Items.Count > 0 Then
                gbException.Enabled = True
                gbGeneralSettings.Enabled = True
                gbPull.Enabled = True
                gbPushSettings.Enabled = True
                gbClientInfo.Enabled = True
                pnlOtherConfig.Enabled = True
            End If
            tbcServiceConf_SelectedIndexChanged(sender, e)
            CurrentShuttle = CStr(cboShuttles.SelectedItem)

            ' Both flags are cleared so the values just loaded are not seen as edits and a
            ' repeated event does not load them again.
            DataChanged = False
            ShuttleChanged = False
        End If
        CyveLor.Utils.AtlasTraceDebug("End cboShuttles_SelectedIndexChanged: Configuration")
    End Sub

    ''' <summary>
    ''' When there are unsaved edits, the result of SaveChangedData decides what happens. 0 goes on
    ''' only if DataSaved reports success, 1 goes on, and 2 sets CurrentShuttle back as the
    ''' selection without loading it.
    ''' </summary>
    Private Sub cboShuttles_SelectionChangeCommitted(ByVal sender As Object, ByVal e As EventArgs) Handles cboShuttles.SelectionChangeCommitted

        If (DataChanged) Then
            Select Case SaveChangedData(Me, DataChanged, Nothing)
                Case 0
                    If Not DataSaved() Then
                        ShuttleChanged = False
                        Return
                    Else
                        ShuttleChanged = True
                    End If
                Case 1
                    ShuttleChanged = True
                Case 2
                    ShuttleChanged = False
                    cboShuttles.SelectedItem = CurrentShuttle
            End Select
        Else
            ShuttleChanged = True
        End If
        ' Mono raises SelectedIndexChanged before this event, so the pick is loaded here; the load
        ' clears ShuttleChanged, so a SelectedIndexChanged after it loads nothing again.
        If ShuttleChanged Then cboShuttles_SelectedIndexChanged(sender, e)
    End Sub

End Class

' Normalises the appSettings section of a configuration XML document, checks the push and pull
' transfer settings entered on the form, and keeps dependent controls in step with their
' checkboxes and radio buttons. ValidateConfigParam rebuilds appSettings so it holds exactly the
' fourteen required keys. Existing non-empty values are kept and defaults fill the rest.
' ValidateInput collects every push and pull problem into one message and reports the outcome
' through its Boolean result. The KeyPress handlers limit the interval fields to digits, which the
' integer conversion in ValidateInput depends on. The checkbox and radio handlers enable or clear
' the encryption-level and SMTP credential controls and set DataChanged.
Imports System.Data.SqlClient
Imports CyveLor
Imports System.IO
Imports System.Xml
Imports System.ServiceProcess
Imports System.Text
Imports AtlasConnectEncryption

Partial Public Class Configuration
    Inherits Form

#Region "Class Level Variables"

#End Region
#Region "Enums"
    ''' <summary>
    ''' Values start at 1, so a stored 0 matches no named mode.
    ''' </summary>
    Public Enum UpdateModes
        Daily = 1
        Weekly = 2
        Monthly = 3
    End Enum

    ''' <summary>
    ''' Sunday is 0 and Monday through Saturday are 1 to 6, the same numbering as System.DayOfWeek,
    ''' so converting between the two by integer keeps the same day.
    ''' </summary>
    Public Enum UpdateWeeks
        Monday = 1
        Tuesday = 2
        Wednesday = 3
        Thursday = 4
        Friday = 5
        Saturday = 6
        Sunday = 0
    End Enum
#End Region

    ''' <summary>
    ''' Works in place on the document passed in. It reads the current appSettings values, removes
    ''' every child, then writes back one add element per required key. A key with a stored
    ''' non-empty value keeps that value; any other required key gets its default from the parallel
    ''' list.
    ''' </summary>
    Private Sub ValidateConfigParam(ByRef xDoc As XmlDocument)
        ' lstRequiredConstant, lstRequiredValue and htRecord are parallel by index: entry i of the
        ' default list belongs to key i, so adding a key means adding to all three at the same
        ' position.
        Dim lstRequiredConstant As New ArrayList
        lstRequiredConstant.Add("EXCEPTION_EMAIL_FROM") 'index 0
        lstRequiredConstant.Add("EXCEPTION_EMAIL_SERVER")
        lstRequiredConstant.Add("EXCEPTION_EMAIL_TO_LIST")
        lstRequiredConstant.Add("EXCEPTION_EMAIL_ENABLE_SSL")
        lstRequiredConstant.Add("EXCEPTION_EMAIL_ENABLE_SMTP_AUTHENTICATION")
        lstRequiredConstant.Add("EXCEPTION_EMAIL_SERVER_PORT")
        lstRequiredConstant.Add("EXCEPTION_EMAIL_USERNAME")
        lstRequiredConstant.Add("EXCEPTION_EMAIL_PASSWORD")
        lstRequiredConstant.Add("APPFOLDERNAME")
        lstRequiredConstant.Add("MANUALDOWNLOAD")
        lstRequiredConstant.Add("WEB")
        lstRequiredConstant.Add("INTERVAL")
        lstRequiredConstant.Add("UPDATETIME")
        lstRequiredConstant.Add("WEEKMONTHDAY")

        Dim lstRequiredValue As New ArrayList 'These will be subsituted if corresponding key's value not available
        lstRequiredValue.Add("[Enter From Email]") 'index 0
        lstRequiredValue.Add("[Enter Email Server]")
        lstRequiredValue.Add("[Enter To email (can list with commas)]")
        lstRequiredValue.Add("false")
        lstRequiredValue.Add("false")
        lstRequiredValue.Add("0")
        lstRequiredValue.Add("")
        lstRequiredValue.Add("")
        lstRequiredValue.Add("")
        lstRequiredValue.Add("0")
        lstRequiredValue.Add("https://[Server Name]/atlasconnect/filetransfer.asmx")
        lstRequiredValue.Add("1")
        lstRequiredValue.Add("09:00 AM")
        lstRequiredValue.Add("5")


        ' Every required key starts blank, so a key missing from the file and a key present with a
        ' blank value are treated alike and both receive the default.
        Dim htRecord As New Hashtable
        htRecord.Add(lstRequiredConstant(0), "") 'index 0
        htRecord.Add(lstRequiredConstant(1), "")
        htRecord.Add(lstRequiredConstant(2), "")
        htRecord.Add(lstRequiredConstant(3), "")
        htRecord.Add(lstRequiredConstant(4), "")
        htRecord.Add(lstRequiredConstant(5), "")
        htRecord.Add(lstRequiredConstant(6), "")
        htRecord.Add(lstRequiredConstant(7), "")
        htRecord.Add(lstRequiredConstant(8), "")
        htRecord.Add(lstRequiredConstant(9), "")
        htRecord.Add(lstRequiredConstant(10), "")
        htRecord.Add(lstRequiredConstant(11), "")
        htRecord.Add(lstRequiredConstant(12), "")
        htRecord.Add(lstRequiredConstant(13), "")

        ' The document must contain an appSettings element; only the first one found is read and
        ' rebuilt.
        Dim apSettingsNode As XmlNode = xDoc.GetElementsByTagName("appSettings")(0)
        For Each settingNode As XmlNode In apSettingsNode
            ' Only add elements are read, and each one is expected to carry both a key and a value
            ' attribute. Comments and other child nodes are skipped here and discarded by
            ' RemoveAll below.
            If settingNode.LocalName.ToLower = "add" Then
                Dim xKey As String
                xKey = settingNode.Attributes("key").Value

                ' If a required key appears more than once, the later value overwrites the earlier
                ' one. Keys not in the required list are never recorded, so they do not survive
                ' the rebuild.
                If xKey = lstRequiredConstant(0) Then
                    htRecord(lstRequiredConstant(0)) = settingNode.Attributes("value").Value
                ElseIf xKey = lstRequiredConstant(1) Then
                    htRecord(lstRequiredConstant(1)) = settingNode.Attributes("value").Value
                ElseIf xKey = lstRequiredConstant(2) Then
                    htRecord(lstRequiredConstant(2)) = settingNode.Attributes("value").Value
                ElseIf xKey = lstRequiredConstant(3) Then
                    htRecord(lstRequiredConstant(3)) = settingNode.Attributes("value").Value
                ElseIf xKey = lstRequiredConstant(4) Then
                    htRecord(lstRequiredConstant(4)) = settingNode.Attributes("value").Value
                ElseIf xKey = lstRequiredConstant(5) Then
                    htRecord(lstRequiredConstant(5)) = settingNode.Attributes("value").Value
                ElseIf xKey = lstRequiredConstant(6) Then
                    htRecord(lstRequiredConstant(6)) = settingNode.Attributes("value").Value
                ElseIf xKey = lstRequiredConstant(7) Then
                    htRecord(lstRequiredConstant(7)) = settingNode.Attributes("value").Value
                ElseIf xKey = lstRequiredConstant(8) Then
                    htRecord(lstRequiredConstant(8)) = settingNode.Attributes("value").Value
                ElseIf xKey = lstRequiredConstant(9) Then
                    htRecord(lstRequiredConstant(9)) = settingNode.Attributes("value").Value
                ElseIf xKey = lstRequiredConstant(10) Then
                    htRecord(lstRequiredConstant(10)) = settingNode.Attributes("value").Value
                ElseIf xKey = lstRequiredConstant(11) Then
                    htRecord(lstRequiredConstant(11)) = settingNode.Attributes("value").Value
                ElseIf xKey = lstRequiredConstant(12) Then
                    htRecord(lstRequiredConstant(12)) = settingNode.Attributes("value").Value
                ElseIf xKey = lstRequiredConstant(13) Then
                    htRecord(lstRequiredConstant(13)) = settingNode.Attributes("value").Value
                End If
            End If
        Next
        ' Clears the section so the loop below can rebuild it in list order without leaving any
        ' duplicates behind.
        apSettingsNode.RemoveAll()

        ' Example: a file where INTERVAL has a blank value and WEB holds a real address comes out
        ' with INTERVAL set to "1", WEB unchanged, and any missing required key added with its
        ' default.
        For i As Integer = 0 To lstRequiredConstant.Count - 1
            ' The empty namespace URI keeps the new add elements in no namespace.
            Dim xNode As XmlNode = xDoc.CreateNode(XmlNodeType.Element, "", "add", "")
            Dim xAttr As XmlAttribute = xDoc.CreateAttribute("key")
            xAttr.Value = CStr(lstRequiredConstant(i))
            xNode.Attributes.Append(xAttr)

            xAttr = xDoc.CreateAttribute("value")
            If htRecord(lstRequiredConstant(i)) = "" Then
                xAttr.Value = CStr(lstRequiredValue(i))
            Else
                xAttr.Value = CStr(htRecord(lstRequiredConstant(i)))
            End If
            xNode.Attributes.Append(xAttr)
            apSettingsNode.AppendChild(xNode)
        Next
    End Sub

    ''' <summary>
    ''' Push checks run only when chkPushFiles is checked, and pull checks only when chkPullFiles is
    ''' checked. Each failing rule adds a line under its section heading. If any line was added, all
    ''' of them are shown in one message box and the function returns False. With both sections
    ''' unchecked it always returns True.
    ''' </summary>
    Private Function ValidateInput() As Boolean
        Dim errMsg As String = String.Empty
        Dim vPushStatus As Boolean = True
        Dim vPullStatus As Boolean = True

        If chkPushFiles.Checked Then
            Dim sbPush As New StringBuilder
            sbPush.AppendLine("Push Validation:")

            If txtPushDirectory.Text.Trim = String.Empty Then
                vPushStatus = False
                sbPush.AppendLine("Push Settings -> Directory -> Required file path.")
            End If
            If txtPushSearchPattern.Text.Trim = String.Empty Then
                vPushStatus = False
                sbPush.AppendLine("Push Settings-> Search Pattern-> Cannot be empty.")
            Else
                ' The pattern must start with one or more characters from the class, which
                ' includes word characters and "*", then a dot, then one or more word characters
                ' or "*". For example, "*.txt" and "data.csv" pass and "report" fails. Because the
                ' match is anchored only at the start, text after the extension is accepted.
                Dim objNotWholePattern As New System.Text.RegularExpressions.Regex("^([\w-*]+)(\.)([\w\*]+)", System.Text.RegularExpressions.RegexOptions.Singleline)
                If Not objNotWholePattern.Match(txtPushSearchPattern.Text).Success Then
                    vPushStatus = False
                    sbPush.AppendLine("Push Settings -> Search Pattern -> Invalid search pattern.")
                End If
            End If
            ' OrElse stops empty text from reaching Convert.ToInt32. The KeyPress handler lets
            ' only digits be typed into the field, so the conversion normally sees a numeric
            ' string. For example, "0" fails the minimum-of-1 rule.
            If txtPushInterval.Text.Trim = String.Empty OrElse Convert.ToInt32(txtPushInterval.Text.Trim) < 1 Then
                vPushStatus = False
                sbPush.AppendLine("Push Settings -> Interval (seconds) -> Minimum time to be is 1 second & Maximum is 99999.")
            End If
            If txtPushMatchPattern.Text.Trim = String.Empty Then
                vPushStatus = False
                sbPush.AppendLine("Push Settings -> Match File Expression -> Cannot be empty. This should be ""^([\w-]+)(\.)(\w+)"".")
            End If
            If txtPushFileExpr.Text.Trim = String.Empty Then
                vPushStatus = False
                sbPush.AppendLine("Push Settings -> Rename File Expression -> Cannot be empty. This should be ""$1$2$3"".")
            End If
            ' The template is checked only when XDS push is enabled as well. File.Exists is given
            ' the path as typed, not trimmed.
            If chkEnableXdsPush.Checked Then
                If txtXdsTemplate.Text.Trim = String.Empty Then
                    vPushStatus = False
                    sbPush.AppendLine("Push Settings -> XD* Template -> Cannot be empty. This should be a valid xslt file.")
                Else
                    If Not File.Exists(txtXdsTemplate.Text) Then
                        vPushStatus = False
                        sbPush.AppendLine("Push Settings -> XD* Template -> File not found.")
                    End If
                End If
            End If
            ' SelectedIndex -1 means no level is selected. optPushEncryptFile_CheckedChanged
            ' normally selects the first level, so this catches a selection that was cleared
            ' afterwards.
            If optPushEncryptFile.Checked AndAlso cboPushEncryptionLevel.SelectedIndex = -1 Then
                vPushStatus = False
                sbPush.AppendLine("Push Settings -> Encryption Level -> Cannot be empty.")
            End If
            ' The push heading and its lines go into errMsg only if at least one push rule failed.
            ' The trailing blank line separates them from any pull section that follows.
            If vPushStatus = False Then
                sbPush.AppendLine("")
                errMsg = sbPush.ToString
            End If

            sbPush = Nothing
        End If

        If chkPullFiles.Checked Then
            Dim sbPull As New StringBuilder
            sbPull.AppendLine("Pull Validation: ")

            If txtPullDir.Text.Trim = String.Empty Then
                vPullStatus = False
                sbPull.AppendLine("Pull Settings -> Directory -> Required file path.")
            End If
            If txtPullExt.Text.Trim = String.Empty Then
                vPullStatus = False
                sbPull.AppendLine("Pull Settings -> Temporary Extention -> Cannot be empty. This should be "".creating""")
            End If
            If txtPullSearchPattern.Text.Trim = String.Empty Then
                vPullStatus = False
                sbPull.AppendLine("Pull Settings -> Search Pattern -> Cannot be empty.")
            Else
                ' Uses the same search-pattern rule as the push section.
                Dim objNotWholePattern As New System.Text.RegularExpressions.Regex("^([\w-*]+)(\.)([\w\*]+)", System.Text.RegularExpressions.RegexOptions.Singleline)
                If Not objNotWholePattern.Match(txtPullSearchPattern.Text).Success Then
                    vPullStatus = False
                    sbPull.AppendLine("Pull Settings -> Search Pattern -> Invalid search pattern.")
                End If
            End If
            If txtInterval.Text.Trim = String.Empty OrElse Convert.ToInt32(txtInterval.Text.Trim) < 1 Then
                vPullStatus = False
                sbPull.AppendLine("Pull Settings -> Interval (seconds) -> Minimum time to be is 1 second & Maximum is 99999")
            End If
            If txtPullMatchPattern.Text.Trim = String.Empty Then
                vPullStatus = False
                sbPull.AppendLine("Pull Settings -> Match File Expression -> Cannot be empty. This should be ""^([\w-]+)(\.)(\w+)""")
            End If
            If txtPullFileExpr.Text.Trim = String.Empty Then
                vPullStatus = False
                sbPull.AppendLine("Pull Settings -> Rename File Expression -> Cannot be empty. This should be ""$1$2$3""")
            End If
            If optPullEncryptFile.Checked AndAlso cboPullEncryptionLevel.SelectedIndex = -1 Then
                vPullStatus = False
                sbPull.AppendLine("Pull Settings -> Encryption Level -> Cannot be empty.")
            End If
            If vPullStatus = False Then
                sbPull.AppendLine("")
                ' Appends rather than assigns, so push errors already in errMsg are kept ahead of
                ' the pull errors.
                errMsg &= sbPull.ToString
            End If
            sbPull = Nothing

        End If

        If errMsg.Trim <> String.Empty Then
            MessageBox.Show(errMsg)
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Lets Backspace and digit keys through and swallows every other key by setting Handled. This
    ''' keeps the push interval field numeric for ValidateInput.
    ''' </summary>
    Private Sub txtPushInterval_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtPushInterval.KeyPress
        If e.KeyChar = Convert.ToChar(Keys.Back) Then
            e.Handled = False
            Exit Sub
        End If
        If IsNumeric(e.KeyChar) Then
            e.Handled = False
            Return
        End If
        e.Handled = True
    End Sub

    ''' <summary>
    ''' Applies the same digits-and-Backspace rule to the pull interval field.
    ''' </summary>
    Private Sub txtInterval_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtInterval.KeyPress
        If e.KeyChar = Convert.ToChar(Keys.Back) Then
            e.Handled = False
            Exit Sub
        End If
        If IsNumeric(e.KeyChar) Then
            e.Handled = False
            Return
        End If
        e.Handled = True
    End Sub

    Private Sub btnXdsTemplateBrowse_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnXdsTemplateBrowse.Click
        With Me.OpenFileDialog1
            .DefaultExt = "xslt"
            .Filter = "Xslt Files (*.xslt)|*.xslt"
            .Multiselect = False
            ' Opens in the Xslt folder under the application base directory.
            .InitialDirectory = AppDomain.CurrentDomain.BaseDirectory & "Xslt\"

            If txtXdsTemplate.Text.Trim <> String.Empty Then
                ' Only the file name of the current entry is preselected; the folder comes from
                ' InitialDirectory.
                .FileName = Path.GetFileName(txtXdsTemplate.Text)
            End If

            If .ShowDialog() = Windows.Forms.DialogResult.OK Then
                txtXdsTemplate.Text = .FileName
            End If
        End With
    End Sub

    ''' <summary>
    ''' Enables the encryption-level list only while file encryption is chosen and defaults it to
    ''' the first level. When encryption is turned off, the list is disabled and its selection is
    ''' cleared, so no stale level stays selected.
    ''' </summary>
    Private Sub optPushEncryptFile_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles optPushEncryptFile.CheckedChanged
        If optPushEncryptFile.Checked Then
            cboPushEncryptionLevel.Enabled = True
            If cboPushEncryptionLevel.SelectedIndex = -1 Then
                cboPushEncryptionLevel.SelectedIndex = 0
            End If
        Else
            cboPushEncryptionLevel.Enabled = False
            cboPushEncryptionLevel.SelectedIndex = -1
        End If
        DataChanged = True
    End Sub

    Private Sub optPullEncryptFile_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles optPullEncryptFile.CheckedChanged
        If optPullEncryptFile.Checked Then
            cboPullEncryptionLevel.Enabled = True
            If cboPullEncryptionLevel.SelectedIndex = -1 Then
                cboPullEncryptionLevel.SelectedIndex = 0
            End If
        Else
            cboPullEncryptionLevel.Enabled = False
            cboPullEncryptionLevel.SelectedIndex = -1
        End If
        DataChanged = True
    End Sub

    Private Sub chkEnableSmtpAuthentication_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles chkEnableSmtpAuthentication.CheckedChanged
        ' Unchecking authentication clears and disables both credential fields, so no username or
        ' password remains in them.
        If chkEnableSmtpAuthentication.Checked = False Then
            txtEmailUserName.Text = String.Empty
            txtEmailUserName.Enabled = False

            txtEmailPassword.Text = String.Empty
            txtEmailPassword.Enabled = False
        Else
            txtEmailUserName.Enabled = True
            txtEmailPassword.Enabled = True
        End If
        DataChanged = True
    End Sub

    Private Sub chkEnableSsl_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles chkEnableSsl.CheckedChanged
        If chkEnableSsl.Checked Then
            ' Uses port 465, the port for SMTP over implicit TLS, when SSL is on, and 25, the
            ' plain SMTP port, when it is off. Focus then moves to the port field so the user can
            ' override it.
            txtMailServerPort.Value = "465"
        Else
            txtMailServerPort.Value = "25"
        End If
        txtMailServerPort.Focus()
        DataChanged = True
    End Sub

    ''' <summary>
    ''' Opens the InstallId dialog modally. After the dialog closes, the field is refreshed from
    ''' Utils.DriveSerial so that a saved change is shown. Any exception is displayed with its type
    ''' as the caption.
    ''' </summary>
    Private Sub txtInstallID_MouseDoubleClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles txtInstallID.MouseDoubleClick
        Try
            Dim frmInstallId As New InstallId()
            frmInstallId.ShowDialog()
            txtInstallID.Text = Utils.DriveSerial()
        Catch ex As Exception
            MessageBox.Show(ex.Message & vbCrLf & ex.StackTrace, ex.GetType().ToString(), MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub btnManageUser_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnManageUser.Click
        Dim objManageUsers As New ManageUsers
        ' Passes the form's current user to the ManageUsers dialog before showing it.
        objManageUsers.User = Me._User
        objManageUsers.ShowDialog()
    End Sub

End Class

' Moves settings in both directions between this form's tagged controls and two XML configuration
' files in the application startup folder: the service's exe.config and the logging library's
' dll.config. HandleConfigFile walks the form's tab pages, group boxes and panels. It matches each
' control's Tag against the key attribute of add elements, then either fills the control from the
' stored value or writes the control's value back, encrypting it when the encrypt checkbox is set.
' Mail exception settings go to the logging document through AddmailConfigToELConfig. On save, the
' push and pull directory and pattern are checked with CheckForDuplicateShuttle before either file
' is written.
Imports System.Xml

Partial Public Class Configuration
    Inherits Form

    ''' <summary>
    ''' With LoadOnly True, controls are filled from the files and nothing is saved. With LoadOnly
    ''' False, control values are written into the in-memory documents, and both files are saved
    ''' only if the duplicate checks pass. ShuttleName is used as an element name, so for the tab
    ''' controls only add elements that are direct children of elements with that tag name are
    ''' matched.
    ''' </summary>
    Private Sub HandleConfigFile(ByVal LoadOnly As Boolean, ByVal ShuttleName As String)
        ' Read once from chkEncryptConfig at entry, so one save uses a single mode for every
        ' value; loading does not look at it.
        Dim EncryptConfig As Boolean = False
        Dim PushDirectory, PushSearchPattern, PullDirectory, PullSearchPattern As String
        ' ServiceDocument holds the shuttle and appSettings values; ELXDocument is handed to
        ' AddmailConfigToELConfig and saved alongside it.
        Dim ServiceDocument As XmlDocument
        Dim ELXDocument As XmlDocument

        'Init string
        PushDirectory = ""
        ' These collect the values written for the push and pull directory and pattern during a
        ' save, for the duplicate check after the walk; they stay empty when loading or when no
        ' control carries those tags.
        PushSearchPattern = ""
        PullDirectory = ""
        PullSearchPattern = ""

        Try
            'Get Encryption settings
            If chkEncryptConfig.Checked = True Then
                EncryptConfig = True
            End If

            If LoadOnly = True Then
                ' ClearValues is called only on load, before any control is filled from the files.
                ClearValues()
            End If

            ' Both documents are read fresh on every call, so a save writes back the file's
            ' current contents with only matched keys changed; keys with no matching control,
            ' apart from TEMPORARYEXTENSIONAPPEND, keep their stored values.
            ServiceDocument = New XmlDocument
            ELXDocument = New XmlDocument

            ' Load throws if either file is missing or malformed; the exception reaches the caller
            ' before any control or file has been changed.
            ELXDocument.Load(Application.StartupPath & "\Atlas.Connectivity.Library.Logging.dll.config")
            ServiceDocument.Load(Application.StartupPath & "\atlasconnectservice.exe.config")

            ' Control types are identified by their exact full type name, so a subclass of
            ' TabControl, GroupBox, Panel or of the input controls matches no branch. Only
            ' TabControls placed directly on the form are searched; controls outside them are not
            ' read or written here.
            For Each oControl As Control In Me.Controls
                'When looking up controls, the TabControl holds the GroupBox/Panel containers with the actual controls
                If oControl.GetType.ToString = "System.Windows.Forms.TabControl" Then
                    'Process TabControl
                    For Each oTab As Object In oControl.Controls
                        'Loop through groupbox
                        For Each oGroupBox As Object In oTab.Controls
                            ' A tab page's direct children are checked for GroupBox here and for
                            ' Panel further down; other containers on a page are not descended
                            ' into.
                            If oGroupBox.GetType.ToString = "System.Windows.Forms.GroupBox" Then
                                'Loop through controls within groupboxes
                                For Each oGroupControl As Object In oGroupBox.Controls
                                    ' Only controls with a non-empty Tag take part; the Tag is the
                                    ' setting key looked up among the add elements.
                                    If Not oGroupControl.Tag = "" Then
                                        'Object with Tag setting can be process here
                                        'Lookup for this settings in configuration file
                                        For Each ShuttleNode As XmlNode In ServiceDocument.GetElementsByTagName(ShuttleName)
                                            For Each oNode As XmlNode In ShuttleNode.ChildNodes
                                                ' The name is lower-cased before comparing so Add or
                                                ' ADD also match; other child nodes are skipped.
                                                If oNode.LocalName.ToLower = "add" Then
                                                    ' Each add element is expected to carry key and
                                                    ' value attributes; the lookups below do not check
                                                    ' for missing ones.
                                                    If oNode.Attributes("key").Value = oGroupControl.Tag Then
                                                        ' Late binding on the Object-typed control lets each
                                                        ' branch read and set Text, Checked or SelectedIndex
                                                        ' without casts; the type name chosen here decides
                                                        ' which property is moved.
                                                        Select Case oGroupControl.GetType.ToString
                                                            Case "System.Windows.Forms.TextBox"
                                                                'Check  the control name to process different textbox
                                                                If oGroupControl.Name = "txtPassword" Then
                                                                    ' The password is encrypted on save whatever
                                                                    ' chkEncryptConfig says. On load it is decrypted
                                                                    ' without a fallback, so an exception from Decrypt
                                                                    ' is not caught here and ends the whole load.
                                                                    If LoadOnly = False Then  'Get data from textbox and update configuration file

                                                                        oNode.Attributes("value").Value = AtlasConnectEncryption.Encryption.Encrypt(oGroupControl.Text)

                                                                    Else
                                                                        'Load data from configuration to textbox
                                                                        If oNode.Attributes("value").Value <> "" Then
                                                                            ' An empty stored password clears the box instead of
                                                                            ' passing an empty string to Decrypt.
                                                                            oGroupControl.text = AtlasConnectEncryption.Encryption.Decrypt(oNode.Attributes("value").Value)
                                                                        Else
                                                                            oGroupControl.text = ""
                                                                        End If
                                                                    End If
                                                                ElseIf oGroupControl.Name = "txtChunkSize" Then
                                                                    If LoadOnly = False Then  'Get data from textbox and update configuration file

                                                                        ' Helper.ValidateChunkSize receives the trimmed text
                                                                        ' and its result is what gets stored, so the file
                                                                        ' can hold a value different from what was typed.
                                                                        If EncryptConfig = True Then
                                                                            'Set textbox value to correct valid data before saving
                                                                            oNode.Attributes("value").Value = AtlasConnectEncryption.Encryption.Encrypt(Helper.ValidateChunkSize(Trim(oGroupControl.Text)))
                                                                        Else
                                                                            'Set textbox value to correct valid data before saving
                                                                            oNode.Attributes("value").Value = Helper.ValidateChunkSize(Trim(oGroupControl.Text))
                                                                        End If
                                                                    Else
                                                                        'Load data from configuration to textbox
                                                                        If oNode.Attributes("value").Value.Trim = String.Empty Then
                                                                            ' Continue For moves on to the next add element and
                                                                            ' leaves the textbox as it is, so a blank stored
                                                                            ' chunk size does not overwrite the box.
                                                                            Continue For
                                                                        Else
                                                                            ' Decrypt is tried first; if it throws, as the
                                                                            ' comment below expects for values saved with
                                                                            ' encryption off, the raw stored text is shown. One
                                                                            ' load path can therefore read files saved in either
                                                                            ' mode.
                                                                            Try
                                                                                oGroupControl.Text = AtlasConnectEncryption.Encryption.Decrypt(oNode.Attributes("value").Value)
                                                                            Catch ex As Exception
                                                                                'Exception occur when decrypt text, application will load the original text
                                                                                oGroupControl.Text = oNode.Attributes("value").Value
                                                                            End Try
                                                                        End If
                                                                    End If
                                                                Else
                                                                    ' Any other tagged textbox stores its trimmed text,
                                                                    ' encrypted only when EncryptConfig is on; for
                                                                    ' example "  C:\In  " is saved as "C:\In".
                                                                    If LoadOnly = False Then  'Get data from textbox and update configuration file

                                                                        Dim sTemp As String = String.Empty
                                                                        If EncryptConfig = True Then
                                                                            sTemp = AtlasConnectEncryption.Encryption.Encrypt(Trim(oGroupControl.Text))
                                                                        Else
                                                                            sTemp = Trim(oGroupControl.Text)
                                                                        End If

                                                                        ' The attribute is written even when the text is
                                                                        ' empty, so clearing a box clears the stored value.
                                                                        oNode.Attributes("value").Value = sTemp

                                                                        ' The form that was stored, encrypted when
                                                                        ' EncryptConfig is on, is kept for the duplicate
                                                                        ' check, so the check sees the same form the file
                                                                        ' holds.
                                                                        If oGroupControl.tag = "PUSH_DIRECTORY" Then
                                                                            PushDirectory = sTemp
                                                                        ElseIf oGroupControl.tag = "PUSH_SEARCH_PATTERN" Then
                                                                            PushSearchPattern = sTemp
                                                                        ElseIf oGroupControl.tag = "PULL_DIRECTORY" Then
                                                                            PullDirectory = sTemp
                                                                        ElseIf oGroupControl.tag = "PULL_SEARCH_PATTERN" Then
                                                                            PullSearchPattern = sTemp
                                                                        End If
                                                                    Else
                                                                        ' A whitespace-only stored value is treated as
                                                                        ' absent and leaves the textbox untouched.
                                                                        If oNode.Attributes("value").Value.Trim = String.Empty Then
                                                                            Continue For
                                                                        Else
                                                                            Try
                                                                                oGroupControl.Text = AtlasConnectEncryption.Encryption.Decrypt(oNode.Attributes("value").Value)
                                                                            Catch ex As Exception
                                                                                'Exception occur when decrypt text, application will load the original text
                                                                                oGroupControl.Text = oNode.Attributes("value").Value

                                                                            End Try
                                                                        End If
                                                                    End If
                                                                End If
                                                            Case "System.Windows.Forms.CheckBox"
                                                                If LoadOnly = False Then  'Get data from checkbox and update configuration file

                                                                    If EncryptConfig = True Then
                                                                        oNode.Attributes("value").Value = AtlasConnectEncryption.Encryption.Encrypt(oGroupControl.checked)
                                                                    Else
                                                                        ' Assigning the Boolean Checked value to the
                                                                        ' attribute stores its string form, "True" or
                                                                        ' "False".
                                                                        oNode.Attributes("value").Value = oGroupControl.checked
                                                                    End If
                                                                Else
                                                                    'Load data from configuration to checkbox
                                                                    If oNode.Attributes("value").Value = "" Then
                                                                        ' An empty value unchecks the box; the blank test
                                                                        ' that follows then only catches whitespace-only
                                                                        ' values, which are skipped.
                                                                        oGroupControl.checked = False
                                                                    Else
                                                                        'Load data from configuration to textbox
                                                                        If oNode.Attributes("value").Value.Trim = String.Empty Then
                                                                            Continue For
                                                                        Else
                                                                            Try
                                                                                ' The decrypted or raw text is converted to Boolean
                                                                                ' by late binding, so it must read as a Boolean such
                                                                                ' as "True". In the fallback branch, a value that
                                                                                ' does not convert throws out of the whole call.
                                                                                oGroupControl.checked = AtlasConnectEncryption.Encryption.Decrypt(oNode.Attributes("value").Value)
                                                                            Catch ex As Exception
                                                                                'Exception occur when decrypt text, application will load the original text
                                                                                oGroupControl.checked = oNode.Attributes("value").Value
                                                                            End Try
                                                                        End If
                                                                    End If
                                                                End If
                                                            Case "System.Windows.Forms.ComboBox"
                                                                'No Encrypt process in combobox yet

                                                                'Ensure set to dropdown
                                                                oGroupControl.DropDownStyle = ComboBoxStyle.DropDown

                                                                If LoadOnly = False Then
                                                                    ' ARCHIVE_MODE is stored as the selected position
                                                                    ' rather than the text; with the third item
                                                                    ' selected, "2" is stored. Every other combobox
                                                                    ' stores its Text.
                                                                    If oGroupControl.Tag = "ARCHIVE_MODE" Then
                                                                        If EncryptConfig = True Then
                                                                            oNode.Attributes("value").Value = AtlasConnectEncryption.Encryption.Encrypt(oGroupControl.SelectedIndex)
                                                                        Else
                                                                            oNode.Attributes("value").Value = oGroupControl.SelectedIndex
                                                                        End If
                                                                    Else
                                                                        If oGroupControl.Text.Length = 0 Then
                                                                            'E3 Treat empty Remote Folder as Default Path
                                                                            If oGroupControl.Tag = "REMOTE_PULL_FOLDER" Then

                                                                                oGroupControl.Text = "\" & Trim(txtUserName.Text) & "\OUTBOX"

                                                                            ElseIf oGroupControl.Tag = "REMOTE_PUSH_FOLDER" Then

                                                                                oGroupControl.Text = "\" & Trim(txtUserName.Text) & "\INBOX"

                                                                            End If
                                                                        End If

                                                                        If EncryptConfig = True Then
                                                                            oNode.Attributes("value").Value = AtlasConnectEncryption.Encryption.Encrypt(oGroupControl.Text)
                                                                        Else
                                                                            oNode.Attributes("value").Value = oGroupControl.Text
                                                                        End If
                                                                    End If
                                                                Else
                                                                    If oGroupControl.Tag = "ARCHIVE_MODE" Then
                                                                        If oNode.Attributes("value").Value = "" Then
                                                                            Continue For
                                                                        Else
                                                                            Try
                                                                                ' The stored index, decrypted or raw, is converted
                                                                                ' to Integer and assigned to SelectedIndex; a number
                                                                                ' outside the item range makes the setter throw, and
                                                                                ' that exception leaves the call.
                                                                                oGroupControl.SelectedIndex = AtlasConnectEncryption.Encryption.Decrypt(oNode.Attributes("value").Value)
                                                                            Catch ex As Exception
                                                                                'Exception occur when decrypt text, application will load the original text
                                                                                oGroupControl.SelectedIndex = oNode.Attributes("value").Value
                                                                            End Try
                                                                        End If
                                                                    Else
                                                                        ' Non-archive comboboxes load like textboxes: blank
                                                                        ' values are skipped, and otherwise the decrypted
                                                                        ' text is used, or the raw text if decryption
                                                                        ' throws.
                                                                        If oNode.Attributes("value").Value.Trim = String.Empty Then
                                                                            Continue For
                                                                        Else
                                                                            Try
                                                                                oGroupControl.Text = AtlasConnectEncryption.Encryption.Decrypt(oNode.Attributes("value").Value)
                                                                            Catch ex As Exception
                                                                                'Exception occur when decrypt text, application will load the original text
                                                                                oGroupControl.Text = oNode.Attributes("value").Value
                                                                            End Try
                                                                        End If
                                                                    End If

                                                                End If
                                                            ' Radio buttons are saved and loaded like
                                                            ' checkboxes, one "True" or "False" value per button
                                                            ' under its own Tag.
                                                            Case "System.Windows.Forms.RadioButton"
                                                                If LoadOnly = False Then  'Get data from checkbox and update configuration file

                                                                    If EncryptConfig = True Then
                                                                        oNode.Attributes("value").Value = AtlasConnectEncryption.Encryption.Encrypt(oGroupControl.checked)
                                                                    Else
                                                                        oNode.Attributes("value").Value = oGroupControl.checked
                                                                    End If
                                                                Else
                                                                    'Load data from configuration to checkbox
                                                                    If oNode.Attributes("value").Value = "" Then
                                                                        oGroupControl.checked = False
                                                                    Else
                                                                        'Load data from configuration to textbox
                                                                        If oNode.Attributes("value").Value.Trim = String.Empty Then
                                                                            Continue For
                                                                        Else
                                                                            Try
                                                                                oGroupControl.checked = AtlasConnectEncryption.Encryption.Decrypt(oNode.Attributes("value").Value)
                                                                            Catch ex As Exception
                                                                                'Exception occur when decrypt text, application will load the original text
                                                                                oGroupControl.checked = oNode.Attributes("value").Value
                                                                            End Try
                                                                        End If
                                                                    End If
                                                                End If


                                                        End Select
                                                        'Need to bypass encryption of Extension in Encrypt mode to allow atlasconnectservice.exe to be work
                                                    ElseIf oNode.Attributes("key").Value = "TEMPORARYEXTENSIONAPPEND" Then
                                                        'copy temporary extension setting to secondary configuration file incase the configuration file had been encrypted
                                                        'This setting will not be decrypt automatically by logging library
                                                        Dim sTempExt As String
                                                        ' This branch is reached for the
                                                        ' TEMPORARYEXTENSIONAPPEND element whenever the
                                                        ' current control's Tag names a different key, so it
                                                        ' runs once for every such tagged control in the
                                                        ' walk. Only a save changes the value.
                                                        If LoadOnly = False Then
                                                            Try
                                                                ' Decrypting first, and keeping the raw text when
                                                                ' that throws, recovers the plain value, so it is
                                                                ' encrypted only once when encryption is on and
                                                                ' written back plain when it is off, whichever form
                                                                ' the file held.
                                                                sTempExt = AtlasConnectEncryption.Encryption.Decrypt(oNode.Attributes("value").Value)
                                                            Catch ex As Exception
                                                                'Encrypt only plaintext, ciphertext should bypass through the encrypt process
                                                                sTempExt = oNode.Attributes("value").Value
                                                            End Try

                                                            If EncryptConfig = True Then
                                                                oNode.Attributes("value").Value = AtlasConnectEncryption.Encryption.Encrypt(sTempExt)
                                                            Else
                                                                oNode.Attributes("value").Value = sTempExt
                                                            End If

                                                        End If

                                                    End If
                                                End If
                                            Next
                                        Next

                                    End If
                                    'Need to handle e-mail exception setting separately
                                    If CType(oGroupBox, GroupBox).Name = "gbException" Then
                                        ' IsConfigEncrypted is checked for every control in
                                        ' gbException, tagged or not. When it reports encryption,
                                        ' the mail controls are disabled and the warnings shown
                                        ' instead of reading or writing the mail settings.
                                        If Not IsConfigEncrypted() Then
                                            'Got issue if tried to set enabled of control to false, configuration error will be thrown
                                            Select Case oGroupControl.GetType.ToString
                                                ' A group box nested in gbException has its tagged
                                                ' checkboxes, textboxes and numeric boxes passed to
                                                ' AddmailConfigToELConfig together with the logging
                                                ' document and LoadOnly.
                                                Case "System.Windows.Forms.GroupBox"
                                                    ' Item 0 is the first appSettings element. Its add
                                                    ' children only pace the calls, so the inner
                                                    ' controls are passed once for each add child found
                                                    ' there, with the same arguments each time.
                                                    For Each oNode As XmlNode In ServiceDocument.GetElementsByTagName("appSettings")(0)
                                                        If oNode.LocalName.ToLower = "add" Then
                                                            For Each oInnerControl As Object In oGroupControl.Controls
                                                                If oInnerControl.Tag <> "" Then
                                                                    Select Case oInnerControl.GetType.ToString
                                                                        Case "System.Windows.Forms.CheckBox"
                                                                            ' A checkbox's state is passed as the text "True" or
                                                                            ' "False"; a NumericUpDown passes its Value as text.
                                                                            AddmailConfigToELConfig(ELXDocument, LoadOnly, oInnerControl.tag.ToString, oInnerControl.checked.ToString)
                                                                        Case "System.Windows.Forms.TextBox"
                                                                            'Check  the control name to process different textbox
                                                                            If oInnerControl.Name = "txtEmailPassword" Then
                                                                                AddmailConfigToELConfig(ELXDocument, LoadOnly, oInnerControl.tag.ToString, oInnerControl.Text)
                                                                            Else
                                                                                AddmailConfigToELConfig(ELXDocument, LoadOnly, oInnerControl.tag.ToString, oInnerControl.Text)
                                                                            End If
                                                                        Case "System.Windows.Forms.NumericUpDown"
                                                                            AddmailConfigToELConfig(ELXDocument, LoadOnly, oInnerControl.tag.ToString, oInnerControl.Value.ToString)
                                                                    End Select
                                                                End If
                                                            Next
                                                        End If
                                                    Next
                                                ' Tagged textboxes and checkboxes placed directly in
                                                ' gbException are passed the same way, using Text or
                                                ' the string form of Checked.
                                                Case "System.Windows.Forms.TextBox"
                                                    If oGroupControl.Tag <> "" Then
                                                        For Each oNode As XmlNode In ServiceDocument.GetElementsByTagName("appSettings")(0)
                                                            If oNode.LocalName.ToLower = "add" Then
                                                                AddmailConfigToELConfig(ELXDocument, LoadOnly, oGroupControl.tag.ToString, oGroupControl.Text)
                                                            End If
                                                        Next
                                                    End If
                                                Case "System.Windows.Forms.CheckBox"
                                                    If oGroupControl.Tag <> "" Then
                                                        For Each oNode As XmlNode In ServiceDocument.GetElementsByTagName("appSettings")(0)
                                                            If oNode.LocalName.ToLower = "add" Then
                                                                AddmailConfigToELConfig(ELXDocument, LoadOnly, oGroupControl.tag.ToString, oGroupControl.checked.ToString)
                                                            End If
                                                        Next
                                                    End If
                                            End Select

                                        Else
                                            'Disable control if configuration file is encrypted for prevent user overwrite value of control
                                            txtEmailPassword.Enabled = False
                                            txtEmailUserName.Enabled = False
                                            txtExceptionMailFrom.Enabled = False
                                            txtExceptionMailServer.Enabled = False
                                            txtExceptionMailTo.Enabled = False
                                            txtMailServerPort.Enabled = False
                                            chkEnableSsl.Enabled = False
                                            chkEnableSmtpAuthentication.Enabled = False

                                            ' The warning labels are shown so the user can see why
                                            ' the mail fields cannot be edited.
                                            lblWarning.Show()
                                            lblWarningMsg.Show()
                                        End If

                                    End If
                                Next
                            End If
                            ' Among panels only pnlOtherConfig is used, and within it only tagged
                            ' checkboxes, matched against the first appSettings element rather
                            ' than the shuttle element.
                            If oGroupBox.GetType.ToString = "System.Windows.Forms.Panel" Then
                                For Each oPanelControl As Object In oGroupBox.Controls
                                    If CType(oGroupBox, Panel).Name = "pnlOtherConfig" Then
                                        If oPanelControl.GetType.ToString = "System.Windows.Forms.CheckBox" Then
                                            If Not oPanelControl.Tag = "" Then
                                                For Each oSettingNode As XmlNode In ServiceDocument.GetElementsByTagName("appSettings")(0)
                                                    If oSettingNode.LocalName.ToLower = "add" Then
                                                        If oSettingNode.Attributes("key").Value = oPanelControl.tag Then
                                                            If LoadOnly = False Then  'Get data from checkbox and update configuration file
                                                                ' These values are never encrypted, even when
                                                                ' chkEncryptConfig is set; the Boolean is stored as
                                                                ' "True" or "False".
                                                                oSettingNode.Attributes("value").Value = oPanelControl.checked
                                                            Else  'Load data from configuration to checkbox
                                                                ' On load an empty value unchecks the box; any other
                                                                ' text goes through late-bound Boolean conversion
                                                                ' and throws if it does not convert.
                                                                If oSettingNode.Attributes("value").Value = "" Then
                                                                    oPanelControl.checked = False
                                                                Else
                                                                    oPanelControl.checked = oSettingNode.Attributes("value").Value
                                                                End If
                                                            End If
                                                        End If
                                                    End If
                                                Next
                                            End If
                                        End If
                                    End If
                                Next
                            End If
                        Next

                    Next
                End If
            Next

            'Set UI if Loading only
            If LoadOnly = True Then

                ' The log mode combobox is derived from the loaded checkboxes. Debug takes
                ' priority and gives index 2, transaction logging gives 1, and otherwise index 0
                ' is chosen and exception logging is switched on. With both chkDebug and
                ' chkTransExLog checked, the mode is 2.
                If chkDebug.Checked = True Then
                    cboLogMode.SelectedIndex = 2
                ElseIf chkTransExLog.Checked = True Then
                    cboLogMode.SelectedIndex = 1
                Else
                    cboLogMode.SelectedIndex = 0
                    chkExcepLog.Checked = True
                End If

                If txtMailServerPort.Value <> 0 Then
                    ' The handler is run with Nothing for sender and event arguments, so it must
                    ' not depend on them; it is skipped when the loaded port is 0.
                    chkEnableSmtpAuthentication_CheckedChanged(Nothing, Nothing)
                End If
                ' Runs on every load, after the archive mode combobox has received its stored
                ' index.
                cboArchiveMode_SelectedIndexChanged(Nothing, Nothing) 'Update shuttle remote server information
            End If

            ' Validation runs after every control has been written into the in-memory documents;
            ' if it fails, neither document is saved, and both are local to this call.
            If LoadOnly = False Then 'Check for validity before save
                Dim bWrongPushConfig As Boolean = False
                Dim bWrongPullConfig As Boolean = False

                ' The push check runs only when pushing is enabled and both the directory and the
                ' pattern were written as non-empty.
                If PushDirectory <> "" And PushSearchPattern <> "" And chkPushFiles.Checked = True Then
                    bWrongPushConfig = CheckForDuplicateShuttle(ShuttleName, PushDirectory, PushSearchPattern, "PUSH")

                End If

                ' The pull check runs only when the push check passed, so at most one duplicate
                ' error is reported per save.
                If bWrongPushConfig = False Then
                    If PullDirectory <> "" And PullSearchPattern <> "" And chkPullFiles.Checked = True Then
                        bWrongPullConfig = CheckForDuplicateShuttle(ShuttleName, PullDirectory, PullSearchPattern, "PULL")
                    End If

                    If bWrongPullConfig = False Then
                        ' The service file is written before the logging file; if the second save
                        ' throws, the first file has already been changed on disk.
                        ServiceDocument.Save(Application.StartupPath & "\atlasconnectservice.exe.config")
                        ELXDocument.Save(Application.StartupPath & "\Atlas.Connectivity.Library.Logging.dll.config")
                    Else
                        ' tbcServiceConf is switched to page 3 before the exception for a pull
                        ' duplicate, and to page 2 for a push duplicate.
                        tbcServiceConf.SelectedIndex = 3
                        ' The message text is what the caller receives for this failure, raised as
                        ' InvalidCastException.
                        Throw New InvalidCastException("The pull setting of AtlasConnect client does not allow 2 shuttles to have duplicate configuration of directory and search pattern.")
                    End If
                Else
                    tbcServiceConf.SelectedIndex = 2
                    Throw New InvalidCastException("The push setting of AtlasConnect client does not allow 2 shuttles to have duplicate configuration of directory and search pattern.")
                End If


            End If

        Catch ex As Exception
            ' Throw with no operand rethrows the same exception with its original stack trace, so
            ' every failure, whether file, decryption, conversion or duplicate check, reaches the
            ' caller.
            Throw
        End Try
    End Sub

End Class

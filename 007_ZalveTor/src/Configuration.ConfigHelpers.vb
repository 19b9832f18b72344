' Reads and edits the XML configuration files kept in the application's startup folder, on behalf
' of a Windows Forms configuration screen. The email-listener helpers either copy listener
' attributes into form controls or write form values into an XmlDocument supplied by the caller,
' then attach or detach that listener from a category source; saving that document is left to the
' caller. The shuttle helpers load the service's exe config fresh from disk on each call, either
' to find another shuttle watching the same directory or to append a new empty name/value section
' and save it. DataSaved validates input, confirms risky choices, makes a timestamped backup of
' the service config and then calls HandleConfigFile for the current shuttle.
Imports System.IO
Imports CyveLor
Imports System.Configuration
Imports AtlasConnectEncryption
Imports System.Xml

Partial Public Class Configuration
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Handles one setting key per call, against the first 'add' child named email trace listener
    ''' (case-insensitive) under the first 'listeners' element. With LoadOnly True it copies that
    ''' attribute into its control; otherwise it writes value into the attribute, and blank from,
    ''' server and to values are replaced by placeholder defaults. Any exception, such as an 'add'
    ''' child with no name attribute or an unparsable boolean, is shown in a message box and
    ''' swallowed, so the caller gets no failure signal.
    ''' </summary>
    Private Sub AddmailConfigToELConfig(ByRef mDoc As XmlDocument, ByVal LoadOnly As Boolean, ByVal key As String, ByVal value As String)
        Try
            For Each mNode As XmlNode In mDoc.GetElementsByTagName("listeners")
                For Each mchild As XmlNode In mNode.ChildNodes
                    If mchild.LocalName.ToLower = "add" AndAlso (mchild.Attributes("name").Value.ToLower = "email trace listener") Then

                        Select Case key
                            Case "EXCEPTION_EMAIL_FROM"
                                If Not LoadOnly Then
                                    If value.Trim = "" Then
                                        mchild.Attributes("fromAddress").Value = "from@example.com"
                                    Else
                                        mchild.Attributes("fromAddress").Value = value
                                    End If

                                Else
                                    txtExceptionMailFrom.Text = mchild.Attributes("fromAddress").Value
                                End If
                            Case "EXCEPTION_EMAIL_SERVER"
                                If Not LoadOnly Then
                                    If value.Trim = "" Then
                                        mchild.Attributes("smtpServer").Value = "127.0.0.1"
                                    Else
                                        mchild.Attributes("smtpServer").Value = value
                                    End If

                                Else
                                    txtExceptionMailServer.Text = mchild.Attributes("smtpServer").Value
                                End If
                            Case "EXCEPTION_EMAIL_TO_LIST"
                                If Not LoadOnly Then
                                    If value.Trim = "" Then
                                        mchild.Attributes("toAddress").Value = "to@example.com"
                                    Else
                                        value = value.Replace(",", ";")
                                        mchild.Attributes("toAddress").Value = value
                                    End If

                                Else
                                    txtExceptionMailTo.Text = mchild.Attributes("toAddress").Value.Replace(";", ",")
                                End If

                            Case "EXCEPTION_EMAIL_ENABLE_SSL"
                                If Not LoadOnly Then
                                    mchild.Attributes("useSSL").Value = value
                                Else
                                    ' Convert.ToBoolean accepts only True/False text in any case;
                                    ' anything else throws and ends in the catch below.
                                    chkEnableSsl.Checked = Convert.ToBoolean(mchild.Attributes("useSSL").Value)
                                End If
                            Case "EXCEPTION_EMAIL_ENABLE_SMTP_AUTHENTICATION"
                                If Not LoadOnly Then
                                    ' CType to Boolean accepts 'True'/'False' or numeric text
                                    ' (nonzero is True); other text raises InvalidCastException,
                                    ' which the catch below reports.
                                    If CType(value, Boolean) Then
                                        mchild.Attributes("authenticationMode").Value = "UserNameAndPassword"
                                    Else
                                        mchild.Attributes("authenticationMode").Value = "None"
                                    End If
                                Else
                                    ' Any mode other than exactly 'None' counts as enabled, so a
                                    ' lowercase 'none' in the file would tick the box.
                                    If mchild.Attributes("authenticationMode").Value <> "None" Then
                                        chkEnableSmtpAuthentication.Checked = True
                                    Else
                                        chkEnableSmtpAuthentication.Checked = False
                                    End If
                                End If
                            Case "EXCEPTION_EMAIL_SERVER_PORT"
                                If Not LoadOnly Then
                                    mchild.Attributes("smtpPort").Value = value
                                Else
                                    txtMailServerPort.Value = CInt(mchild.Attributes("smtpPort").Value)
                                End If
                            Case "EXCEPTION_EMAIL_USERNAME"
                                If Not LoadOnly Then
                                    mchild.Attributes("userName").Value = value
                                Else
                                    txtEmailUserName.Text = mchild.Attributes("userName").Value
                                End If
                            Case "EXCEPTION_EMAIL_PASSWORD"
                                If Not LoadOnly Then
                                    mchild.Attributes("password").Value = value
                                Else
                                    txtEmailPassword.Text = mchild.Attributes("password").Value
                                End If
                        End Select
                        ' Only the first matching listener is handled per call.
                        Exit For
                    End If
                Next
                ' Leaves after the first 'listeners' element even when it held no matching child,
                ' so a listener under a later 'listeners' element is never reached.
                Exit For
            Next

            ' Runs on every write call whatever the key, and reads the text boxes rather than
            ' value, so the listener link follows the form's current state. It is touched only
            ' when none of the three fields still shows its untrimmed placeholder default; And
            ' evaluates every operand, unlike AndAlso.
            If Not LoadOnly And _
                txtExceptionMailServer.Text <> "127.0.0.1" And _
                txtExceptionMailFrom.Text <> "from@example.com" And _
                txtExceptionMailTo.Text <> "to@example.com" Then

                ' With all three fields non-blank the listener is attached, otherwise detached.
                ' E.g. server 'smtp.local', from 'a@b', to '' passes the placeholder test but
                ' fails this one, so AddNodeInELConfig(mDoc, False) runs.
                If txtExceptionMailServer.Text.Trim <> "" And _
                        txtExceptionMailFrom.Text.Trim <> "" And _
                        txtExceptionMailTo.Text.Trim <> "" Then
                    AddNodeInELConfig(mDoc, True)
                Else
                    AddNodeInELConfig(mDoc, False)
                End If

            End If


        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try

    End Sub
    ''' <summary>
    ''' Visits every 'add' child named importantemail under every categorySources element. With no
    ''' children, addNode True appends a 'listeners' element holding one email trace listener
    ''' reference and addNode False does nothing. With children present, addNode False removes the
    ''' first child and addNode True leaves it, so repeated attach calls don't add a second
    ''' listeners element.
    ''' </summary>
    Private Sub AddNodeInELConfig(ByRef mDoc As XmlDocument, ByVal addNode As Boolean)
        For Each mNode As XmlNode In mDoc.GetElementsByTagName("categorySources")
            For Each mchild As XmlNode In mNode.ChildNodes
                If mchild.LocalName.ToLower = "add" AndAlso (mchild.Attributes("name").Value.ToLower = "importantemail") Then
                    If mchild.ChildNodes.Count = 0 Then

                        Dim mListenersNode As XmlElement = mDoc.CreateElement("listeners")
                        If addNode Then
                            mListenersNode.InnerXml = "<add name=""Email Trace Listener""/>"
                            mchild.AppendChild(mListenersNode)
                        End If

                    Else
                        If Not addNode Then
                            ' Only the first child goes; any further children of the category
                            ' stay.
                            mchild.RemoveChild(mchild.FirstChild)
                        End If
                    End If

                End If
            Next
        Next
    End Sub

    ''' <summary>
    ''' Loads the logging library's config from the startup folder and reports whether it contains
    ''' an EncryptedData element anywhere; a missing or malformed file throws to the caller.
    ''' </summary>
    Private Function IsConfigEncrypted() As Boolean
        IsConfigEncrypted = False
        Dim mDoc As XmlDocument
        mDoc = New XmlDocument
        mDoc.Load(Application.StartupPath & "\Atlas.Connectivity.Library.Logging.dll.config")
        ' The body only sets the flag, so the result is True when at least one such element
        ' exists.
        For Each mNode As XmlNode In mDoc.GetElementsByTagName("EncryptedData")

            IsConfigEncrypted = True

        Next
    End Function

    ''' <summary>
    ''' Returns True when another shuttle already watches the same directory with an overlapping
    ''' search pattern for the same operation. Shuttle names come from the comma-separated SHUTTLES
    ''' appSetting; each other shuttle's element is found by tag name and its children compared.
    ''' OperationType 'PUSH' checks the PUSH_DIRECTORY/PUSH_SEARCH_PATTERN pair; any other value
    ''' checks the PULL pair.
    ''' </summary>
    Private Function CheckForDuplicateShuttle(ByVal ShuttleName As String, ByVal Directory As String, _
                                              ByVal SearchPattern As String, ByVal OperationType As String) As Boolean
        CheckForDuplicateShuttle = False

        Dim mDoc As XmlDocument

        mDoc = New XmlDocument

        Dim ShuttleList As String = ""



        ' Reads the file on disk, so edits not yet saved are not seen.
        mDoc.Load(Application.StartupPath & "\atlasconnectservice.exe.config")
        For Each mNode As XmlNode In mDoc.GetElementsByTagName("appSettings")
            For Each mchild As XmlNode In mNode.ChildNodes
                If (mchild.LocalName.ToLower = "add") AndAlso (mchild.Attributes("key").Value = "SHUTTLES") Then


                    ShuttleList = mchild.Attributes("value").Value
                    ' The jump lands at the end of the outer loop body, so later appSettings
                    ' elements are still scanned and a later SHUTTLES entry would overwrite this
                    ' one.
                    GoTo GETSHUTTLE
                End If
            Next
GETSHUTTLE:
        Next
        ' No SHUTTLES entry, or an empty one, means no duplicate.
        If ShuttleList = "" Then Exit Function
        ' Names are not trimmed, so 'A, B' yields ' B', which matches neither a ShuttleName of 'B'
        ' nor an element tagged 'B'.
        For Each mshuttle As String In ShuttleList.Split(",")
            If Not (mshuttle = ShuttleName) Then
                For Each mNode As XmlNode In mDoc.GetElementsByTagName(mshuttle)


                    For Each mchild As XmlNode In mNode.ChildNodes

                        ' The directory is compared exactly and case-sensitively, whereas the
                        ' pattern comparison below ignores case.
                        If OperationType = "PUSH" Then
                            If mchild.Attributes("key").Value = "PUSH_DIRECTORY" AndAlso mchild.Attributes("value").Value = Directory Then
                                For Each mPatternChild As XmlNode In mNode.ChildNodes
                                    If (mPatternChild.Attributes("key").Value = "PUSH_SEARCH_PATTERN") Then
                                        Dim mSearchPattern As String = mPatternChild.Attributes("value").Value
                                        ' Overlap rule: either side is '*.*' or both patterns are
                                        ' equal ignoring case. E.g. existing '*.TXT' against new
                                        ' '*.txt' is a duplicate, '*.txt' against '*.csv' is not,
                                        ' and an existing '*.*' overlaps anything.
                                        If mSearchPattern = "*.*" Or mSearchPattern.ToUpper = SearchPattern.ToUpper Or SearchPattern = "*.*" Then

                                            CheckForDuplicateShuttle = True
                                            ' Moves on to the next child; nothing resets the
                                            ' result to False, so one hit decides the outcome even
                                            ' though the remaining shuttles are still scanned.
                                            GoTo GOTOMCHILD
                                        End If
                                    End If
                                Next
                            Else
                                ' Children that aren't the matching directory entry simply advance
                                ' to the next child.
                                GoTo GOTOMCHILD
                            End If
                        Else
                            If mchild.Attributes("key").Value = "PULL_DIRECTORY" AndAlso mchild.Attributes("value").Value = Directory Then
                                For Each mPatternChild As XmlNode In mNode.ChildNodes
                                    If (mPatternChild.Attributes("key").Value = "PULL_SEARCH_PATTERN") Then
                                        Dim mSearchPattern As String = mPatternChild.Attributes("value").Value
                                        If mSearchPattern = "*.*" Or mSearchPattern.ToUpper = SearchPattern.ToUpper Or SearchPattern = "*.*" Then

                                            CheckForDuplicateShuttle = True
                                            GoTo GOTOMCHILD
                                        End If
                                    End If
                                Next
                            Else
                                GoTo GOTOMCHILD
                            End If


                        End If
GOTOMCHILD:
                    Next 'mchild is closes here
                Next
            End If
        Next
    End Function

    ''' <summary>
    ''' Refills the shuttle combo from mShuttleList, skipping empty names. If mShuttleList is
    ''' Nothing, For Each throws NullReferenceException, which is caught, leaving the combo cleared
    ''' and empty.
    ''' </summary>
    Private Sub LoadShuttleCBO()
        Utils.AtlasTraceDebug("Entered LoadShuttleCBO: Configuration")
        cboShuttles.Items.Clear()

        Try
            Dim shuttleName As String
            For Each shuttleName In mShuttleList
                If shuttleName <> "" Then
                    cboShuttles.Items.Add(shuttleName)
                End If
            Next
        Catch ex As NullReferenceException
            'load the cbo with what it has
        End Try
        Utils.AtlasTraceDebug("End LoadShuttleCBO: Configuration")
    End Sub

    ''' <summary>
    ''' Declares SectionName as a NameValueSectionHandler section inside configSections, appends a
    ''' matching element holding one 'add' entry per shuttle key with an empty value, and saves the
    ''' file. Nothing checks whether the section already exists, so calling it twice with the same
    ''' name writes a second declaration and a second data element.
    ''' </summary>
    Private Sub AddConfigSection(ByVal SectionName As String)
        Utils.AtlasTraceDebug("Entered AddConfigSection: Configuration")
        Dim mDocConfig As New XmlDocument

        mDocConfig.Load(Application.StartupPath & "\atlasconnectservice.exe.config")

        Dim XmlNewSection As XmlNode
        XmlNewSection = mDocConfig.CreateNode(System.Xml.XmlNodeType.Element, "section", "")

        Dim SectionAttr_Name As XmlAttribute = mDocConfig.CreateAttribute("name")
        SectionAttr_Name.Value = SectionName
        XmlNewSection.Attributes.Append(SectionAttr_Name)

        Dim SectionAttr_Type As XmlAttribute = mDocConfig.CreateAttribute("type")
        SectionAttr_Type.Value = "System.Configuration.NameValueSectionHandler"
        XmlNewSection.Attributes.Append(SectionAttr_Type)

        'First, make sure a <configSections> node is present!
        If mDocConfig.GetElementsByTagName("configSections").Count = 0 Then
            Dim XmlNewConfigSection As XmlNode
            XmlNewConfigSection = mDocConfig.CreateNode(System.Xml.XmlNodeType.Element, "configSections", "")

            ' configSections is placed as the first child of configuration, because .NET
            ' configuration loading requires it to come first when present.
            If mDocConfig.SelectSingleNode("configuration").HasChildNodes Then
                mDocConfig.SelectSingleNode("configuration").InsertBefore(XmlNewConfigSection, mDocConfig.SelectSingleNode("configuration").ChildNodes(0))
            Else
                mDocConfig.SelectSingleNode("configuration").AppendChild(XmlNewConfigSection)
            End If
        End If

        ' Index 0 always exists here, since the element was either already present or has just
        ' been inserted.
        mDocConfig.GetElementsByTagName("configSections")(0).AppendChild(XmlNewSection)

        'Now we add the section data...
        Dim mKeys As New Collection
        ' This list sets every key a new shuttle section starts with, in the order they are
        ' written to the file.
        mKeys.Add("USER_NAME")
        mKeys.Add("USER_PASSWORD")
        mKeys.Add("FILE_CHUNK_SIZE")
        mKeys.Add("URL")
        mKeys.Add("PROVIDE_AND_REGISTER_DOCUMENTSET")
        mKeys.Add("REGISTRY_STORED_QUERY")
        mKeys.Add("RETRIEVE_DOCUMENTSET")
        mKeys.Add("XDS_TEMPLATE")
        mKeys.Add("PATIENTID")
        mKeys.Add("DEBUG_MODE")
        mKeys.Add("TRANSLOG_MODE")
        mKeys.Add("EXCEPTIONS_MODE")
        mKeys.Add("PUSH_FILES")
        mKeys.Add("PULL_FILES")
        mKeys.Add("PUSH_DIRECTORY")
        mKeys.Add("ARCHIVE_DIRECTORY")
        mKeys.Add("PUSH_SEARCH_PATTERN")
        mKeys.Add("PUSH_PROCESS_INTERVAL")
        mKeys.Add("PUSH_MATCH_EXPR")
        mKeys.Add("PUSH_FILE_EXPR")
        mKeys.Add("ARCHIVE_MODE")
        mKeys.Add("COMPRESS_BEFORE_PUSH")
        mKeys.Add("MAX_FILES_TO_COMPRESS")
        mKeys.Add("THRESHOLD_LIMIT_TO_ARCHIVE")
        mKeys.Add("ENABLE_XDS_PUSH")
        mKeys.Add("PUSH_HOLD_DOWN_LOOP")
        mKeys.Add("PUSH_ENCRYPTNONE")
        mKeys.Add("PUSH_ENCRYPTFILE")
        mKeys.Add("PUSH_DECRYPTFILE")
        mKeys.Add("PUSH_ENCRYPTION_LEVEL")
        mKeys.Add("PULL_HOLD_DOWN_LOOP")
        mKeys.Add("PULL_DIRECTORY")
        mKeys.Add("PULL_TEMP_EXT")
        mKeys.Add("PULL_SEARCH_PATTERN")
        mKeys.Add("PULL_PROCESS_INTERVAL")
        mKeys.Add("PULL_MATCH_EXPR")
        mKeys.Add("PULL_FILE_EXPR")
        mKeys.Add("DECOMPRESS_AFTER_PULL")
        mKeys.Add("ALWAYS_SEQUENTIAL")
        mKeys.Add("ENABLE_XDS_PULL")
        mKeys.Add("PULL_ENCRYPTNONE")
        mKeys.Add("PULL_ENCRYPTFILE")
        mKeys.Add("PULL_DECRYPTFILE")
        mKeys.Add("PULL_ENCRYPTION_LEVEL")
        mKeys.Add("SITE_ID")
        mKeys.Add("PRIME_SITE_CONTACT")
        mKeys.Add("SITE_PHONE")
        mKeys.Add("REMOTE_PULL_FOLDER")
        mKeys.Add("REMOTE_PUSH_FOLDER")

        Dim XmlNewConfigData As XmlNode
        XmlNewConfigData = mDocConfig.CreateNode(System.Xml.XmlNodeType.Element, SectionName, "")

        For Each Key As String In mKeys
            Dim XmlNewConfigKey As XmlNode
            XmlNewConfigKey = mDocConfig.CreateNode(System.Xml.XmlNodeType.Element, "add", "")

            Dim KeyAttr_Key As XmlAttribute = mDocConfig.CreateAttribute("key")
            KeyAttr_Key.Value = Key
            XmlNewConfigKey.Attributes.Append(KeyAttr_Key)

            Dim KeyAttr_Value As XmlAttribute = mDocConfig.CreateAttribute("value")
            KeyAttr_Value.Value = ""
            XmlNewConfigKey.Attributes.Append(KeyAttr_Value)

            XmlNewConfigData.AppendChild(XmlNewConfigKey)
        Next

        ' The data element goes after all existing children of configuration.
        mDocConfig.GetElementsByTagName("configuration")(0).AppendChild(XmlNewConfigData)


        ' Overwrites the file in place; DataSaved makes its own timestamped copy only before its
        ' own save.
        mDocConfig.Save(Application.StartupPath & "\atlasconnectservice.exe.config")
        Utils.AtlasTraceDebug("End AddConfigSection: Configuration")

    End Sub

    ''' <summary>
    ''' Returns True only when validation passes, the user accepts both warnings, the backup copy
    ''' succeeds and HandleConfigFile returns without throwing. Any exception shows a message box
    ''' and returns False, leaving DataChanged set so the form still treats the data as unsaved.
    ''' </summary>
    Private Function DataSaved() As Boolean
        Utils.AtlasTraceDebug("Entered DataSaved: Configuration")
        Try

            If Not ValidateInput() Then
                Return False
            End If

            ' Identical remote folders after trimming only warn; answering No returns before any
            ' file is touched.
            If cboRemPullFldr.Text.ToString.Trim = cboRemPushFldr.Text.ToString.Trim Then

                Dim DoYouWantToSave As MsgBoxResult = _
                    MsgBox("The Remote Push Folder and Remote Pull Folder are same. Do you want to save anyway?", _
                       MsgBoxStyle.YesNo)

                If DoYouWantToSave = MsgBoxResult.No Then Return False
            End If

            If chkAlwaysSequential.Checked = False Then
                Dim DoYouWantToSave As MsgBoxResult = _
                    MsgBox("The ""Always Sequential"" option is turned off. Do you want to save anyway?", MsgBoxStyle.YesNo)
                If DoYouWantToSave = MsgBoxResult.No Then Return False
            End If

            '1.2 make a copy
            Dim File As New FileInfo(Application.StartupPath & "\AtlasConnectService.exe.config")
            ' The suffix has hours and minutes followed by milliseconds, with no seconds, e.g.
            ' 14:05 with 123 ms ends in '_1405123'. CopyTo does not overwrite, so an existing name
            ' throws and the general catch aborts the save.
            File.CopyTo(Application.StartupPath & "\AtlasConnectService.exe.config." & String.Format("{0:yyyyMMdd_HHmmfff}", DateTime.Now))

            HandleConfigFile(False, CurrentShuttle)

            MsgBox("Shuttled Saved", MsgBoxStyle.OkOnly)

            'Determine if a service restart is required...
            If (Me.DataChanged) Then
                ' Records that a real change was saved; a save with nothing changed leaves the
                ' flag as it was.
                _configChanged = True
            Else
                'Data not changed, just chcking the "Active" state, no need to set the _ServiceState flag...
            End If

        Catch cause As InvalidCastException
            MsgBox("Shuttle Saving Failed: " & cause.Message)
            Return False

        Catch ex As Exception
            MsgBox("Error saving Shuttle")
            Return False
        End Try

        ' Reached only on success, clearing the unsaved state.
        DataChanged = False
        Return True
    End Function

    ''' <summary>
    ''' Only asks, it never saves: returns 1 when dataChanged is False or the user answers No, 0 for
    ''' Yes, and 2 for Cancel. The calling form is restored from minimized and focused first so the
    ''' prompt appears over it.
    ''' </summary>
    Private Function SaveChangedData(ByVal callingForm As Form, ByVal dataChanged As Boolean, Optional ByVal altText As String = Nothing) As Integer
        Utils.AtlasTraceDebug("Entered SaveChangedData: Configuration")
        Dim Message As String
        If altText = Nothing Then
            Message = "Do you want to save the changes made to this Shuttle?"
        Else
            Message = altText
            ' In VB an empty string compares equal to Nothing, so an empty altText takes the
            ' default message and Substring never sees an empty string; custom text is forced to
            ' end in a question mark.
            If Message.Substring(Message.Length - 1) <> "?" Then
                Message = Message & "?"
            End If
        End If
        '1 for No Save required
        '0 for Data Saved 
        '2 for Cancel
        Dim DataSaveState As Integer = 1
        If dataChanged Then

            With callingForm
                If (.WindowState = FormWindowState.Minimized) Then .WindowState = FormWindowState.Normal
                .Focus()
            End With
            Dim DoYouWantToSave As DialogResult = MessageBox.Show(Message, "Data Changed", MessageBoxButtons.YesNoCancel)

            Select Case DoYouWantToSave
                Case Windows.Forms.DialogResult.Yes
                    DataSaveState = 0
                Case Windows.Forms.DialogResult.Cancel
                    'Don't Exit 
                    DataSaveState = 2
            End Select

        End If
        Return DataSaveState

    End Function

    ''' <summary>
    ''' Formats only the hour and minute parts as 'h:mm AM/PM', ignoring days and seconds. Morning
    ''' hours are zero-padded and hour 0 stays '00', while afternoon hours are not padded: 0:15
    ''' gives '00:15 AM', 9:05 gives '09:05 AM', 12:30 gives '12:30 PM', 13:07 gives '1:07 PM'.
    ''' </summary>
    Private Function GetTimeIn12Hrs(ByVal time As TimeSpan) As String

        Dim hour As String
        Dim meridiem As String

        If time.Hours = 12 Then
            hour = "12"
            meridiem = "PM"
        ElseIf time.Hours > 12 Then
            hour = time.Hours - 12
            meridiem = "PM"
        Else
            hour = IIf(time.Hours < 10, "0" & time.Hours, time.Hours)
            meridiem = "AM"
        End If
        Return hour & ":" & _
                                IIf(time.Minutes < 10, "0" & time.Minutes, time.Minutes) & " " & _
                                meridiem
    End Function

    ''' <summary>
    ''' Reads Activate_IHE_ITI from this application's own appSettings through ConfigurationManager,
    ''' not from the service config file; a missing or unparsable value leaves the flag False. When
    ''' it is False the XDS URL and template fields are cleared and disabled and both XDS checkboxes
    ''' unchecked and disabled; when True nothing changes, so controls disabled earlier are not
    ''' re-enabled here.
    ''' </summary>
    Public Sub ValidateIheITIActivated()
        Dim IHE_ITI_ACTIVATED As Boolean
        Boolean.TryParse(ConfigurationManager.AppSettings("Activate_IHE_ITI"), IHE_ITI_ACTIVATED)

        If Not IHE_ITI_ACTIVATED Then
            Me.txtPARUrl.Text = String.Empty
            Me.txtRSQUrl.Text = String.Empty
            Me.txtRDSUrl.Text = String.Empty
            Me.txtXdsTemplate.Text = String.Empty

            Me.txtPARUrl.Enabled = IHE_ITI_ACTIVATED
            Me.txtRSQUrl.Enabled = IHE_ITI_ACTIVATED
            Me.txtRDSUrl.Enabled = IHE_ITI_ACTIVATED
            Me.txtXdsTemplate.Enabled = IHE_ITI_ACTIVATED
            Me.btnXdsTemplateBrowse.Enabled = IHE_ITI_ACTIVATED
            Me.chkEnableXdsPush.Checked = False
            Me.chkEnableXdsPush.Enabled = IHE_ITI_ACTIVATED
            Me.chkEnableXdsPull.Checked = False
            Me.chkEnableXdsPull.Enabled = IHE_ITI_ACTIVATED
        End If
    End Sub

End Class

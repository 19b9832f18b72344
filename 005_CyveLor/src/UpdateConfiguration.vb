' Upgrades installed XML config files by rebuilding chosen sections from a mapping file while
' carrying the existing values forward. UpdateConfigWithCurrentVersion reads
' ConfigUpgradeMapping.xml from the base directory and sends each recognised child of the first
' ConfigMapping element, with its target file, to UpdateConfigByFile, which loads that file,
' rebuilds appSettings, shuttle sections or logging sections, then saves it back. Each rebuild
' clones the live section, empties it and appends the mapping's ordered template entries, filling
' in values from the clone, so key order and new defaults come from the mapping and old values
' survive. The exception email fields are shared state: GetOldEmailConfig fills them from the
' service file, and the logging rebuild reads them later, so they only take effect when the
' service entry precedes EXCEPTIONCONFIG in the mapping.
Imports System.IO
Imports System.Xml

Public Class UpdateConfiguration
    Private processName As String
    ''' <summary>
    ''' Named after processName, so the listeners it writes to are whichever ones the host's trace
    ''' configuration attaches to that source name.
    ''' </summary>
    Private atlasTraceSource As TraceSource
    ''' <summary>
    ''' These exception email fields stay at their initial values until GetOldEmailConfig runs on
    ''' the service file; an empty exceptionEmailServer later makes the logging rebuild copy its own
    ''' old listener attributes instead of these values.
    ''' </summary>
    Private exceptionEmailFrom As String = "" 'Exception Email From
    Private exceptionEmailTo As String = "" 'Exception Email To
    Private exceptionEmailServer As String = "" 'Exception Email Server
    ''' <summary>
    ''' Set with CBool in GetOldEmailConfig, so the source value must be text such as "True",
    ''' "False" or a number, or the conversion throws.
    ''' </summary>
    Private exceptionEmailEnableSSL As Boolean = False 'Exception Email EnableSSL
    Private exceptionEmailEnableSMTP As Boolean = False 'Exception Email EnableSMTP
    Private exceptionEmailUserName As String = "" 'Exception Email Username
    Private exceptionEmailPassword As String = "" 'Exception Email Password
    ''' <summary>
    ''' Kept as text because it is copied verbatim into the listener's smtpPort attribute.
    ''' </summary>
    Private exceptionEmailPort As String = ""

    Public Sub New(ByVal process As String)
        processName = process
        atlasTraceSource = New TraceSource(processName)
        atlasTraceSource.TraceEvent(TraceEventType.Information, 15030101, "UpdateConfiguration Constructor called")
    End Sub

    ''' <summary>
    ''' Updates the config files based on the mapping file given
    ''' </summary>
    Public Sub UpdateConfigWithCurrentVersion(ByVal baseDirectory As String, ByVal encryptConfig As Boolean)
        Dim mappingDoc As XmlDocument
        atlasTraceSource.TraceEvent(TraceEventType.Start, 15030201, "Enter: CyveLor.UpdateConfiguration.UpdateConfigWithCurrentVersion")

        mappingDoc = New XmlDocument
        ' Load throws if the mapping file is absent or malformed, and nothing has been written yet
        ' at that point.
        mappingDoc.Load(baseDirectory & "\ConfigUpgradeMapping.xml")
        atlasTraceSource.TraceEvent(TraceEventType.Information, 15030202, "Mapping file loaded into XmlDocument: " & baseDirectory & "\ConfigMapping.xml")

        ' Requires a ConfigMapping element, because the first match is dereferenced directly; its
        ' children are handled in document order, which decides whether the email fields are
        ' filled before the logging file is rebuilt.
        For Each subConfig As XmlNode In mappingDoc.GetElementsByTagName("ConfigMapping")(0).ChildNodes
            ' Upper-casing makes the element names case-insensitive; any other child, including
            ' comments and whitespace nodes, falls through and is ignored.
            Select Case subConfig.LocalName.ToUpper
                Case "ATLASCONNECTSERVICE"
                    atlasTraceSource.TraceEvent(TraceEventType.Information, 15030203, "Begin Config Upgrade: " & baseDirectory & "\atlasconnectservice.exe.config")
                    ' The old email settings are read from disk before UpdateConfigByFile rewrites
                    ' the same file, so they reflect the pre-upgrade keys even if the mapping
                    ' drops those keys.
                    GetOldEmailConfig(baseDirectory & "\atlasconnectservice.exe.config", encryptConfig)
                    ' Only the service file receives the caller's encryptConfig; the other two
                    ' files use the default False, so their shuttle values are decrypted where
                    ' possible.
                    UpdateConfigByFile(subConfig, baseDirectory & "\atlasconnectservice.exe.config", encryptConfig)
                    atlasTraceSource.TraceEvent(TraceEventType.Information, 15030204, "End Config Upgrade: " & baseDirectory & "\atlasconnectservice.exe.config")
                Case "ZALVETOR"
                    atlasTraceSource.TraceEvent(TraceEventType.Information, 15030205, "Begin Config Upgrade: " & baseDirectory & "\ZalveTor.exe.config")
                    UpdateConfigByFile(subConfig, baseDirectory & "\ZalveTor.exe.config")
                    atlasTraceSource.TraceEvent(TraceEventType.Information, 15030206, "End Config Upgrade: " & baseDirectory & "\ZalveTor.exe.config")
                Case "EXCEPTIONCONFIG"
                    ' The logging file gets no begin/end trace, and it is only rebuilt if its
                    ' content passes the CipherValue check inside UpdateConfigByFile.
                    UpdateConfigByFile(subConfig, baseDirectory & "\Atlas.Connectivity.Library.Logging.dll.config")
            End Select
        Next

        'For an Upgrade, update the SHUTTLE_INSTALL_ID value if it's blank
        Dim serviceConfigFilePath As String = baseDirectory & "\atlasconnectservice.exe.config"
        ' Reloads the service file as saved above, so the check sees the upgraded appSettings.
        ' Comments there, such as those copied from the mapping's order, are passed over.
        Dim serviceConfig As XmlDocument = New XmlDocument()
        serviceConfig.Load(serviceConfigFilePath)
        ' Assumes the saved service file still has configuration/appSettings; without it the loop
        ' below fails on a null node.
        Dim serviceConfigRootNode As XmlNode = serviceConfig.SelectSingleNode("configuration/appSettings")
        For Each subConfig As XmlNode In serviceConfigRootNode.ChildNodes
            ' Every element under appSettings is expected to carry a key attribute, since its
            ' value is read without a null check.
            If subConfig.NodeType = XmlNodeType.Element AndAlso subConfig.Attributes("key").Value = "SHUTTLE_INSTALL_ID" Then
                If String.IsNullOrWhiteSpace(subConfig.Attributes("value").Value) Then
                    ' Runs once for each blank SHUTTLE_INSTALL_ID entry; a non-blank value, or no
                    ' such key, leaves the id handling alone.
                    Utils.updateOldClientInstallID()
                End If
            End If
        Next

        atlasTraceSource.TraceEvent(TraceEventType.Stop, 15030211, "Exit: CyveLor.UpdateConfiguration.UpdateConfigWithCurrentVersion")
    End Sub

    ''' <param name="mapNode">
    ''' Config mapping node (either service or shuttle, not individual config files)
    ''' </param>
    Private Sub UpdateConfigByFile(ByVal mapNode As XmlNode, ByVal fileName As String, Optional ByVal encryptConfig As Boolean = False)
        Dim configDoc As XmlDocument
        Dim shuttleMap As String
        Dim shuttles() As String 'contains list of active shuttles to be upgraded

        atlasTraceSource.TraceEvent(TraceEventType.Start, 15030301, "Enter: CyveLor.UpdateConfiguration.UpdateConfigByFile")

        configDoc = New XmlDocument
        ' Checked first so a missing file reports its own path instead of a generic load error.
        If Not File.Exists(fileName) Then
            Throw New FileNotFoundException(fileName & " not found.")
        End If

        configDoc.Load(fileName)

        For Each mapping As XmlNode In mapNode.ChildNodes
            If mapping.NodeType = XmlNodeType.Element Then
                ' GENERALCONFIGS targets the file-wide settings; any other element name is treated
                ' as a per-shuttle template and applied to every section listed in SHUTTLES.
                If mapping.LocalName.ToUpper = "GENERALCONFIGS" Then
                    If mapNode.LocalName.ToUpper <> "EXCEPTIONCONFIG" Then
                        ' Non-logging files rebuild their first appSettings element, with
                        ' isShuttleConfig False so ordered values are copied exactly as stored.
                        UpdateConfigByNode(mapping, configDoc.GetElementsByTagName("appSettings")(0), False)
                    ElseIf configDoc.GetElementsByTagName("CipherValue").Count = 0 Then
                        ' Both logging calls receive the same GENERALCONFIGS node; the first reads
                        ' its ORDEROFCONFIGS child for the listeners section and the second its
                        ' LOGGINGCONFIG child for loggingAppSettings.
                        UpdateLoggingConfigByNode(mapping, configDoc.GetElementsByTagName("listeners")(0), False)
                        UpdateLoggingAppSettingsConfigByNode(mapping, configDoc.GetElementsByTagName("loggingAppSettings")(0), False)
                    End If
                Else
                    ' Reset for each shuttle template so a file without a SHUTTLES key never
                    ' reuses a list from an earlier mapping element.
                    shuttleMap = String.Empty
                    For Each subMapping As XmlNode In configDoc.GetElementsByTagName("appSettings")(0).ChildNodes
                        If subMapping.NodeType = XmlNodeType.Element Then
                            ' Matched case-insensitively, and the first SHUTTLES entry wins if
                            ' there are several.
                            If subMapping.Attributes("key").Value.ToUpper = "SHUTTLES" Then
                                shuttleMap = subMapping.Attributes("value").Value
                                Exit For
                            End If
                        End If
                    Next
                    ' Entries are trimmed, as the service trims them, so "A, B" updates sections A
                    ' and B. A name with no section, and the one empty entry that the split
                    ' yields with no SHUTTLES key, touch no section.
                    shuttles = shuttleMap.Split(","c)
                    For Each shuttle As String In shuttles
                        If shuttle.Trim <> String.Empty AndAlso configDoc.GetElementsByTagName(shuttle.Trim).Count > 0 Then
                            ' The section is found by tag name anywhere in the document, first
                            ' match only, so a shuttle name must be unique as an element name in
                            ' the file.
                            UpdateConfigByNode(mapping, configDoc.GetElementsByTagName(shuttle.Trim)(0), True, encryptConfig)
                        End If
                    Next
                End If
            End If
        Next

        'Save new config files
        configDoc.Save(fileName)
        atlasTraceSource.TraceEvent(TraceEventType.Stop, 15030302, "Exit: CyveLor.UpdateConfiguration.UpdateConfigByFile")
    End Sub

    ''' <summary>
    ''' Rebuilds a key/value section in place: the ORDEROFCONFIGS template sets the keys and their
    ''' order, values come from the old section, and rename groups then move values from old key
    ''' names to new ones.
    ''' </summary>
    Private Sub UpdateConfigByNode(ByVal mapNode As XmlNode, ByRef configNode As XmlNode, ByVal isShuttleConfig As Boolean, Optional ByVal encryptConfig As Boolean = False)
        Dim oldValue As String
        Dim configNodeCopy As XmlNode
        Dim orderCopyNode As XmlNode
        atlasTraceSource.TraceEvent(TraceEventType.Start, 15030401, "Exit: CyveLor.UpdateConfiguration.UpdateConfigByNode")
        atlasTraceSource.TraceEvent(TraceEventType.Information, 15030402, ">>>>>BEGIN " & configNode.LocalName.ToUpper & "<<<<<")
        ' The clone is the only remaining source of old values once the live section is emptied;
        ' RemoveAll also strips the section element's own attributes.
        configNodeCopy = configNode.Clone
        configNode.RemoveAll()
        'Looping through config mapping
        For Each mapping As XmlNode In mapNode.ChildNodes
            If mapping.NodeType = XmlNodeType.Element Then
                ' Rename groups must come after ORDEROFCONFIGS in the mapping, because they write
                ' into the rebuilt section and find no keys if it is still empty.
                If mapping.LocalName.ToUpper = "ORDEROFCONFIGS" Then
                    'Looping through each config keys in right sequence
                    For Each OrderNode As XmlNode In mapping
                        ' Cloning leaves the mapping document untouched, so the same template can
                        ' be applied again to the next shuttle section.
                        orderCopyNode = OrderNode.Clone
                        If OrderNode.NodeType = XmlNodeType.Element Then
                            'get old config value and update it to correct node
                            oldValue = GetNodeAttributeValue(configNodeCopy, OrderNode.Attributes("key").Value)
                            If oldValue IsNot Nothing Then
                                ' With encryption on, Decrypt is only a test and its result is
                                ' discarded: a value that decrypts is kept as stored, and one that
                                ' throws is taken as plain text and encrypted.
                                If isShuttleConfig And encryptConfig = True Then
                                    Try
                                        AtlasConnectEncryption.Encryption.Decrypt(oldValue)
                                    Catch ex As Exception
                                        oldValue = AtlasConnectEncryption.Encryption.Encrypt(oldValue)
                                    End Try
                                End If
                                ' With encryption off, shuttle values are decrypted where possible
                                ' and left as they are if Decrypt throws; USER_PASSWORD is skipped
                                ' and stays as stored, whereas the branch above encrypts it like
                                ' any other key.
                                If (isShuttleConfig And encryptConfig = False) AndAlso (OrderNode.Attributes("key").Value <> "USER_PASSWORD") Then
                                    Try
                                        oldValue = AtlasConnectEncryption.Encryption.Decrypt(oldValue)
                                    Catch ex As Exception
                                    End Try
                                End If
                                orderCopyNode.Attributes("value").Value = oldValue
                                ' Any key containing PASSWORD, in any case, is masked with
                                ' asterisks in the trace instead of showing its value.
                                atlasTraceSource.TraceEvent(TraceEventType.Information, 15030403, "Config Key:" & OrderNode.Attributes("key").Value & " updated with old value:" & If(OrderNode.Attributes("key").Value.ToUpper.Contains("PASSWORD"), "********", oldValue))
                            Else
                                atlasTraceSource.TraceEvent(TraceEventType.Information, 15030404, "Config Key:" & OrderNode.Attributes("key").Value & " updated with default value:" & If(OrderNode.Attributes("key").Value.ToUpper.Contains("PASSWORD"), "********", orderCopyNode.Attributes("value").Value))
                            End If
                            ' ImportNode is needed because the clone belongs to the mapping
                            ' document, and AppendChild rejects a node owned by another document.
                            configNode.AppendChild(configNode.OwnerDocument.ImportNode(orderCopyNode, True))
                        Else
                            ' Comments and other non-element template nodes are copied across too,
                            ' so the rebuilt section keeps the mapping's layout.
                            configNode.AppendChild(configNode.OwnerDocument.ImportNode(orderCopyNode, True))
                        End If
                    Next
                Else
                    For Each subMapping As XmlNode In mapping
                        ' Every child of a rename group must be an element carrying oldName and
                        ' newName, or reading the attribute fails.
                        oldValue = GetNodeAttributeValue(configNodeCopy, subMapping.Attributes("oldName").Value)
                        If oldValue IsNot Nothing Then
                            ' Overwrites whatever the ordered pass put under newName, for example
                            ' an old key A with value "x" mapped to B sets B to "x"; nothing
                            ' happens if B is not in the rebuilt section.
                            UpdateNodeAttributeValue(configNode, subMapping.Attributes("newName").Value, oldValue, encryptConfig)
                        End If
                    Next
                End If
            End If
        Next
        atlasTraceSource.TraceEvent(TraceEventType.Information, 15030405, ">>>>>END " & configNode.LocalName.ToUpper & "<<<<<")
        atlasTraceSource.TraceEvent(TraceEventType.Stop, 15030406, "Exit: CyveLor.UpdateConfiguration.UpdateConfigByNode")
    End Sub

    ''' <summary>
    ''' Rebuilds the listeners section from the ORDEROFCONFIGS template, matching listeners by name
    ''' instead of by key.
    ''' </summary>
    Private Sub UpdateLoggingConfigByNode(ByVal mapNode As XmlNode, ByRef configNode As XmlNode, ByVal isShuttleConfig As Boolean, Optional ByVal encryptConfig As Boolean = False)
        Dim configNodeCopy As XmlNode
        Dim orderCopyNode As XmlNode
        configNodeCopy = configNode.Clone
        configNode.RemoveAll()

        ' Looping through Upgrade config mapping
        For Each mapping As XmlNode In mapNode.ChildNodes
            If mapping.NodeType = XmlNodeType.Element Then
                If mapping.LocalName.ToUpper = "ORDEROFCONFIGS" Then
                    'Looping through each config keys in right sequence
                    For Each OrderNode As XmlNode In mapping
                        orderCopyNode = OrderNode.Clone
                        If OrderNode.NodeType = XmlNodeType.Element Then
                            ' Empty server means no email settings were captured from the service
                            ' file, so each listener keeps its own previous attributes; otherwise
                            ' only the email listener is filled from the captured values and the
                            ' other listeners keep the template defaults.
                            If exceptionEmailServer = "" Then
                                GetLoggingNodeAttributeValue(orderCopyNode, configNodeCopy, OrderNode.Attributes("name").Value)
                            Else
                                SetLoggingNodeAttributeValueFromOldConfig(orderCopyNode, configNodeCopy, OrderNode.Attributes("name").Value, encryptConfig)
                            End If
                            configNode.AppendChild(configNode.OwnerDocument.ImportNode(orderCopyNode, True))
                        Else
                            configNode.AppendChild(configNode.OwnerDocument.ImportNode(orderCopyNode, True))
                        End If
                    Next
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Rebuilds loggingAppSettings from the LOGGINGCONFIG template, copying the old value for each
    ''' key found and keeping the template default for new keys.
    ''' </summary>
    Private Sub UpdateLoggingAppSettingsConfigByNode(ByVal mapNode As XmlNode, ByRef configNode As XmlNode, ByVal isShuttleConfig As Boolean, Optional ByVal encryptConfig As Boolean = False)
        Dim configNodeCopy As XmlNode
        Dim orderCopyNode As XmlNode
        configNodeCopy = configNode.Clone
        configNode.RemoveAll()

        ' Looping through Upgrade config mapping
        For Each mapping As XmlNode In mapNode.ChildNodes
            If mapping.NodeType = XmlNodeType.Element Then
                If mapping.LocalName.ToUpper = "LOGGINGCONFIG" Then
                    'Looping through each config keys in right sequence
                    For Each OrderNode As XmlNode In mapping
                        orderCopyNode = OrderNode.Clone
                        If OrderNode.NodeType = XmlNodeType.Element Then
                            GetLoggingAppSettingsNodeAttributeValue(orderCopyNode, configNodeCopy, OrderNode.Attributes("key").Value)
                            configNode.AppendChild(configNode.OwnerDocument.ImportNode(orderCopyNode, True))
                        Else
                            configNode.AppendChild(configNode.OwnerDocument.ImportNode(orderCopyNode, True))
                        End If
                    Next
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Copies a fixed attribute set for four known listener names; a listener matched under any
    ''' other name keeps the template's attributes unchanged.
    ''' </summary>
    Private Sub GetLoggingNodeAttributeValue(ByRef orderCopyNode As XmlNode, ByVal configNode As XmlNode, ByVal key As String)
        For Each subNode As XmlNode In configNode.ChildNodes
            ' Both the old listener and the template must carry every attribute copied for that
            ' listener type, since a missing one gives Nothing and reading its Value throws.
            If subNode.NodeType = XmlNodeType.Element AndAlso subNode.Attributes("name").Value = key Then
                If subNode.Attributes("name").Value = "Email Trace Listener" Then
                    orderCopyNode.Attributes("type").Value = subNode.Attributes("type").Value
                    orderCopyNode.Attributes("listenerDataType").Value = subNode.Attributes("listenerDataType").Value
                    orderCopyNode.Attributes("toAddress").Value = subNode.Attributes("toAddress").Value
                    orderCopyNode.Attributes("fromAddress").Value = subNode.Attributes("fromAddress").Value
                    orderCopyNode.Attributes("subjectLineStarter").Value = subNode.Attributes("subjectLineStarter").Value
                    orderCopyNode.Attributes("subjectLineEnder").Value = subNode.Attributes("subjectLineEnder").Value
                    orderCopyNode.Attributes("smtpServer").Value = subNode.Attributes("smtpServer").Value
                    orderCopyNode.Attributes("smtpPort").Value = subNode.Attributes("smtpPort").Value
                    orderCopyNode.Attributes("formatter").Value = subNode.Attributes("formatter").Value
                    orderCopyNode.Attributes("authenticationMode").Value = subNode.Attributes("authenticationMode").Value
                    orderCopyNode.Attributes("userName").Value = subNode.Attributes("userName").Value
                    orderCopyNode.Attributes("password").Value = subNode.Attributes("password").Value
                    orderCopyNode.Attributes("useSSL").Value = subNode.Attributes("useSSL").Value
                    orderCopyNode.Attributes("asynchronous").Value = subNode.Attributes("asynchronous").Value

                    ' Returns after the first listener with that name, so duplicates further down
                    ' the old section are ignored.
                    Return
                ElseIf subNode.Attributes("name").Value = "Event Log Listener" Then
                    orderCopyNode.Attributes("type").Value = subNode.Attributes("type").Value
                    orderCopyNode.Attributes("listenerDataType").Value = subNode.Attributes("listenerDataType").Value
                    orderCopyNode.Attributes("source").Value = subNode.Attributes("source").Value
                    orderCopyNode.Attributes("formatter").Value = subNode.Attributes("formatter").Value
                    orderCopyNode.Attributes("log").Value = subNode.Attributes("log").Value
                    orderCopyNode.Attributes("machineName").Value = subNode.Attributes("machineName").Value
                    orderCopyNode.Attributes("traceOutputOptions").Value = subNode.Attributes("traceOutputOptions").Value

                    Return
                ElseIf subNode.Attributes("name").Value = "Rolling Flat File Trace Listener" Then
                    orderCopyNode.Attributes("type").Value = subNode.Attributes("type").Value
                    orderCopyNode.Attributes("listenerDataType").Value = subNode.Attributes("listenerDataType").Value
                    orderCopyNode.Attributes("fileName").Value = subNode.Attributes("fileName").Value
                    orderCopyNode.Attributes("formatter").Value = subNode.Attributes("formatter").Value
                    orderCopyNode.Attributes("header").Value = subNode.Attributes("header").Value
                    orderCopyNode.Attributes("rollFileExistsBehavior").Value = subNode.Attributes("rollFileExistsBehavior").Value
                    orderCopyNode.Attributes("rollInterval").Value = subNode.Attributes("rollInterval").Value
                    orderCopyNode.Attributes("rollSizeKB").Value = subNode.Attributes("rollSizeKB").Value
                    orderCopyNode.Attributes("timeStampPattern").Value = subNode.Attributes("timeStampPattern").Value
                    orderCopyNode.Attributes("maxArchivedFiles").Value = subNode.Attributes("maxArchivedFiles").Value

                    Return
                ElseIf subNode.Attributes("name").Value = "Rolling Csv File Trace Listener" Then
                    orderCopyNode.Attributes("type").Value = subNode.Attributes("type").Value
                    orderCopyNode.Attributes("listenerDataType").Value = subNode.Attributes("listenerDataType").Value
                    orderCopyNode.Attributes("fileName").Value = subNode.Attributes("fileName").Value
                    orderCopyNode.Attributes("footer").Value = subNode.Attributes("footer").Value
                    orderCopyNode.Attributes("formatter").Value = subNode.Attributes("formatter").Value
                    orderCopyNode.Attributes("header").Value = subNode.Attributes("header").Value
                    orderCopyNode.Attributes("rollFileExistsBehavior").Value = subNode.Attributes("rollFileExistsBehavior").Value
                    orderCopyNode.Attributes("rollInterval").Value = subNode.Attributes("rollInterval").Value
                    orderCopyNode.Attributes("rollSizeKB").Value = subNode.Attributes("rollSizeKB").Value
                    orderCopyNode.Attributes("timeStampPattern").Value = subNode.Attributes("timeStampPattern").Value
                    orderCopyNode.Attributes("maxArchivedFiles").Value = subNode.Attributes("maxArchivedFiles").Value

                    Return
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' First element with a matching key wins, and its key comparison is case-sensitive; with no
    ''' match the template value is left in place.
    ''' </summary>
    Private Sub GetLoggingAppSettingsNodeAttributeValue(ByRef orderCopyNode As XmlNode, ByVal configNode As XmlNode, ByVal key As String)
        For Each subNode As XmlNode In configNode.ChildNodes
            If subNode.NodeType = XmlNodeType.Element AndAlso subNode.Attributes("key").Value = key Then
                orderCopyNode.Attributes("value").Value = subNode.Attributes("value").Value
                Return
            End If
        Next
    End Sub

    ''' <summary>
    ''' Only reads: it captures the old exception email keys into the class fields and never saves
    ''' the file.
    ''' </summary>
    Private Sub GetOldEmailConfig(ByVal configFilePath As String, Optional ByVal encryptConfig As Boolean = False)
        Dim configDoc As XmlDocument = New XmlDocument()
        configDoc.Load(configFilePath)
        ' Relies on the first appSettings element existing and every element in it having key and
        ' value attributes.
        For Each subNode As XmlNode In configDoc.GetElementsByTagName("appSettings")(0).ChildNodes
            If subNode.NodeType = XmlNodeType.Element Then
                ' Keys are matched case-insensitively and the loop never exits early, so if a key
                ' appears twice the last occurrence wins.
                Select Case subNode.Attributes("key").Value.ToUpper
                    Case "EXCEPTION_EMAIL_FROM"
                        exceptionEmailFrom = subNode.Attributes("value").Value
                    Case "EXCEPTION_EMAIL_TO_LIST"
                        exceptionEmailTo = subNode.Attributes("value").Value
                    Case "EXCEPTION_EMAIL_SERVER"
                        exceptionEmailServer = subNode.Attributes("value").Value
                    Case "EXCEPTION_EMAIL_ENABLE_SSL"
                        exceptionEmailEnableSSL = CBool(subNode.Attributes("value").Value)
                    Case "EXCEPTION_EMAIL_ENABLE_SMTP_AUTHENTICATION"
                        exceptionEmailEnableSMTP = CBool(subNode.Attributes("value").Value)
                    Case "EXCEPTION_EMAIL_SERVER_PORT"
                        exceptionEmailPort = subNode.Attributes("value").Value
                    Case "EXCEPTION_EMAIL_USERNAME"
                        exceptionEmailUserName = subNode.Attributes("value").Value
                    Case "EXCEPTION_EMAIL_PASSWORD"
                        exceptionEmailPassword = subNode.Attributes("value").Value
                End Select
            End If
        Next
    End Sub

    ''' <summary>
    ''' Only acts on the element named Email Trace Listener; every other listener name passes
    ''' through untouched, keeping the template's values.
    ''' </summary>
    Private Sub SetLoggingNodeAttributeValueFromOldConfig(ByRef orderCopyNode As XmlNode, ByVal configNode As XmlNode, ByVal key As String, Optional ByVal encryptConfig As Boolean = False)
        For Each subNode As XmlNode In configNode.ChildNodes
            If subNode.NodeType = XmlNodeType.Element AndAlso subNode.Attributes("name").Value = key AndAlso subNode.Attributes("name").Value = "Email Trace Listener" Then
                If encryptConfig Then
                    orderCopyNode.Attributes("type").Value = subNode.Attributes("type").Value
                    orderCopyNode.Attributes("listenerDataType").Value = subNode.Attributes("listenerDataType").Value
                    ' Rewrites the shared field itself, so a list such as "a,b" becomes "a;b" for
                    ' this and any later use.
                    If exceptionEmailTo.Contains(",") Then
                        exceptionEmailTo = exceptionEmailTo.Replace(",", ";")
                    End If
                    orderCopyNode.Attributes("toAddress").Value = AtlasConnectEncryption.Encryption.Decrypt(exceptionEmailTo)
                    orderCopyNode.Attributes("fromAddress").Value = AtlasConnectEncryption.Encryption.Decrypt(exceptionEmailFrom)
                    orderCopyNode.Attributes("subjectLineStarter").Value = subNode.Attributes("subjectLineStarter").Value
                    orderCopyNode.Attributes("subjectLineEnder").Value = subNode.Attributes("subjectLineEnder").Value
                    orderCopyNode.Attributes("smtpServer").Value = AtlasConnectEncryption.Encryption.Decrypt(exceptionEmailServer)
                    orderCopyNode.Attributes("smtpPort").Value = AtlasConnectEncryption.Encryption.Decrypt(exceptionEmailPort)
                    orderCopyNode.Attributes("formatter").Value = subNode.Attributes("formatter").Value
                    If exceptionEmailEnableSMTP = True Then
                        orderCopyNode.Attributes("authenticationMode").Value = "UserNameAndPassword"
                        orderCopyNode.Attributes("userName").Value = AtlasConnectEncryption.Encryption.Decrypt(exceptionEmailUserName)
                        orderCopyNode.Attributes("password").Value = AtlasConnectEncryption.Encryption.Decrypt(exceptionEmailPassword)
                    Else
                        orderCopyNode.Attributes("authenticationMode").Value = "None"
                        orderCopyNode.Attributes("userName").Value = ""
                        orderCopyNode.Attributes("password").Value = ""
                    End If
                    orderCopyNode.Attributes("useSSL").Value = AtlasConnectEncryption.Encryption.Decrypt(exceptionEmailEnableSSL.ToString())
                    orderCopyNode.Attributes("asynchronous").Value = subNode.Attributes("asynchronous").Value
                Else
                    ' Addresses, server and port are written as captured from the service file,
                    ' while the subject lines, formatter and asynchronous flag are kept from the
                    ' old email listener.
                    orderCopyNode.Attributes("type").Value = subNode.Attributes("type").Value
                    orderCopyNode.Attributes("listenerDataType").Value = subNode.Attributes("listenerDataType").Value
                    If exceptionEmailTo.Contains(",") Then
                        exceptionEmailTo = exceptionEmailTo.Replace(",", ";")
                    End If
                    orderCopyNode.Attributes("toAddress").Value = exceptionEmailTo
                    orderCopyNode.Attributes("fromAddress").Value = exceptionEmailFrom
                    orderCopyNode.Attributes("subjectLineStarter").Value = subNode.Attributes("subjectLineStarter").Value
                    orderCopyNode.Attributes("subjectLineEnder").Value = subNode.Attributes("subjectLineEnder").Value
                    orderCopyNode.Attributes("smtpServer").Value = exceptionEmailServer
                    orderCopyNode.Attributes("smtpPort").Value = exceptionEmailPort
                    orderCopyNode.Attributes("formatter").Value = subNode.Attributes("formatter").Value
                    ' The captured SMTP authentication flag picks the mode; when it is off both
                    ' credentials are blanked rather than carried over.
                    If exceptionEmailEnableSMTP = True Then
                        orderCopyNode.Attributes("authenticationMode").Value = "UserNameAndPassword"
                        orderCopyNode.Attributes("userName").Value = exceptionEmailUserName
                        ' This Decrypt has no Try around it, so a password that Decrypt rejects
                        ' raises out of the whole upgrade.
                        orderCopyNode.Attributes("password").Value = AtlasConnectEncryption.Encryption.Decrypt(exceptionEmailPassword)
                    Else
                        orderCopyNode.Attributes("authenticationMode").Value = "None"
                        orderCopyNode.Attributes("userName").Value = ""
                        orderCopyNode.Attributes("password").Value = ""
                    End If
                    ' Boolean.ToString writes "True" or "False".
                    orderCopyNode.Attributes("useSSL").Value = exceptionEmailEnableSSL.ToString()
                    orderCopyNode.Attributes("asynchronous").Value = subNode.Attributes("asynchronous").Value
                End If

                Return
            End If
        Next
    End Sub

    ''' <summary>
    ''' Returns the value of the first element whose key matches exactly (case-sensitive), or
    ''' Nothing when none does, so callers can tell a missing key from an empty value.
    ''' </summary>
    Private Function GetNodeAttributeValue(ByVal configNode As XmlNode, ByVal key As String) As String
        Dim value As String = Nothing
        For Each subNode As XmlNode In configNode.ChildNodes
            If subNode.NodeType = XmlNodeType.Element AndAlso subNode.Attributes("key").Value = key Then
                'AS of now changing the value only for the Copy of possible upgrade version config. It wont impact the OLD VERSION config
                If subNode.Attributes("key").Value = "ARCHIVE_MODE" And subNode.Attributes("value").Value = "4" Then
                    value = "3"
                    Exit For
                Else
                    value = subNode.Attributes("value").Value
                    Exit For
                End If
            End If
        Next
        Return value
    End Function

    ''' <summary>
    ''' Sets the value of the first element with a matching key, applying the same encrypt/decrypt
    ''' handling as the ordered pass; if no key matches, nothing changes and no error is raised.
    ''' </summary>
    Private Sub UpdateNodeAttributeValue(ByRef configNode As XmlNode, ByVal key As String, ByVal value As String, Optional ByVal encryptConfig As Boolean = False)
        atlasTraceSource.TraceEvent(TraceEventType.Start, 15030601, "Enter: CyveLor.UpdateConfiguration.UpdateNodeAttributeValue")
        For Each subNode As XmlNode In configNode.ChildNodes
            If subNode.NodeType = XmlNodeType.Element AndAlso subNode.Attributes("key").Value = key Then
                ' Decrypt is only a test here: a value that decrypts is kept as it is, and one
                ' that throws is treated as plain text and encrypted.
                If encryptConfig = True Then
                    Try
                        AtlasConnectEncryption.Encryption.Decrypt(value)
                    Catch ex As Exception
                        value = AtlasConnectEncryption.Encryption.Encrypt(value)
                    End Try
                ElseIf subNode.Attributes("key").Value <> "USER_PASSWORD" Then
                    Try
                        value = AtlasConnectEncryption.Encryption.Decrypt(value)
                    Catch ex As Exception
                        'no need to do anything here, just to trap the exception
                    End Try
                End If
                ' ByVal value means the encrypted or decrypted form only reaches this node, not
                ' the caller's variable.
                subNode.Attributes("value").Value = value
                Exit For
            End If
        Next
        atlasTraceSource.TraceEvent(TraceEventType.Stop, 15030602, "Exit: CyveLor.UpdateConfiguration.UpdateNodeAttributeValue")

    End Sub
End Class

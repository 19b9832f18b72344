' Rewrites application config files so they match an upgrade mapping XML kept in the startup
' folder. UpdateConfigWithCurrentVersion picks the target config file for each recognised mapping
' entry and passes both to UpdateConfigByFile. That method loads the config, applies
' GENERALCONFIGS to appSettings and every other mapping element to each element named in the
' SHUTTLES setting, then saves. UpdateConfigByNode rebuilds each target node from a template,
' carrying old values forward and applying renames through GetNodeAttributeValue and
' UpdateNodeAttributeValue. Encryption is switched on only when the atlasconnectservice config's
' ENCRYPT_CONFIGURATION setting says so.
Imports System.Configuration
Imports System.Xml
Imports CyveLor
Imports System.Xml.Linq
Imports System.IO

Public Class UpdateConfiguration
    Public Sub UpdateConfigWithCurrentVersion()
        Try

            Dim xmlMappingDocument As XmlDocument = New XmlDocument
            xmlMappingDocument.Load(Application.StartupPath + "\ConfigUpgradeMapping.xml")

            ' Only the first ConfigMapping element is read. Child names are matched
            ' case-insensitively, and unrecognised names, including text or comment nodes, fall
            ' through the Select and are ignored.
            For Each configMapping As XmlNode In xmlMappingDocument.GetElementsByTagName("ConfigMapping")(0).ChildNodes
                Select Case configMapping.LocalName.ToUpper
                    Case "ATLASCONNECTSERVICE"
                        Dim configFilePath As String = Application.StartupPath + "\atlasconnectservice.exe.config"
                        Dim encrypt As Boolean = False

                        ' The service's own appSettings decide encryption, and only the first
                        ' ENCRYPT_CONFIGURATION entry counts. Convert.ToBoolean accepts only
                        ' "True" or "False" text, in any case, and throws on anything else.
                        Dim encryptValues As List(Of String) = XDocument.Load(configFilePath).Elements("configuration").Elements("appSettings").Elements("add").Where(Function(p) p.Attribute("key").Value = "ENCRYPT_CONFIGURATION").Select(Function(p) p.Attribute("value").Value).ToList
                        If encryptValues.Count > 0 Then
                            encrypt = Convert.ToBoolean(encryptValues(0))
                        Else
                            encrypt = False
                        End If
                        UpdateConfigByFile(configMapping, configFilePath, encrypt)

                    ' The client and update-service files are updated with encryption off, so
                    ' their shuttle values are decrypted wherever that succeeds.
                    Case "ZALVETOR"
                        'Update AC client configuration
                        UpdateConfigByFile(configMapping, Application.StartupPath + "\ZalveTor.exe.config")

                    Case "ACUPDATESERVICE"
                        'Update AC update service configuration
                        UpdateConfigByFile(configMapping, Application.StartupPath + "\ACUpdateService.exe.config")

                End Select
            Next
        Catch
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' A missing file raises ACHandledException before anything is loaded. The file is written only
    ''' after every mapping element has been applied, so any exception leaves it unchanged on disk.
    ''' </summary>
    Private Sub UpdateConfigByFile(ByVal mapNode As XmlNode, ByVal fileName As String, Optional ByVal encryptConfig As Boolean = False)
        Dim xmlConfigDocument As XmlDocument = New XmlDocument
        Dim shuttles As String
        Dim shuttlesArray As String()
        Dim node As XmlNode

        Try

            If Not File.Exists(fileName) Then
                Throw New ACHandledException(fileName & " not found.")
            End If

            xmlConfigDocument.Load(fileName)

            For Each node In mapNode.ChildNodes
                If node.NodeType = XmlNodeType.Element Then
                    ' General settings go to the first appSettings element as non-shuttle config,
                    ' so ORDEROFCONFIGS values there are never encrypted or decrypted.
                    If node.LocalName.ToUpper = "GENERALCONFIGS" Then
                        UpdateConfigByNode(node, xmlConfigDocument.GetElementsByTagName("appSettings")(0), False)
                    Else
                        'Shuttle's configuration
                        shuttles = String.Empty

                        'find the list of shuttles
                        For Each child As XmlNode In xmlConfigDocument.GetElementsByTagName("appSettings")(0).ChildNodes
                            ' SHUTTLES holds a comma-separated list of element names. If the
                            ' setting is absent, shuttles stays empty and no shuttle element is
                            ' updated.
                            If child.NodeType = XmlNodeType.Element AndAlso child.Attributes("key").Value.ToUpper = "SHUTTLES" Then
                                shuttles = child.Attributes("value").Value
                                Exit For
                            End If
                        Next

                        ' For example, "A, B,," splits into "A", " B", "" and "". The blank
                        ' entries are skipped and " B" is trimmed, so elements A and B each get
                        ' this mapping node applied.
                        shuttlesArray = shuttles.Split(",")

                        For Each shuttle As String In shuttlesArray
                            If shuttle.Trim <> String.Empty Then
                                UpdateConfigByNode(node, xmlConfigDocument.GetElementsByTagName(shuttle.Trim)(0), True, encryptConfig)
                            End If

                        Next
                    End If
                End If
            Next

            xmlConfigDocument.Save(fileName)

        Catch
            Throw
        End Try
    End Sub

    Private Sub UpdateConfigByNode(ByVal mapNode As XmlNode, ByRef configNode As XmlNode, ByVal isShuttleConfig As Boolean, Optional ByVal encryptConfig As Boolean = False)
        Dim oldConfig As XmlNode

        Try

            ' RemoveAll clears both the children and the attributes of configNode, so the clone is
            ' the only source of the previous values from here on.
            oldConfig = configNode.Clone
            configNode.RemoveAll()

            For Each attributeNode As XmlNode In mapNode.ChildNodes
                If attributeNode.NodeType = XmlNodeType.Element Then
                    ' ORDEROFCONFIGS acts as a template. Its children are appended in template
                    ' order, so old entries not in the template are dropped. Template keys that
                    ' have no old value keep the template's default value.
                    If attributeNode.LocalName.ToUpper = "ORDEROFCONFIGS" Then
                        For Each child As XmlNode In attributeNode
                            Dim childCopy As XmlNode = child.Clone
                            If child.NodeType = XmlNodeType.Element Then
                                Dim value As String = GetNodeAttributeValue(oldConfig, child.Attributes("key").Value)
                                If Not value Is Nothing Then
                                    ' With encryption on, a value that already decrypts is treated
                                    ' as encrypted and left alone. Any other value is encrypted,
                                    ' so running the upgrade again does not encrypt a value twice.
                                    If isShuttleConfig And encryptConfig = True Then
                                        Try
                                            AtlasConnectEncryption.Encryption.Decrypt(value)
                                        Catch
                                            value = AtlasConnectEncryption.Encryption.Encrypt(value)
                                        End Try
                                    End If
                                    ' With encryption off, every value except USER_PASSWORD is
                                    ' decrypted if possible. If decryption fails, the value is
                                    ' kept as it is.
                                    If isShuttleConfig And encryptConfig = False Then
                                        If Not child.Attributes("key").Value = "USER_PASSWORD" Then
                                            Try
                                                value = AtlasConnectEncryption.Encryption.Decrypt(value)
                                            Catch
                                            End Try
                                        End If
                                    End If
                                    childCopy.Attributes("value").Value = value
                                End If
                                ' ImportNode is needed because the template node belongs to the
                                ' mapping document. Non-element children, such as comments, are
                                ' copied unchanged.
                                configNode.AppendChild(configNode.OwnerDocument.ImportNode(childCopy, True))
                            Else
                                configNode.AppendChild(configNode.OwnerDocument.ImportNode(childCopy, True))
                            End If
                        Next
                    Else
                        ' Other mapping elements hold renames. Each one copies the old value
                        ' stored under oldName into the rebuilt entry keyed newName, so that entry
                        ' must already have been added by an earlier ORDEROFCONFIGS element.
                        For Each renameNode As XmlNode In attributeNode
                            Dim oldConfigValue As String = GetNodeAttributeValue(oldConfig, renameNode.Attributes("oldName").Value)

                            If Not oldConfigValue Is Nothing Then
                                ' No shuttle flag is passed here, so when encryption is off,
                                ' renamed values in general settings are also decrypted where
                                ' possible.
                                UpdateNodeAttributeValue(configNode, renameNode.Attributes("newName").Value, oldConfigValue, encryptConfig)
                            End If
                        Next
                    End If
                End If
            Next

        Catch
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Returns the value of the first element whose key matches exactly, case-sensitively, or
    ''' Nothing when no key matches. Callers rely on Nothing to tell a missing key from an empty
    ''' value.
    ''' </summary>
    Private Function GetNodeAttributeValue(ByVal configNode As XmlNode, ByVal key As String) As String
        Dim value As String
        Try
            value = Nothing
            For Each attribute As XmlNode In configNode.ChildNodes
                If attribute.NodeType = XmlNodeType.Element Then
                    If attribute.Attributes("key").Value = key Then
                        value = attribute.Attributes("value").Value
                        Exit For
                    End If
                End If
            Next
            Return value
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Only the first element whose key matches is changed. If no key matches, nothing is added.
    ''' </summary>
    Private Sub UpdateNodeAttributeValue(ByRef configNode As XmlNode, ByVal key As String, ByVal value As String, Optional ByVal encryptConfig As Boolean = False)
        Try
            For Each attribute As XmlNode In configNode.ChildNodes
                If attribute.NodeType = XmlNodeType.Element Then
                    If attribute.Attributes("key").Value = key Then
                        'Group configuration by default should be encrypted 
                        If encryptConfig = True Then
                            ' This applies the same rule as in UpdateConfigByNode: a value is
                            ' encrypted unless it already decrypts, and with encryption off every
                            ' value except USER_PASSWORD is decrypted where possible.
                            Try
                                AtlasConnectEncryption.Encryption.Decrypt(value)
                            Catch
                                value = AtlasConnectEncryption.Encryption.Encrypt(value)
                            End Try
                        ElseIf Not attribute.Attributes("key").Value = "USER_PASSWORD" Then
                            Try
                                value = AtlasConnectEncryption.Encryption.Decrypt(value)
                            Catch
                            End Try
                        End If
                        attribute.Attributes("value").Value = value
                        Exit For
                    End If
                End If
            Next

        Catch
            Throw
        End Try
    End Sub
End Class

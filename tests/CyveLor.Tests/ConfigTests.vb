Imports System.IO
Imports System.Xml
Imports AtlasConnectEncryption
Imports Xunit

Public Class ConfigTests
    ''' <summary>
    ''' Reads a config file from the test program's folder.
    ''' </summary>
    Private Shared Function Load(fileName As String) As XmlDocument
        Dim doc As New XmlDocument
        doc.Load(Path.Combine(BaseDirectory, fileName))
        Return doc
    End Function

    <Fact>
    Public Sub UpgradeAddsTheDefaultUserAndDecryptsTheShuttle()
        ' Shuttle S1 holds an encrypted push folder, an empty archive folder and an encrypted
        ' password.
        WriteServiceConfig(Encrypted("ID-1"), "<add key=""PUSH_DIRECTORY"" value=""" & Encrypted("C:\push") & """ /><add key=""ARCHIVE_DIRECTORY"" value="""" /><add key=""USER_PASSWORD"" value=""" & Encrypted("pw") & """ />")
        ' The checks below expect the push folder decrypted to plain text, the empty
        ' ARCHIVE_DIRECTORY filled as the push folder plus \Archive, and the password left
        ' encrypted.
        Assert.True(Utils.UpgradeConfig(ServiceConfigPath, False, "test"))

        Dim doc = Load("atlasconnectservice.exe.config")
        Dim user = doc.SelectSingleNode("configuration/Users/User")
        ' The default user's name is stored encrypted and its password only as a hash.
        Assert.Equal(Encryption.Encrypt("root"), user("UserName").InnerText)
        Assert.Equal(Encryption.ComputeHash("CHANGE_ME"), user("Password").InnerText)
        Assert.NotNull(doc.SelectSingleNode("configuration/configSections/section[@name='Users']"))
        Assert.Equal("C:\push", doc.SelectSingleNode("configuration/S1/add[@key='PUSH_DIRECTORY']/@value").Value)
        Assert.Equal("C:\push\Archive", doc.SelectSingleNode("configuration/S1/add[@key='ARCHIVE_DIRECTORY']/@value").Value)
        Assert.Equal(Encrypted("pw"), doc.SelectSingleNode("configuration/S1/add[@key='USER_PASSWORD']/@value").Value)
    End Sub

    <Fact>
    Public Sub UpdateConfigurationRewritesTheConfigsInTheMappingsOrder()
        ' The old shuttle has only URL and ARCHIVE_MODE 4; ZalveTor's config has only NO_PROXY.
        WriteServiceConfig(Encrypted("ID-1"), "<add key=""URL"" value=""http://localhost/ac"" /><add key=""ARCHIVE_MODE"" value=""4"" />")
        File.WriteAllText(Path.Combine(BaseDirectory, "ZalveTor.exe.config"), "<configuration><appSettings><add key=""NO_PROXY"" value=""False"" /></appSettings></configuration>")

        Dim updater As New UpdateConfiguration("test")
        updater.UpdateConfigWithCurrentVersion(BaseDirectory, True)

        Dim service = Load("atlasconnectservice.exe.config")
        Dim keys = service.SelectNodes("configuration/appSettings/add/@key").Cast(Of XmlNode).Select(Function(n) n.Value).ToArray()
        ' The appSettings keys come out in the mapping's order, so these three lead.
        Assert.Equal({"SHUTTLES", "AtlasServiceKey", "SHUTTLE_INSTALL_ID"}, keys.Take(3).ToArray())
        Assert.DoesNotContain("OLD_KEY", keys)
        ' SHUTTLES still names the one shuttle.
        Assert.Equal("S1", service.SelectSingleNode("configuration/appSettings/add[@key='SHUTTLES']/@value").Value)
        ' Shuttle values are encrypted on request, and the old archive mode 4 becomes 3.
        Assert.Equal("http://localhost/ac", Encryption.Decrypt(service.SelectSingleNode("configuration/S1/add[@key='URL']/@value").Value))
        Assert.Equal("3", Encryption.Decrypt(service.SelectSingleNode("configuration/S1/add[@key='ARCHIVE_MODE']/@value").Value))
        ' The existing value is kept, while missing keys are added: PROXYADDRESS, and
        ' LOOP_WAIT_TIME with 2.
        Assert.Equal("False", Load("ZalveTor.exe.config").SelectSingleNode("configuration/appSettings/add[@key='NO_PROXY']/@value").Value)
        Assert.NotNull(Load("ZalveTor.exe.config").SelectSingleNode("configuration/appSettings/add[@key='PROXYADDRESS']"))
        Assert.Equal("2", Load("ZalveTor.exe.config").SelectSingleNode("configuration/appSettings/add[@key='LOOP_WAIT_TIME']/@value").Value)
        ' Keys missing from the shuttle are added as well.
        Assert.NotNull(service.SelectSingleNode("configuration/S1/add[@key='SITE_PHONE']"))
        ' Keys the old shuttle lacked get values the service reads as before.
        Dim shuttle As New NorteTor.Config.ShuttleConfig("S1")
        Assert.True(shuttle.TempExtensionAppend)
        ' Or over Booleans: the assert passes only if all three are False.
        Assert.False(shuttle.PullFiles Or shuttle.DecompressAfterPull Or shuttle.DebugMode)
        Assert.Equal(60, shuttle.IntervalPull)
        Assert.Equal(".creating", shuttle.PullTempExt)
    End Sub

    <Fact>
    Public Sub TheUpgradeTakesSpacedAndMissingShuttlesAndACommentInTheMapping()
        Dim folder = NewFolder()
        ' This folder has its own mapping, with an XML comment node between its two general
        ' entries.
        File.WriteAllText(Path.Combine(folder, "ConfigUpgradeMapping.xml"),
            "<ConfigMapping><AtlasConnectService><GeneralConfigs><OrderOfConfigs><add key=""SHUTTLES"" value="""" /><!-- the install --><add key=""SHUTTLE_INSTALL_ID"" value="""" /></OrderOfConfigs></GeneralConfigs>" &
            "<ShuttleConfigs><OrderOfConfigs><add key=""ARCHIVE_MODE"" value=""2"" /></OrderOfConfigs></ShuttleConfigs></AtlasConnectService></ConfigMapping>")
        Dim configFile = Path.Combine(folder, "atlasconnectservice.exe.config")
        ' "S1, S2,Gone" has a space after a comma and names Gone, which has no section.
        File.WriteAllText(configFile, "<configuration><appSettings><add key=""SHUTTLES"" value=""S1, S2,Gone"" /><add key=""SHUTTLE_INSTALL_ID"" value=""" & Encrypted("ID-1") & """ /></appSettings>" &
            "<S1><add key=""ARCHIVE_MODE"" value=""4"" /></S1><S2><add key=""ARCHIVE_MODE"" value=""4"" /></S2></configuration>")

        Dim updater As New UpdateConfiguration("test")
        updater.UpdateConfigWithCurrentVersion(folder, False)
        Assert.True(Utils.UpgradeConfig(configFile, False, "test"))

        Dim doc As New XmlDocument
        doc.Load(configFile)
        Assert.Equal({"3", "3"}, doc.SelectNodes("configuration/*/add[@key='ARCHIVE_MODE']/@value").Cast(Of XmlNode).Select(Function(n) n.Value))
        Assert.NotNull(doc.SelectSingleNode("configuration/Users/User"))
    End Sub
End Class

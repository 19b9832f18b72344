Imports System.Xml
Imports AtlasConnectEncryption
Imports Xunit

Public Class InstallIdTests
    Private Shared Function StoredInstallId() As String
        Dim doc As New XmlDocument
        doc.Load(ServiceConfigPath)
        ' The raw value, still encrypted, as stored in the service config.
        Return doc.SelectSingleNode("configuration/appSettings/add[@key='SHUTTLE_INSTALL_ID']").Attributes("value").Value
    End Function

    <Fact>
    Public Sub TheStoredIdIsReadAndChanged()
        WriteServiceConfig(Encrypted("ID-1"))
        ' DriveSerial returns the stored id decrypted.
        Assert.Equal("ID-1", Utils.DriveSerial())

        Utils.ModifyClientInstallID("ID-2")
        Assert.Equal("ID-2", Utils.DriveSerial())
        ' The change is saved encrypted.
        Assert.Equal(Encrypted("ID-2"), StoredInstallId())

        Utils.ModifyClientInstallID(New String("X"c, 50))
        ' A 50-character id comes back cut to 45 characters.
        Assert.Equal(45, Utils.DriveSerial().Length)
    End Sub

    <Fact>
    Public Sub AnEmptyIdIsMadeFromThisMachineAndSavedEncrypted()
        WriteServiceConfig("")
        ' With no stored id one is made, saved encrypted, and read back unchanged on the next
        ' call.
        Dim made = Utils.DriveSerial()
        Assert.NotEqual("", made)
        Assert.Equal(made, Encryption.Decrypt(StoredInstallId()))
        Assert.Equal(made, Utils.DriveSerial())
    End Sub
End Class

Imports System.IO
Imports System.Security.Cryptography
Imports AtlasConnectEncryption
Imports Xunit

Public Class EncryptionTests
    <Fact>
    Public Sub ConfigValueRoundTripsAndPlainTextIsRefused()
        Dim cipher = Encryption.Encrypt("C:\push folder")
        ' Encrypt is deterministic: the same text gives the same cipher each time.
        Assert.Equal(cipher, Encryption.Encrypt("C:\push folder"))
        Assert.Equal("C:\push folder", Encryption.Decrypt(cipher))
        ' Text that was never encrypted is refused with CryptographicException rather than
        ' returned.
        Assert.Throws(Of CryptographicException)(Function() Encryption.Decrypt("C:\push folder"))
    End Sub

    <Theory>
    <InlineData("3DES")>
    <InlineData("AES")>
    Public Sub FileRoundTripsAndAPlainFileIsRefused(level As String)
        Dim folder = NewFolder()
        Dim plain = Path.Combine(folder, "a.txt"), sealed = Path.Combine(folder, "a.enc"), opened = Path.Combine(folder, "a.out")
        File.WriteAllText(plain, "MSH|^~\&|report")
        Encryption.EncryptFile(plain, sealed, level)
        Assert.NotEqual(File.ReadAllBytes(plain), File.ReadAllBytes(sealed))
        ' DecryptFile is given no level, yet files sealed at either level open.
        Encryption.DecryptFile(sealed, opened)
        Assert.Equal("MSH|^~\&|report", File.ReadAllText(opened))
        ' A file that was never encrypted is refused the same way.
        Assert.Throws(Of CryptographicException)(Sub() Encryption.DecryptFile(plain, opened))
    End Sub
End Class

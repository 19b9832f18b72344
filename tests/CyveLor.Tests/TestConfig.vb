Imports System.IO
Imports AtlasConnectEncryption

''' <summary>
''' Writes the service config that Utils reads beside the running program (the test folder), with
''' a comment among its appSettings.
''' </summary>
Public Module TestConfig
    ''' <summary>
    ''' Both paths are fixed once per test run, so every write lands on the same file and replaces
    ''' whatever an earlier test left there.
    ''' </summary>
    Public ReadOnly Property BaseDirectory As String = AppDomain.CurrentDomain.BaseDirectory

    Public ReadOnly Property ServiceConfigPath As String = Path.Combine(BaseDirectory, "atlasconnectservice.exe.config")

    ''' <summary>
    ''' The install id goes into the value attribute as given, so callers pass it already encrypted.
    ''' shuttleSection is raw XML placed inside the S1 element, which configSections declares as a
    ''' name-value section.
    ''' </summary>
    Public Sub WriteServiceConfig(installId As String, Optional shuttleSection As String = "")
        File.WriteAllText(ServiceConfigPath,
            "<?xml version=""1.0"" encoding=""utf-8""?><configuration><configSections><section name=""S1"" type=""System.Configuration.NameValueSectionHandler"" /></configSections>" &
            "<appSettings><!-- shuttles --><add key=""SHUTTLES"" value=""S1"" /><add key=""SHUTTLE_INSTALL_ID"" value=""" & installId & """ /><add key=""OLD_KEY"" value=""gone"" /></appSettings>" &
            "<S1>" & shuttleSection & "</S1></configuration>")
    End Sub

    Public Function NewFolder() As String
        ' A GUID in the name keeps each call's folder apart from every other one under the system
        ' temp path.
        Dim folder = Path.Combine(Path.GetTempPath(), "cyvelor-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(folder)
        Return folder
    End Function

    Public Function Encrypted(value As String) As String
        Return Encryption.Encrypt(value)
    End Function
End Module

Imports System.IO
Imports System.Windows.Forms
Imports System.Xml.Linq
Imports Xunit

''' <summary>
''' The Manual Test window, created and driven through its own controls under Xvfb.
''' </summary>
Public Class ManualTestWindowTests
    Implements IClassFixture(Of ServerFixture)

    Private ReadOnly server As Server

    Public Sub New(fixture As ServerFixture)
        server = fixture.Server
    End Sub

    ''' <summary>
    ''' Controls.Find with True searches the whole control tree, and Single throws when no control
    ''' or more than one carries the name, so a renamed or duplicated designer name fails the test
    ''' here.
    ''' </summary>
    Private Shared Function Find(Of T As Control)(form As Form, name As String) As T
        Return CType(form.Controls.Find(name, True).Single(), T)
    End Function

    <Fact>
    Public Sub TestPushesListsAndPullsAFile()
        ' Pushed and pulled files live in different folders, so the final check reads the pulled
        ' copy and not the source.
        Dim folder = Server.NewFolder(), pulled = Server.NewFolder()
        File.WriteAllText(Path.Combine(folder, "window.txt"), "from the window")
        Using form As New ManualTest
            form.Show()
            Find(Of TextBox)(form, "txtURL").Text = server.Url
            Find(Of TextBox)(form, "txtUserID").Text = "acuser"
            Find(Of TextBox)(form, "txtUserPWD").Text = "acpass"
            Find(Of TextBox)(form, "txtFileExt").Text = "*.txt"
            Dim results = Find(Of RichTextBox)(form, "txtResults")

            Find(Of RadioButton)(form, "optPush").Checked = True
            Find(Of TextBox)(form, "txtSendFilePath").Text = Path.Combine(folder, "window.txt")
            Find(Of Button)(form, "btnTest").PerformClick()
            Assert.Contains("Total Files Pushed: 1", results.Text)

            Find(Of RadioButton)(form, "optFileList").Checked = True
            Find(Of Button)(form, "btnTest").PerformClick()
            ' Only the text after "List of Files" is searched, because the results box may still
            ' hold the push output that names window.txt; if the heading is missing, IndexOf gives
            ' -1 and Substring throws.
            Assert.Contains("window.txt", results.Text.Substring(results.Text.IndexOf("List of Files")))

            Find(Of RadioButton)(form, "optPull").Checked = True
            Find(Of TextBox)(form, "txtRemoteFileName").Text = "window.txt"
            Find(Of TextBox)(form, "txtLocalReceiveDir").Text = pulled
            Find(Of Button)(form, "btnTest").PerformClick()
            Assert.Equal("from the window", File.ReadAllText(Path.Combine(pulled, "window.txt")))

            ' Only the password changes, so the pull is repeated with the same settings and must
            ' end the results with the credentials message.
            Find(Of TextBox)(form, "txtUserPWD").Text = "wrong"
            Find(Of Button)(form, "btnTest").PerformClick()
            Assert.EndsWith("Invalid Credentials.", results.Text)
        End Using
    End Sub

    <Fact>
    Public Sub TransfersOfManyChunksAndAnEmptyIheDocumentRunToTheirEndOnAMachineGroupingDigitsWithDots()
        ' The outbox sits under the server's data folder in a folder named after the user ID in
        ' capitals; the files put there are what the mask pull brings back.
        Dim folder = Server.NewFolder(), pulled = Server.NewFolder(), outbox = Path.Combine(server.DataFolder, "ACUSER")
        ' An upper bound of 1499999 gives 1,500,000 zero bytes, the length checked after the round
        ' trip.
        File.WriteAllBytes(Path.Combine(folder, "chunks.dat"), New Byte(1499999) {})
        Directory.CreateDirectory(outbox)
        ' A zero-length document still has to be counted, so the mask pull must report 2 files.
        File.WriteAllText(Path.Combine(outbox, "empty.xds"), "")
        File.WriteAllText(Path.Combine(outbox, "full.xds"), "<document />")
        ' The config text is read before any change, so Finally can restore it even when parsing
        ' or saving fails.
        Dim clientConfig = Path.Combine(ZalveTorProgram.Folder, "ZalveTor.exe.config"), original = File.ReadAllText(clientConfig)
        Try
            Dim settings = XDocument.Parse(original)
            For Each add In settings.Root.Element("appSettings").Elements("add")
                If add.@key = "Activate_IHE_ITI" Then add.@value = "True"
                ' Both query endpoints point at the test server, e.g. a URL ending in
                ' FileTransfer.asmx becomes one ending in Xds.ashx.
                If add.@key = "REGISTRY_STORED_QUERY" OrElse add.@key = "RETRIEVE_DOCUMENTSET" Then add.@value = server.Url.Replace("FileTransfer.asmx", "Xds.ashx")
            Next
            settings.Save(clientConfig)
            ' The variable is set before the program's process starts, so that process inherits
            ' the German locale.
            Environment.SetEnvironmentVariable("LC_ALL", "de_DE.UTF-8")
            ' ZalveTorProgram runs ZalveTor in its own process, and every SetValue and Click below
            ' runs on that program's UI thread through the driver.
            Using zalvetor As New ZalveTorProgram
                Dim form = zalvetor.Driver
                form.SetValue("ManualTest", "txtURL", server.Url)
                form.SetValue("ManualTest", "txtUserID", "acuser")
                form.SetValue("ManualTest", "txtUserPWD", "acpass")
                ' Radio buttons are set through their Checked property, not Text.
                form.SetValue("ManualTest", "optPush", True, "Checked")
                form.SetValue("ManualTest", "txtSendFilePath", Path.Combine(folder, "chunks.dat"))
                form.Click("ManualTest", "btnTest")
                form.SetValue("ManualTest", "optPull", True, "Checked")
                form.SetValue("ManualTest", "txtRemoteFileName", "chunks.dat")
                form.SetValue("ManualTest", "txtLocalReceiveDir", pulled)
                form.Click("ManualTest", "btnTest")
                Assert.Equal(1500000, New FileInfo(Path.Combine(pulled, "chunks.dat")).Length)

                form.SetValue("ManualTest", "chkEnableIhe", True, "Checked")
                form.SetValue("ManualTest", "optPullMask", True, "Checked")
                form.SetValue("ManualTest", "txtFileExt", "*.xds")
                form.Click("ManualTest", "btnTest")
                Assert.Contains("Total files Transfered: 2", form.Value("ManualTest", "txtResults"))
            End Using
            ' This check runs after Using has ended, once the program has been asked to quit.
            Assert.Equal("<document />", File.ReadAllText(Path.Combine(pulled, "full.xds")))
        Finally
            ' The locale and config are restored whether or not the test passed, so later tests
            ' start from the original settings.
            Environment.SetEnvironmentVariable("LC_ALL", Nothing)
            File.WriteAllText(clientConfig, original)
        End Try
    End Sub

    <Fact>
    Public Sub PowerUserSettingsOfferTheServersUsersFolders()
        ' Here the window is created in this process, not in a separate program.
        Using form As New ManualTest
            form.Show()
            Find(Of TextBox)(form, "txtURL").Text = server.Url
            Find(Of TextBox)(form, "txtUserID").Text = "acpower"
            Find(Of TextBox)(form, "txtUserPWD").Text = "acpower1"
            Find(Of Button)(form, "btnPowerUser").PerformClick()
            Dim pullFolders = Find(Of ComboBox)(form, "cboRemPullFldr")
            ' Items holds plain objects, so Cast(Of String) throws if any folder entry is not a
            ' string; the combo's text must start at the logged-in user's own outbox.
            Assert.Contains("\ACOTHER\OUTBOX", pullFolders.Items.Cast(Of String))
            Assert.Equal("\ACPOWER\OUTBOX", pullFolders.Text)
        End Using
    End Sub
End Class

Imports System.IO
Imports System.Windows.Forms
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

    Private Shared Function Find(Of T As Control)(form As Form, name As String) As T
        Return CType(form.Controls.Find(name, True).Single(), T)
    End Function

    <Fact>
    Public Sub TestPushesListsAndPullsAFile()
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
            Assert.Contains("window.txt", results.Text.Substring(results.Text.IndexOf("List of Files")))

            Find(Of RadioButton)(form, "optPull").Checked = True
            Find(Of TextBox)(form, "txtRemoteFileName").Text = "window.txt"
            Find(Of TextBox)(form, "txtLocalReceiveDir").Text = pulled
            Find(Of Button)(form, "btnTest").PerformClick()
            Assert.Equal("from the window", File.ReadAllText(Path.Combine(pulled, "window.txt")))

            Find(Of TextBox)(form, "txtUserPWD").Text = "wrong"
            Find(Of Button)(form, "btnTest").PerformClick()
            Assert.EndsWith("Invalid Credentials.", results.Text)
        End Using
    End Sub

    <Fact>
    Public Sub PowerUserSettingsOfferTheServersUsersFolders()
        Using form As New ManualTest
            form.Show()
            Find(Of TextBox)(form, "txtURL").Text = server.Url
            Find(Of TextBox)(form, "txtUserID").Text = "acpower"
            Find(Of TextBox)(form, "txtUserPWD").Text = "acpower1"
            Find(Of Button)(form, "btnPowerUser").PerformClick()
            Dim pullFolders = Find(Of ComboBox)(form, "cboRemPullFldr")
            Assert.Contains("\ACOTHER\OUTBOX", pullFolders.Items.Cast(Of String))
            Assert.Equal("\ACPOWER\OUTBOX", pullFolders.Text)
        End Using
    End Sub
End Class

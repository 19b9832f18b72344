Imports System.IO
Imports System.Threading.Tasks
Imports System.Xml.Linq
Imports System.ServiceProcess
Imports AtlasConnectEncryption
Imports CyveLor
Imports Xunit

''' <summary>
''' The Service Configuration form and its dialogs, run in ZalveTor started from this test's folder
''' and driven through their own controls under Xvfb; the config files they write are read back.
''' </summary>
Public Class ConfigurationFormTests
    Implements IClassFixture(Of ServerFixture)

    Private ReadOnly server As Server
    ''' <summary>
    ''' Every helper below reads and writes this one file in the folder ZalveTor runs from, so each
    ''' WriteServiceConfig call replaces what the previous test saved.
    ''' </summary>
    Private Shared ReadOnly ServiceConfigFile As String = Path.Combine(ZalveTorProgram.Folder, "atlasconnectservice.exe.config")
    ''' <summary>
    ''' This is the name the driver uses for the Service Configuration form, given as the first
    ''' argument of most driver calls.
    ''' </summary>
    Private Const Cfg = "Configuration"

    ''' <summary>
    ''' These are the keys every shuttle section carries, in the order Shuttle writes them. The copy
    ''' test expects a new section to list exactly these keys in this order.
    ''' </summary>
    Private Shared ReadOnly ShuttleKeys As String() = ("USER_NAME USER_PASSWORD FILE_CHUNK_SIZE URL PROVIDE_AND_REGISTER_DOCUMENTSET REGISTRY_STORED_QUERY RETRIEVE_DOCUMENTSET " &
        "XDS_TEMPLATE PATIENTID DEBUG_MODE TRANSLOG_MODE EXCEPTIONS_MODE PUSH_FILES PULL_FILES PUSH_DIRECTORY ARCHIVE_DIRECTORY PUSH_SEARCH_PATTERN PUSH_PROCESS_INTERVAL " &
        "PUSH_MATCH_EXPR PUSH_FILE_EXPR ARCHIVE_MODE COMPRESS_BEFORE_PUSH MAX_FILES_TO_COMPRESS THRESHOLD_LIMIT_TO_ARCHIVE ENABLE_XDS_PUSH PUSH_HOLD_DOWN_LOOP " &
        "PUSH_ENCRYPTNONE PUSH_ENCRYPTFILE PUSH_DECRYPTFILE PUSH_ENCRYPTION_LEVEL PULL_HOLD_DOWN_LOOP PULL_DIRECTORY PULL_TEMP_EXT PULL_SEARCH_PATTERN PULL_PROCESS_INTERVAL " &
        "PULL_MATCH_EXPR PULL_FILE_EXPR DECOMPRESS_AFTER_PULL ALWAYS_SEQUENTIAL ENABLE_XDS_PULL PULL_ENCRYPTNONE PULL_ENCRYPTFILE PULL_DECRYPTFILE PULL_ENCRYPTION_LEVEL " &
        "SITE_ID PRIME_SITE_CONTACT SITE_PHONE REMOTE_PULL_FOLDER REMOTE_PUSH_FOLDER").Split(" "c)

    Public Sub New(fixture As ServerFixture)
        server = fixture.Server
    End Sub

    Private Shared Function Adds(values As String()) As IEnumerable(Of XElement)
        ' A flat key, value, key, value array becomes add elements. An odd entry at the end is
        ' dropped by the integer division, so 5 entries give 2 elements.
        Return Enumerable.Range(0, values.Length \ 2).Select(Function(i) New XElement("add", New XAttribute("key", values(2 * i)), New XAttribute("value", values(2 * i + 1))))
    End Function

    ''' <summary>A shuttle's section with every key: the given ones (key, value …), the others empty.</summary>
    Private Shared Function Shuttle(name As String, ParamArray values As String()) As XElement
        ' Later pairs overwrite earlier ones with the same key, so values that Pushing's callers
        ' append override its defaults.
        Dim given As New Dictionary(Of String, String)
        For Each a In Adds(values)
            given(a.@key) = a.@value
        Next
        ' Only ShuttleKeys is walked, so keys outside it are dropped, and the section always
        ' follows ShuttleKeys' order whatever order the values came in.
        Return New XElement(name, Adds(ShuttleKeys.SelectMany(Function(k) {k, If(given.ContainsKey(k), given(k), "")}).ToArray()))
    End Function

    ''' <summary>A shuttle that pushes from its own folder, its user name stored encrypted and its URL plain.</summary>
    Private Shared Function Pushing(name As String, ParamArray more As String()) As XElement
        ' Each call makes a fresh push folder, so two shuttles built here share a push directory
        ' only when a caller overrides PUSH_DIRECTORY.
        Return Shuttle(name, {"URL", "http://localhost:1/FileTransfer.asmx", "USER_NAME", Encryption.Encrypt("acuser"), "USER_PASSWORD", Encryption.Encrypt("acpass"),
            "FILE_CHUNK_SIZE", "50000", "PUSH_FILES", "True", "PUSH_DIRECTORY", Server.NewFolder(), "PUSH_SEARCH_PATTERN", "*.txt", "PUSH_PROCESS_INTERVAL", "30",
            "PUSH_MATCH_EXPR", "^([\w-]+)(\.)(\w+)", "PUSH_FILE_EXPR", "$1$2$3", "ARCHIVE_MODE", "2", "ALWAYS_SEQUENTIAL", "True", "PULL_PROCESS_INTERVAL", "30",
            "REMOTE_PULL_FOLDER", "\ACUSER\OUTBOX", "REMOTE_PUSH_FOLDER", "\ACUSER\INBOX"}.Concat(more).ToArray())
    End Function

    ''' <summary>Writes the service config: these shuttles (SHUTTLES; configSections declares them and Users), service key "Test", install id ID-1, no proxy, user admin (admin1).</summary>
    Private Shared Sub WriteServiceConfig(ParamArray shuttles As XElement())
        ' The form's backups are named to the minute and millisecond: one left by an earlier test would fail a save.
        Array.ForEach(Directory.GetFiles(ZalveTorProgram.Folder, "AtlasConnectService.exe.config.2*"), AddressOf File.Delete)
        ' SHUTTLES joins the shuttle element names with commas, so Lab1 and Lab2 give "Lab1,Lab2".
        Dim settings = {"SHUTTLES", String.Join(",", shuttles.Select(Function(s) s.Name.LocalName)), "AtlasServiceKey", "Test", "SHUTTLE_INSTALL_ID", Encryption.Encrypt("ID-1"),
            "ENCRYPT_CONFIGURATION", "False", "LOOP_WAIT_TIME", "1", "NO_PROXY", "True", "DEFAULT_PROXY", "False", "MANUAL_PROXY", "False",
            "PROXYADDRESS", "", "PROXY_PORT", "", "PROXY_USERNAME", "", "PROXY_PASSWORD", ""}
        ' configSections declares each shuttle, then Users, as name-value sections. The single
        ' user has an encrypted name, a hashed password, and ISActive set to the encrypted name
        ' with Y appended ("adminY"); the user tests expect N for an inactive user.
        Call New XDocument(New XElement("configuration",
            New XElement("configSections", shuttles.Select(Function(s) s.Name.LocalName).Concat({"Users"}).Select(Function(s) New XElement("section", New XAttribute("name", s), New XAttribute("type", "System.Configuration.NameValueSectionHandler")))),
            New XElement("appSettings", Adds(settings)), shuttles,
            New XElement("Users", New XElement("User", New XElement("UserID", "1"), New XElement("UserName", Encryption.Encrypt("admin")),
                New XElement("Password", Encryption.ComputeHash("admin1")), New XElement("ISActive", Encryption.Encrypt("adminY")))))).Save(ServiceConfigFile)
    End Sub

    ''' <summary>The value of a key in a section (a shuttle's, or appSettings) of the service config; Nothing when absent.</summary>
    Private Shared Function Stored(section As String, key As String) As String
        ' The file is read again on every call, so the result reflects what the form has just
        ' saved.
        Return XDocument.Load(ServiceConfigFile).Root.Element(section)?.Elements("add").FirstOrDefault(Function(a) a.@key = key)?.@value
    End Function

    <Fact>
    Public Sub OpeningShowsTheShuttlesTheFirstShuttlesValuesTheVersionAndInstallId()
        ' Lab2 differs only in its chunk size, so seeing 50000 shows the form loaded Lab1, the
        ' first shuttle listed.
        WriteServiceConfig(Pushing("Lab1"), Pushing("Lab2", "FILE_CHUNK_SIZE", "7000"))
        Using zalvetor As New ZalveTorProgram
            Dim form = zalvetor.Driver
            ' ManualTest is given as the form's owner.
            ' ClosingWithoutAnOwnerOffersToStartTheService opens the form with no owner and gets a
            ' different close.
            form.Open(Cfg, "ManualTest")
            Assert.Equal({"Lab1", "Lab2"}, form.Items(Cfg, "cboShuttles"))
            Assert.Equal("Lab1", form.Value(Cfg, "cboShuttles"))
            ' The encrypted user name and password appear as plain text, and the URL, stored
            ' plain, appears unchanged.
            Assert.Equal("acuser", form.Value(Cfg, "txtUserName"))
            Assert.Equal("http://localhost:1/FileTransfer.asmx", form.Value(Cfg, "txtTransferUrl"))
            Assert.Equal("acpass", form.Value(Cfg, "txtPassword"))
            Assert.Equal("50000", form.Value(Cfg, "txtChunkSize"))
            Assert.Equal("True", form.Value(Cfg, "chkPushFiles", "Checked"))
            ' ARCHIVE_MODE 2 from the config appears as the combo's selected index 2.
            Assert.Equal("2", form.Value(Cfg, "cboArchiveMode", "SelectedIndex"))
            Assert.StartsWith("AtlasConnect Version ", form.Value(Cfg, "lblVersion"))
            Assert.Equal("ID-1", form.Value(Cfg, "txtInstallID"))
            ' An empty string means no message box was raised while the form loaded.
            Assert.Equal("", form.TakeMessages())
        End Using
    End Sub
    <Fact>
    Public Sub SavingBacksUpAndWritesEveryTaggedFieldEncrypted()
        WriteServiceConfig(Pushing("Lab1"), Pushing("Lab2"))
        Using zalvetor As New ZalveTorProgram
            Dim form = zalvetor.Driver
            form.Open(Cfg, "ManualTest")
            ' The site id and the push interval are edited and config encryption is switched on,
            ' all before a single save.
            form.SetValue(Cfg, "txtSiteID", "Site 9")
            form.SetValue(Cfg, "txtPushInterval", "45")
            form.SetValue(Cfg, "chkEncryptConfig", True, "Checked")
            form.Click(Cfg, "cmdSave")
            Assert.Equal("Shuttled Saved", form.TakeMessages())
        End Using
        ' After one save exactly one dated backup is present, since WriteServiceConfig deleted any
        ' earlier ones.
        Assert.Single(Directory.GetFiles(ZalveTorProgram.Folder, "AtlasConnectService.exe.config.2*"))
        Assert.Equal("True", Stored("appSettings", "ENCRYPT_CONFIGURATION"))
        ' Every Lab1 key except PATIENTID is run through Decrypt, so each of them must have been
        ' written encrypted.
        Dim keys = ShuttleKeys.Where(Function(k) k <> "PATIENTID")
        Dim values = keys.Select(Function(k) Encryption.Decrypt(Stored("Lab1", k))).ToArray()
        ' Seven values are picked by their index in keys; USER_NAME, for example, is index 0
        ' because it heads ShuttleKeys. PUSH_FILES comes from the checkbox as "True".
        Assert.Equal({"acuser", "acpass", "http://localhost:1/FileTransfer.asmx", "Site 9", "45", "2", "True"},
                     {"USER_NAME", "USER_PASSWORD", "URL", "SITE_ID", "PUSH_PROCESS_INTERVAL", "ARCHIVE_MODE", "PUSH_FILES"}.Select(Function(k) values(keys.ToList().IndexOf(k))))
        ' Lab2 was not the shuttle on screen, so its section is left as written, with a plain URL.
        Assert.Equal("http://localhost:1/FileTransfer.asmx", Stored("Lab2", "URL"))
    End Sub

    <Fact>
    Public Sub BadIntervalsChunkSizeHoldDownLoopsAndThresholdAreRefused()
        WriteServiceConfig(Pushing("Lab1"))
        Using zalvetor As New ZalveTorProgram
            Dim form = zalvetor.Driver
            form.Open(Cfg, "ManualTest")
            ' With archive mode at index 3 the loaded values pass validation, so each refusal
            ' below comes from the one field changed.
            form.SetValue(Cfg, "cboArchiveMode", 3, "SelectedIndex")
            Assert.True(form.ValidateForm(Cfg))
            ' Each group of three is a control, a bad value and the expected message. 200000
            ' exceeds the chunk limit, 101 and 0 fall outside 1 to 100, and 1001 is over 1000.
            Dim refusals = {"txtPushInterval", "x", "The Push Interval must be a numeric integer.", "txtInterval", "", "The Pull Interval must be a numeric integer.",
                            "txtChunkSize", "200000", "Chunk Size should not be more than 100,000 bytes.", "txtPushHoldDownLoop", "101", "The Push Hold Down Loop must be a numeric integer between 1 and 100.",
                            "txtPullHoldDownLoop", "0", "The Pull Hold Down Loop must be a numeric integer between 1 and 100.",
                            "txtThresholdLimitToArchive", "1001", "The Threshold Limit must be a numeric integer between 1 and 1000."}
            For i = 0 To refusals.Length - 1 Step 3
                ' Each field's valid value is kept and restored after its check, so only one field
                ' is bad at a time. Pending messages are taken first, so only the refusal text is
                ' compared.
                Dim good = form.Value(Cfg, refusals(i))
                form.TakeMessages()
                form.SetValue(Cfg, refusals(i), refusals(i + 1))
                Assert.False(form.ValidateForm(Cfg))
                Assert.Equal(refusals(i + 2), form.TakeMessages())
                form.SetValue(Cfg, refusals(i), good)
            Next
        End Using
    End Sub

    <Fact>
    Public Sub UnsavedChangesAreOfferedForSavingOnSwitchingAndLeaving()
        WriteServiceConfig(Pushing("Lab1"), Pushing("Lab2"))
        Using zalvetor As New ZalveTorProgram
            Dim form = zalvetor.Driver
            form.Open(Cfg, "ManualTest")
            form.SetValue(Cfg, "txtSiteID", "Switched")
            ' A choice in the list, as Mono raises it: the new index, then SelectionChangeCommitted.
            form.SetValue(Cfg, "cboShuttles", 1, "SelectedIndex")
            ' Lab1 has an unsaved change, so switching prompts. The driver's default answer
            ' accepts, storing "Switched" under Lab1 before Lab2 loads.
            form.Raise(Cfg, "cboShuttles", "OnSelectionChangeCommitted")
            Assert.Equal("Do you want to save the changes made to this Shuttle?" & vbLf & "Shuttled Saved", form.TakeMessages())
            form.SetValue(Cfg, "txtSiteID", "Left")
            ' Closing with Lab2 changed prompts again, and accepting stores "Left" under Lab2.
            form.Close(Cfg)
            Assert.Equal("Do you want to save the changes made to this Shuttle?" & vbLf & "Shuttled Saved", form.TakeMessages())
        End Using
        Assert.Equal({"Switched", "Left"}, {Stored("Lab1", "SITE_ID"), Stored("Lab2", "SITE_ID")})
    End Sub

    <Fact>
    Public Sub AShuttleThatFailsToBeSavedOrCopiedSaysSoAndKeepsItsChanges()
        Dim folder = Server.NewFolder()
        ' Both shuttles push from the same folder with the same *.txt pattern, which a save
        ' refuses. Lab2's password is given plain, overriding Pushing's encrypted one.
        WriteServiceConfig(Pushing("Lab1", "PUSH_DIRECTORY", folder), Pushing("Lab2", "PUSH_DIRECTORY", folder, "USER_PASSWORD", "acpass"))
        Using zalvetor As New ZalveTorProgram
            Dim form = zalvetor.Driver
            ' Every question is answered No, so closing discards the unsaved site id.
            form.Answer = "No"
            form.Open(Cfg, "ManualTest")
            form.SetValue(Cfg, "txtSiteID", "Unsaved")
            form.Click(Cfg, "cmdSave")
            form.Close(Cfg)
            Assert.Equal("Shuttle Saving Failed: The push setting of AtlasConnect client does not allow 2 shuttles to have duplicate configuration of directory and search pattern." & vbLf &
                         "Do you want to save the changes made to this Shuttle?", form.TakeMessages())

            ' Lab2's password is stored plain, which the form does not read.
            form.Open(Cfg, "ManualTest")
            ' The NewShuttle dialog's inputs and its OK click are registered ahead of time, to be
            ' applied when btnNew opens the dialog.
            form.Expect("NewShuttle", "txtNewShuttle", "Lab3", "cboCopyFromShuttle", "Lab2", "btnOk")
            form.Click(Cfg, "btnNew")
            ' The copy reads Lab2's plain password and stops with this message.
            Assert.Equal("The value is not encrypted.", form.TakeMessages())
        End Using
        ' The key exists with the empty value that Shuttle wrote, so Stored returns "" rather than
        ' Nothing.
        Assert.Equal("", Stored("Lab1", "SITE_ID"))
    End Sub

    <Fact>
    Public Sub ANewShuttleCopiedFromAnotherIsAddedAndDeleted()
        WriteServiceConfig(Pushing("Lab1", "SITE_ID", "Site 1"))
        Using zalvetor As New ZalveTorProgram
            Dim form = zalvetor.Driver
            form.Open(Cfg, "ManualTest")
            form.Expect("NewShuttle", "txtNewShuttle", "Lab2", "cboCopyFromShuttle", "Lab1", "btnOk")
            form.Click(Cfg, "btnNew")
            Assert.Equal({"Lab1", "Lab2"}, form.Items(Cfg, "cboShuttles"))
            ' The new shuttle is selected, takes Lab1's site id and comes up with push unchecked.
            Assert.Equal({"Lab2", "Site 1", "False"}, {form.Value(Cfg, "cboShuttles"), form.Value(Cfg, "txtSiteID"), form.Value(Cfg, "chkPushFiles", "Checked")})
            Dim config = XDocument.Load(ServiceConfigFile).Root
            Assert.Equal("Lab1,Lab2", Stored("appSettings", "SHUTTLES"))
            ' The new section's declaration is added last, after Users.
            Assert.Equal("Lab2", config.Element("configSections").Elements("section").Last().@name)
            ' The copied section carries every ShuttleKeys key in the same order.
            Assert.Equal(ShuttleKeys, config.Element("Lab2").Elements("add").Select(Function(a) a.@key))

            form.Click(Cfg, "btnDelete")
            ' The default answer confirms the delete, and Lab1 becomes the selected shuttle.
            Assert.Equal("The selected shuttle will be permanently deleted. Are you sure you want to delete the shuttle?", form.TakeMessages())
            Assert.Equal("Lab1", form.Value(Cfg, "cboShuttles"))
        End Using
        Dim deleted = XDocument.Load(ServiceConfigFile).Root
        Assert.Equal("Lab1", Stored("appSettings", "SHUTTLES"))
        Assert.Null(deleted.Element("Lab2"))
        ' Deleting removes the section, its declaration and its name in SHUTTLES, and leaves Users
        ' declared.
        Assert.Equal({"Lab1", "Users"}, deleted.Element("configSections").Elements("section").Select(Function(e) e.@name))
    End Sub

    <Fact>
    Public Sub NewShuttleNamesAreLettersAndDigitsStartingWithALetterAndNotTaken()
        WriteServiceConfig(Pushing("Lab1"))
        Using zalvetor As New ZalveTorProgram
            Dim form = zalvetor.Driver
            ' The four names are tried in turn: an empty one, the reserved AutoUpdate, one with a
            ' hyphen and one starting with a digit. After each OK the dialog must still be open.
            For Each refused In {"", "AutoUpdate", "Lab-2", "2Lab"}
                form.Open("NewShuttle")
                form.SetValue("NewShuttle", "txtNewShuttle", refused)
                form.Click("NewShuttle", "btnOk")
                Assert.True(form.IsOpen("NewShuttle"))
                form.Close("NewShuttle")
            Next
            ' The four refusals come back in order, joined by line feeds.
            Assert.Equal("Please enter a name of the Shuttle to be created." & vbLf & "Shuttle Name doesn't allow the name 'AutoUpdate'." & vbLf &
                         "Shuttle Name cannot allow Special Characters" & vbLf & "Shuttle Name should start with a Alphabet", form.TakeMessages())
            form.Open(Cfg, "ManualTest")
            ' LAB1 differs from Lab1 only in case, yet it is refused as a duplicate.
            form.Expect("NewShuttle", "txtNewShuttle", "LAB1", "btnOk")
            form.Click(Cfg, "btnNew")
            Assert.Equal("Shuttle Name cannot allow Duplicate Names", form.TakeMessages())
        End Using
        ' SHUTTLES is unchanged, so none of the refused names was written.
        Assert.Equal("Lab1", Stored("appSettings", "SHUTTLES"))
    End Sub

    <Fact>
    Public Sub ThePowerUserTabOffersTheServersUsersFolders()
        ' The shuttle points at the server as acpower and has both remote folders empty.
        WriteServiceConfig(Pushing("Lab1", "URL", server.Url, "USER_NAME", "acpower", "USER_PASSWORD", Encryption.Encrypt("acpower1"), "REMOTE_PULL_FOLDER", "", "REMOTE_PUSH_FOLDER", ""))
        Using zalvetor As New ZalveTorProgram
            Dim form = zalvetor.Driver
            form.Open(Cfg, "ManualTest")
            ' Tab index 5 is selected, and its folder lists include another user's folders.
            form.SetValue(Cfg, "tbcServiceConf", 5, "SelectedIndex")
            Assert.Contains("\acother\INBOX", form.Items(Cfg, "cboRemPushFldr"))
            ' With no folders configured, acpower's own OUTBOX is chosen for pulls and its INBOX
            ' for pushes.
            Assert.Equal({"\acpower\OUTBOX", "\acpower\INBOX"}, {form.Value(Cfg, "cboRemPullFldr"), form.Value(Cfg, "cboRemPushFldr")})
            form.Click(Cfg, "btnDefaults")
            ' After Defaults, the pull list still offers another user's folder.
            Assert.Contains("\acother\OUTBOX", form.Items(Cfg, "cboRemPullFldr"))
            Assert.Equal("", form.TakeMessages())
        End Using
    End Sub

    <Fact>
    Public Sub ProxySettingsAreSavedToTheServiceConfigAndToZalveTorsOwn()
        WriteServiceConfig(Pushing("Lab1"))
        ' ZalveTor's own config is read first and written back in Finally, since the proxy dialog
        ' changes it.
        Dim clientConfig = Path.Combine(ZalveTorProgram.Folder, "ZalveTor.exe.config"), original = File.ReadAllText(clientConfig)
        Try
            Using zalvetor As New ZalveTorProgram
                Dim form = zalvetor.Driver
                form.Open(Cfg, "ManualTest")
                ' The dialog is opened twice, first owned by the configuration form and then by
                ' ManualTest, with a different proxy choice each time.
                form.Open("ProxySettings", Cfg)
                form.SetValue("ProxySettings", "rdManualProxy", True, "Checked")
                form.SetValue("ProxySettings", "txtProxyAddress", "proxy.example")
                form.SetValue("ProxySettings", "txtPort", "3128")
                form.Click("ProxySettings", "btnProxyOk")
                form.Open("ProxySettings", "ManualTest")
                form.SetValue("ProxySettings", "rdSystemDef", True, "Checked")
                form.Click("ProxySettings", "btnProxyOk")
                Assert.Equal("", form.TakeMessages())
            End Using
            Dim keys = {"NO_PROXY", "DEFAULT_PROXY", "MANUAL_PROXY", "PROXYADDRESS", "PROXY_PORT"}
            ' The service config keeps the manual proxy chosen through the configuration form; the
            ' later system-default choice does not reach it.
            Assert.Equal({"False", "False", "True", "proxy.example", "3128"}, keys.Select(Function(k) Stored("appSettings", k)))
            Dim client = XDocument.Load(clientConfig).Root.Element("appSettings").Elements("add")
            ' ZalveTor's own config holds the second choice, system default, and only its three
            ' mode flags are checked.
            Assert.Equal({"False", "True", "False"}, keys.Take(3).Select(Function(k) client.Single(Function(a) a.@key = k).@value))
        Finally
            File.WriteAllText(clientConfig, original)
        End Try
    End Sub

    <Fact>
    Public Sub UsersAreAddedEditedDeactivatedAndDeletedAndAnAddedUserLogsIn()
        WriteServiceConfig(Pushing("Lab1"))
        ' This is a function so that each call reads the saved users from disk again.
        Dim users = Function() XDocument.Load(ServiceConfigFile).Root.Element("Users").Elements("User")
        Using zalvetor As New ZalveTorProgram
            Dim form = zalvetor.Driver
            LogIn(form, "admin", "admin1")
            form.Open("ManageUsers", "ManualTest", "admin")
            form.Click("ManageUsers", "btnNewUser")
            form.SetValue("ManageUsers", "txtUserName", "clerk")
            form.SetValue("ManageUsers", "txtPassword", "clerk1")
            form.SetValue("ManageUsers", "chkIsActive", True, "Checked")
            ' The first save creates clerk. The next save, after the password changes to clerk2,
            ' edits that user, and only clerk2's hash is stored.
            form.Click("ManageUsers", "btnSaveUser")
            form.SetValue("ManageUsers", "txtPassword", "clerk2")
            form.Click("ManageUsers", "btnSaveUser")
            ' The user is found by comparing encrypted names, which relies on Encrypt's output
            ' being the same each time.
            Assert.Equal(Encryption.ComputeHash("clerk2"), users().Single(Function(u) u.<UserName>.Value = Encryption.Encrypt("clerk")).<Password>.Value)
            LogIn(form, "clerk", "clerk2")
            ' The login succeeded if its dialog closes within the wait.
            Assert.True(Server.WaitFor(Function() Not form.IsOpen("UserLogin"), 10))
            Assert.Equal("Successfully created the User." & vbLf & "Successfully edited the User.", form.TakeMessages())

            form.SetValue("ManageUsers", "chkIsActive", False, "Checked")
            form.SetValue("ManageUsers", "txtPassword", "clerk2")
            form.Click("ManageUsers", "btnSaveUser")
            ' Deactivating stores the encrypted name with N appended ("clerkN"), and the next
            ' login is refused.
            Assert.Equal(Encryption.Encrypt("clerkN"), users().Single(Function(u) u.<UserName>.Value = Encryption.Encrypt("clerk")).<ISActive>.Value)
            LogIn(form, "clerk", "clerk2")
            Assert.Equal("Successfully edited the User." & vbLf & "Login unsuccessful. Please enter valid User Name and Password.", form.TakeMessages())
            ' The refused login leaves its dialog open, so it is closed here.
            form.Close("UserLogin")

            form.Click("ManageUsers", "btnDeleteUser")
            ' Accepting the confirmation deletes clerk.
            Assert.Equal("Do you want to delete this user" & vbLf & "Successfully deleted the User.", form.TakeMessages())

            ' The one active user left, renamed and made inactive in one save, stays as it was.
            form.SetValue("ManageUsers", "txtUserName", "boss")
            form.SetValue("ManageUsers", "chkIsActive", False, "Checked")
            form.SetValue("ManageUsers", "txtPassword", "admin1")
            form.Click("ManageUsers", "btnSaveUser")
            ' admin is the last active user, so the rename combined with deactivation is refused,
            ' and the final check finds only admin's encrypted name.
            Assert.Equal("This is the only Active User, so this should not be inactive.", form.TakeMessages())
        End Using
        Assert.Equal({Encryption.Encrypt("admin")}, users().Select(Function(u) u.<UserName>.Value))
    End Sub

    <Fact>
    Public Sub TheUserLogOverItsSizeIsTrimmedOfEntriesAWeekOldOnADayFirstMachine()
        WriteServiceConfig(Pushing("Lab1"))
        Dim log = Path.Combine(ZalveTorProgram.Folder, "Logs", "UserLogs.Log")
        ' Each line is 2028 characters in five caret-separated fields: 8 for "1^admin^", 10 for
        ' the date, 10 for the time with its carets, and 2000 dashes. 600 lines come to about 1.2
        ' MB.
        Dim entries = Function([date] As String) Enumerable.Repeat("1^admin^" & [date] & "^10:00:00^" & New String("-"c, 2000), 600)
        Directory.CreateDirectory(Path.GetDirectoryName(log))
        ' The dates are written month first, for example 12/25/2020.
        File.WriteAllLines(log, entries("12/25/2020"))
        ' LC_ALL is set to en_GB for the program started below and cleared again in Finally.
        Environment.SetEnvironmentVariable("LC_ALL", "en_GB.UTF-8")
        Try
            Using zalvetor As New ZalveTorProgram
                Dim form = zalvetor.Driver
                ' The name contains the caret separator and is refused. After this attempt only
                ' one line is left, so none of the 600 lines from 2020 remain.
                LogIn(form, "ad^min", "admin1")
                Assert.Equal("Login unsuccessful. Please enter valid User Name and Password.", form.TakeMessages())
                form.Close("UserLogin")
                Assert.Single(File.ReadAllLines(log))
                ' Today's date is written month first with literal slashes, matching the format of
                ' the older lines.
                File.AppendAllLines(log, entries(Date.Today.ToString("MM\/dd\/yyyy")))
                LogIn(form, "admin", "admin1")
                Assert.True(Server.WaitFor(Function() Not form.IsOpen("UserLogin"), 10))
                Assert.Equal("", form.TakeMessages())
            End Using
            ' Every line must split into exactly five fields, so the caret in "ad^min" was not
            ' written into any line as a separator.
            Assert.All(File.ReadAllLines(log), Sub(l) Assert.Equal(5, l.Split("^"c).Length))
        Finally
            Environment.SetEnvironmentVariable("LC_ALL", Nothing)
            File.Delete(log)
        End Try
    End Sub

    <Fact>
    Public Sub TheInstallIdIsShownGeneratedAndSaved()
        WriteServiceConfig(Pushing("Lab1"))
        Using zalvetor As New ZalveTorProgram
            Dim form = zalvetor.Driver
            form.Open("InstallId")
            ' The install id shows decrypted, and Save starts disabled.
            Assert.Equal({"ID-1", "False"}, {form.Value("InstallId", "txtInstallId"), form.Value("InstallId", "btnSave", "Enabled")})
            form.Click("InstallId", "btnGenerateId")
            Dim generated = form.Value("InstallId", "txtInstallId")
            ' The generated id must parse as a GUID.
            Assert.True(Guid.TryParse(generated, Nothing))
            form.Click("InstallId", "btnSave")
            Assert.Equal("Install ID saved successfully.", form.TakeMessages())
            ' Saving closes the dialog, and the id is stored encrypted; the check compares it
            ' through Encrypt's repeatable output.
            Assert.True(Server.WaitFor(Function() Not form.IsOpen("InstallId"), 10))
            Assert.Equal(Encryption.Encrypt(generated), Stored("appSettings", "SHUTTLE_INSTALL_ID"))
        End Using
    End Sub

    <Fact>
    Public Sub ExceptionMailSettingsGoToTheLoggingLibrarysEmailListener()
        WriteServiceConfig(Pushing("Lab1"))
        ' The logging library's config is read first and written back in Finally.
        Dim loggingConfig = Path.Combine(ZalveTorProgram.Folder, "Atlas.Connectivity.Library.Logging.dll.config"), original = File.ReadAllText(loggingConfig)
        Try
            ' Comments among the listeners and the categories are passed over.
            Dim commented = XDocument.Parse(original)
            ' Each list now begins with a comment node, so code walking its children meets the
            ' comment before any add element.
            commented.Root.Element("loggingConfiguration").Element("listeners").AddFirst(New XComment(" trace listeners "))
            commented.Root.Element("loggingConfiguration").Element("categorySources").AddFirst(New XComment(" categories "))
            commented.Save(loggingConfig)
            Using zalvetor As New ZalveTorProgram
                Dim form = zalvetor.Driver
                form.Open(Cfg, "ManualTest")
                form.SetValue(Cfg, "txtExceptionMailServer", "smtp.example")
                form.SetValue(Cfg, "txtExceptionMailFrom", "ac@example.org")
                form.SetValue(Cfg, "txtExceptionMailTo", "a@example.org,b@example.org")
                form.SetValue(Cfg, "chkEnableSsl", True, "Checked")
                form.SetValue(Cfg, "chkEnableSmtpAuthentication", True, "Checked")
                form.SetValue(Cfg, "txtEmailUserName", "mailer")
                form.SetValue(Cfg, "txtEmailPassword", "secret")
                ' The port control takes a number through its Value property rather than text.
                form.SetValue(Cfg, "txtMailServerPort", 587, "Value")
                form.Click(Cfg, "cmdSave")
                Assert.Equal("Shuttled Saved", form.TakeMessages())
            End Using
            Dim logging = XDocument.Load(loggingConfig).Root.Element("loggingConfiguration")
            Dim listener = logging.Element("listeners").Elements("add").Single(Function(a) a.@name = "Email Trace Listener")
            ' The comma-separated recipients are stored separated by semicolons, SSL as True, and
            ' SMTP authentication as UserNameAndPassword.
            Assert.Equal({"smtp.example", "ac@example.org", "a@example.org;b@example.org", "True", "UserNameAndPassword", "mailer", "secret", "587"},
                         {"smtpServer", "fromAddress", "toAddress", "useSSL", "authenticationMode", "userName", "password", "smtpPort"}.Select(Function(a) listener.Attribute(a).Value))
            ' The importantemail category must route to the Email Trace Listener.
            Assert.Equal("Email Trace Listener", logging.Element("categorySources").Elements("add").Single(Function(a) a.@name = "importantemail").<listeners>.<add>.@name)
        Finally
            File.WriteAllText(loggingConfig, original)
        End Try
    End Sub

    <Fact>
    Public Sub ClosingWithoutAnOwnerOffersToStartTheService()
        WriteServiceConfig(Pushing("Lab1"))
        Try
            Using zalvetor As New ZalveTorProgram
                Dim form = zalvetor.Driver
                ' The form has no owner, so closing it asks whether to start the service, and the
                ' default answer starts it.
                form.Open(Cfg)
                form.Close(Cfg)
                Assert.Equal("Do you want to start the AtlasConnect Service?", form.TakeMessages())
            End Using
            ' The service must reach Running within the wait, and Finally stops it so the next
            ' test begins with it stopped.
            Assert.True(Server.WaitFor(Function() Utils.WindowsServiceStatus("AtlasConnectTest") = ServiceControllerStatus.Running, 30))
        Finally
            StopService()
        End Try
    End Sub

    <Fact>
    Public Sub ASavedChangeRestartsTheRunningService()
        ' Only push is enabled, so each start of the service can be counted by its "Push Shuttle
        ' Timer Started : Lab1" lines.
        WriteServiceConfig(Pushing("Lab1", "PULL_FILES", "False", "ENABLE_XDS_PUSH", "False", "DEBUG_MODE", "False", "TRANSLOG_MODE", "True"))
        Dim log = Path.Combine(ZalveTorProgram.Folder, "Logs", "AtlasConnect.log")
        ' started returns 0 while the log is absent. before holds the count from earlier runs, so
        ' only new starts are counted.
        Dim started = Function() If(File.Exists(log), File.ReadLines(log).Count(Function(l) l.Contains("Push Shuttle Timer Started : Lab1")), 0)
        Dim before = started()
        Utils.ManageWindowsService("AtlasConnectTest", ServiceControllerStatus.Running)
        Try
            ' The service has read its config once its shuttle has started.
            Assert.True(Server.WaitFor(Function() started() > before, 30))
            Dim first = ServiceId()
            Using zalvetor As New ZalveTorProgram
                Dim form = zalvetor.Driver
                ' The login dialog that btnServiceConfig opens is answered in advance with admin's
                ' credentials.
                form.Expect("UserLogin", "txtUserName", "admin", "txtPassword", "admin1", "btnLogin")
                ' The click runs on its own task, which the test waits on after closing the form.
                Dim serviceConfig = Task.Run(Sub() form.Click("ManualTest", "btnServiceConfig"))
                Assert.True(Server.WaitFor(Function() form.IsOpen(Cfg), 30))
                form.SetValue(Cfg, "txtSiteID", "Site 9")
                form.Click(Cfg, "cmdSave")
                form.Close(Cfg)
                Assert.True(serviceConfig.Wait(60000))
                ' The restart notice comes right after the save message.
                Assert.Equal("Shuttled Saved" & vbLf & "Changes have been made to the service configurations. The AtlasConnectTest service will be restarted.", form.TakeMessages())
            End Using
            ' A second new start line and a changed lock-file id show the service was restarted
            ' rather than left running.
            Assert.True(Server.WaitFor(Function() started() > before + 1, 30))
            Assert.NotEqual(first, ServiceId())
            Assert.Equal(ServiceControllerStatus.Running, Utils.WindowsServiceStatus("AtlasConnectTest"))
        Finally
            StopService()
        End Try
    End Sub

    ''' <summary>The running service's process id from its lock file, or "".</summary>
    Private Shared Sub LogIn(form As FormDriver, name As String, password As String)
        ' The login dialog opens owned by ManualTest, both fields are filled and Login is clicked.
        ' Callers check the outcome through messages or IsOpen.
        form.Open("UserLogin", "ManualTest")
        form.SetValue("UserLogin", "txtUserName", name)
        form.SetValue("UserLogin", "txtPassword", password)
        form.Click("UserLogin", "btnLogin")
    End Sub

    Private Shared Function ServiceId() As String
        Dim lockFile = Path.Combine(ZalveTorProgram.Folder, "AtlasConnectService.lock")
        ' The lock file's contents are returned trimmed.
        Return If(File.Exists(lockFile), File.ReadAllText(lockFile).Trim(), "")
    End Function

    Private Shared Sub StopService()
        ' The id is read before the stop request, so the process can still be checked afterwards.
        Dim id = ServiceId()
        Utils.ManageWindowsService("AtlasConnectTest", ServiceControllerStatus.Stopped)
        ' If /proc still lists the process after the wait, it is killed. An empty id skips both
        ' the wait and the kill.
        If id <> "" AndAlso Not Server.WaitFor(Function() Not Directory.Exists("/proc/" & id), 15) Then Process.GetProcessById(CInt(id)).Kill()
    End Sub
End Class

' Runs a Windows Forms test console for file transfers. The user enters a URL, credentials and
' transfer options, and the Test button either builds a switch table for a command object (list,
' pull, mask pull, push) or builds an IHE retrieve or provide-and-register request. btnTest_Click
' fixes the order of steps: build a fresh client config, reset the progress counters, pick the
' mode, validate credentials and resolve the remote folders, then run the legacy or IHE path.
' Form-level fields carry state between these steps, such as the power-user flag, the user config
' produced by LoadExecutionParams and the archive code chosen in the combo box. Progress events
' from the command object and from the IHE retrieve update the byte label, progress bar, speed and
' time-left labels. Other buttons fill power-user folder lists, edit the service configuration and
' restart the Windows service, and open helper dialogs.
Imports System.Configuration
Imports System.IO
Imports System.Reflection
Imports System.ServiceProcess
Imports NorteTor
Imports CyveLor
Imports System.Security.Principal
Imports Atlas.IHE.XDSTransfer

Public Class ManualTest
    ''' <summary>
    ''' Set once at load from the current Windows identity. It gates the install ID display, config
    ''' upgrades, backup pruning and service control in btnServiceConfig_Click.
    ''' </summary>
    Public Shared IsAdministrator As Boolean
#Region " Class :ManualTest."

#Region "Variable Decleration"

    ''' <summary>
    ''' Run start time, set by ResetProgressBarData. Push speed, the IHE pull speed and the IHE
    ''' summary are all measured from it.
    ''' </summary>
    Dim dtTestTimeStart As DateTime
    ''' <summary>
    ''' Counts progress events across a run, so the speed labels refresh on every fifth event.
    ''' </summary>
    Dim intCycle As Integer = 0
    ''' <summary>
    ''' Sum of the byte counts reported by QueryRetrieve_RetrieveDocEvent. It feeds the average
    ''' speed in the IHE summary.
    ''' </summary>
    Dim totFilesSize As Double = 0
    ''' <summary>
    ''' Passed to RetrieveDocument. Its value after the call is printed as the file total after a
    ''' mask pull.
    ''' </summary>
    Dim nofFiles As Integer = 0
    ''' <summary>
    ''' Integer code set by cboArchiveMode_SelectedIndexChanged. It is sent as /ARCHIVEMODE for
    ''' legacy push and as the entity's ArchiveMode for IHE push.
    ''' </summary>
    Dim ArchiveMode As Integer
    ''' <summary>
    ''' Read from app settings when the form object is built. These three endpoints feed the
    ''' certificate check in GetRemoteFolders and the IHE request entities.
    ''' </summary>
    Dim ProvideAndRegisterUrl As String = System.Configuration.ConfigurationManager.AppSettings("PROVIDE_AND_REGISTER_DOCUMENTSET")
    Dim RegistryStoredQueryUrl As String = System.Configuration.ConfigurationManager.AppSettings("REGISTRY_STORED_QUERY")
    Dim RetrieveDocumentSetUrl As String = System.Configuration.ConfigurationManager.AppSettings("RETRIEVE_DOCUMENTSET")
    ''' <summary>
    ''' Filled from the login dialog in btnServiceConfig_Click. If it is still blank after the
    ''' dialog, every configuration step is skipped.
    ''' </summary>
    Private userName As String = String.Empty
    ''' <summary>
    ''' Windows account name, written into the service start and restart log messages.
    ''' </summary>
    Public Shared LoggedInUser As String = String.Empty
    ''' <summary>
    ''' Replaced with a new ClientConfig at load and at the start of each Test and Power User click.
    ''' Its service name drives all the service control calls.
    ''' </summary>
    Dim m_ClientConfig As Config.IServiceConfig

    'Added for archive the file in power user
    Dim m_UserConfig As Config.IShuttleConfig
    ''' <summary>
    ''' Rebuilt from the typed credentials in GetRemoteFolders and btnPowerUser_Click, then passed
    ''' to Transfer.IsPowerUser.
    ''' </summary>
    Dim m_ShuttleParams As LogShuttleParams

    ''' <summary>
    ''' Set by GetRemoteFolders on each Test run and copied to the command object.
    ''' btnPowerUser_Click checks power-user status separately and does not set this field.
    ''' </summary>
    Dim m_IsPowerUser As Boolean = False

    ''' <summary>
    ''' Log parameters for service start and restart messages. shuttleParams is built once at load
    ''' and reused for those writes.
    ''' </summary>
    Dim localParams As LogLocalParams
    Dim shuttleParams As LogShuttleParams

#End Region

#Region " Form Events"

    ''' <summary>
    ''' GetLoggedInUser runs before SetDefaultValues because SetDefaultValues reads IsAdministrator
    ''' to decide whether to show the install ID. Any failure during load is appended to the results
    ''' box and the form still opens.
    ''' </summary>
    Private Sub ManualTest_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            GetLoggedInUser()
            SetDefaultValues()
            ValidateIHEActivated()

            ' CheckedChanged fires only when the value actually changes. Calling the handler
            ' directly applies the matching layout even when the box was already unchecked before
            ' SetDefaultValues and ValidateIHEActivated ran.
            chkEnableIhe_CheckedChanged(chkEnableIhe, Nothing)
            m_ClientConfig = New Config.ClientConfig()
            ' Fixed log parameters, used by btnServiceConfig_Click when it logs a service start or
            ' restart.
            shuttleParams = New LogShuttleParams("",
                                   "AtlasConnect",
                                   "",
                                   m_ClientConfig.ACClientServiceName,
                                   False,
                                   "")
        Catch ex As Exception
            txtResults.AppendText(vbCrLf & Utils.GetExceptionString(ex))
        End Try
    End Sub

    Private Sub GetLoggedInUser()
        Dim wp As WindowsPrincipal
        Dim wi As WindowsIdentity

        wi = WindowsIdentity.GetCurrent()
        wp = New WindowsPrincipal(wi)
        IsAdministrator = wp.IsInRole(WindowsBuiltInRole.Administrator)
        LoggedInUser = wi.Name
    End Sub

    ''' <summary>
    ''' The logger is initialised here with the machine name and assembly version. Power-user
    ''' controls start locked until btnPowerUser_Click confirms the user.
    ''' </summary>
    Private Sub SetDefaultValues()
        Dim appVersion As Version = Assembly.GetExecutingAssembly().GetName().Version

        Utils.InitializeLogger("AtlasConnect", ";" & Environment.MachineName & "; Version - " & appVersion.ToString)
        lblVersion.Text = "AtlasConnect Version " & appVersion.ToString
        lblTransferStatusBytes.Text = ""
        txtURL.Text = "https://[Server Name]/AtlasConnect/filetransfer.asmx"
        ' Selecting index 0 raises SelectedIndexChanged when the index changes, which gives
        ' ArchiveMode its starting value from the first list entry.
        cboArchiveMode.SelectedIndex = 0

        chkEnableIhe.Checked = False
        ' "*" is the default patient ID sent with IHE pulls.
        txtPatientId.Text = "*"

        ' Power User Off
        gbPowerUser.Enabled = False
        cboRemPullFldr.Enabled = False
        cboRemPushFldr.Enabled = False

        If (IsAdministrator = True) Then
            ' The install ID is shown only to administrators.
            Me.txtInstallID.Text = Utils.DriveSerial()
        End If
    End Sub

#End Region

#Region " Execution Steps "

    ''' <summary>
    ''' Each step can stop the run by throwing. GetMode throws when no option is selected.
    ''' GetRemoteFolders throws ACHandledException for missing fields or a missing client
    ''' certificate.
    ''' </summary>
    Private Sub btnTest_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnTest.Click
        Try
            m_ClientConfig = New Config.ClientConfig()
            ResetProgressBarData()
            Dim mode As Helper.TransferModes = GetMode()
            GetRemoteFolders()
            If (Not chkEnableIhe.Checked) Then
                ExecuteInLegacyMode(mode)
            Else
                ExecuteInIHEMode(mode)
            End If
        Catch ex As ACHandledException
            txtResults.AppendText(vbCrLf & ex.Message)
        Catch ex As Exception
            Dim buffInfo As String = String.Empty
            ' An error whose message contains the password-failure text is shown as a short
            ' credentials notice. Every other error gets the full exception text.
            If (ex.Message.Contains("Invalid Password for the User")) Then
                txtResults.AppendText(vbCrLf & "Invalid Credentials.")
            Else
                txtResults.AppendText(vbCrLf & Utils.GetExceptionString(ex))
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Must run before any transfer, because the speed math in the progress handlers and the IHE
    ''' summary measures from dtTestTimeStart and counts intCycle from zero. Refresh repaints the
    ''' reset labels before the synchronous transfer occupies the UI thread.
    ''' </summary>
    Private Sub ResetProgressBarData()
        totFilesSize = 0
        dtTestTimeStart = Now
        intCycle = 0
        Me.pgBar.Value = 0
        lblTransferSpeed.Text = " (KB/s) "
        lblETC.Text = "00:00:00"
        Me.Refresh()
    End Sub

    ''' <summary>
    ''' Options are checked in a fixed order, so the first checked one wins. With none checked, the
    ''' plain Exception lands in btnTest_Click's general handler.
    ''' </summary>
    Private Function GetMode() As Helper.TransferModes
        If optFileList.Checked = True Then
            Return Helper.TransferModes.List
        ElseIf optPull.Checked = True Then
            Return Helper.TransferModes.Pull_Single
        ElseIf optPullMask.Checked = True Then
            Return Helper.TransferModes.Pull_Mask
        ElseIf optPush.Checked = True Then
            Return Helper.TransferModes.Push
        Else
            Throw New Exception("Invalid Mode selected.")
        End If
    End Function

    ''' <summary>
    ''' Validates the common fields, checks the client certificate for IHE, asks the server whether
    ''' the user is a power user, and then sets the folder texts. LoadExecutionParams and the IHE
    ''' entities read those texts later.
    ''' </summary>
    Private Sub GetRemoteFolders()
        Dim userConfig As Config.IShuttleConfig = New Config.UserConfig()
        userConfig.UserName = Me.txtUserID.Text.Trim
        userConfig.Password = Me.txtUserPWD.Text.Trim
        userConfig.URL = Me.txtURL.Text.Trim
        m_ShuttleParams = New LogShuttleParams(userConfig.UserName, userConfig.SectionName, userConfig.SiteID, m_ClientConfig.ACClientServiceName, False, "")

        Dim retAuthCertificate As IheHelper.ValidX509
        ' All three fields must be non-blank after trimming. Otherwise the user gets a prompt and
        ' the run is stopped by a handled exception.
        If Not (Trim(txtURL.Text).Length = 0) And _
           Not (Trim(txtUserID.Text).Length = 0) And _
           Not (Trim(txtUserPWD.Text).Length = 0) Then

            ' An IHE push tests the certificate against the provide-and-register endpoint, and IHE
            ' pulls test against the retrieve endpoint. Legacy mode skips the test and counts as
            ' valid.
            If chkEnableIhe.Checked = True Then
                If optPush.Checked = True Then
                    retAuthCertificate = IheHelper.TestCertificate(ProvideAndRegisterUrl, IheHelper.IheMode.ProvideAndRegister)
                Else
                    retAuthCertificate = IheHelper.TestCertificate(RetrieveDocumentSetUrl, IheHelper.IheMode.RetrieveDocumentSet)
                End If
            Else
                retAuthCertificate = IheHelper.ValidX509.ValidOrNoClientCertificate
            End If

            ' Only the two results tested here change the flow. A valid result resolves the
            ' folders, and a missing certificate throws. Any other result leaves the folders as
            ' they are and lets the run continue.
            If retAuthCertificate = IheHelper.ValidX509.ValidOrNoClientCertificate Then
                m_IsPowerUser = Transfer.IsPowerUser(m_ClientConfig, userConfig, m_ShuttleParams)

                ' DropDown style lets Text take any value. In DropDownList style, a Text that is
                ' not among the items would not stick.
                cboRemPullFldr.DropDownStyle = ComboBoxStyle.DropDown
                cboRemPushFldr.DropDownStyle = ComboBoxStyle.DropDown

                ' Non-power users are held to their own folders: user " abc " gives pull folder
                ' "\ABC\OUTBOX" and push folder "\ABC\INBOX". Power users keep the folder they
                ' picked and get these defaults only where a box is blank.
                If m_IsPowerUser = False Then
                    cboRemPullFldr.Text = "\" & Trim(txtUserID.Text).ToUpper() & "\OUTBOX"
                    cboRemPushFldr.Text = "\" & Trim(txtUserID.Text).ToUpper() & "\INBOX"
                Else
                    If cboRemPullFldr.Text.Trim = String.Empty Then
                        cboRemPullFldr.Text = "\" & Trim(txtUserID.Text).ToUpper() & "\OUTBOX"
                    End If
                    If cboRemPushFldr.Text.Trim = String.Empty Then
                        cboRemPushFldr.Text = "\" & Trim(txtUserID.Text).ToUpper() & "\INBOX"
                    End If
                End If

            ElseIf retAuthCertificate = IheHelper.ValidX509.X509ClientCertificateNotFound Then
                Throw New ACHandledException("X.509 Client Certificate not installed.")
            End If

        Else
            ' The prompt is followed by a handled exception, so btnTest_Click runs no transfer.
            MsgBox("Please complete the Common Parameters")
            txtUserID.Focus()
            Throw New ACHandledException("Please complete the Common Parameters")
        End If

    End Sub

    ''' <summary>
    ''' Builds the switch table first, which also fills m_UserConfig, then creates a command object
    ''' for the mode and sets its inputs before Execute. Assigning manualClient, a WithEvents field,
    ''' moves the Handles-bound progress and log handlers to the new object.
    ''' </summary>
    Private Sub ExecuteInLegacyMode(ByVal mode As Helper.TransferModes)
        Dim params As Hashtable = Me.LoadExecutionParams(mode)

        Select Case mode
            Case Helper.TransferModes.List
                Me.manualClient = New ListCommandBehaviour()
                Me.manualClient.ParamsAndValues = params
                Me.manualClient.UserConfig = m_UserConfig
                Me.manualClient.ClientConfig = m_ClientConfig
                Me.manualClient.IsPowerUser = m_IsPowerUser
                Me.manualClient.Execute()

            Case Helper.TransferModes.Pull_Single
                ' A ".creating" extension, compared case-insensitively, is refused for single
                ' pulls and pushes. The same extension is the temporary extension set in IHE
                ' requests. Mask pulls and lists have no such check.
                If System.IO.Path.GetExtension(txtRemoteFileName.Text).ToLower = ".creating" Then
                    txtResults.AppendText(vbCrLf & "Pulling the files with ""*.creating""  Extension is not allowed")
                    Exit Sub
                End If
                Me.manualClient = New PullCommandBehaviour()
                Me.manualClient.ParamsAndValues = params
                Me.manualClient.UserConfig = m_UserConfig
                Me.manualClient.ClientConfig = m_ClientConfig
                Me.manualClient.IsPowerUser = m_IsPowerUser
                Me.manualClient.Execute()

            Case Helper.TransferModes.Pull_Mask
                Me.manualClient = New PullCommandBehaviour()
                Me.manualClient.ParamsAndValues = params
                Me.manualClient.UserConfig = m_UserConfig
                Me.manualClient.ClientConfig = m_ClientConfig
                Me.manualClient.IsPowerUser = m_IsPowerUser
                Me.manualClient.Execute()

            Case Helper.TransferModes.Push
                If System.IO.Path.GetExtension(txtSendFilePath.Text).ToLower = ".creating" Then
                    txtResults.AppendText(vbCrLf & "Pushing the files with ""*.creating""  Extension is not allowed")
                    Exit Sub
                End If
                Me.manualClient = New PushCommandBehaviour()
                Me.manualClient.ParamsAndValues = params
                Me.manualClient.UserConfig = m_UserConfig
                Me.manualClient.ClientConfig = m_ClientConfig
                Me.manualClient.IsPowerUser = m_IsPowerUser
                Me.manualClient.Execute()
        End Select
    End Sub

    ''' <summary>
    ''' Builds an IHE request from form fields, sends it synchronously, then writes a summary with
    ''' elapsed time and average speed. List mode has no case here and goes straight to the summary.
    ''' </summary>
    Private Sub ExecuteInIHEMode(ByVal mode As Helper.TransferModes)
        Select Case mode
            Case Helper.TransferModes.Pull_Single
                Dim request As New Atlas.IHE.XDSTransfer.Entity.RetrieveDocumentEntity()
                With request
                    .DocFileDirectory = txtLocalReceiveDir.Text.Trim
                    .PatientId = txtPatientId.Text.Trim
                    ' The pull flavour comes from the IHE option buttons: MPQ first, then XCA, and
                    ' XDS when neither is checked.
                    If optIheMpq.Checked = True Then
                        .XdsPullMode = Atlas.IHE.XDSTransfer.Entity.Xds_PullMode.Mpq
                    ElseIf optIheXca.Checked = True Then
                        .XdsPullMode = Atlas.IHE.XDSTransfer.Entity.Xds_PullMode.Xca
                    Else
                        .XdsPullMode = Atlas.IHE.XDSTransfer.Entity.Xds_PullMode.Xds
                    End If
                    ' In IHE mode the remote file name box is relabelled as the document unique
                    ' ID, so its text names the document to fetch.
                    .DocumentEntryUniqueId = txtRemoteFileName.Text.Trim
                    .Url = txtURL.Text.Trim
                    .UserName = txtUserID.Text.Trim
                    .Password = txtUserPWD.Text.Trim
                    .RetrieveDocumentSetUrl = RetrieveDocumentSetUrl
                    .RegistryStoredQueryUrl = RegistryStoredQueryUrl
                    .TempExtension = ".creating"
                    .RemotePullFolder = cboRemPullFldr.Text
                    .MatchPattern = txtPushMatchPattern.Text
                    .RenamePattern = txtPushFileExpr.Text
                    .HoldDownLoop = 3
                    .RepositoryUniqueID = "AtlasConnect"
                End With
                ' The event is Shared, so the handler is removed before it is added. This keeps it
                ' attached once, even if an earlier run threw before its closing RemoveHandler.
                RemoveHandler Atlas.IHE.XDSTransfer.Retrieve.QueryRetrieve.RetrieveDocEvent, AddressOf QueryRetrieve_RetrieveDocEvent
                AddHandler Atlas.IHE.XDSTransfer.Retrieve.QueryRetrieve.RetrieveDocEvent, AddressOf QueryRetrieve_RetrieveDocEvent
                Atlas.IHE.XDSTransfer.Retrieve.QueryRetrieve.RetrieveDocument(request, nofFiles)
                RemoveHandler Atlas.IHE.XDSTransfer.Retrieve.QueryRetrieve.RetrieveDocEvent, AddressOf QueryRetrieve_RetrieveDocEvent

            Case Helper.TransferModes.Pull_Mask
                Dim request As New Atlas.IHE.XDSTransfer.Entity.RetrieveDocumentEntity()
                With request
                    .DocFileDirectory = txtLocalReceiveDir.Text.Trim
                    .PatientId = txtPatientId.Text.Trim
                    If optIheMpq.Checked = True Then
                        .XdsPullMode = Atlas.IHE.XDSTransfer.Entity.Xds_PullMode.Mpq
                    ElseIf optIheXca.Checked = True Then
                        .XdsPullMode = Atlas.IHE.XDSTransfer.Entity.Xds_PullMode.Xca
                    Else
                        .XdsPullMode = Atlas.IHE.XDSTransfer.Entity.Xds_PullMode.Xds
                    End If
                    ' Unlike the single pull, no unique ID is sent here, and the extension box
                    ' supplies SearchPattern.
                    .DocumentEntryUniqueId = String.Empty
                    .Url = txtURL.Text.Trim
                    .UserName = txtUserID.Text.Trim
                    .Password = txtUserPWD.Text.Trim
                    .RetrieveDocumentSetUrl = RetrieveDocumentSetUrl
                    .RegistryStoredQueryUrl = RegistryStoredQueryUrl
                    .TempExtension = ".creating"
                    .RemotePullFolder = cboRemPullFldr.Text
                    .MatchPattern = txtPushMatchPattern.Text
                    .RenamePattern = txtPushFileExpr.Text
                    .SearchPattern = txtFileExt.Text
                    .RepositoryUniqueID = "AtlasConnect"
                    .HoldDownLoop = 3
                End With
                RemoveHandler Atlas.IHE.XDSTransfer.Retrieve.QueryRetrieve.RetrieveDocEvent, AddressOf QueryRetrieve_RetrieveDocEvent
                AddHandler Atlas.IHE.XDSTransfer.Retrieve.QueryRetrieve.RetrieveDocEvent, AddressOf QueryRetrieve_RetrieveDocEvent
                Atlas.IHE.XDSTransfer.Retrieve.QueryRetrieve.RetrieveDocument(request, nofFiles)
                RemoveHandler Atlas.IHE.XDSTransfer.Retrieve.QueryRetrieve.RetrieveDocEvent, AddressOf QueryRetrieve_RetrieveDocEvent

            Case Helper.TransferModes.Push
                ' Refresh paints the "Pushing" line before the blocking call.
                txtResults.AppendText(vbCrLf & "Pushing " & txtSendFilePath.Text)
                Me.Refresh()
                Dim request As New Atlas.IHE.XDSTransfer.Entity.ProvideAndRegisterEntity()
                With request
                    .Url = txtURL.Text.Trim
                    .UserName = txtUserID.Text.Trim
                    .Password = txtUserPWD.Text.Trim
                    .ProvideAndRegisterUrl = ProvideAndRegisterUrl
                    ' The template checks sit inside the With block, so a blank or missing
                    ' template throws before the request is sent. The message reaches txtResults
                    ' through btnTest_Click's general handler.
                    If txtXdsTemplate.Text.Trim = String.Empty Then
                        Throw New Exception(vbCrLf & "XD* Template file required.")
                    End If
                    Dim fileExist As Boolean = File.Exists(txtXdsTemplate.Text)
                    If Not fileExist Then
                        Throw New Exception(vbCrLf & "XD* Template file not found.")
                    End If
                    .XdsTemplate = txtXdsTemplate.Text
                    .DocRepository = cboRemPushFldr.Text
                    .DocFilePath = txtSendFilePath.Text.Trim
                    ' The archive folder sits beside the document: "C:\out\a.xml" gives
                    ' "C:\out\Archive\".
                    .DocArchiveDirectory = Path.GetDirectoryName(.DocFilePath) & "\Archive\"
                    .MatchPattern = txtPushMatchPattern.Text
                    .RenamePattern = txtPushFileExpr.Text
                    .ArchiveMode = ArchiveMode
                    .HoldDownLoop = 3
                    .SiteID = ""
                    .ExceptionsMode = True
                    .TransLogMode = False
                    .DebugMode = False
                    .LoopWaitTime = 2
                End With
                Atlas.IHE.XDSTransfer.PnR.ProvideAndRegister.ProvideAndRegisterDocument(request)
        End Select
        Dim TotTime As Long
        Dim dtTestEndTime As DateTime = Now
        TotTime = DateDiff(DateInterval.Second, dtTestTimeStart, dtTestEndTime)
        Dim totSpeed As Double
        ' Average speed in KB/s from bytes summed by QueryRetrieve_RetrieveDocEvent, for example
        ' 2,048,000 bytes over 10 s gives 200 KB/s. totFilesSize grows only in that handler, so a
        ' push reports from 0 bytes. If the run ends within the same second, TotTime is 0 and the
        ' speed stays 0.
        If TotTime > 0 Then totSpeed = Math.Round(totFilesSize / (TotTime * 1024), 2)
        ' The summary depends on the checked option. Mask pull gets the file count and speed, list
        ' only scrolls, and the other options get a blank line.
        If optPullMask.Checked Then
            txtResults.AppendText(vbCrLf & vbCrLf & "Total files Transfered: " & nofFiles.ToString)
            txtResults.AppendText(vbCrLf & "Total Transfered Speed: " & totSpeed.ToString & " KB/s")
            ScrollBar()
        ElseIf optFileList.Checked Then
            ScrollBar()
        Else
            txtResults.AppendText(vbCrLf)
        End If
        txtResults.AppendText(vbCrLf & "COMPLETED: " & Now.ToLongTimeString)
        ScrollBar()

        ' Puts the speed and time-left labels back to idle values after the run.
        lblTransferSpeed.Text = " 0 KB/s"
        lblETC.Text = "00:00:00"
    End Sub

#End Region

#Region " Utility Functions "

    ''' <summary>
    ''' Builds the slash-named switch table that a command object reads like a command line. It
    ''' keeps the CommandHelper's user config in m_UserConfig for ExecuteInLegacyMode.
    ''' </summary>
    Private Function LoadExecutionParams(ByVal mode As Helper.TransferModes) As Hashtable
        Dim commandHelper As CommandHelper = New CommandHelper(mode)

        commandHelper.AddCommandArguments("/LOGSHUTTLENAME", "AtlasConnectManualTest")
        commandHelper.AddCommandArguments("/URL", txtURL.Text.Trim)
        commandHelper.AddCommandArguments("/USERID", txtUserID.Text.Trim)
        commandHelper.AddCommandArguments("/USERPWD", txtUserPWD.Text.Trim)
        ' The extension box feeds both /FILEEXT and /SEARCHPATTERN.
        commandHelper.AddCommandArguments("/FILEEXT", txtFileExt.Text.Trim)
        commandHelper.AddCommandArguments("/SEARCHPATTERN", txtFileExt.Text.Trim)
        commandHelper.AddCommandArguments("/CHUNKSIZE", txtChunkSize.Text.Trim)
        commandHelper.AddCommandArguments("/MATCHPATTERN", txtPushMatchPattern.Text.Trim)
        commandHelper.AddCommandArguments("/RENAMEEXPR", txtPushFileExpr.Text.Trim)

        ' Encryption level codes: 3DES gives 1, AES gives 2, decrypt gives 3, no encryption gives
        ' 0. If encryption is chosen but the level text matches neither name, no level switch is
        ' added.
        If (optEncryptFile.Checked = True) Then
            If cboEncryptionLevel.SelectedItem.ToString.ToUpper = "3DES" Then
                commandHelper.AddCommandArguments("/ENCRDECRLEVEL", "1")
            ElseIf cboEncryptionLevel.SelectedItem.ToString.ToUpper = "AES" Then
                commandHelper.AddCommandArguments("/ENCRDECRLEVEL", "2")
            End If
        ElseIf optDecryptFile.Checked = True Then
            commandHelper.AddCommandArguments("/ENCRDECRLEVEL", "3")
        Else
            commandHelper.AddCommandArguments("/ENCRDECRLEVEL", "0")
        End If

        Select Case mode
            Case Helper.TransferModes.List
                commandHelper.AddCommandArguments("/MODE", "LIST")
                commandHelper.AddCommandArguments("/REMOTEFOLDER", cboRemPullFldr.Text.Trim)

            Case Helper.TransferModes.Push
                commandHelper.AddCommandArguments("/MODE", "PUSH")
                commandHelper.AddCommandArguments("/FILEPATH", txtSendFilePath.Text.Trim)
                commandHelper.AddCommandArguments("/REMOTEFOLDER", cboRemPushFldr.Text.Trim)
                ' ArchiveMode is the Integer code from cboArchiveMode_SelectedIndexChanged, passed
                ' as it is.
                commandHelper.AddCommandArguments("/ARCHIVEMODE", ArchiveMode)

                If (chkCompressBeforePush.Checked = True) Then
                    commandHelper.AddCommandArguments("/COMPRESS", "1")
                Else
                    commandHelper.AddCommandArguments("/COMPRESS", "0")
                End If

                ' A fixed compression limit is sent with every legacy push.
                commandHelper.AddCommandArguments("/MAXFILECOMPRESS", "5000")

            Case Helper.TransferModes.Pull_Single
                commandHelper.AddCommandArguments("/MODE", "PULL")
                commandHelper.AddCommandArguments("/REMOTEFILENAME", txtRemoteFileName.Text.Trim)
                commandHelper.AddCommandArguments("/REMOTEFOLDER", cboRemPullFldr.Text.Trim)
                commandHelper.AddCommandArguments("/LOCALDIR", txtLocalReceiveDir.Text.Trim)

                If (chkDecompressAfterPull.Checked = True) Then
                    commandHelper.AddCommandArguments("/DECOMPRESS", "1")
                Else
                    commandHelper.AddCommandArguments("/DECOMPRESS", "0")
                End If

            Case Helper.TransferModes.Pull_Mask
                commandHelper.AddCommandArguments("/MODE", "PULL")
                ' Mask pull differs from single pull only by sending an empty remote file name.
                commandHelper.AddCommandArguments("/REMOTEFILENAME", String.Empty)
                commandHelper.AddCommandArguments("/REMOTEFOLDER", cboRemPullFldr.Text.Trim)
                commandHelper.AddCommandArguments("/LOCALDIR", txtLocalReceiveDir.Text.Trim)

                If (chkDecompressAfterPull.Checked = True) Then
                    commandHelper.AddCommandArguments("/DECOMPRESS", "1")
                Else
                    commandHelper.AddCommandArguments("/DECOMPRESS", "0")
                End If

        End Select

        ' Stored for ExecuteInLegacyMode, which hands it to the command object after this function
        ' returns.
        m_UserConfig = commandHelper.UserConfig
        Return commandHelper.ParamsAndValues
    End Function

    ''' <summary>
    ''' Raised by the command object for each pulled chunk. FileLength is the byte count so far and
    ''' RemoteFileSize is the full size: 512,000 of 2,048,000 gives a bar value of 25.
    ''' </summary>
    Private Sub manualClient_FilePulled(ByVal FileLength As Long, ByVal FileName As String, ByVal RemoteFileSize As Long, ByVal StartDatetime As DateTime) Handles manualClient.FileChunkPulled
        Me.ToString()
        ' Both sizes go through the "N" format, which adds group separators and two decimals,
        ' before GetDelimitedPiece splits them on ".".
        Me.lblTransferStatusBytes.Text = Utils.GetDelimitedPiece(FileLength.ToString("N"), ".", 1, 0) & " of " & Utils.GetDelimitedPiece(RemoteFileSize.ToString("N"), ".", 1, 0)
        Me.lblTransferStatusBytes.Refresh()
        ' The Double percentage is converted to the progress bar's Integer value on assignment.
        Me.pgBar.Value = (FileLength / RemoteFileSize) * 100

        Me.pgBar.Refresh()

        'update file transfer speed
        Try

            intCycle += 1

            ' Speed and time-left refresh on every fifth event of the run, because intCycle is not
            ' reset per file.
            If intCycle Mod 5 = 0 Then

                Dim dtEndTime As DateTime = Now
                ' Elapsed time runs from the StartDatetime supplied with the event, not from the
                ' run start.
                Dim timeDiff As Double = (dtEndTime.Subtract(StartDatetime).TotalMilliseconds / 1000)

                If timeDiff <> 0 Then

                    ' Speed in KB/s: 1,024,000 bytes after 10 s gives 100.
                    Dim lSpeed As Double = Math.Round(FileLength / (timeDiff * 1024), 2)
                    Me.lblTransferSpeed.Text = lSpeed.ToString & " (KB/s) "

                    ' Time left is remaining bytes divided by bytes per second. 1,024,000 bytes
                    ' remaining at 100 KB/s gives 10 s, shown as "00:00:10". The step is skipped
                    ' when the speed rounds to 0, which keeps the divisor non-zero.
                    If lSpeed > 0 Then Me.lblETC.Text = SecondsToTime((CLng(Utils.GetDelimitedPiece(RemoteFileSize.ToString("N"), ".", 1, 0)) - CLng(Utils.GetDelimitedPiece(FileLength.ToString("N"), ".", 1, 0))) / (lSpeed * 1024))

                    Me.lblTransferSpeed.Refresh()
                    Me.lblETC.Refresh()
                End If

            End If

        Catch ex As Exception
            ' Errors in the speed display are logged, and the transfer continues.
            txtResults.AppendText(vbCrLf & Utils.GetExceptionString(ex))
        End Try

    End Sub

    ''' <summary>
    ''' Push counterpart of manualClient_FilePulled with the same display. Elapsed time runs from
    ''' dtTestTimeStart, because this event carries no start time.
    ''' </summary>
    Private Sub manualClient_FilePushed(ByVal CurrentSize As Long, ByVal FileName As String, ByVal LocalFileSize As Long) Handles manualClient.FileChunkPushed
        Me.ToString()
        Me.lblTransferStatusBytes.Text = Utils.GetDelimitedPiece(CurrentSize.ToString("N"), ".", 1, 0) & " of " & Utils.GetDelimitedPiece(LocalFileSize.ToString("N"), ".", 1, 0)
        Me.lblTransferStatusBytes.Refresh()
        Me.pgBar.Value = (CurrentSize / LocalFileSize) * 100
        Me.pgBar.Refresh()

        'update file transfer speed
        Try
            intCycle += 1
            If intCycle Mod 5 = 0 Then

                Dim dtEndTime As DateTime = Now
                Dim timeDiff As Double = (dtEndTime.Subtract(dtTestTimeStart).TotalMilliseconds / 1000)

                If timeDiff <> 0 Then
                    Dim lSpeed As Double = Math.Round(CurrentSize / (timeDiff * 1024), 2)
                    Me.lblTransferSpeed.Text = lSpeed.ToString & " (KB/s) "

                    If lSpeed > 0 Then Me.lblETC.Text = SecondsToTime((CLng(Utils.GetDelimitedPiece(LocalFileSize.ToString("N"), ".", 1, 0)) - CLng(Utils.GetDelimitedPiece(CurrentSize.ToString("N"), ".", 1, 0))) / (lSpeed * 1024))
                    Me.lblTransferSpeed.Refresh()
                    Me.lblETC.Refresh()
                End If

            End If
        Catch ex As Exception
            txtResults.AppendText(vbCrLf & Utils.GetExceptionString(ex))
        End Try
    End Sub

    ''' <summary>
    ''' Checks power-user status on demand and fills the folder lists. Unlike GetRemoteFolders,
    ''' missing fields only bring up a prompt and throw nothing.
    ''' </summary>
    Private Sub btnPowerUser_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnPowerUser.Click
        Try
            m_ClientConfig = New Config.ClientConfig()
            If Not (Trim(txtURL.Text).Length = 0) And _
               Not (Trim(txtUserID.Text).Length = 0) And _
               Not (Trim(txtUserPWD.Text).Length = 0) Then
                Dim userConfig As Config.IShuttleConfig = New Config.UserConfig()
                userConfig.UserName = Me.txtUserID.Text.Trim
                userConfig.Password = Me.txtUserPWD.Text.Trim
                userConfig.URL = Me.txtURL.Text.Trim
                userConfig.SectionName = "AtlasConnectManualTest"
                ' The section name is set before these log parameters are built from it.
                m_ShuttleParams = New LogShuttleParams(userConfig.UserName, userConfig.SectionName, userConfig.SiteID, m_ClientConfig.ACClientServiceName, False, "")

                If (Transfer.IsPowerUser(m_ClientConfig, userConfig, m_ShuttleParams)) Then
                    gbPowerUser.Enabled = True
                    cboRemPullFldr.Enabled = True
                    cboRemPushFldr.Enabled = True
                    ' DropDownList limits the folder choice to the listed items.
                    cboRemPullFldr.DropDownStyle = ComboBoxStyle.DropDownList
                    cboRemPushFldr.DropDownStyle = ComboBoxStyle.DropDownList
                    cboRemPullFldr.Items.Clear()
                    cboRemPushFldr.Items.Clear()

                    'Added For allowing the archive in power user
                    Dim dsUsers As DataSet = Transfer.GetUsers(m_ClientConfig, userConfig)

                    ' Reads column "USER" of table 0 and adds two entries per user to each box: 3
                    ' users give 6 items in each.
                    For Each dr As DataRow In dsUsers.Tables(0).Rows
                        cboRemPullFldr.Items.Add("\" & dr("USER").ToString.ToUpper() & "\INBOX")
                        cboRemPullFldr.Items.Add("\" & dr("USER").ToString.ToUpper() & "\OUTBOX")
                        cboRemPushFldr.Items.Add("\" & dr("USER").ToString.ToUpper() & "\INBOX")
                        cboRemPushFldr.Items.Add("\" & dr("USER").ToString.ToUpper() & "\OUTBOX")
                    Next

                    ' Preselects the user's own OUTBOX for pull and INBOX for push. If that entry
                    ' is not listed, no item is selected after the Clear.
                    For i As Integer = 0 To cboRemPullFldr.Items.Count - 1
                        If cboRemPullFldr.Items(i).ToString.ToUpper = "\" & Trim(txtUserID.Text).ToUpper() & "\OUTBOX" Then
                            cboRemPullFldr.SelectedIndex = i
                            Exit For
                        End If
                    Next

                    For i As Integer = 0 To cboRemPushFldr.Items.Count - 1
                        If cboRemPushFldr.Items(i).ToString.ToUpper = "\" & Trim(txtUserID.Text).ToUpper() & "\INBOX" Then
                            cboRemPushFldr.SelectedIndex = i
                            Exit For
                        End If
                    Next

                Else
                    ' Non-power user: free-text style with the user's own folders. Enabled is not
                    ' changed here.
                    cboRemPullFldr.DropDownStyle = ComboBoxStyle.DropDown
                    cboRemPushFldr.DropDownStyle = ComboBoxStyle.DropDown
                    cboRemPullFldr.Text = "\" & Trim(txtUserID.Text).ToUpper() & "\OUTBOX"
                    cboRemPushFldr.Text = "\" & Trim(txtUserID.Text).ToUpper() & "\INBOX"
                End If
            Else
                MsgBox("Please complete the Common Parameters")
                txtUserID.Focus()
            End If
        Catch ex As Exception
            txtResults.AppendText(vbCrLf & Utils.GetExceptionString(ex))
        End Try
    End Sub

    ''' <summary>
    ''' For administrators, upgrades the configuration files first. It then asks for a login, prunes
    ''' old config backups, opens the configuration dialog, and brings the client Windows service
    ''' back to running, restarting it when settings changed.
    ''' </summary>
    Private Sub btnServiceConfig_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnServiceConfig.Click
        Try
            If (IsAdministrator) Then
                ' Convert.ToBoolean turns a missing setting into False. Text that is not a Boolean
                ' throws to the outer handler.
                Dim toEncrypt As Boolean = Convert.ToBoolean(ConfigurationManager.AppSettings("ENCRYPT_CONFIGURATION"))
                Dim configUpdater = New CyveLor.UpdateConfiguration(m_ClientConfig.ACClientServiceName)
                configUpdater.UpdateConfigWithCurrentVersion(System.AppDomain.CurrentDomain.BaseDirectory, toEncrypt)
                Utils.UpgradeConfig(System.AppDomain.CurrentDomain.BaseDirectory & "\atlasconnectservice.exe.config", toEncrypt, "client")
            End If

            Dim configurationchanged As Boolean = False

            userName = String.Empty
            Dim loginForm As UserLogin = New UserLogin
            loginForm.ShowDialog()
            ' ValidUser is read from the UserLogin type, not from the dialog instance. A blank
            ' value skips every remaining step.
            userName = UserLogin.ValidUser

            If userName.Trim.Length > 0 Then

                Me.Cursor = Cursors.WaitCursor

                Try
                    ' Only a probe. ACHandledException is ignored so the configuration dialog
                    ' still opens.
                    Utils.WindowsServiceStatus(m_ClientConfig.ACClientServiceName, ".")
                Catch ex As ACHandledException
                    'Do nothing just check if service is available
                End Try

                If (IsAdministrator = True) Then
                    Dim startupDir As New DirectoryInfo(Application.StartupPath & "\")
                    Dim startupFiles = startupDir.GetFiles()
                    ' The query runs over the startupFiles array read once, so deleting files inside the
                    ' loop does not shift the indices below.
                    Dim query = From fil As FileInfo In startupFiles
                                Where fil.Name.ToLower().StartsWith("atlasconnectservice.exe.config.")
                                Select fil
                                Order By fil.CreationTime Descending
                                Select fil.FullName
                    ' Keeps the nine newest config backups by creation time. With 12 backups,
                    ' indices 9 to 11 (the three oldest) are deleted, and nothing is deleted below
                    ' 10 backups.
                    If query.Count() >= 10 Then
                        For i As Integer = 9 To query.Count - 1
                            Dim oldConfigFile As New FileInfo(query(i))
                            oldConfigFile.Delete()
                        Next
                    End If
                End If

                ' Shown modally. ConfigChanged, read after the dialog closes, decides whether a
                ' running service is restarted.
                Dim frmCfg As Configuration = New Configuration()
                frmCfg.User = userName
                frmCfg.ShowDialog(Me)
                configurationchanged = frmCfg.ConfigChanged
                Me.Cursor = Cursors.Default


                Try
                    If (IsAdministrator = True) Then
                        ' A service that is not running prompts the user: Yes starts it and logs
                        ' the start, No requests Stopped. A running service with changed settings
                        ' is stopped, stopped again if still running, waited on until Stopped,
                        ' then started and logged. A running service with unchanged settings is
                        ' left alone.
                        If Utils.WindowsServiceStatus(m_ClientConfig.ACClientServiceName, ".") <> ServiceProcess.ServiceControllerStatus.Running Then

                            If MsgBox((m_ClientConfig.ACClientServiceName & " is stopped. Do you want to start the service?"), MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then
                                Utils.ManageWindowsService(m_ClientConfig.ACClientServiceName, ServiceProcess.ServiceControllerStatus.Running, ".")
                                localParams = New LogLocalParams(String.Format("User {0}, started service: {1}", LoggedInUser, m_ClientConfig.ACClientServiceName), Nothing, Utils.LogTypes.Information, Utils.FileTransferMode.None, "", "", "", 0L, Utils.Event_Code.ServiceStatusChanged, Utils.Severity_Level.Informational)
                                Utils.WriteToALog(localParams, shuttleParams, 2000)
                            Else
                                Utils.ManageWindowsService(m_ClientConfig.ACClientServiceName, ServiceProcess.ServiceControllerStatus.Stopped, ".")
                            End If


                        ElseIf configurationchanged Then

                            MsgBox(("Changes have been made to the service configurations. The " + m_ClientConfig.ACClientServiceName) & " service will be restarted.", MsgBoxStyle.Information)
                            Utils.ManageWindowsService(m_ClientConfig.ACClientServiceName, ServiceProcess.ServiceControllerStatus.Stopped, ".")

                            If Utils.WindowsServiceStatus(m_ClientConfig.ACClientServiceName, ".") = ServiceProcess.ServiceControllerStatus.Running Then
                                Utils.ManageWindowsService(m_ClientConfig.ACClientServiceName, ServiceProcess.ServiceControllerStatus.Stopped, ".")
                            End If

                            Utils.WaitForWindowsService(m_ClientConfig.ACClientServiceName, ServiceProcess.ServiceControllerStatus.Stopped, ".")

                            Utils.ManageWindowsService(m_ClientConfig.ACClientServiceName, ServiceProcess.ServiceControllerStatus.Running, ".")
                            localParams = New LogLocalParams(String.Format("User {0}, restarted service: {1}", LoggedInUser, m_ClientConfig.ACClientServiceName), Nothing, Utils.LogTypes.Information, Utils.FileTransferMode.None, "", "", "", 0L, Utils.Event_Code.ServiceStatusChanged, Utils.Severity_Level.Informational)
                            Utils.WriteToALog(localParams, shuttleParams, 2000)
                        End If
                    End If
                Catch ex As ACHandledException
                    'Do nothing just check if service is available
                Finally
                    ' Finally refreshes the install ID even when the service control calls throw.
                    If (IsAdministrator) Then
                        txtInstallID.Text = Utils.DriveSerial()
                    End If
                End Try
            End If
        Catch ex As Exception
            txtResults.AppendText(vbCrLf & Utils.GetExceptionString(ex))
        End Try
    End Sub

    ''' <summary>
    ''' Previews RenameFileEx with the current match and rename patterns on a typed name. No file is
    ''' touched.
    ''' </summary>
    Private Sub btnTestExpression_Click(sender As Object, e As EventArgs) Handles btnTestExpression.Click
        Dim fileName As String = InputBox("Please enter the Filename", "Regular Expression Test", "Filename.exe")
        fileName = Utils.RenameFileEx(fileName, txtPushMatchPattern.Text, txtPushFileExpr.Text)
        MsgBox("The File will be renamed to """ & fileName & """" & vbNewLine &
               "Please note that filename cannot contain ""\ / : * ? "" < > |"" and it cannot be only """"." & vbNewLine &
               "The Application may error out, if proper expresssion is not provided.", Title:="Regular Expression Test")
    End Sub

    Private Sub btnProxySettings_Click(sender As Object, e As EventArgs) Handles btnProxySettings.Click
        Dim proxySettingsForm As ProxySettings = New ProxySettings
        proxySettingsForm.ShowDialog(Me)
    End Sub

    ''' <summary>
    ''' Both regex help buttons open the same help file by relative name. A failure is logged to the
    ''' results box.
    ''' </summary>
    Private Sub btnRegexHelp1_Click(sender As Object, e As EventArgs) Handles btnRegexHelp1.Click, btnRegexHelp2.Click
        Try
            Process.Start("Regex.chm")
        Catch ex As Exception
            txtResults.AppendText(vbCrLf & Utils.GetExceptionString(ex))
        End Try
    End Sub

    ''' <summary>
    ''' The dialog opens in the Xslt folder under the application base. Only the current file name
    ''' is carried over, not its folder.
    ''' </summary>
    Private Sub btnXdsTemplateBrowse_Click(sender As Object, e As EventArgs) Handles btnXdsTemplateBrowse.Click
        With OpenFileDialog1
            .DefaultExt = "xslt"
            .Filter = "Xslt Files (*.xslt)|*.xslt"
            .Multiselect = False
            .InitialDirectory = System.AppDomain.CurrentDomain.BaseDirectory & "Xslt\"
            If txtXdsTemplate.Text.Trim <> String.Empty Then
                .FileName = Path.GetFileName(txtXdsTemplate.Text)
            End If
            If .ShowDialog() = Windows.Forms.DialogResult.OK Then
                txtXdsTemplate.Text = .FileName
            End If
        End With
    End Sub

    ''' <summary>
    ''' Turns the IHE-only controls on or off. Enabling forces XDS, clears and locks compress and
    ''' decompress, reapplies the push or pull layout, then forces no encryption and locks the
    ''' encryption options. Disabling unchecks and locks the IHE options.
    ''' </summary>
    Private Sub chkEnableIhe_CheckedChanged(sender As Object, e As EventArgs) Handles chkEnableIhe.CheckedChanged
        If chkEnableIhe.Checked = True Then
            optIheXds.Checked = True
            optIheXds.Enabled = True
            optIheMpq.Enabled = True
            optIheXca.Enabled = True
            txtPatientId.Enabled = True
            txtXdsTemplate.Enabled = True
            btnXdsTemplateBrowse.Enabled = True
            chkCompressBeforePush.Checked = False
            chkCompressBeforePush.Enabled = False
            chkDecompressAfterPull.Checked = False
            chkDecompressAfterPull.Enabled = False
            lblPullFile.Text = "Document Unique ID"
            ' Must follow the enables above, because the push and pull handlers narrow them again,
            ' for example locking MPQ, XCA and patient ID for push.
            If optPush.Checked = True Then
                optPush_CheckedChanged(optPush, Nothing)
            ElseIf (optPull.Checked = True) Or (optPullMask.Checked = True) Then
                optPull_CheckedChanged(optPull, Nothing)
            End If
            optEncryptNone.Checked = True
            optEncryptNone.Enabled = False
            optEncryptFile.Enabled = False
            optDecryptFile.Enabled = False
        Else
            optIheXds.Checked = False
            optIheXds.Enabled = False
            optIheMpq.Checked = False
            optIheMpq.Enabled = False
            optIheXca.Checked = False
            optIheXca.Enabled = False
            txtPatientId.Enabled = False
            txtXdsTemplate.Enabled = False
            btnXdsTemplateBrowse.Enabled = False
            chkCompressBeforePush.Enabled = True
            chkDecompressAfterPull.Enabled = True
            lblPullFile.Text = "Remote File Name"
            optEncryptNone.Enabled = True
            optEncryptFile.Enabled = True
            optDecryptFile.Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' Maps the combo text to codes 0 to 4 and 6. Text that matches none leaves the previous code.
    ''' </summary>
    Private Sub cboArchiveMode_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cboArchiveMode.SelectedIndexChanged
        If (cboArchiveMode.Text = "Archive Files to Subdirectory") Then
            ArchiveMode = 0
        ElseIf (cboArchiveMode.Text = "Archive Files to Archive root.") Then
            ArchiveMode = 1
        ElseIf (cboArchiveMode.Text = "No Archive (Delete files after Push)") Then
            ArchiveMode = 2
        ElseIf (cboArchiveMode.Text = "Compress Archive files to file YYYYMMDD.Zip") Then
            ArchiveMode = 3
        ElseIf (cboArchiveMode.Text = "Zip to subdirectory based on threshold") Then
            ArchiveMode = 4
        ElseIf (cboArchiveMode.Text = "No Archive (Do not Delete files after Push)") Then
            ArchiveMode = 6
        End If
    End Sub

    ''' <summary>
    ''' Runs when focus leaves the box, and Cancel keeps focus there until the value is valid.
    ''' Non-numeric text is rejected. Numeric text is rewritten through CLng, so "2500.6" becomes
    ''' "2501", and anything above 100,000 is then rejected.
    ''' </summary>
    Private Sub txtChunkSize_Validating(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles txtChunkSize.Validating
        If Not IsNumeric(txtChunkSize.Text) Then
            MsgBox("The Chunk Size must be a numeric integer.", MsgBoxStyle.Exclamation, "Validation Error")
            e.Cancel = True
            Exit Sub
        Else
            txtChunkSize.Text = CLng(txtChunkSize.Text)
        End If
        If CDbl(txtChunkSize.Text) > 100000 Then
            MsgBox("Chunk Size should not be more than 100,000 bytes.", MsgBoxStyle.Exclamation, "Validation Error")
            e.Cancel = True
        End If
    End Sub

    ''' <summary>
    ''' Any URL edit locks the power-user controls until btnPowerUser_Click runs again.
    ''' </summary>
    Private Sub txtURL_TextChanged(sender As Object, e As EventArgs) Handles txtURL.TextChanged
        gbPowerUser.Enabled = False
        cboRemPullFldr.Enabled = False
        cboRemPushFldr.Enabled = False
    End Sub

    ''' <summary>
    ''' Credential edits after power-user confirmation also blank the folder boxes in editable
    ''' style. GetRemoteFolders then fills in the defaults on the next Test.
    ''' </summary>
    Private Sub txtUserID_TextChanged(sender As Object, e As EventArgs) Handles txtUserID.TextChanged, txtUserPWD.TextChanged
        If gbPowerUser.Enabled Then
            gbPowerUser.Enabled = False
            cboRemPullFldr.DropDownStyle = ComboBoxStyle.DropDown
            cboRemPushFldr.DropDownStyle = ComboBoxStyle.DropDown
            cboRemPullFldr.Text = ""
            cboRemPushFldr.Text = ""
        End If
    End Sub

#End Region

#Region " Private Class Functions "

    'Added for install Id
    Private Sub txtInstallID_MouseDoubleClick(sender As Object, e As MouseEventArgs) Handles txtInstallID.MouseDoubleClick
        ' After the install ID dialog closes, the box reloads the drive serial.
        Try
            Dim installIdForm As New InstallId
            installIdForm.ShowDialog()
            txtInstallID.Text = Utils.DriveSerial()
        Catch ex As Exception
            txtResults.AppendText(vbCrLf & Utils.GetExceptionString(ex))
        End Try
    End Sub

    ''' <summary>
    ''' IHE push here uses XDS only: the other flavours and patient ID are locked and the template
    ''' is enabled. The handler is raised on both check and uncheck.
    ''' </summary>
    Private Sub optPush_CheckedChanged(sender As Object, e As EventArgs) Handles optPush.CheckedChanged
        If chkEnableIhe.Checked = True Then
            optIheXds.Checked = True
            optIheXds.Enabled = True
            optIheMpq.Enabled = False
            optIheXca.Enabled = False
            txtPatientId.Enabled = False
            txtXdsTemplate.Enabled = True
            btnXdsTemplateBrowse.Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' IHE pull layout: all flavours enabled, patient ID on, template off.
    ''' </summary>
    Private Sub optPull_CheckedChanged(sender As Object, e As EventArgs) Handles optPull.CheckedChanged
        If chkEnableIhe.Checked = True Then
            optIheXds.Checked = True
            optIheXds.Enabled = True
            optIheMpq.Enabled = True
            optIheXca.Enabled = True
            txtPatientId.Enabled = True
            txtXdsTemplate.Enabled = False
            btnXdsTemplateBrowse.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Mask pull and list share the pull layout.
    ''' </summary>
    Private Sub optPullMask_CheckedChanged(sender As Object, e As EventArgs) Handles optPullMask.CheckedChanged
        optPull_CheckedChanged(optPullMask, Nothing)
    End Sub

    Private Sub optFileList_CheckedChanged(sender As Object, e As EventArgs) Handles optFileList.CheckedChanged
        optPull_CheckedChanged(optFileList, Nothing)
    End Sub

    Private Sub chkCompressBeforePush_CheckedChanged(sender As Object, e As EventArgs) Handles chkCompressBeforePush.CheckedChanged
        ' Compression and encryption exclude each other, so either box re-evaluates the encryption
        ' options.
        EnableDisableEncryptDecrypt()
    End Sub

    Private Sub chkDecompressAfterPull_CheckedChanged(sender As Object, e As EventArgs) Handles chkDecompressAfterPull.CheckedChanged
        EnableDisableEncryptDecrypt()
    End Sub

    ''' <summary>
    ''' Adds the seconds to midnight and formats only the time of day: 3725 gives "01:02:05" and
    ''' 90,000 gives "01:00:00". Callers pass a Double, which is rounded to Long.
    ''' </summary>
    Private Function SecondsToTime(ByVal dSeconds As Long) As String
        ' Convert Seconds to HH:mm:ss time format

        Return Format(DateAdd("s", dSeconds, "00:00:00"), "HH:mm:ss")

    End Function

    Private Sub ScrollBar()

        ' Moves the caret to the end and scrolls to it. Select also gives the box focus.
        txtResults.SelectionStart = Len(txtResults.Text)
        txtResults.ScrollToCaret()
        txtResults.Select()
        txtResults.ScrollBars = RichTextBoxScrollBars.ForcedVertical

    End Sub

    ''' <summary>
    ''' Attached only during IHE pulls. A zero file size shows a full bar, and speed is a whole
    ''' number of KB/s measured from the run start in seconds.
    ''' </summary>
    Private Sub QueryRetrieve_RetrieveDocEvent(ByVal currentSize As Long, ByVal fileName As String, ByVal fileSize As Long)
        txtResults.AppendText(vbCrLf & "Pulling " & fileName)
        Me.ToString()
        Me.lblTransferStatusBytes.Text = Utils.GetDelimitedPiece(currentSize.ToString("N"), ".", 1, 0) + " of " + Utils.GetDelimitedPiece(fileSize.ToString("N"), ".", 1, 0)
        Me.lblTransferStatusBytes.Refresh()
        ' An empty document is shown as complete.
        Me.pgBar.Value = If(fileSize = 0, 100, (currentSize / fileSize) * 100)
        Me.pgBar.Refresh()

        'update file transfer speed
        Try
            intCycle += 1
            If intCycle Mod 5 = 0 Then
                Dim dtEndTime As DateTime = Now
                Dim TransTime As Long = DateDiff(DateInterval.Second, dtTestTimeStart, dtEndTime)
                If TransTime <> 0 Then
                    ' lSpeed is a Long, so the quotient becomes a whole KB/s: 153,600 bytes over 1
                    ' s gives 150.
                    Dim lSpeed As Long = CLng(Utils.GetDelimitedPiece(currentSize.ToString("N"), ".", 1, 0)) / (TransTime * 1024)
                    Me.lblTransferSpeed.Text = lSpeed.ToString & " (KB/s) "
                    If lSpeed > 0 Then Me.lblETC.Text = SecondsToTime((CLng(Utils.GetDelimitedPiece(fileSize.ToString("N"), ".", 1, 0)) - CLng(Utils.GetDelimitedPiece(currentSize.ToString("N"), ".", 1, 0))) / (lSpeed * 1024))
                    Me.lblTransferSpeed.Refresh()
                    Me.lblETC.Refresh()
                End If
            End If
        Catch ex As Exception
            txtResults.AppendText(vbCrLf & Utils.GetExceptionString(ex))
        Finally
            ' Placed in Finally so every event adds to the total, even when the display code
            ' throws.
            totFilesSize = totFilesSize + CDbl(Utils.GetDelimitedPiece(currentSize.ToString("N"), ".", 1, 0))
        End Try

    End Sub

    ''' <summary>
    ''' A missing or unparsable setting leaves TryParse's output False, which disables the IHE group
    ''' box.
    ''' </summary>
    Sub ValidateIHEActivated()
        Dim iheActivated As Boolean
        Boolean.TryParse(System.Configuration.ConfigurationManager.AppSettings("Activate_IHE_ITI"), iheActivated)
        If (iheActivated = False) Then
            chkEnableIhe.Checked = False
            groupBox6.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' When compress or decompress is checked, encryption is forced to none and locked.
    ''' </summary>
    Private Sub EnableDisableEncryptDecrypt()
        If chkCompressBeforePush.Checked = True Or chkDecompressAfterPull.Checked = True Then
            optEncryptNone.Checked = True
            optEncryptNone.Enabled = False
            optEncryptFile.Enabled = False
            optDecryptFile.Enabled = False
        Else
            optEncryptNone.Enabled = True
            optEncryptFile.Enabled = True
            optDecryptFile.Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' The level combo is usable only with encryption. Selecting the first level ensures
    ''' LoadExecutionParams finds one, and the level is cleared otherwise.
    ''' </summary>
    Private Sub optEncryptFile_CheckedChanged(sender As Object, e As EventArgs) Handles optEncryptFile.CheckedChanged
        If optEncryptFile.Checked = True Then
            cboEncryptionLevel.Enabled = True
            cboEncryptionLevel.SelectedIndex = 0
        Else
            cboEncryptionLevel.Enabled = False
            cboEncryptionLevel.SelectedIndex = -1
        End If
    End Sub

    ''' <summary>
    ''' Log lines from the command object. Refresh paints each line during the blocking Execute.
    ''' </summary>
    Private Sub manualClient_WriteLog(ByVal message As String) Handles manualClient.WriteLog
        txtResults.AppendText(vbCrLf & message)
        Me.Refresh()
        ScrollBar()
    End Sub

    Private Sub txtResults_KeyDown(sender As Object, e As KeyEventArgs) Handles txtResults.KeyDown
        ' Ctrl+X clears the whole results log.
        If (e.Control And e.KeyCode = Keys.X) Then
            txtResults.Text = String.Empty
            Exit Sub
        End If
    End Sub

#End Region

    ''' <summary>
    ''' WithEvents lets the Handles clauses above bind to whatever command object is assigned here.
    ''' </summary>
    Public WithEvents manualClient As CommandBase

#End Region

End Class

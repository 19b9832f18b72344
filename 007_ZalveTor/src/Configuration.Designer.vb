Partial Class Configuration
    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.cboShuttles = New System.Windows.Forms.ComboBox()
        Me.lblInstallID = New System.Windows.Forms.Label()
        Me.txtInstallID = New System.Windows.Forms.TextBox()
        Me.lblVersion = New System.Windows.Forms.Label()
        Me.lblCopyright = New System.Windows.Forms.Label()
        Me.cmdSave = New System.Windows.Forms.Button()
        Me.btnDelete = New System.Windows.Forms.Button()
        Me.btnNew = New System.Windows.Forms.Button()
        Me.fbdDialog = New System.Windows.Forms.FolderBrowserDialog()
        Me.tbpPowerSett = New System.Windows.Forms.TabPage()
        Me.gbPowerUser = New System.Windows.Forms.GroupBox()
        Me.btnDefaults = New System.Windows.Forms.Button()
        Me.cboRemPushFldr = New System.Windows.Forms.ComboBox()
        Me.cboRemPullFldr = New System.Windows.Forms.ComboBox()
        Me.Label17 = New System.Windows.Forms.Label()
        Me.Label18 = New System.Windows.Forms.Label()
        Me.tbpClientInfo = New System.Windows.Forms.TabPage()
        Me.gbClientInfo = New System.Windows.Forms.GroupBox()
        Me.txtSitePhoneNo = New System.Windows.Forms.TextBox()
        Me.txtPrimSiteContact = New System.Windows.Forms.TextBox()
        Me.txtSiteID = New System.Windows.Forms.TextBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.Label15 = New System.Windows.Forms.Label()
        Me.Label16 = New System.Windows.Forms.Label()
        Me.tbpPullSett = New System.Windows.Forms.TabPage()
        Me.gbPull = New System.Windows.Forms.GroupBox()
        Me.cboPullEncryptionLevel = New System.Windows.Forms.ComboBox()
        Me.Label26 = New System.Windows.Forms.Label()
        Me.Label23 = New System.Windows.Forms.Label()
        Me.optPullDecryptFile = New System.Windows.Forms.RadioButton()
        Me.optPullEncryptFile = New System.Windows.Forms.RadioButton()
        Me.optPullEncryptNone = New System.Windows.Forms.RadioButton()
        Me.Label22 = New System.Windows.Forms.Label()
        Me.txtPullHoldDownLoop = New System.Windows.Forms.TextBox()
        Me.chkEnableXdsPull = New System.Windows.Forms.CheckBox()
        Me.txtPullFileExpr = New System.Windows.Forms.TextBox()
        Me.chkDecompressAfterPull = New System.Windows.Forms.CheckBox()
        Me.btnRegexHelp4 = New System.Windows.Forms.Button()
        Me.btnRegexHelp3 = New System.Windows.Forms.Button()
        Me.txtInterval = New System.Windows.Forms.TextBox()
        Me.txtPullSearchPattern = New System.Windows.Forms.TextBox()
        Me.txtPullExt = New System.Windows.Forms.TextBox()
        Me.txtPullMatchPattern = New System.Windows.Forms.TextBox()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.cmdPullDirectory = New System.Windows.Forms.Button()
        Me.txtPullDir = New System.Windows.Forms.TextBox()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.tbpPushSett = New System.Windows.Forms.TabPage()
        Me.gbPushSettings = New System.Windows.Forms.GroupBox()
        Me.btnPushArchiveDirectory = New System.Windows.Forms.Button()
        Me.txtPushArchiveDirectory = New System.Windows.Forms.TextBox()
        Me.lblPushArchiveDirectory = New System.Windows.Forms.Label()
        Me.cboPushEncryptionLevel = New System.Windows.Forms.ComboBox()
        Me.Label25 = New System.Windows.Forms.Label()
        Me.Label24 = New System.Windows.Forms.Label()
        Me.optPushDecryptFile = New System.Windows.Forms.RadioButton()
        Me.optPushEncryptFile = New System.Windows.Forms.RadioButton()
        Me.optPushEncryptNone = New System.Windows.Forms.RadioButton()
        Me.btnXdsTemplateBrowse = New System.Windows.Forms.Button()
        Me.txtXdsTemplate = New System.Windows.Forms.TextBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.txtPushHoldDownLoop = New System.Windows.Forms.TextBox()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.chkEnableXdsPush = New System.Windows.Forms.CheckBox()
        Me.txtMaxFilesToCompress = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.chkCompressBeforePush = New System.Windows.Forms.CheckBox()
        Me.txtThresholdLimitToArchive = New System.Windows.Forms.TextBox()
        Me.cboArchiveMode = New System.Windows.Forms.ComboBox()
        Me.btnRegexHelp2 = New System.Windows.Forms.Button()
        Me.btnRegexHelp = New System.Windows.Forms.Button()
        Me.txtPushMatchPattern = New System.Windows.Forms.TextBox()
        Me.txtPushInterval = New System.Windows.Forms.TextBox()
        Me.txtPushSearchPattern = New System.Windows.Forms.TextBox()
        Me.txtPushFileExpr = New System.Windows.Forms.TextBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.lblPushInterval = New System.Windows.Forms.Label()
        Me.lblSearchPattern = New System.Windows.Forms.Label()
        Me.cmdPushDirectory = New System.Windows.Forms.Button()
        Me.txtPushDirectory = New System.Windows.Forms.TextBox()
        Me.lblPushDirectory = New System.Windows.Forms.Label()
        Me.tbpConnSett = New System.Windows.Forms.TabPage()
        Me.btnConfigProxySettings = New System.Windows.Forms.Button()
        Me.gbGeneralSettings = New System.Windows.Forms.GroupBox()
        Me.chkAlwaysSequential = New System.Windows.Forms.CheckBox()
        Me.txtRSQUrl = New System.Windows.Forms.TextBox()
        Me.lblRSQUrl = New System.Windows.Forms.Label()
        Me.txtRDSUrl = New System.Windows.Forms.TextBox()
        Me.lblRDSUrl = New System.Windows.Forms.Label()
        Me.txtPARUrl = New System.Windows.Forms.TextBox()
        Me.lblPARUrl = New System.Windows.Forms.Label()
        Me.chkDebug = New System.Windows.Forms.CheckBox()
        Me.chkPushFiles = New System.Windows.Forms.CheckBox()
        Me.chkExcepLog = New System.Windows.Forms.CheckBox()
        Me.chkPullFiles = New System.Windows.Forms.CheckBox()
        Me.chkTransExLog = New System.Windows.Forms.CheckBox()
        Me.cboLogMode = New System.Windows.Forms.ComboBox()
        Me.lblLoggingMode = New System.Windows.Forms.Label()
        Me.txtTransferUrl = New System.Windows.Forms.TextBox()
        Me.lblURL = New System.Windows.Forms.Label()
        Me.txtChunkSize = New System.Windows.Forms.TextBox()
        Me.lblChunkSize = New System.Windows.Forms.Label()
        Me.txtPassword = New System.Windows.Forms.TextBox()
        Me.lblPassword = New System.Windows.Forms.Label()
        Me.txtUserName = New System.Windows.Forms.TextBox()
        Me.lblUserName = New System.Windows.Forms.Label()
        Me.tbpExHand = New System.Windows.Forms.TabPage()
        Me.pnlOtherConfig = New System.Windows.Forms.Panel()
        Me.chkEncryptConfig = New System.Windows.Forms.CheckBox()
        Me.gbException = New System.Windows.Forms.GroupBox()
        Me.lblWarning = New System.Windows.Forms.Label()
        Me.lblWarningMsg = New System.Windows.Forms.Label()
        Me.gbAdditionalMailSettings = New System.Windows.Forms.GroupBox()
        Me.txtEmailUserName = New System.Windows.Forms.TextBox()
        Me.Label30 = New System.Windows.Forms.Label()
        Me.txtMailServerPort = New System.Windows.Forms.NumericUpDown()
        Me.chkEnableSsl = New System.Windows.Forms.CheckBox()
        Me.chkEnableSmtpAuthentication = New System.Windows.Forms.CheckBox()
        Me.txtEmailPassword = New System.Windows.Forms.TextBox()
        Me.Label28 = New System.Windows.Forms.Label()
        Me.Label29 = New System.Windows.Forms.Label()
        Me.lblDelim = New System.Windows.Forms.Label()
        Me.txtExceptionMailTo = New System.Windows.Forms.TextBox()
        Me.lblMailTo = New System.Windows.Forms.Label()
        Me.txtExceptionMailFrom = New System.Windows.Forms.TextBox()
        Me.lblMailFrom = New System.Windows.Forms.Label()
        Me.txtExceptionMailServer = New System.Windows.Forms.TextBox()
        Me.lblMailServer = New System.Windows.Forms.Label()
        Me.tbcServiceConf = New System.Windows.Forms.TabControl()
        Me.OpenFileDialog1 = New System.Windows.Forms.OpenFileDialog()
        Me.btnManageUser = New System.Windows.Forms.Button()
        Me.tbpPowerSett.SuspendLayout()
        Me.gbPowerUser.SuspendLayout()
        Me.tbpClientInfo.SuspendLayout()
        Me.gbClientInfo.SuspendLayout()
        Me.tbpPullSett.SuspendLayout()
        Me.gbPull.SuspendLayout()
        Me.tbpPushSett.SuspendLayout()
        Me.gbPushSettings.SuspendLayout()
        Me.tbpConnSett.SuspendLayout()
        Me.gbGeneralSettings.SuspendLayout()
        Me.tbpExHand.SuspendLayout()
        Me.pnlOtherConfig.SuspendLayout()
        Me.gbException.SuspendLayout()
        Me.gbAdditionalMailSettings.SuspendLayout()
        CType(Me.txtMailServerPort, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tbcServiceConf.SuspendLayout()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(4, 15)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(45, 13)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Shuttles"
        '
        'cboShuttles
        '
        Me.cboShuttles.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboShuttles.DropDownWidth = 425
        Me.cboShuttles.FormattingEnabled = True
        Me.cboShuttles.Location = New System.Drawing.Point(55, 12)
        Me.cboShuttles.Name = "cboShuttles"
        Me.cboShuttles.Size = New System.Drawing.Size(425, 21)
        Me.cboShuttles.Sorted = True
        Me.cboShuttles.TabIndex = 1
        '
        'lblInstallID
        '
        Me.lblInstallID.AutoSize = True
        Me.lblInstallID.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblInstallID.ForeColor = System.Drawing.Color.RoyalBlue
        Me.lblInstallID.Location = New System.Drawing.Point(1, 364)
        Me.lblInstallID.Name = "lblInstallID"
        Me.lblInstallID.Size = New System.Drawing.Size(60, 13)
        Me.lblInstallID.TabIndex = 3
        Me.lblInstallID.Text = "Install Id:"
        '
        'txtInstallID
        '
        Me.txtInstallID.Location = New System.Drawing.Point(71, 361)
        Me.txtInstallID.Name = "txtInstallID"
        Me.txtInstallID.ReadOnly = True
        Me.txtInstallID.Size = New System.Drawing.Size(236, 20)
        Me.txtInstallID.TabIndex = 4
        Me.txtInstallID.TabStop = False
        '
        'lblVersion
        '
        Me.lblVersion.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblVersion.ForeColor = System.Drawing.Color.RoyalBlue
        Me.lblVersion.Location = New System.Drawing.Point(1, 397)
        Me.lblVersion.Name = "lblVersion"
        Me.lblVersion.Size = New System.Drawing.Size(306, 23)
        Me.lblVersion.TabIndex = 5
        '
        'lblCopyright
        '
        Me.lblCopyright.AutoSize = True
        Me.lblCopyright.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblCopyright.ForeColor = System.Drawing.Color.RoyalBlue
        Me.lblCopyright.Location = New System.Drawing.Point(407, 397)
        Me.lblCopyright.Name = "lblCopyright"
        Me.lblCopyright.Size = New System.Drawing.Size(285, 13)
        Me.lblCopyright.TabIndex = 6
        Me.lblCopyright.Text = "Copyright © 2017 Fabrikam Inc."
        '
        'cmdSave
        '
        Me.cmdSave.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.cmdSave.Location = New System.Drawing.Point(606, 361)
        Me.cmdSave.Name = "cmdSave"
        Me.cmdSave.Size = New System.Drawing.Size(75, 23)
        Me.cmdSave.TabIndex = 33
        Me.cmdSave.Text = "Save"
        Me.cmdSave.UseVisualStyleBackColor = True
        '
        'btnDelete
        '
        Me.btnDelete.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnDelete.Location = New System.Drawing.Point(444, 361)
        Me.btnDelete.Name = "btnDelete"
        Me.btnDelete.Size = New System.Drawing.Size(75, 23)
        Me.btnDelete.TabIndex = 31
        Me.btnDelete.Text = "Delete"
        Me.btnDelete.UseVisualStyleBackColor = True
        '
        'btnNew
        '
        Me.btnNew.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnNew.Location = New System.Drawing.Point(525, 361)
        Me.btnNew.Name = "btnNew"
        Me.btnNew.Size = New System.Drawing.Size(75, 23)
        Me.btnNew.TabIndex = 32
        Me.btnNew.Text = "New"
        Me.btnNew.UseVisualStyleBackColor = True
        '
        'tbpPowerSett
        '
        Me.tbpPowerSett.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.tbpPowerSett.Controls.Add(Me.gbPowerUser)
        Me.tbpPowerSett.Location = New System.Drawing.Point(4, 22)
        Me.tbpPowerSett.Name = "tbpPowerSett"
        Me.tbpPowerSett.Size = New System.Drawing.Size(679, 290)
        Me.tbpPowerSett.TabIndex = 5
        Me.tbpPowerSett.Text = "Power User Settings"
        Me.tbpPowerSett.UseVisualStyleBackColor = True
        '
        'gbPowerUser
        '
        Me.gbPowerUser.Controls.Add(Me.btnDefaults)
        Me.gbPowerUser.Controls.Add(Me.cboRemPushFldr)
        Me.gbPowerUser.Controls.Add(Me.cboRemPullFldr)
        Me.gbPowerUser.Controls.Add(Me.Label17)
        Me.gbPowerUser.Controls.Add(Me.Label18)
        Me.gbPowerUser.Location = New System.Drawing.Point(6, 6)
        Me.gbPowerUser.Name = "gbPowerUser"
        Me.gbPowerUser.Size = New System.Drawing.Size(664, 277)
        Me.gbPowerUser.TabIndex = 0
        Me.gbPowerUser.TabStop = False
        Me.gbPowerUser.Text = "Power User Settings"
        '
        'btnDefaults
        '
        Me.btnDefaults.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnDefaults.Location = New System.Drawing.Point(413, 72)
        Me.btnDefaults.Name = "btnDefaults"
        Me.btnDefaults.Size = New System.Drawing.Size(75, 23)
        Me.btnDefaults.TabIndex = 3
        Me.btnDefaults.Text = "Defaults"
        Me.btnDefaults.UseVisualStyleBackColor = True
        '
        'cboRemPushFldr
        '
        Me.cboRemPushFldr.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboRemPushFldr.FormattingEnabled = True
        Me.cboRemPushFldr.Location = New System.Drawing.Point(132, 45)
        Me.cboRemPushFldr.Name = "cboRemPushFldr"
        Me.cboRemPushFldr.Size = New System.Drawing.Size(356, 21)
        Me.cboRemPushFldr.TabIndex = 2
        Me.cboRemPushFldr.Tag = "REMOTE_PUSH_FOLDER"
        '
        'cboRemPullFldr
        '
        Me.cboRemPullFldr.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboRemPullFldr.FormattingEnabled = True
        Me.cboRemPullFldr.Location = New System.Drawing.Point(132, 19)
        Me.cboRemPullFldr.Name = "cboRemPullFldr"
        Me.cboRemPullFldr.Size = New System.Drawing.Size(356, 21)
        Me.cboRemPullFldr.TabIndex = 1
        Me.cboRemPullFldr.Tag = "REMOTE_PULL_FOLDER"
        '
        'Label17
        '
        Me.Label17.AutoSize = True
        Me.Label17.Location = New System.Drawing.Point(6, 48)
        Me.Label17.Name = "Label17"
        Me.Label17.Size = New System.Drawing.Size(103, 13)
        Me.Label17.TabIndex = 39
        Me.Label17.Text = "Remote Push Folder"
        '
        'Label18
        '
        Me.Label18.AutoSize = True
        Me.Label18.Location = New System.Drawing.Point(6, 22)
        Me.Label18.Name = "Label18"
        Me.Label18.Size = New System.Drawing.Size(96, 13)
        Me.Label18.TabIndex = 38
        Me.Label18.Text = "Remote Pull Folder"
        '
        'tbpClientInfo
        '
        Me.tbpClientInfo.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.tbpClientInfo.Controls.Add(Me.gbClientInfo)
        Me.tbpClientInfo.Location = New System.Drawing.Point(4, 22)
        Me.tbpClientInfo.Name = "tbpClientInfo"
        Me.tbpClientInfo.Size = New System.Drawing.Size(679, 290)
        Me.tbpClientInfo.TabIndex = 4
        Me.tbpClientInfo.Text = "Client Info"
        Me.tbpClientInfo.UseVisualStyleBackColor = True
        '
        'gbClientInfo
        '
        Me.gbClientInfo.Controls.Add(Me.txtSitePhoneNo)
        Me.gbClientInfo.Controls.Add(Me.txtPrimSiteContact)
        Me.gbClientInfo.Controls.Add(Me.txtSiteID)
        Me.gbClientInfo.Controls.Add(Me.Label7)
        Me.gbClientInfo.Controls.Add(Me.Label15)
        Me.gbClientInfo.Controls.Add(Me.Label16)
        Me.gbClientInfo.Location = New System.Drawing.Point(6, 6)
        Me.gbClientInfo.Name = "gbClientInfo"
        Me.gbClientInfo.Size = New System.Drawing.Size(664, 277)
        Me.gbClientInfo.TabIndex = 0
        Me.gbClientInfo.TabStop = False
        Me.gbClientInfo.Text = "Client Info"
        '
        'txtSitePhoneNo
        '
        Me.txtSitePhoneNo.Location = New System.Drawing.Point(132, 71)
        Me.txtSitePhoneNo.Name = "txtSitePhoneNo"
        Me.txtSitePhoneNo.Size = New System.Drawing.Size(356, 20)
        Me.txtSitePhoneNo.TabIndex = 3
        Me.txtSitePhoneNo.Tag = "SITE_PHONE"
        '
        'txtPrimSiteContact
        '
        Me.txtPrimSiteContact.Location = New System.Drawing.Point(132, 45)
        Me.txtPrimSiteContact.Name = "txtPrimSiteContact"
        Me.txtPrimSiteContact.Size = New System.Drawing.Size(356, 20)
        Me.txtPrimSiteContact.TabIndex = 2
        Me.txtPrimSiteContact.Tag = "PRIME_SITE_CONTACT"
        '
        'txtSiteID
        '
        Me.txtSiteID.Location = New System.Drawing.Point(132, 19)
        Me.txtSiteID.MaxLength = 50
        Me.txtSiteID.Name = "txtSiteID"
        Me.txtSiteID.Size = New System.Drawing.Size(356, 20)
        Me.txtSiteID.TabIndex = 1
        Me.txtSiteID.Tag = "SITE_ID"
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(6, 74)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(99, 13)
        Me.Label7.TabIndex = 35
        Me.Label7.Text = "Site Phone Number"
        '
        'Label15
        '
        Me.Label15.AutoSize = True
        Me.Label15.Location = New System.Drawing.Point(6, 48)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(102, 13)
        Me.Label15.TabIndex = 34
        Me.Label15.Text = "Primary Site Contact"
        '
        'Label16
        '
        Me.Label16.AutoSize = True
        Me.Label16.Location = New System.Drawing.Point(6, 22)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(39, 13)
        Me.Label16.TabIndex = 33
        Me.Label16.Text = "Site ID"
        '
        'tbpPullSett
        '
        Me.tbpPullSett.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.tbpPullSett.Controls.Add(Me.gbPull)
        Me.tbpPullSett.Location = New System.Drawing.Point(4, 22)
        Me.tbpPullSett.Name = "tbpPullSett"
        Me.tbpPullSett.Size = New System.Drawing.Size(679, 290)
        Me.tbpPullSett.TabIndex = 3
        Me.tbpPullSett.Text = "Pull Settings"
        Me.tbpPullSett.UseVisualStyleBackColor = True
        '
        'gbPull
        '
        Me.gbPull.Controls.Add(Me.cboPullEncryptionLevel)
        Me.gbPull.Controls.Add(Me.Label26)
        Me.gbPull.Controls.Add(Me.Label23)
        Me.gbPull.Controls.Add(Me.optPullDecryptFile)
        Me.gbPull.Controls.Add(Me.optPullEncryptFile)
        Me.gbPull.Controls.Add(Me.optPullEncryptNone)
        Me.gbPull.Controls.Add(Me.Label22)
        Me.gbPull.Controls.Add(Me.txtPullHoldDownLoop)
        Me.gbPull.Controls.Add(Me.chkEnableXdsPull)
        Me.gbPull.Controls.Add(Me.txtPullFileExpr)
        Me.gbPull.Controls.Add(Me.chkDecompressAfterPull)
        Me.gbPull.Controls.Add(Me.btnRegexHelp4)
        Me.gbPull.Controls.Add(Me.btnRegexHelp3)
        Me.gbPull.Controls.Add(Me.txtInterval)
        Me.gbPull.Controls.Add(Me.txtPullSearchPattern)
        Me.gbPull.Controls.Add(Me.txtPullExt)
        Me.gbPull.Controls.Add(Me.txtPullMatchPattern)
        Me.gbPull.Controls.Add(Me.Label9)
        Me.gbPull.Controls.Add(Me.Label10)
        Me.gbPull.Controls.Add(Me.Label11)
        Me.gbPull.Controls.Add(Me.Label12)
        Me.gbPull.Controls.Add(Me.Label13)
        Me.gbPull.Controls.Add(Me.cmdPullDirectory)
        Me.gbPull.Controls.Add(Me.txtPullDir)
        Me.gbPull.Controls.Add(Me.Label14)
        Me.gbPull.Location = New System.Drawing.Point(6, 6)
        Me.gbPull.Name = "gbPull"
        Me.gbPull.Size = New System.Drawing.Size(664, 279)
        Me.gbPull.TabIndex = 0
        Me.gbPull.TabStop = False
        Me.gbPull.Text = "Pull Settings"
        '
        'cboPullEncryptionLevel
        '
        Me.cboPullEncryptionLevel.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboPullEncryptionLevel.Enabled = False
        Me.cboPullEncryptionLevel.FormattingEnabled = True
        Me.cboPullEncryptionLevel.Items.AddRange(New Object() {"3DES", "AES"})
        Me.cboPullEncryptionLevel.Location = New System.Drawing.Point(494, 176)
        Me.cboPullEncryptionLevel.Name = "cboPullEncryptionLevel"
        Me.cboPullEncryptionLevel.Size = New System.Drawing.Size(121, 21)
        Me.cboPullEncryptionLevel.TabIndex = 48
        Me.cboPullEncryptionLevel.Tag = "PULL_ENCRYPTION_LEVEL"
        '
        'Label26
        '
        Me.Label26.AutoSize = True
        Me.Label26.Location = New System.Drawing.Point(402, 179)
        Me.Label26.Name = "Label26"
        Me.Label26.Size = New System.Drawing.Size(86, 13)
        Me.Label26.TabIndex = 47
        Me.Label26.Text = "Encryption Level"
        '
        'Label23
        '
        Me.Label23.AutoSize = True
        Me.Label23.Location = New System.Drawing.Point(6, 179)
        Me.Label23.Name = "Label23"
        Me.Label23.Size = New System.Drawing.Size(85, 13)
        Me.Label23.TabIndex = 41
        Me.Label23.Text = "Encrypt/Decrypt"
        '
        'optPullDecryptFile
        '
        Me.optPullDecryptFile.AutoSize = True
        Me.optPullDecryptFile.Location = New System.Drawing.Point(317, 175)
        Me.optPullDecryptFile.Name = "optPullDecryptFile"
        Me.optPullDecryptFile.Size = New System.Drawing.Size(62, 17)
        Me.optPullDecryptFile.TabIndex = 40
        Me.optPullDecryptFile.Tag = "PULL_DECRYPTFILE"
        Me.optPullDecryptFile.Text = "Decrypt"
        Me.optPullDecryptFile.UseVisualStyleBackColor = True
        '
        'optPullEncryptFile
        '
        Me.optPullEncryptFile.AutoSize = True
        Me.optPullEncryptFile.Location = New System.Drawing.Point(220, 175)
        Me.optPullEncryptFile.Name = "optPullEncryptFile"
        Me.optPullEncryptFile.Size = New System.Drawing.Size(61, 17)
        Me.optPullEncryptFile.TabIndex = 39
        Me.optPullEncryptFile.Tag = "PULL_ENCRYPTFILE"
        Me.optPullEncryptFile.Text = "Encrypt"
        Me.optPullEncryptFile.UseVisualStyleBackColor = True
        '
        'optPullEncryptNone
        '
        Me.optPullEncryptNone.AutoSize = True
        Me.optPullEncryptNone.Checked = True
        Me.optPullEncryptNone.Location = New System.Drawing.Point(132, 175)
        Me.optPullEncryptNone.Name = "optPullEncryptNone"
        Me.optPullEncryptNone.Size = New System.Drawing.Size(51, 17)
        Me.optPullEncryptNone.TabIndex = 38
        Me.optPullEncryptNone.TabStop = True
        Me.optPullEncryptNone.Tag = "PULL_ENCRYPTNONE"
        Me.optPullEncryptNone.Text = "None"
        Me.optPullEncryptNone.UseVisualStyleBackColor = True
        '
        'Label22
        '
        Me.Label22.AutoSize = True
        Me.Label22.Location = New System.Drawing.Point(340, 199)
        Me.Label22.Name = "Label22"
        Me.Label22.Size = New System.Drawing.Size(87, 13)
        Me.Label22.TabIndex = 36
        Me.Label22.Text = "Hold Down Loop"
        '
        'txtPullHoldDownLoop
        '
        Me.txtPullHoldDownLoop.Location = New System.Drawing.Point(433, 198)
        Me.txtPullHoldDownLoop.MaxLength = 3
        Me.txtPullHoldDownLoop.Name = "txtPullHoldDownLoop"
        Me.txtPullHoldDownLoop.Size = New System.Drawing.Size(55, 20)
        Me.txtPullHoldDownLoop.TabIndex = 35
        Me.txtPullHoldDownLoop.Tag = "PULL_HOLD_DOWN_LOOP"
        Me.txtPullHoldDownLoop.Text = "100"
        '
        'chkEnableXdsPull
        '
        Me.chkEnableXdsPull.AutoSize = True
        Me.chkEnableXdsPull.Location = New System.Drawing.Point(132, 221)
        Me.chkEnableXdsPull.Name = "chkEnableXdsPull"
        Me.chkEnableXdsPull.Size = New System.Drawing.Size(45, 17)
        Me.chkEnableXdsPull.TabIndex = 6
        Me.chkEnableXdsPull.Tag = "ENABLE_XDS_PULL"
        Me.chkEnableXdsPull.Text = "XD*"
        Me.chkEnableXdsPull.UseVisualStyleBackColor = True
        '
        'txtPullFileExpr
        '
        Me.txtPullFileExpr.Location = New System.Drawing.Point(132, 149)
        Me.txtPullFileExpr.Name = "txtPullFileExpr"
        Me.txtPullFileExpr.Size = New System.Drawing.Size(356, 20)
        Me.txtPullFileExpr.TabIndex = 5
        Me.txtPullFileExpr.Tag = "PULL_FILE_EXPR"
        Me.txtPullFileExpr.Text = "$1$2$3"
        '
        'chkDecompressAfterPull
        '
        Me.chkDecompressAfterPull.AutoSize = True
        Me.chkDecompressAfterPull.Location = New System.Drawing.Point(132, 198)
        Me.chkDecompressAfterPull.Name = "chkDecompressAfterPull"
        Me.chkDecompressAfterPull.Size = New System.Drawing.Size(130, 17)
        Me.chkDecompressAfterPull.TabIndex = 7
        Me.chkDecompressAfterPull.Tag = "DECOMPRESS_AFTER_PULL"
        Me.chkDecompressAfterPull.Text = "Decompress After Pull"
        Me.chkDecompressAfterPull.UseVisualStyleBackColor = True
        '
        'btnRegexHelp4
        '
        Me.btnRegexHelp4.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnRegexHelp4.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnRegexHelp4.Location = New System.Drawing.Point(494, 147)
        Me.btnRegexHelp4.Name = "btnRegexHelp4"
        Me.btnRegexHelp4.Size = New System.Drawing.Size(23, 23)
        Me.btnRegexHelp4.TabIndex = 34
        Me.btnRegexHelp4.TabStop = False
        Me.btnRegexHelp4.Text = "?"
        Me.btnRegexHelp4.UseVisualStyleBackColor = True
        '
        'btnRegexHelp3
        '
        Me.btnRegexHelp3.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnRegexHelp3.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnRegexHelp3.Location = New System.Drawing.Point(494, 121)
        Me.btnRegexHelp3.Name = "btnRegexHelp3"
        Me.btnRegexHelp3.Size = New System.Drawing.Size(23, 23)
        Me.btnRegexHelp3.TabIndex = 33
        Me.btnRegexHelp3.TabStop = False
        Me.btnRegexHelp3.Text = "?"
        Me.btnRegexHelp3.UseVisualStyleBackColor = True
        '
        'txtInterval
        '
        Me.txtInterval.Location = New System.Drawing.Point(132, 97)
        Me.txtInterval.MaxLength = 5
        Me.txtInterval.Name = "txtInterval"
        Me.txtInterval.Size = New System.Drawing.Size(356, 20)
        Me.txtInterval.TabIndex = 3
        Me.txtInterval.Tag = "PULL_PROCESS_INTERVAL"
        '
        'txtPullSearchPattern
        '
        Me.txtPullSearchPattern.Location = New System.Drawing.Point(132, 71)
        Me.txtPullSearchPattern.Name = "txtPullSearchPattern"
        Me.txtPullSearchPattern.Size = New System.Drawing.Size(356, 20)
        Me.txtPullSearchPattern.TabIndex = 2
        Me.txtPullSearchPattern.Tag = "PULL_SEARCH_PATTERN"
        '
        'txtPullExt
        '
        Me.txtPullExt.Location = New System.Drawing.Point(132, 45)
        Me.txtPullExt.Name = "txtPullExt"
        Me.txtPullExt.Size = New System.Drawing.Size(356, 20)
        Me.txtPullExt.TabIndex = 1
        Me.txtPullExt.Tag = "PULL_TEMP_EXT"
        '
        'txtPullMatchPattern
        '
        Me.txtPullMatchPattern.Location = New System.Drawing.Point(132, 123)
        Me.txtPullMatchPattern.Name = "txtPullMatchPattern"
        Me.txtPullMatchPattern.Size = New System.Drawing.Size(356, 20)
        Me.txtPullMatchPattern.TabIndex = 4
        Me.txtPullMatchPattern.Tag = "PULL_MATCH_EXPR"
        Me.txtPullMatchPattern.Text = "^([\w-]+)(\.)(\w+)"
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Location = New System.Drawing.Point(6, 152)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(120, 13)
        Me.Label9.TabIndex = 27
        Me.Label9.Text = "Rename File Expression"
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Location = New System.Drawing.Point(6, 126)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(110, 13)
        Me.Label10.TabIndex = 26
        Me.Label10.Text = "Match File Expression"
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.Location = New System.Drawing.Point(6, 100)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(91, 13)
        Me.Label11.TabIndex = 25
        Me.Label11.Text = "Interval (seconds)"
        '
        'Label12
        '
        Me.Label12.AutoSize = True
        Me.Label12.Location = New System.Drawing.Point(6, 74)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(78, 13)
        Me.Label12.TabIndex = 24
        Me.Label12.Text = "Search Pattern"
        '
        'Label13
        '
        Me.Label13.AutoSize = True
        Me.Label13.Location = New System.Drawing.Point(6, 48)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(106, 13)
        Me.Label13.TabIndex = 23
        Me.Label13.Text = "Temporary Extension"
        '
        'cmdPullDirectory
        '
        Me.cmdPullDirectory.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.cmdPullDirectory.Location = New System.Drawing.Point(494, 17)
        Me.cmdPullDirectory.Name = "cmdPullDirectory"
        Me.cmdPullDirectory.Size = New System.Drawing.Size(23, 23)
        Me.cmdPullDirectory.TabIndex = 22
        Me.cmdPullDirectory.TabStop = False
        Me.cmdPullDirectory.Text = "..."
        Me.cmdPullDirectory.UseVisualStyleBackColor = True
        '
        'txtPullDir
        '
        Me.txtPullDir.Location = New System.Drawing.Point(132, 19)
        Me.txtPullDir.Name = "txtPullDir"
        Me.txtPullDir.ReadOnly = True
        Me.txtPullDir.Size = New System.Drawing.Size(356, 20)
        Me.txtPullDir.TabIndex = 21
        Me.txtPullDir.TabStop = False
        Me.txtPullDir.Tag = "PULL_DIRECTORY"
        '
        'Label14
        '
        Me.Label14.AutoSize = True
        Me.Label14.Location = New System.Drawing.Point(6, 22)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(69, 13)
        Me.Label14.TabIndex = 20
        Me.Label14.Text = "Pull Directory"
        '
        'tbpPushSett
        '
        Me.tbpPushSett.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.tbpPushSett.Controls.Add(Me.gbPushSettings)
        Me.tbpPushSett.Location = New System.Drawing.Point(4, 22)
        Me.tbpPushSett.Name = "tbpPushSett"
        Me.tbpPushSett.Size = New System.Drawing.Size(679, 290)
        Me.tbpPushSett.TabIndex = 2
        Me.tbpPushSett.Text = "Push Settings"
        Me.tbpPushSett.UseVisualStyleBackColor = True
        '
        'gbPushSettings
        '
        Me.gbPushSettings.Controls.Add(Me.btnPushArchiveDirectory)
        Me.gbPushSettings.Controls.Add(Me.txtPushArchiveDirectory)
        Me.gbPushSettings.Controls.Add(Me.lblPushArchiveDirectory)
        Me.gbPushSettings.Controls.Add(Me.cboPushEncryptionLevel)
        Me.gbPushSettings.Controls.Add(Me.Label25)
        Me.gbPushSettings.Controls.Add(Me.Label24)
        Me.gbPushSettings.Controls.Add(Me.optPushDecryptFile)
        Me.gbPushSettings.Controls.Add(Me.optPushEncryptFile)
        Me.gbPushSettings.Controls.Add(Me.optPushEncryptNone)
        Me.gbPushSettings.Controls.Add(Me.btnXdsTemplateBrowse)
        Me.gbPushSettings.Controls.Add(Me.txtXdsTemplate)
        Me.gbPushSettings.Controls.Add(Me.Label6)
        Me.gbPushSettings.Controls.Add(Me.txtPushHoldDownLoop)
        Me.gbPushSettings.Controls.Add(Me.Label8)
        Me.gbPushSettings.Controls.Add(Me.chkEnableXdsPush)
        Me.gbPushSettings.Controls.Add(Me.txtMaxFilesToCompress)
        Me.gbPushSettings.Controls.Add(Me.Label2)
        Me.gbPushSettings.Controls.Add(Me.chkCompressBeforePush)
        Me.gbPushSettings.Controls.Add(Me.txtThresholdLimitToArchive)
        Me.gbPushSettings.Controls.Add(Me.cboArchiveMode)
        Me.gbPushSettings.Controls.Add(Me.btnRegexHelp2)
        Me.gbPushSettings.Controls.Add(Me.btnRegexHelp)
        Me.gbPushSettings.Controls.Add(Me.txtPushMatchPattern)
        Me.gbPushSettings.Controls.Add(Me.txtPushInterval)
        Me.gbPushSettings.Controls.Add(Me.txtPushSearchPattern)
        Me.gbPushSettings.Controls.Add(Me.txtPushFileExpr)
        Me.gbPushSettings.Controls.Add(Me.Label5)
        Me.gbPushSettings.Controls.Add(Me.Label4)
        Me.gbPushSettings.Controls.Add(Me.Label3)
        Me.gbPushSettings.Controls.Add(Me.lblPushInterval)
        Me.gbPushSettings.Controls.Add(Me.lblSearchPattern)
        Me.gbPushSettings.Controls.Add(Me.cmdPushDirectory)
        Me.gbPushSettings.Controls.Add(Me.txtPushDirectory)
        Me.gbPushSettings.Controls.Add(Me.lblPushDirectory)
        Me.gbPushSettings.Location = New System.Drawing.Point(6, 6)
        Me.gbPushSettings.Name = "gbPushSettings"
        Me.gbPushSettings.Size = New System.Drawing.Size(664, 277)
        Me.gbPushSettings.TabIndex = 0
        Me.gbPushSettings.TabStop = False
        Me.gbPushSettings.Text = "Push Settings"
        '
        'btnPushArchiveDirectory
        '
        Me.btnPushArchiveDirectory.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnPushArchiveDirectory.Location = New System.Drawing.Point(494, 173)
        Me.btnPushArchiveDirectory.Name = "btnPushArchiveDirectory"
        Me.btnPushArchiveDirectory.Size = New System.Drawing.Size(23, 23)
        Me.btnPushArchiveDirectory.TabIndex = 50
        Me.btnPushArchiveDirectory.TabStop = False
        Me.btnPushArchiveDirectory.Text = "..."
        Me.btnPushArchiveDirectory.UseVisualStyleBackColor = True
        '
        'txtPushArchiveDirectory
        '
        Me.txtPushArchiveDirectory.Location = New System.Drawing.Point(132, 175)
        Me.txtPushArchiveDirectory.Name = "txtPushArchiveDirectory"
        Me.txtPushArchiveDirectory.ReadOnly = True
        Me.txtPushArchiveDirectory.Size = New System.Drawing.Size(356, 20)
        Me.txtPushArchiveDirectory.TabIndex = 49
        Me.txtPushArchiveDirectory.TabStop = False
        Me.txtPushArchiveDirectory.Tag = "ARCHIVE_DIRECTORY"
        '
        'lblPushArchiveDirectory
        '
        Me.lblPushArchiveDirectory.AutoSize = True
        Me.lblPushArchiveDirectory.Location = New System.Drawing.Point(6, 178)
        Me.lblPushArchiveDirectory.Name = "lblPushArchiveDirectory"
        Me.lblPushArchiveDirectory.Size = New System.Drawing.Size(88, 13)
        Me.lblPushArchiveDirectory.TabIndex = 48
        Me.lblPushArchiveDirectory.Text = "Archive Directory"
        '
        'cboPushEncryptionLevel
        '
        Me.cboPushEncryptionLevel.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboPushEncryptionLevel.Enabled = False
        Me.cboPushEncryptionLevel.FormattingEnabled = True
        Me.cboPushEncryptionLevel.Items.AddRange(New Object() {"3DES", "AES"})
        Me.cboPushEncryptionLevel.Location = New System.Drawing.Point(494, 202)
        Me.cboPushEncryptionLevel.Name = "cboPushEncryptionLevel"
        Me.cboPushEncryptionLevel.Size = New System.Drawing.Size(121, 21)
        Me.cboPushEncryptionLevel.TabIndex = 47
        Me.cboPushEncryptionLevel.Tag = "PUSH_ENCRYPTION_LEVEL"
        '
        'Label25
        '
        Me.Label25.AutoSize = True
        Me.Label25.Location = New System.Drawing.Point(404, 206)
        Me.Label25.Name = "Label25"
        Me.Label25.Size = New System.Drawing.Size(86, 13)
        Me.Label25.TabIndex = 46
        Me.Label25.Text = "Encryption Level"
        '
        'Label24
        '
        Me.Label24.AutoSize = True
        Me.Label24.Location = New System.Drawing.Point(6, 205)
        Me.Label24.Name = "Label24"
        Me.Label24.Size = New System.Drawing.Size(85, 13)
        Me.Label24.TabIndex = 45
        Me.Label24.Text = "Encrypt/Decrypt"
        '
        'optPushDecryptFile
        '
        Me.optPushDecryptFile.AutoSize = True
        Me.optPushDecryptFile.Location = New System.Drawing.Point(318, 203)
        Me.optPushDecryptFile.Name = "optPushDecryptFile"
        Me.optPushDecryptFile.Size = New System.Drawing.Size(62, 17)
        Me.optPushDecryptFile.TabIndex = 44
        Me.optPushDecryptFile.Tag = "PUSH_DECRYPTFILE"
        Me.optPushDecryptFile.Text = "Decrypt"
        Me.optPushDecryptFile.UseVisualStyleBackColor = True
        '
        'optPushEncryptFile
        '
        Me.optPushEncryptFile.AutoSize = True
        Me.optPushEncryptFile.Location = New System.Drawing.Point(219, 203)
        Me.optPushEncryptFile.Name = "optPushEncryptFile"
        Me.optPushEncryptFile.Size = New System.Drawing.Size(61, 17)
        Me.optPushEncryptFile.TabIndex = 43
        Me.optPushEncryptFile.Tag = "PUSH_ENCRYPTFILE"
        Me.optPushEncryptFile.Text = "Encrypt"
        Me.optPushEncryptFile.UseVisualStyleBackColor = True
        '
        'optPushEncryptNone
        '
        Me.optPushEncryptNone.AutoSize = True
        Me.optPushEncryptNone.Checked = True
        Me.optPushEncryptNone.Location = New System.Drawing.Point(132, 201)
        Me.optPushEncryptNone.Name = "optPushEncryptNone"
        Me.optPushEncryptNone.Size = New System.Drawing.Size(51, 17)
        Me.optPushEncryptNone.TabIndex = 42
        Me.optPushEncryptNone.TabStop = True
        Me.optPushEncryptNone.Tag = "PUSH_ENCRYPTNONE"
        Me.optPushEncryptNone.Text = "None"
        Me.optPushEncryptNone.UseVisualStyleBackColor = True
        '
        'btnXdsTemplateBrowse
        '
        Me.btnXdsTemplateBrowse.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnXdsTemplateBrowse.Location = New System.Drawing.Point(621, 244)
        Me.btnXdsTemplateBrowse.Name = "btnXdsTemplateBrowse"
        Me.btnXdsTemplateBrowse.Size = New System.Drawing.Size(23, 23)
        Me.btnXdsTemplateBrowse.TabIndex = 33
        Me.btnXdsTemplateBrowse.Text = "..."
        Me.btnXdsTemplateBrowse.UseVisualStyleBackColor = True
        '
        'txtXdsTemplate
        '
        Me.txtXdsTemplate.Location = New System.Drawing.Point(364, 246)
        Me.txtXdsTemplate.Name = "txtXdsTemplate"
        Me.txtXdsTemplate.Size = New System.Drawing.Size(251, 20)
        Me.txtXdsTemplate.TabIndex = 32
        Me.txtXdsTemplate.Tag = "XDS_TEMPLATE"
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(271, 249)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(73, 13)
        Me.Label6.TabIndex = 31
        Me.Label6.Text = "XD* Template"
        '
        'txtPushHoldDownLoop
        '
        Me.txtPushHoldDownLoop.Location = New System.Drawing.Point(364, 223)
        Me.txtPushHoldDownLoop.MaxLength = 3
        Me.txtPushHoldDownLoop.Name = "txtPushHoldDownLoop"
        Me.txtPushHoldDownLoop.Size = New System.Drawing.Size(55, 20)
        Me.txtPushHoldDownLoop.TabIndex = 20
        Me.txtPushHoldDownLoop.Tag = "PUSH_HOLD_DOWN_LOOP"
        Me.txtPushHoldDownLoop.Text = "100"
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(271, 226)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(87, 13)
        Me.Label8.TabIndex = 19
        Me.Label8.Text = "Hold Down Loop"
        '
        'chkEnableXdsPush
        '
        Me.chkEnableXdsPush.AutoSize = True
        Me.chkEnableXdsPush.Location = New System.Drawing.Point(132, 248)
        Me.chkEnableXdsPush.Name = "chkEnableXdsPush"
        Me.chkEnableXdsPush.Size = New System.Drawing.Size(45, 17)
        Me.chkEnableXdsPush.TabIndex = 7
        Me.chkEnableXdsPush.Tag = "ENABLE_XDS_PUSH"
        Me.chkEnableXdsPush.Text = "XD*"
        Me.chkEnableXdsPush.UseVisualStyleBackColor = True
        '
        'txtMaxFilesToCompress
        '
        Me.txtMaxFilesToCompress.Location = New System.Drawing.Point(560, 224)
        Me.txtMaxFilesToCompress.Name = "txtMaxFilesToCompress"
        Me.txtMaxFilesToCompress.Size = New System.Drawing.Size(55, 20)
        Me.txtMaxFilesToCompress.TabIndex = 9
        Me.txtMaxFilesToCompress.Tag = "MAX_FILES_TO_COMPRESS"
        Me.txtMaxFilesToCompress.Text = "5000"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(442, 226)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(112, 13)
        Me.Label2.TabIndex = 18
        Me.Label2.Text = "Max Files to Compress"
        '
        'chkCompressBeforePush
        '
        Me.chkCompressBeforePush.AutoSize = True
        Me.chkCompressBeforePush.Location = New System.Drawing.Point(132, 225)
        Me.chkCompressBeforePush.Name = "chkCompressBeforePush"
        Me.chkCompressBeforePush.Size = New System.Drawing.Size(133, 17)
        Me.chkCompressBeforePush.TabIndex = 8
        Me.chkCompressBeforePush.Tag = "COMPRESS_BEFORE_PUSH"
        Me.chkCompressBeforePush.Text = "Compress Before Push"
        Me.chkCompressBeforePush.UseVisualStyleBackColor = True
        '
        'txtThresholdLimitToArchive
        '
        Me.txtThresholdLimitToArchive.Location = New System.Drawing.Point(395, 149)
        Me.txtThresholdLimitToArchive.Name = "txtThresholdLimitToArchive"
        Me.txtThresholdLimitToArchive.Size = New System.Drawing.Size(93, 20)
        Me.txtThresholdLimitToArchive.TabIndex = 6
        Me.txtThresholdLimitToArchive.Tag = "THRESHOLD_LIMIT_TO_ARCHIVE"
        Me.txtThresholdLimitToArchive.Text = "1000"
        '
        'cboArchiveMode
        '
        Me.cboArchiveMode.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboArchiveMode.FormattingEnabled = True
        Me.cboArchiveMode.Items.AddRange(New Object() {"Archive Files to Subdirectory", "Archive Files to Archive root.", "No Archive (Delete files after Push)", "Compress Archive files to file YYYYMMDD.Zip"})
        Me.cboArchiveMode.Location = New System.Drawing.Point(132, 149)
        Me.cboArchiveMode.Name = "cboArchiveMode"
        Me.cboArchiveMode.Size = New System.Drawing.Size(257, 21)
        Me.cboArchiveMode.TabIndex = 5
        Me.cboArchiveMode.Tag = "ARCHIVE_MODE"
        '
        'btnRegexHelp2
        '
        Me.btnRegexHelp2.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnRegexHelp2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnRegexHelp2.Location = New System.Drawing.Point(494, 121)
        Me.btnRegexHelp2.Name = "btnRegexHelp2"
        Me.btnRegexHelp2.Size = New System.Drawing.Size(23, 23)
        Me.btnRegexHelp2.TabIndex = 14
        Me.btnRegexHelp2.TabStop = False
        Me.btnRegexHelp2.Text = "?"
        Me.btnRegexHelp2.UseVisualStyleBackColor = True
        '
        'btnRegexHelp
        '
        Me.btnRegexHelp.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnRegexHelp.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnRegexHelp.Location = New System.Drawing.Point(494, 95)
        Me.btnRegexHelp.Name = "btnRegexHelp"
        Me.btnRegexHelp.Size = New System.Drawing.Size(23, 23)
        Me.btnRegexHelp.TabIndex = 13
        Me.btnRegexHelp.TabStop = False
        Me.btnRegexHelp.Text = "?"
        Me.btnRegexHelp.UseVisualStyleBackColor = True
        '
        'txtPushMatchPattern
        '
        Me.txtPushMatchPattern.Location = New System.Drawing.Point(132, 97)
        Me.txtPushMatchPattern.Name = "txtPushMatchPattern"
        Me.txtPushMatchPattern.Size = New System.Drawing.Size(356, 20)
        Me.txtPushMatchPattern.TabIndex = 3
        Me.txtPushMatchPattern.Tag = "PUSH_MATCH_EXPR"
        Me.txtPushMatchPattern.Text = "^([\w-]+)(\.)(\w+)"
        '
        'txtPushInterval
        '
        Me.txtPushInterval.Location = New System.Drawing.Point(132, 71)
        Me.txtPushInterval.MaxLength = 5
        Me.txtPushInterval.Name = "txtPushInterval"
        Me.txtPushInterval.Size = New System.Drawing.Size(356, 20)
        Me.txtPushInterval.TabIndex = 2
        Me.txtPushInterval.Tag = "PUSH_PROCESS_INTERVAL"
        '
        'txtPushSearchPattern
        '
        Me.txtPushSearchPattern.Location = New System.Drawing.Point(132, 45)
        Me.txtPushSearchPattern.Name = "txtPushSearchPattern"
        Me.txtPushSearchPattern.Size = New System.Drawing.Size(356, 20)
        Me.txtPushSearchPattern.TabIndex = 1
        Me.txtPushSearchPattern.Tag = "PUSH_SEARCH_PATTERN"
        '
        'txtPushFileExpr
        '
        Me.txtPushFileExpr.Location = New System.Drawing.Point(132, 123)
        Me.txtPushFileExpr.Name = "txtPushFileExpr"
        Me.txtPushFileExpr.Size = New System.Drawing.Size(356, 20)
        Me.txtPushFileExpr.TabIndex = 4
        Me.txtPushFileExpr.Tag = "PUSH_FILE_EXPR"
        Me.txtPushFileExpr.Text = "$1$2$3"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(6, 152)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(73, 13)
        Me.Label5.TabIndex = 7
        Me.Label5.Text = "Archive Mode"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(6, 126)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(120, 13)
        Me.Label4.TabIndex = 6
        Me.Label4.Text = "Rename File Expression"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(6, 100)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(110, 13)
        Me.Label3.TabIndex = 5
        Me.Label3.Text = "Match File Expression"
        '
        'lblPushInterval
        '
        Me.lblPushInterval.AutoSize = True
        Me.lblPushInterval.Location = New System.Drawing.Point(6, 74)
        Me.lblPushInterval.Name = "lblPushInterval"
        Me.lblPushInterval.Size = New System.Drawing.Size(91, 13)
        Me.lblPushInterval.TabIndex = 4
        Me.lblPushInterval.Text = "Interval (seconds)"
        '
        'lblSearchPattern
        '
        Me.lblSearchPattern.AutoSize = True
        Me.lblSearchPattern.Location = New System.Drawing.Point(6, 48)
        Me.lblSearchPattern.Name = "lblSearchPattern"
        Me.lblSearchPattern.Size = New System.Drawing.Size(78, 13)
        Me.lblSearchPattern.TabIndex = 3
        Me.lblSearchPattern.Text = "Search Pattern"
        '
        'cmdPushDirectory
        '
        Me.cmdPushDirectory.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.cmdPushDirectory.Location = New System.Drawing.Point(494, 17)
        Me.cmdPushDirectory.Name = "cmdPushDirectory"
        Me.cmdPushDirectory.Size = New System.Drawing.Size(23, 23)
        Me.cmdPushDirectory.TabIndex = 2
        Me.cmdPushDirectory.TabStop = False
        Me.cmdPushDirectory.Text = "..."
        Me.cmdPushDirectory.UseVisualStyleBackColor = True
        '
        'txtPushDirectory
        '
        Me.txtPushDirectory.Location = New System.Drawing.Point(132, 19)
        Me.txtPushDirectory.Name = "txtPushDirectory"
        Me.txtPushDirectory.ReadOnly = True
        Me.txtPushDirectory.Size = New System.Drawing.Size(356, 20)
        Me.txtPushDirectory.TabIndex = 1
        Me.txtPushDirectory.TabStop = False
        Me.txtPushDirectory.Tag = "PUSH_DIRECTORY"
        '
        'lblPushDirectory
        '
        Me.lblPushDirectory.AutoSize = True
        Me.lblPushDirectory.Location = New System.Drawing.Point(6, 22)
        Me.lblPushDirectory.Name = "lblPushDirectory"
        Me.lblPushDirectory.Size = New System.Drawing.Size(76, 13)
        Me.lblPushDirectory.TabIndex = 0
        Me.lblPushDirectory.Text = "Push Directory"
        '
        'tbpConnSett
        '
        Me.tbpConnSett.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.tbpConnSett.Controls.Add(Me.btnConfigProxySettings)
        Me.tbpConnSett.Controls.Add(Me.gbGeneralSettings)
        Me.tbpConnSett.Location = New System.Drawing.Point(4, 22)
        Me.tbpConnSett.Name = "tbpConnSett"
        Me.tbpConnSett.Padding = New System.Windows.Forms.Padding(3)
        Me.tbpConnSett.Size = New System.Drawing.Size(679, 290)
        Me.tbpConnSett.TabIndex = 1
        Me.tbpConnSett.Text = "Connection Settings"
        Me.tbpConnSett.UseVisualStyleBackColor = True
        '
        'btnConfigProxySettings
        '
        Me.btnConfigProxySettings.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnConfigProxySettings.Location = New System.Drawing.Point(6, 257)
        Me.btnConfigProxySettings.Name = "btnConfigProxySettings"
        Me.btnConfigProxySettings.Size = New System.Drawing.Size(204, 23)
        Me.btnConfigProxySettings.TabIndex = 25
        Me.btnConfigProxySettings.Text = "Proxy Setting (applies to all Shuttles)"
        Me.btnConfigProxySettings.UseVisualStyleBackColor = True
        '
        'gbGeneralSettings
        '
        Me.gbGeneralSettings.Controls.Add(Me.chkAlwaysSequential)
        Me.gbGeneralSettings.Controls.Add(Me.txtRSQUrl)
        Me.gbGeneralSettings.Controls.Add(Me.lblRSQUrl)
        Me.gbGeneralSettings.Controls.Add(Me.txtRDSUrl)
        Me.gbGeneralSettings.Controls.Add(Me.lblRDSUrl)
        Me.gbGeneralSettings.Controls.Add(Me.txtPARUrl)
        Me.gbGeneralSettings.Controls.Add(Me.lblPARUrl)
        Me.gbGeneralSettings.Controls.Add(Me.chkDebug)
        Me.gbGeneralSettings.Controls.Add(Me.chkPushFiles)
        Me.gbGeneralSettings.Controls.Add(Me.chkExcepLog)
        Me.gbGeneralSettings.Controls.Add(Me.chkPullFiles)
        Me.gbGeneralSettings.Controls.Add(Me.chkTransExLog)
        Me.gbGeneralSettings.Controls.Add(Me.cboLogMode)
        Me.gbGeneralSettings.Controls.Add(Me.lblLoggingMode)
        Me.gbGeneralSettings.Controls.Add(Me.txtTransferUrl)
        Me.gbGeneralSettings.Controls.Add(Me.lblURL)
        Me.gbGeneralSettings.Controls.Add(Me.txtChunkSize)
        Me.gbGeneralSettings.Controls.Add(Me.lblChunkSize)
        Me.gbGeneralSettings.Controls.Add(Me.txtPassword)
        Me.gbGeneralSettings.Controls.Add(Me.lblPassword)
        Me.gbGeneralSettings.Controls.Add(Me.txtUserName)
        Me.gbGeneralSettings.Controls.Add(Me.lblUserName)
        Me.gbGeneralSettings.Location = New System.Drawing.Point(6, 6)
        Me.gbGeneralSettings.Name = "gbGeneralSettings"
        Me.gbGeneralSettings.Size = New System.Drawing.Size(663, 245)
        Me.gbGeneralSettings.TabIndex = 0
        Me.gbGeneralSettings.TabStop = False
        Me.gbGeneralSettings.Text = "Connection Settings"
        '
        'chkAlwaysSequential
        '
        Me.chkAlwaysSequential.AutoSize = True
        Me.chkAlwaysSequential.Location = New System.Drawing.Point(545, 21)
        Me.chkAlwaysSequential.Name = "chkAlwaysSequential"
        Me.chkAlwaysSequential.Size = New System.Drawing.Size(112, 17)
        Me.chkAlwaysSequential.TabIndex = 39
        Me.chkAlwaysSequential.Tag = "ALWAYS_SEQUENTIAL"
        Me.chkAlwaysSequential.Text = "Always Sequential"
        Me.chkAlwaysSequential.UseVisualStyleBackColor = True
        '
        'txtRSQUrl
        '
        Me.txtRSQUrl.Location = New System.Drawing.Point(132, 149)
        Me.txtRSQUrl.Name = "txtRSQUrl"
        Me.txtRSQUrl.Size = New System.Drawing.Size(179, 20)
        Me.txtRSQUrl.TabIndex = 37
        Me.txtRSQUrl.Tag = "REGISTRY_STORED_QUERY"
        '
        'lblRSQUrl
        '
        Me.lblRSQUrl.AutoSize = True
        Me.lblRSQUrl.Location = New System.Drawing.Point(6, 152)
        Me.lblRSQUrl.Name = "lblRSQUrl"
        Me.lblRSQUrl.Size = New System.Drawing.Size(129, 13)
        Me.lblRSQUrl.TabIndex = 38
        Me.lblRSQUrl.Text = "RegistryStoredQuery URL"
        '
        'txtRDSUrl
        '
        Me.txtRDSUrl.Location = New System.Drawing.Point(460, 149)
        Me.txtRDSUrl.Name = "txtRDSUrl"
        Me.txtRDSUrl.Size = New System.Drawing.Size(197, 20)
        Me.txtRDSUrl.TabIndex = 35
        Me.txtRDSUrl.Tag = "RETRIEVE_DOCUMENTSET"
        '
        'lblRDSUrl
        '
        Me.lblRDSUrl.AutoSize = True
        Me.lblRDSUrl.Location = New System.Drawing.Point(326, 152)
        Me.lblRDSUrl.Name = "lblRDSUrl"
        Me.lblRDSUrl.Size = New System.Drawing.Size(137, 13)
        Me.lblRDSUrl.TabIndex = 36
        Me.lblRDSUrl.Text = "RetrieveDocumentSet URL"
        '
        'txtPARUrl
        '
        Me.txtPARUrl.Location = New System.Drawing.Point(132, 123)
        Me.txtPARUrl.Name = "txtPARUrl"
        Me.txtPARUrl.Size = New System.Drawing.Size(179, 20)
        Me.txtPARUrl.TabIndex = 33
        Me.txtPARUrl.Tag = "PROVIDE_AND_REGISTER_DOCUMENTSET"
        '
        'lblPARUrl
        '
        Me.lblPARUrl.AutoSize = True
        Me.lblPARUrl.Location = New System.Drawing.Point(6, 126)
        Me.lblPARUrl.Name = "lblPARUrl"
        Me.lblPARUrl.Size = New System.Drawing.Size(126, 13)
        Me.lblPARUrl.TabIndex = 34
        Me.lblPARUrl.Text = "ProvideAndRegister URL"
        '
        'chkDebug
        '
        Me.chkDebug.AutoSize = True
        Me.chkDebug.Location = New System.Drawing.Point(329, 70)
        Me.chkDebug.Name = "chkDebug"
        Me.chkDebug.Size = New System.Drawing.Size(88, 17)
        Me.chkDebug.TabIndex = 23
        Me.chkDebug.Tag = "DEBUG_MODE"
        Me.chkDebug.Text = "Debug Mode"
        Me.chkDebug.UseVisualStyleBackColor = True
        Me.chkDebug.Visible = False
        '
        'chkPushFiles
        '
        Me.chkPushFiles.AutoSize = True
        Me.chkPushFiles.Location = New System.Drawing.Point(460, 44)
        Me.chkPushFiles.Name = "chkPushFiles"
        Me.chkPushFiles.Size = New System.Drawing.Size(74, 17)
        Me.chkPushFiles.TabIndex = 12
        Me.chkPushFiles.Tag = "PUSH_FILES"
        Me.chkPushFiles.Text = "Push Files"
        Me.chkPushFiles.UseVisualStyleBackColor = True
        '
        'chkExcepLog
        '
        Me.chkExcepLog.AutoSize = True
        Me.chkExcepLog.Location = New System.Drawing.Point(329, 44)
        Me.chkExcepLog.Name = "chkExcepLog"
        Me.chkExcepLog.Size = New System.Drawing.Size(86, 17)
        Me.chkExcepLog.TabIndex = 22
        Me.chkExcepLog.Tag = "EXCEPTIONS_MODE"
        Me.chkExcepLog.Text = "Excep Mode"
        Me.chkExcepLog.UseVisualStyleBackColor = True
        Me.chkExcepLog.Visible = False
        '
        'chkPullFiles
        '
        Me.chkPullFiles.AutoSize = True
        Me.chkPullFiles.Location = New System.Drawing.Point(460, 21)
        Me.chkPullFiles.Name = "chkPullFiles"
        Me.chkPullFiles.Size = New System.Drawing.Size(67, 17)
        Me.chkPullFiles.TabIndex = 11
        Me.chkPullFiles.Tag = "PULL_FILES"
        Me.chkPullFiles.Text = "Pull Files"
        Me.chkPullFiles.UseVisualStyleBackColor = True
        '
        'chkTransExLog
        '
        Me.chkTransExLog.AutoSize = True
        Me.chkTransExLog.Location = New System.Drawing.Point(329, 18)
        Me.chkTransExLog.Name = "chkTransExLog"
        Me.chkTransExLog.Size = New System.Drawing.Size(83, 17)
        Me.chkTransExLog.TabIndex = 21
        Me.chkTransExLog.Tag = "TRANSLOG_MODE"
        Me.chkTransExLog.Text = "TransExLog"
        Me.chkTransExLog.UseVisualStyleBackColor = True
        Me.chkTransExLog.Visible = False
        '
        'cboLogMode
        '
        Me.cboLogMode.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboLogMode.FormattingEnabled = True
        Me.cboLogMode.Items.AddRange(New Object() {"Exceptions Only", "Transactions & Exceptions Mode", "Debug Mode"})
        Me.cboLogMode.Location = New System.Drawing.Point(460, 96)
        Me.cboLogMode.Name = "cboLogMode"
        Me.cboLogMode.Size = New System.Drawing.Size(197, 21)
        Me.cboLogMode.TabIndex = 20
        '
        'lblLoggingMode
        '
        Me.lblLoggingMode.AutoSize = True
        Me.lblLoggingMode.Location = New System.Drawing.Point(326, 99)
        Me.lblLoggingMode.Name = "lblLoggingMode"
        Me.lblLoggingMode.Size = New System.Drawing.Size(75, 13)
        Me.lblLoggingMode.TabIndex = 8
        Me.lblLoggingMode.Text = "Logging Mode"
        '
        'txtTransferUrl
        '
        Me.txtTransferUrl.Location = New System.Drawing.Point(132, 97)
        Me.txtTransferUrl.Name = "txtTransferUrl"
        Me.txtTransferUrl.Size = New System.Drawing.Size(179, 20)
        Me.txtTransferUrl.TabIndex = 4
        Me.txtTransferUrl.Tag = "URL"
        '
        'lblURL
        '
        Me.lblURL.AutoSize = True
        Me.lblURL.Location = New System.Drawing.Point(5, 100)
        Me.lblURL.Name = "lblURL"
        Me.lblURL.Size = New System.Drawing.Size(71, 13)
        Me.lblURL.TabIndex = 6
        Me.lblURL.Text = "Transfer URL"
        '
        'txtChunkSize
        '
        Me.txtChunkSize.Location = New System.Drawing.Point(132, 71)
        Me.txtChunkSize.MaxLength = 6
        Me.txtChunkSize.Name = "txtChunkSize"
        Me.txtChunkSize.Size = New System.Drawing.Size(179, 20)
        Me.txtChunkSize.TabIndex = 3
        Me.txtChunkSize.Tag = "FILE_CHUNK_SIZE"
        '
        'lblChunkSize
        '
        Me.lblChunkSize.AutoSize = True
        Me.lblChunkSize.Location = New System.Drawing.Point(6, 74)
        Me.lblChunkSize.Name = "lblChunkSize"
        Me.lblChunkSize.Size = New System.Drawing.Size(61, 13)
        Me.lblChunkSize.TabIndex = 4
        Me.lblChunkSize.Text = "Chunk Size"
        '
        'txtPassword
        '
        Me.txtPassword.Location = New System.Drawing.Point(132, 45)
        Me.txtPassword.Name = "txtPassword"
        Me.txtPassword.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.txtPassword.Size = New System.Drawing.Size(179, 20)
        Me.txtPassword.TabIndex = 2
        Me.txtPassword.Tag = "USER_PASSWORD"
        '
        'lblPassword
        '
        Me.lblPassword.AutoSize = True
        Me.lblPassword.Location = New System.Drawing.Point(6, 48)
        Me.lblPassword.Name = "lblPassword"
        Me.lblPassword.Size = New System.Drawing.Size(53, 13)
        Me.lblPassword.TabIndex = 2
        Me.lblPassword.Text = "Password"
        '
        'txtUserName
        '
        Me.txtUserName.Location = New System.Drawing.Point(132, 19)
        Me.txtUserName.Name = "txtUserName"
        Me.txtUserName.Size = New System.Drawing.Size(179, 20)
        Me.txtUserName.TabIndex = 1
        Me.txtUserName.Tag = "USER_NAME"
        '
        'lblUserName
        '
        Me.lblUserName.AutoSize = True
        Me.lblUserName.Location = New System.Drawing.Point(6, 22)
        Me.lblUserName.Name = "lblUserName"
        Me.lblUserName.Size = New System.Drawing.Size(60, 13)
        Me.lblUserName.TabIndex = 0
        Me.lblUserName.Text = "User Name"
        '
        'tbpExHand
        '
        Me.tbpExHand.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.tbpExHand.Controls.Add(Me.pnlOtherConfig)
        Me.tbpExHand.Controls.Add(Me.gbException)
        Me.tbpExHand.Location = New System.Drawing.Point(4, 22)
        Me.tbpExHand.Name = "tbpExHand"
        Me.tbpExHand.Padding = New System.Windows.Forms.Padding(3)
        Me.tbpExHand.Size = New System.Drawing.Size(679, 290)
        Me.tbpExHand.TabIndex = 0
        Me.tbpExHand.Text = "General Configurations"
        Me.tbpExHand.UseVisualStyleBackColor = True
        '
        'pnlOtherConfig
        '
        Me.pnlOtherConfig.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.pnlOtherConfig.Controls.Add(Me.chkEncryptConfig)
        Me.pnlOtherConfig.Location = New System.Drawing.Point(7, 258)
        Me.pnlOtherConfig.Name = "pnlOtherConfig"
        Me.pnlOtherConfig.Size = New System.Drawing.Size(663, 22)
        Me.pnlOtherConfig.TabIndex = 1
        '
        'chkEncryptConfig
        '
        Me.chkEncryptConfig.Location = New System.Drawing.Point(4, 4)
        Me.chkEncryptConfig.Name = "chkEncryptConfig"
        Me.chkEncryptConfig.Size = New System.Drawing.Size(216, 17)
        Me.chkEncryptConfig.TabIndex = 40
        Me.chkEncryptConfig.Tag = "ENCRYPT_CONFIGURATION"
        Me.chkEncryptConfig.Text = "Encrypt Service Configuration Values"
        Me.chkEncryptConfig.UseVisualStyleBackColor = True
        '
        'gbException
        '
        Me.gbException.Controls.Add(Me.lblWarning)
        Me.gbException.Controls.Add(Me.lblWarningMsg)
        Me.gbException.Controls.Add(Me.gbAdditionalMailSettings)
        Me.gbException.Controls.Add(Me.lblDelim)
        Me.gbException.Controls.Add(Me.txtExceptionMailTo)
        Me.gbException.Controls.Add(Me.lblMailTo)
        Me.gbException.Controls.Add(Me.txtExceptionMailFrom)
        Me.gbException.Controls.Add(Me.lblMailFrom)
        Me.gbException.Controls.Add(Me.txtExceptionMailServer)
        Me.gbException.Controls.Add(Me.lblMailServer)
        Me.gbException.Location = New System.Drawing.Point(6, 6)
        Me.gbException.Name = "gbException"
        Me.gbException.Size = New System.Drawing.Size(664, 246)
        Me.gbException.TabIndex = 0
        Me.gbException.TabStop = False
        Me.gbException.Text = "General Exception Handling (applies to all shuttles)"
        '
        'lblWarning
        '
        Me.lblWarning.AutoSize = True
        Me.lblWarning.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblWarning.ForeColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.lblWarning.Location = New System.Drawing.Point(129, 224)
        Me.lblWarning.Name = "lblWarning"
        Me.lblWarning.Size = New System.Drawing.Size(62, 13)
        Me.lblWarning.TabIndex = 23
        Me.lblWarning.Text = "Warning :"
        '
        'lblWarningMsg
        '
        Me.lblWarningMsg.AutoSize = True
        Me.lblWarningMsg.ForeColor = System.Drawing.Color.Red
        Me.lblWarningMsg.Location = New System.Drawing.Point(197, 224)
        Me.lblWarningMsg.Name = "lblWarningMsg"
        Me.lblWarningMsg.Size = New System.Drawing.Size(252, 13)
        Me.lblWarningMsg.TabIndex = 22
        Me.lblWarningMsg.Text = "Configurations are encrypted and cannot be loaded."
        '
        'gbAdditionalMailSettings
        '
        Me.gbAdditionalMailSettings.Controls.Add(Me.txtEmailUserName)
        Me.gbAdditionalMailSettings.Controls.Add(Me.Label30)
        Me.gbAdditionalMailSettings.Controls.Add(Me.txtMailServerPort)
        Me.gbAdditionalMailSettings.Controls.Add(Me.chkEnableSsl)
        Me.gbAdditionalMailSettings.Controls.Add(Me.chkEnableSmtpAuthentication)
        Me.gbAdditionalMailSettings.Controls.Add(Me.txtEmailPassword)
        Me.gbAdditionalMailSettings.Controls.Add(Me.Label28)
        Me.gbAdditionalMailSettings.Controls.Add(Me.Label29)
        Me.gbAdditionalMailSettings.Location = New System.Drawing.Point(132, 122)
        Me.gbAdditionalMailSettings.Name = "gbAdditionalMailSettings"
        Me.gbAdditionalMailSettings.Size = New System.Drawing.Size(436, 99)
        Me.gbAdditionalMailSettings.TabIndex = 21
        Me.gbAdditionalMailSettings.TabStop = False
        Me.gbAdditionalMailSettings.Text = "Additional Mail Settings"
        '
        'txtEmailUserName
        '
        Me.txtEmailUserName.Location = New System.Drawing.Point(283, 42)
        Me.txtEmailUserName.MaxLength = 50
        Me.txtEmailUserName.Name = "txtEmailUserName"
        Me.txtEmailUserName.Size = New System.Drawing.Size(148, 20)
        Me.txtEmailUserName.TabIndex = 14
        Me.txtEmailUserName.Tag = "EXCEPTION_EMAIL_USERNAME"
        '
        'Label30
        '
        Me.Label30.AutoSize = True
        Me.Label30.Location = New System.Drawing.Point(195, 45)
        Me.Label30.Name = "Label30"
        Me.Label30.Size = New System.Drawing.Size(55, 13)
        Me.Label30.TabIndex = 21
        Me.Label30.Text = "Username"
        '
        'txtMailServerPort
        '
        Me.txtMailServerPort.Location = New System.Drawing.Point(283, 16)
        Me.txtMailServerPort.Maximum = New Decimal(New Integer() {6000, 0, 0, 0})
        Me.txtMailServerPort.Name = "txtMailServerPort"
        Me.txtMailServerPort.Size = New System.Drawing.Size(52, 20)
        Me.txtMailServerPort.TabIndex = 12
        Me.txtMailServerPort.Tag = "EXCEPTION_EMAIL_SERVER_PORT"
        '
        'chkEnableSsl
        '
        Me.chkEnableSsl.AutoSize = True
        Me.chkEnableSsl.Location = New System.Drawing.Point(6, 19)
        Me.chkEnableSsl.Name = "chkEnableSsl"
        Me.chkEnableSsl.Size = New System.Drawing.Size(82, 17)
        Me.chkEnableSsl.TabIndex = 11
        Me.chkEnableSsl.Tag = "EXCEPTION_EMAIL_ENABLE_SSL"
        Me.chkEnableSsl.Text = "Enable SSL"
        Me.chkEnableSsl.UseVisualStyleBackColor = True
        '
        'chkEnableSmtpAuthentication
        '
        Me.chkEnableSmtpAuthentication.AutoSize = True
        Me.chkEnableSmtpAuthentication.Location = New System.Drawing.Point(6, 44)
        Me.chkEnableSmtpAuthentication.Name = "chkEnableSmtpAuthentication"
        Me.chkEnableSmtpAuthentication.Size = New System.Drawing.Size(163, 17)
        Me.chkEnableSmtpAuthentication.TabIndex = 13
        Me.chkEnableSmtpAuthentication.Tag = "EXCEPTION_EMAIL_ENABLE_SMTP_AUTHENTICATION"
        Me.chkEnableSmtpAuthentication.Text = "Enable SMTP Authentication"
        Me.chkEnableSmtpAuthentication.UseVisualStyleBackColor = True
        '
        'txtEmailPassword
        '
        Me.txtEmailPassword.Location = New System.Drawing.Point(282, 68)
        Me.txtEmailPassword.MaxLength = 30
        Me.txtEmailPassword.Name = "txtEmailPassword"
        Me.txtEmailPassword.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.txtEmailPassword.Size = New System.Drawing.Size(148, 20)
        Me.txtEmailPassword.TabIndex = 15
        Me.txtEmailPassword.Tag = "EXCEPTION_EMAIL_PASSWORD"
        '
        'Label28
        '
        Me.Label28.AutoSize = True
        Me.Label28.Location = New System.Drawing.Point(195, 19)
        Me.Label28.Name = "Label28"
        Me.Label28.Size = New System.Drawing.Size(82, 13)
        Me.Label28.TabIndex = 13
        Me.Label28.Text = "Mail Server Port"
        '
        'Label29
        '
        Me.Label29.AutoSize = True
        Me.Label29.Location = New System.Drawing.Point(194, 71)
        Me.Label29.Name = "Label29"
        Me.Label29.Size = New System.Drawing.Size(53, 13)
        Me.Label29.TabIndex = 15
        Me.Label29.Text = "Password"
        '
        'lblDelim
        '
        Me.lblDelim.AutoSize = True
        Me.lblDelim.ForeColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.lblDelim.Location = New System.Drawing.Point(132, 94)
        Me.lblDelim.Name = "lblDelim"
        Me.lblDelim.Size = New System.Drawing.Size(136, 13)
        Me.lblDelim.TabIndex = 6
        Me.lblDelim.Text = "(separated by a semi-colon)"
        '
        'txtExceptionMailTo
        '
        Me.txtExceptionMailTo.Location = New System.Drawing.Point(132, 71)
        Me.txtExceptionMailTo.Name = "txtExceptionMailTo"
        Me.txtExceptionMailTo.Size = New System.Drawing.Size(436, 20)
        Me.txtExceptionMailTo.TabIndex = 10
        Me.txtExceptionMailTo.Tag = "EXCEPTION_EMAIL_TO_LIST"
        '
        'lblMailTo
        '
        Me.lblMailTo.AutoSize = True
        Me.lblMailTo.Location = New System.Drawing.Point(6, 74)
        Me.lblMailTo.Name = "lblMailTo"
        Me.lblMailTo.Size = New System.Drawing.Size(67, 13)
        Me.lblMailTo.TabIndex = 4
        Me.lblMailTo.Text = "Mail To (List)"
        '
        'txtExceptionMailFrom
        '
        Me.txtExceptionMailFrom.Location = New System.Drawing.Point(132, 45)
        Me.txtExceptionMailFrom.Name = "txtExceptionMailFrom"
        Me.txtExceptionMailFrom.Size = New System.Drawing.Size(436, 20)
        Me.txtExceptionMailFrom.TabIndex = 5
        Me.txtExceptionMailFrom.Tag = "EXCEPTION_EMAIL_FROM"
        '
        'lblMailFrom
        '
        Me.lblMailFrom.AutoSize = True
        Me.lblMailFrom.Location = New System.Drawing.Point(6, 48)
        Me.lblMailFrom.Name = "lblMailFrom"
        Me.lblMailFrom.Size = New System.Drawing.Size(52, 13)
        Me.lblMailFrom.TabIndex = 2
        Me.lblMailFrom.Text = "Mail From"
        '
        'txtExceptionMailServer
        '
        Me.txtExceptionMailServer.Location = New System.Drawing.Point(132, 19)
        Me.txtExceptionMailServer.Name = "txtExceptionMailServer"
        Me.txtExceptionMailServer.Size = New System.Drawing.Size(436, 20)
        Me.txtExceptionMailServer.TabIndex = 1
        Me.txtExceptionMailServer.Tag = "EXCEPTION_EMAIL_SERVER"
        '
        'lblMailServer
        '
        Me.lblMailServer.AutoSize = True
        Me.lblMailServer.Location = New System.Drawing.Point(6, 22)
        Me.lblMailServer.Name = "lblMailServer"
        Me.lblMailServer.Size = New System.Drawing.Size(60, 13)
        Me.lblMailServer.TabIndex = 0
        Me.lblMailServer.Text = "Mail Server"
        '
        'tbcServiceConf
        '
        Me.tbcServiceConf.Controls.Add(Me.tbpExHand)
        Me.tbcServiceConf.Controls.Add(Me.tbpConnSett)
        Me.tbcServiceConf.Controls.Add(Me.tbpPushSett)
        Me.tbcServiceConf.Controls.Add(Me.tbpPullSett)
        Me.tbcServiceConf.Controls.Add(Me.tbpClientInfo)
        Me.tbcServiceConf.Controls.Add(Me.tbpPowerSett)
        Me.tbcServiceConf.Location = New System.Drawing.Point(3, 39)
        Me.tbcServiceConf.Multiline = True
        Me.tbcServiceConf.Name = "tbcServiceConf"
        Me.tbcServiceConf.SelectedIndex = 0
        Me.tbcServiceConf.Size = New System.Drawing.Size(687, 316)
        Me.tbcServiceConf.TabIndex = 2
        '
        'OpenFileDialog1
        '
        Me.OpenFileDialog1.FileName = "OpenFileDialog1"
        '
        'btnManageUser
        '
        Me.btnManageUser.Location = New System.Drawing.Point(349, 361)
        Me.btnManageUser.Name = "btnManageUser"
        Me.btnManageUser.Size = New System.Drawing.Size(89, 23)
        Me.btnManageUser.TabIndex = 35
        Me.btnManageUser.Text = "Manage Users"
        Me.btnManageUser.UseVisualStyleBackColor = True
        '
        'Configuration
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(691, 425)
        Me.Controls.Add(Me.btnManageUser)
        Me.Controls.Add(Me.btnNew)
        Me.Controls.Add(Me.btnDelete)
        Me.Controls.Add(Me.cmdSave)
        Me.Controls.Add(Me.lblCopyright)
        Me.Controls.Add(Me.lblVersion)
        Me.Controls.Add(Me.txtInstallID)
        Me.Controls.Add(Me.lblInstallID)
        Me.Controls.Add(Me.tbcServiceConf)
        Me.Controls.Add(Me.cboShuttles)
        Me.Controls.Add(Me.Label1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "Configuration"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Service Configuration"
        Me.tbpPowerSett.ResumeLayout(False)
        Me.gbPowerUser.ResumeLayout(False)
        Me.gbPowerUser.PerformLayout()
        Me.tbpClientInfo.ResumeLayout(False)
        Me.gbClientInfo.ResumeLayout(False)
        Me.gbClientInfo.PerformLayout()
        Me.tbpPullSett.ResumeLayout(False)
        Me.gbPull.ResumeLayout(False)
        Me.gbPull.PerformLayout()
        Me.tbpPushSett.ResumeLayout(False)
        Me.gbPushSettings.ResumeLayout(False)
        Me.gbPushSettings.PerformLayout()
        Me.tbpConnSett.ResumeLayout(False)
        Me.gbGeneralSettings.ResumeLayout(False)
        Me.gbGeneralSettings.PerformLayout()
        Me.tbpExHand.ResumeLayout(False)
        Me.pnlOtherConfig.ResumeLayout(False)
        Me.gbException.ResumeLayout(False)
        Me.gbException.PerformLayout()
        Me.gbAdditionalMailSettings.ResumeLayout(False)
        Me.gbAdditionalMailSettings.PerformLayout()
        CType(Me.txtMailServerPort, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tbcServiceConf.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
End Class

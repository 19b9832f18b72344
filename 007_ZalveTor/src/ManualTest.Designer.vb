<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ManualTest
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.groupBox1 = New System.Windows.Forms.GroupBox()
        Me.optFileList = New System.Windows.Forms.RadioButton()
        Me.optPullMask = New System.Windows.Forms.RadioButton()
        Me.optPull = New System.Windows.Forms.RadioButton()
        Me.optPush = New System.Windows.Forms.RadioButton()
        Me.lblVersion = New System.Windows.Forms.Label()
        Me.txtInstallID = New System.Windows.Forms.TextBox()
        Me.lblInstallID = New System.Windows.Forms.Label()
        Me.btnTest = New System.Windows.Forms.Button()
        Me.btnProxySettings = New System.Windows.Forms.Button()
        Me.btnServiceConfig = New System.Windows.Forms.Button()
        Me.groupBox6 = New System.Windows.Forms.GroupBox()
        Me.btnXdsTemplateBrowse = New System.Windows.Forms.Button()
        Me.txtXdsTemplate = New System.Windows.Forms.TextBox()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.optIheXca = New System.Windows.Forms.RadioButton()
        Me.optIheMpq = New System.Windows.Forms.RadioButton()
        Me.optIheXds = New System.Windows.Forms.RadioButton()
        Me.txtPatientId = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.chkEnableIhe = New System.Windows.Forms.CheckBox()
        Me.gbPowerUser = New System.Windows.Forms.GroupBox()
        Me.cboRemPullFldr = New System.Windows.Forms.ComboBox()
        Me.cboRemPushFldr = New System.Windows.Forms.ComboBox()
        Me.label11 = New System.Windows.Forms.Label()
        Me.label10 = New System.Windows.Forms.Label()
        Me.btnPowerUser = New System.Windows.Forms.Button()
        Me.groupBox4 = New System.Windows.Forms.GroupBox()
        Me.btnTestExpression = New System.Windows.Forms.Button()
        Me.btnRegexHelp2 = New System.Windows.Forms.Button()
        Me.btnRegexHelp1 = New System.Windows.Forms.Button()
        Me.txtPushFileExpr = New System.Windows.Forms.TextBox()
        Me.label9 = New System.Windows.Forms.Label()
        Me.txtPushMatchPattern = New System.Windows.Forms.TextBox()
        Me.label8 = New System.Windows.Forms.Label()
        Me.groupBox3 = New System.Windows.Forms.GroupBox()
        Me.txtFileExt = New System.Windows.Forms.TextBox()
        Me.label7 = New System.Windows.Forms.Label()
        Me.groupBox2 = New System.Windows.Forms.GroupBox()
        Me.cboEncryptionLevel = New System.Windows.Forms.ComboBox()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.optDecryptFile = New System.Windows.Forms.RadioButton()
        Me.optEncryptFile = New System.Windows.Forms.RadioButton()
        Me.optEncryptNone = New System.Windows.Forms.RadioButton()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.chkDecompressAfterPull = New System.Windows.Forms.CheckBox()
        Me.chkCompressBeforePush = New System.Windows.Forms.CheckBox()
        Me.label6 = New System.Windows.Forms.Label()
        Me.label5 = New System.Windows.Forms.Label()
        Me.cboArchiveMode = New System.Windows.Forms.ComboBox()
        Me.label4 = New System.Windows.Forms.Label()
        Me.txtRemoteFileName = New System.Windows.Forms.TextBox()
        Me.lblPullFile = New System.Windows.Forms.Label()
        Me.txtLocalReceiveDir = New System.Windows.Forms.TextBox()
        Me.label2 = New System.Windows.Forms.Label()
        Me.txtSendFilePath = New System.Windows.Forms.TextBox()
        Me.label1 = New System.Windows.Forms.Label()
        Me.lblCopyright = New System.Windows.Forms.Label()
        Me.lblETC = New System.Windows.Forms.Label()
        Me.label19 = New System.Windows.Forms.Label()
        Me.lblTransferSpeed = New System.Windows.Forms.Label()
        Me.label17 = New System.Windows.Forms.Label()
        Me.lblTransferStatusBytes = New System.Windows.Forms.Label()
        Me.lblFileSize = New System.Windows.Forms.Label()
        Me.pgBar = New System.Windows.Forms.ProgressBar()
        Me.groupBox7 = New System.Windows.Forms.GroupBox()
        Me.txtChunkSize = New System.Windows.Forms.TextBox()
        Me.label24 = New System.Windows.Forms.Label()
        Me.txtUserPWD = New System.Windows.Forms.TextBox()
        Me.label23 = New System.Windows.Forms.Label()
        Me.txtUserID = New System.Windows.Forms.TextBox()
        Me.label22 = New System.Windows.Forms.Label()
        Me.txtURL = New System.Windows.Forms.TextBox()
        Me.label21 = New System.Windows.Forms.Label()
        Me.txtResults = New System.Windows.Forms.RichTextBox()
        Me.OpenFileDialog1 = New System.Windows.Forms.OpenFileDialog()
        Me.groupBox1.SuspendLayout()
        Me.groupBox6.SuspendLayout()
        Me.gbPowerUser.SuspendLayout()
        Me.groupBox4.SuspendLayout()
        Me.groupBox3.SuspendLayout()
        Me.groupBox2.SuspendLayout()
        Me.groupBox7.SuspendLayout()
        Me.SuspendLayout()
        '
        'groupBox1
        '
        Me.groupBox1.Controls.Add(Me.optFileList)
        Me.groupBox1.Controls.Add(Me.optPullMask)
        Me.groupBox1.Controls.Add(Me.optPull)
        Me.groupBox1.Controls.Add(Me.optPush)
        Me.groupBox1.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.groupBox1.Location = New System.Drawing.Point(3, 4)
        Me.groupBox1.Name = "groupBox1"
        Me.groupBox1.Size = New System.Drawing.Size(376, 47)
        Me.groupBox1.TabIndex = 0
        Me.groupBox1.TabStop = False
        Me.groupBox1.Text = "Atlas Connect Mode"
        '
        'optFileList
        '
        Me.optFileList.AutoSize = True
        Me.optFileList.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.optFileList.Location = New System.Drawing.Point(288, 19)
        Me.optFileList.Name = "optFileList"
        Me.optFileList.Size = New System.Drawing.Size(66, 18)
        Me.optFileList.TabIndex = 4
        Me.optFileList.TabStop = True
        Me.optFileList.Text = "File List"
        Me.optFileList.UseVisualStyleBackColor = True
        '
        'optPullMask
        '
        Me.optPullMask.AutoSize = True
        Me.optPullMask.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.optPullMask.Location = New System.Drawing.Point(188, 18)
        Me.optPullMask.Name = "optPullMask"
        Me.optPullMask.Size = New System.Drawing.Size(82, 18)
        Me.optPullMask.TabIndex = 3
        Me.optPullMask.TabStop = True
        Me.optPullMask.Text = "Pull (mask)"
        Me.optPullMask.UseVisualStyleBackColor = True
        '
        'optPull
        '
        Me.optPull.AutoSize = True
        Me.optPull.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.optPull.Location = New System.Drawing.Point(84, 18)
        Me.optPull.Name = "optPull"
        Me.optPull.Size = New System.Drawing.Size(84, 18)
        Me.optPull.TabIndex = 2
        Me.optPull.TabStop = True
        Me.optPull.Text = "Pull (single)"
        Me.optPull.UseVisualStyleBackColor = True
        '
        'optPush
        '
        Me.optPush.AutoSize = True
        Me.optPush.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.optPush.Location = New System.Drawing.Point(16, 18)
        Me.optPush.Name = "optPush"
        Me.optPush.Size = New System.Drawing.Size(55, 18)
        Me.optPush.TabIndex = 1
        Me.optPush.TabStop = True
        Me.optPush.Text = "Push"
        Me.optPush.UseVisualStyleBackColor = True
        '
        'lblVersion
        '
        Me.lblVersion.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblVersion.ForeColor = System.Drawing.Color.RoyalBlue
        Me.lblVersion.Location = New System.Drawing.Point(16, 633)
        Me.lblVersion.Name = "lblVersion"
        Me.lblVersion.Size = New System.Drawing.Size(354, 13)
        Me.lblVersion.TabIndex = 24
        '
        'txtInstallID
        '
        Me.txtInstallID.Location = New System.Drawing.Point(139, 610)
        Me.txtInstallID.Name = "txtInstallID"
        Me.txtInstallID.ReadOnly = True
        Me.txtInstallID.Size = New System.Drawing.Size(234, 20)
        Me.txtInstallID.TabIndex = 23
        Me.txtInstallID.TabStop = False
        '
        'lblInstallID
        '
        Me.lblInstallID.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblInstallID.ForeColor = System.Drawing.Color.RoyalBlue
        Me.lblInstallID.Location = New System.Drawing.Point(16, 613)
        Me.lblInstallID.Name = "lblInstallID"
        Me.lblInstallID.Size = New System.Drawing.Size(107, 13)
        Me.lblInstallID.TabIndex = 22
        Me.lblInstallID.Text = "Install Id:"
        '
        'btnTest
        '
        Me.btnTest.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnTest.Location = New System.Drawing.Point(291, 581)
        Me.btnTest.Name = "btnTest"
        Me.btnTest.Size = New System.Drawing.Size(84, 23)
        Me.btnTest.TabIndex = 55
        Me.btnTest.Text = "Test"
        Me.btnTest.UseVisualStyleBackColor = True
        '
        'btnProxySettings
        '
        Me.btnProxySettings.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnProxySettings.Location = New System.Drawing.Point(165, 581)
        Me.btnProxySettings.Name = "btnProxySettings"
        Me.btnProxySettings.Size = New System.Drawing.Size(113, 23)
        Me.btnProxySettings.TabIndex = 65
        Me.btnProxySettings.Text = "Proxy Settings"
        Me.btnProxySettings.UseVisualStyleBackColor = True
        '
        'btnServiceConfig
        '
        Me.btnServiceConfig.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnServiceConfig.Location = New System.Drawing.Point(5, 581)
        Me.btnServiceConfig.Name = "btnServiceConfig"
        Me.btnServiceConfig.Size = New System.Drawing.Size(149, 23)
        Me.btnServiceConfig.TabIndex = 60
        Me.btnServiceConfig.Text = "Service Configuration"
        Me.btnServiceConfig.UseVisualStyleBackColor = True
        '
        'groupBox6
        '
        Me.groupBox6.Controls.Add(Me.btnXdsTemplateBrowse)
        Me.groupBox6.Controls.Add(Me.txtXdsTemplate)
        Me.groupBox6.Controls.Add(Me.Label12)
        Me.groupBox6.Controls.Add(Me.optIheXca)
        Me.groupBox6.Controls.Add(Me.optIheMpq)
        Me.groupBox6.Controls.Add(Me.optIheXds)
        Me.groupBox6.Controls.Add(Me.txtPatientId)
        Me.groupBox6.Controls.Add(Me.Label3)
        Me.groupBox6.Controls.Add(Me.chkEnableIhe)
        Me.groupBox6.Location = New System.Drawing.Point(3, 50)
        Me.groupBox6.Name = "groupBox6"
        Me.groupBox6.Size = New System.Drawing.Size(376, 95)
        Me.groupBox6.TabIndex = 18
        Me.groupBox6.TabStop = False
        Me.groupBox6.Text = "IHE Settings"
        '
        'btnXdsTemplateBrowse
        '
        Me.btnXdsTemplateBrowse.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnXdsTemplateBrowse.Location = New System.Drawing.Point(347, 66)
        Me.btnXdsTemplateBrowse.Name = "btnXdsTemplateBrowse"
        Me.btnXdsTemplateBrowse.Size = New System.Drawing.Size(23, 23)
        Me.btnXdsTemplateBrowse.TabIndex = 30
        Me.btnXdsTemplateBrowse.Text = "..."
        Me.btnXdsTemplateBrowse.UseVisualStyleBackColor = True
        '
        'txtXdsTemplate
        '
        Me.txtXdsTemplate.Location = New System.Drawing.Point(103, 69)
        Me.txtXdsTemplate.Name = "txtXdsTemplate"
        Me.txtXdsTemplate.Size = New System.Drawing.Size(238, 20)
        Me.txtXdsTemplate.TabIndex = 29
        '
        'Label12
        '
        Me.Label12.AutoSize = True
        Me.Label12.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Label12.Location = New System.Drawing.Point(13, 72)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(73, 13)
        Me.Label12.TabIndex = 28
        Me.Label12.Text = "XD* Template"
        '
        'optIheXca
        '
        Me.optIheXca.AutoSize = True
        Me.optIheXca.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.optIheXca.Location = New System.Drawing.Point(237, 19)
        Me.optIheXca.Name = "optIheXca"
        Me.optIheXca.Size = New System.Drawing.Size(52, 18)
        Me.optIheXca.TabIndex = 27
        Me.optIheXca.TabStop = True
        Me.optIheXca.Text = "XCA"
        Me.optIheXca.UseVisualStyleBackColor = True
        '
        'optIheMpq
        '
        Me.optIheMpq.AutoSize = True
        Me.optIheMpq.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.optIheMpq.Location = New System.Drawing.Point(162, 19)
        Me.optIheMpq.Name = "optIheMpq"
        Me.optIheMpq.Size = New System.Drawing.Size(55, 18)
        Me.optIheMpq.TabIndex = 26
        Me.optIheMpq.TabStop = True
        Me.optIheMpq.Text = "MPQ"
        Me.optIheMpq.UseVisualStyleBackColor = True
        '
        'optIheXds
        '
        Me.optIheXds.AutoSize = True
        Me.optIheXds.Checked = True
        Me.optIheXds.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.optIheXds.Location = New System.Drawing.Point(103, 19)
        Me.optIheXds.Name = "optIheXds"
        Me.optIheXds.Size = New System.Drawing.Size(50, 18)
        Me.optIheXds.TabIndex = 25
        Me.optIheXds.TabStop = True
        Me.optIheXds.Text = "XD*"
        Me.optIheXds.UseVisualStyleBackColor = True
        '
        'txtPatientId
        '
        Me.txtPatientId.Location = New System.Drawing.Point(103, 45)
        Me.txtPatientId.Name = "txtPatientId"
        Me.txtPatientId.Size = New System.Drawing.Size(238, 20)
        Me.txtPatientId.TabIndex = 24
        Me.txtPatientId.Text = "*"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Label3.Location = New System.Drawing.Point(13, 48)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(54, 13)
        Me.Label3.TabIndex = 23
        Me.Label3.Text = "Patient ID"
        '
        'chkEnableIhe
        '
        Me.chkEnableIhe.AutoSize = True
        Me.chkEnableIhe.Location = New System.Drawing.Point(16, 20)
        Me.chkEnableIhe.Name = "chkEnableIhe"
        Me.chkEnableIhe.Size = New System.Drawing.Size(80, 17)
        Me.chkEnableIhe.TabIndex = 20
        Me.chkEnableIhe.Text = "Enable IHE"
        Me.chkEnableIhe.UseVisualStyleBackColor = True
        '
        'gbPowerUser
        '
        Me.gbPowerUser.Controls.Add(Me.cboRemPullFldr)
        Me.gbPowerUser.Controls.Add(Me.cboRemPushFldr)
        Me.gbPowerUser.Controls.Add(Me.label11)
        Me.gbPowerUser.Controls.Add(Me.label10)
        Me.gbPowerUser.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.gbPowerUser.Location = New System.Drawing.Point(3, 510)
        Me.gbPowerUser.Name = "gbPowerUser"
        Me.gbPowerUser.Size = New System.Drawing.Size(376, 68)
        Me.gbPowerUser.TabIndex = 47
        Me.gbPowerUser.TabStop = False
        Me.gbPowerUser.Text = "Power User Settings"
        '
        'cboRemPullFldr
        '
        Me.cboRemPullFldr.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboRemPullFldr.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.cboRemPullFldr.FormattingEnabled = True
        Me.cboRemPullFldr.Location = New System.Drawing.Point(136, 40)
        Me.cboRemPullFldr.Name = "cboRemPullFldr"
        Me.cboRemPullFldr.Size = New System.Drawing.Size(234, 21)
        Me.cboRemPullFldr.TabIndex = 49
        '
        'cboRemPushFldr
        '
        Me.cboRemPushFldr.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboRemPushFldr.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.cboRemPushFldr.FormattingEnabled = True
        Me.cboRemPushFldr.Location = New System.Drawing.Point(136, 13)
        Me.cboRemPushFldr.Name = "cboRemPushFldr"
        Me.cboRemPushFldr.Size = New System.Drawing.Size(234, 21)
        Me.cboRemPushFldr.TabIndex = 48
        '
        'label11
        '
        Me.label11.AutoSize = True
        Me.label11.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.label11.Location = New System.Drawing.Point(14, 43)
        Me.label11.Name = "label11"
        Me.label11.Size = New System.Drawing.Size(109, 13)
        Me.label11.TabIndex = 12
        Me.label11.Text = "Remote Pull Directory"
        '
        'label10
        '
        Me.label10.AutoSize = True
        Me.label10.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.label10.Location = New System.Drawing.Point(14, 16)
        Me.label10.Name = "label10"
        Me.label10.Size = New System.Drawing.Size(116, 13)
        Me.label10.TabIndex = 11
        Me.label10.Text = "Remote Push Directory"
        '
        'btnPowerUser
        '
        Me.btnPowerUser.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnPowerUser.Location = New System.Drawing.Point(3, 485)
        Me.btnPowerUser.Name = "btnPowerUser"
        Me.btnPowerUser.Size = New System.Drawing.Size(152, 23)
        Me.btnPowerUser.TabIndex = 46
        Me.btnPowerUser.Text = "Activate Power User Settings"
        Me.btnPowerUser.UseVisualStyleBackColor = True
        '
        'groupBox4
        '
        Me.groupBox4.Controls.Add(Me.btnTestExpression)
        Me.groupBox4.Controls.Add(Me.btnRegexHelp2)
        Me.groupBox4.Controls.Add(Me.btnRegexHelp1)
        Me.groupBox4.Controls.Add(Me.txtPushFileExpr)
        Me.groupBox4.Controls.Add(Me.label9)
        Me.groupBox4.Controls.Add(Me.txtPushMatchPattern)
        Me.groupBox4.Controls.Add(Me.label8)
        Me.groupBox4.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.groupBox4.Location = New System.Drawing.Point(3, 382)
        Me.groupBox4.Name = "groupBox4"
        Me.groupBox4.Size = New System.Drawing.Size(376, 100)
        Me.groupBox4.TabIndex = 36
        Me.groupBox4.TabStop = False
        Me.groupBox4.Text = "File Rename with Regular Expressions"
        '
        'btnTestExpression
        '
        Me.btnTestExpression.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnTestExpression.Location = New System.Drawing.Point(258, 71)
        Me.btnTestExpression.Name = "btnTestExpression"
        Me.btnTestExpression.Size = New System.Drawing.Size(112, 23)
        Me.btnTestExpression.TabIndex = 41
        Me.btnTestExpression.Text = "Test Expression"
        Me.btnTestExpression.UseVisualStyleBackColor = True
        '
        'btnRegexHelp2
        '
        Me.btnRegexHelp2.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnRegexHelp2.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnRegexHelp2.Location = New System.Drawing.Point(347, 42)
        Me.btnRegexHelp2.Name = "btnRegexHelp2"
        Me.btnRegexHelp2.Size = New System.Drawing.Size(23, 23)
        Me.btnRegexHelp2.TabIndex = 40
        Me.btnRegexHelp2.TabStop = False
        Me.btnRegexHelp2.Text = "?"
        Me.btnRegexHelp2.UseVisualStyleBackColor = True
        '
        'btnRegexHelp1
        '
        Me.btnRegexHelp1.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnRegexHelp1.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnRegexHelp1.Location = New System.Drawing.Point(347, 17)
        Me.btnRegexHelp1.Name = "btnRegexHelp1"
        Me.btnRegexHelp1.Size = New System.Drawing.Size(23, 23)
        Me.btnRegexHelp1.TabIndex = 38
        Me.btnRegexHelp1.TabStop = False
        Me.btnRegexHelp1.Text = "?"
        Me.btnRegexHelp1.UseVisualStyleBackColor = True
        '
        'txtPushFileExpr
        '
        Me.txtPushFileExpr.Location = New System.Drawing.Point(136, 45)
        Me.txtPushFileExpr.Name = "txtPushFileExpr"
        Me.txtPushFileExpr.Size = New System.Drawing.Size(209, 20)
        Me.txtPushFileExpr.TabIndex = 39
        Me.txtPushFileExpr.Tag = "PUSH_FILE_EXPR"
        Me.txtPushFileExpr.Text = "$1$2$3"
        '
        'label9
        '
        Me.label9.AutoSize = True
        Me.label9.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.label9.Location = New System.Drawing.Point(13, 48)
        Me.label9.Name = "label9"
        Me.label9.Size = New System.Drawing.Size(93, 13)
        Me.label9.TabIndex = 10
        Me.label9.Text = "Rename File Expr."
        '
        'txtPushMatchPattern
        '
        Me.txtPushMatchPattern.Location = New System.Drawing.Point(136, 20)
        Me.txtPushMatchPattern.Name = "txtPushMatchPattern"
        Me.txtPushMatchPattern.Size = New System.Drawing.Size(208, 20)
        Me.txtPushMatchPattern.TabIndex = 37
        Me.txtPushMatchPattern.Tag = "PUSH_MATCH_EXPR"
        Me.txtPushMatchPattern.Text = "^([\w-]+)(\.)(\w+)"
        '
        'label8
        '
        Me.label8.AutoSize = True
        Me.label8.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.label8.Location = New System.Drawing.Point(13, 23)
        Me.label8.Name = "label8"
        Me.label8.Size = New System.Drawing.Size(83, 13)
        Me.label8.TabIndex = 8
        Me.label8.Text = "Match File Expr."
        '
        'groupBox3
        '
        Me.groupBox3.Controls.Add(Me.txtFileExt)
        Me.groupBox3.Controls.Add(Me.label7)
        Me.groupBox3.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.groupBox3.Location = New System.Drawing.Point(3, 334)
        Me.groupBox3.Name = "groupBox3"
        Me.groupBox3.Size = New System.Drawing.Size(376, 45)
        Me.groupBox3.TabIndex = 31
        Me.groupBox3.TabStop = False
        Me.groupBox3.Text = "File List Queries"
        '
        'txtFileExt
        '
        Me.txtFileExt.Location = New System.Drawing.Point(136, 16)
        Me.txtFileExt.Name = "txtFileExt"
        Me.txtFileExt.Size = New System.Drawing.Size(234, 20)
        Me.txtFileExt.TabIndex = 32
        Me.txtFileExt.Text = "*.obx"
        '
        'label7
        '
        Me.label7.AutoSize = True
        Me.label7.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.label7.Location = New System.Drawing.Point(13, 19)
        Me.label7.Name = "label7"
        Me.label7.Size = New System.Drawing.Size(44, 13)
        Me.label7.TabIndex = 6
        Me.label7.Text = "File Ext."
        '
        'groupBox2
        '
        Me.groupBox2.Controls.Add(Me.cboEncryptionLevel)
        Me.groupBox2.Controls.Add(Me.Label14)
        Me.groupBox2.Controls.Add(Me.optDecryptFile)
        Me.groupBox2.Controls.Add(Me.optEncryptFile)
        Me.groupBox2.Controls.Add(Me.optEncryptNone)
        Me.groupBox2.Controls.Add(Me.Label13)
        Me.groupBox2.Controls.Add(Me.chkDecompressAfterPull)
        Me.groupBox2.Controls.Add(Me.chkCompressBeforePush)
        Me.groupBox2.Controls.Add(Me.label6)
        Me.groupBox2.Controls.Add(Me.label5)
        Me.groupBox2.Controls.Add(Me.cboArchiveMode)
        Me.groupBox2.Controls.Add(Me.label4)
        Me.groupBox2.Controls.Add(Me.txtRemoteFileName)
        Me.groupBox2.Controls.Add(Me.lblPullFile)
        Me.groupBox2.Controls.Add(Me.txtLocalReceiveDir)
        Me.groupBox2.Controls.Add(Me.label2)
        Me.groupBox2.Controls.Add(Me.txtSendFilePath)
        Me.groupBox2.Controls.Add(Me.label1)
        Me.groupBox2.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.groupBox2.Location = New System.Drawing.Point(3, 145)
        Me.groupBox2.Name = "groupBox2"
        Me.groupBox2.Size = New System.Drawing.Size(376, 186)
        Me.groupBox2.TabIndex = 21
        Me.groupBox2.TabStop = False
        Me.groupBox2.Text = "Transfer"
        '
        'cboEncryptionLevel
        '
        Me.cboEncryptionLevel.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboEncryptionLevel.Enabled = False
        Me.cboEncryptionLevel.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.cboEncryptionLevel.ForeColor = System.Drawing.SystemColors.WindowText
        Me.cboEncryptionLevel.FormattingEnabled = True
        Me.cboEncryptionLevel.Items.AddRange(New Object() {"3DES", "AES"})
        Me.cboEncryptionLevel.Location = New System.Drawing.Point(136, 157)
        Me.cboEncryptionLevel.Name = "cboEncryptionLevel"
        Me.cboEncryptionLevel.Size = New System.Drawing.Size(234, 21)
        Me.cboEncryptionLevel.TabIndex = 33
        Me.cboEncryptionLevel.Tag = "ENCRYPTION_LEVEL"
        '
        'Label14
        '
        Me.Label14.AutoSize = True
        Me.Label14.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Label14.Location = New System.Drawing.Point(13, 160)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(86, 13)
        Me.Label14.TabIndex = 32
        Me.Label14.Text = "Encryption Level"
        '
        'optDecryptFile
        '
        Me.optDecryptFile.AutoSize = True
        Me.optDecryptFile.Location = New System.Drawing.Point(308, 136)
        Me.optDecryptFile.Name = "optDecryptFile"
        Me.optDecryptFile.Size = New System.Drawing.Size(62, 17)
        Me.optDecryptFile.TabIndex = 31
        Me.optDecryptFile.Text = "Decrypt"
        Me.optDecryptFile.UseVisualStyleBackColor = True
        '
        'optEncryptFile
        '
        Me.optEncryptFile.AutoSize = True
        Me.optEncryptFile.Location = New System.Drawing.Point(209, 136)
        Me.optEncryptFile.Name = "optEncryptFile"
        Me.optEncryptFile.Size = New System.Drawing.Size(61, 17)
        Me.optEncryptFile.TabIndex = 30
        Me.optEncryptFile.Text = "Encrypt"
        Me.optEncryptFile.UseVisualStyleBackColor = True
        '
        'optEncryptNone
        '
        Me.optEncryptNone.AutoSize = True
        Me.optEncryptNone.Checked = True
        Me.optEncryptNone.Location = New System.Drawing.Point(136, 136)
        Me.optEncryptNone.Name = "optEncryptNone"
        Me.optEncryptNone.Size = New System.Drawing.Size(51, 17)
        Me.optEncryptNone.TabIndex = 29
        Me.optEncryptNone.TabStop = True
        Me.optEncryptNone.Text = "None"
        Me.optEncryptNone.UseVisualStyleBackColor = True
        '
        'Label13
        '
        Me.Label13.AutoSize = True
        Me.Label13.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Label13.Location = New System.Drawing.Point(13, 138)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(85, 13)
        Me.Label13.TabIndex = 28
        Me.Label13.Text = "Encrypt/Decrypt"
        '
        'chkDecompressAfterPull
        '
        Me.chkDecompressAfterPull.AutoSize = True
        Me.chkDecompressAfterPull.Location = New System.Drawing.Point(355, 116)
        Me.chkDecompressAfterPull.Name = "chkDecompressAfterPull"
        Me.chkDecompressAfterPull.Size = New System.Drawing.Size(15, 14)
        Me.chkDecompressAfterPull.TabIndex = 27
        Me.chkDecompressAfterPull.UseVisualStyleBackColor = True
        '
        'chkCompressBeforePush
        '
        Me.chkCompressBeforePush.AutoSize = True
        Me.chkCompressBeforePush.Location = New System.Drawing.Point(136, 116)
        Me.chkCompressBeforePush.Name = "chkCompressBeforePush"
        Me.chkCompressBeforePush.Size = New System.Drawing.Size(15, 14)
        Me.chkCompressBeforePush.TabIndex = 26
        Me.chkCompressBeforePush.UseVisualStyleBackColor = True
        '
        'label6
        '
        Me.label6.AutoSize = True
        Me.label6.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.label6.Location = New System.Drawing.Point(234, 116)
        Me.label6.Name = "label6"
        Me.label6.Size = New System.Drawing.Size(111, 13)
        Me.label6.TabIndex = 9
        Me.label6.Text = "Decompress After Pull"
        '
        'label5
        '
        Me.label5.AutoSize = True
        Me.label5.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.label5.Location = New System.Drawing.Point(13, 116)
        Me.label5.Name = "label5"
        Me.label5.Size = New System.Drawing.Size(114, 13)
        Me.label5.TabIndex = 8
        Me.label5.Text = "Compress Before Push"
        '
        'cboArchiveMode
        '
        Me.cboArchiveMode.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboArchiveMode.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.cboArchiveMode.FormattingEnabled = True
        Me.cboArchiveMode.Items.AddRange(New Object() {"Archive Files to Subdirectory", "Archive Files to Archive root.", "No Archive (Delete files after Push)", "Compress Archive files to file YYYYMMDD.Zip", "Zip to subdirectory based on threshold", "No Archive (Do not Delete files after Push)"})
        Me.cboArchiveMode.Location = New System.Drawing.Point(136, 89)
        Me.cboArchiveMode.Name = "cboArchiveMode"
        Me.cboArchiveMode.Size = New System.Drawing.Size(234, 21)
        Me.cboArchiveMode.TabIndex = 25
        Me.cboArchiveMode.Tag = "ARCHIVE_MODE"
        '
        'label4
        '
        Me.label4.AutoSize = True
        Me.label4.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.label4.Location = New System.Drawing.Point(13, 92)
        Me.label4.Name = "label4"
        Me.label4.Size = New System.Drawing.Size(102, 13)
        Me.label4.TabIndex = 6
        Me.label4.Text = "Local Archive Mode"
        '
        'txtRemoteFileName
        '
        Me.txtRemoteFileName.Location = New System.Drawing.Point(136, 65)
        Me.txtRemoteFileName.Name = "txtRemoteFileName"
        Me.txtRemoteFileName.Size = New System.Drawing.Size(234, 20)
        Me.txtRemoteFileName.TabIndex = 24
        Me.txtRemoteFileName.Text = "TestFile.obx"
        '
        'lblPullFile
        '
        Me.lblPullFile.AutoSize = True
        Me.lblPullFile.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.lblPullFile.Location = New System.Drawing.Point(13, 68)
        Me.lblPullFile.Name = "lblPullFile"
        Me.lblPullFile.Size = New System.Drawing.Size(94, 13)
        Me.lblPullFile.TabIndex = 4
        Me.lblPullFile.Text = "Remote File Name"
        '
        'txtLocalReceiveDir
        '
        Me.txtLocalReceiveDir.Location = New System.Drawing.Point(136, 41)
        Me.txtLocalReceiveDir.Name = "txtLocalReceiveDir"
        Me.txtLocalReceiveDir.Size = New System.Drawing.Size(234, 20)
        Me.txtLocalReceiveDir.TabIndex = 23
        Me.txtLocalReceiveDir.Text = "D:\Trans\ReceiveDir"
        '
        'label2
        '
        Me.label2.AutoSize = True
        Me.label2.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.label2.Location = New System.Drawing.Point(13, 44)
        Me.label2.Name = "label2"
        Me.label2.Size = New System.Drawing.Size(121, 13)
        Me.label2.TabIndex = 2
        Me.label2.Text = "Local Receive Directory"
        '
        'txtSendFilePath
        '
        Me.txtSendFilePath.Location = New System.Drawing.Point(136, 17)
        Me.txtSendFilePath.Name = "txtSendFilePath"
        Me.txtSendFilePath.Size = New System.Drawing.Size(234, 20)
        Me.txtSendFilePath.TabIndex = 22
        Me.txtSendFilePath.Text = "D:\Trans\SendDir\TestFile.obx"
        '
        'label1
        '
        Me.label1.AutoSize = True
        Me.label1.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.label1.Location = New System.Drawing.Point(13, 20)
        Me.label1.Name = "label1"
        Me.label1.Size = New System.Drawing.Size(76, 13)
        Me.label1.TabIndex = 0
        Me.label1.Text = "Send File Path"
        '
        'lblCopyright
        '
        Me.lblCopyright.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblCopyright.ForeColor = System.Drawing.Color.RoyalBlue
        Me.lblCopyright.Location = New System.Drawing.Point(413, 633)
        Me.lblCopyright.Name = "lblCopyright"
        Me.lblCopyright.Size = New System.Drawing.Size(300, 13)
        Me.lblCopyright.TabIndex = 34
        Me.lblCopyright.Text = "Copyright © 2017 Atlas Development Corporation"
        '
        'lblETC
        '
        Me.lblETC.Location = New System.Drawing.Point(529, 589)
        Me.lblETC.Name = "lblETC"
        Me.lblETC.Size = New System.Drawing.Size(184, 13)
        Me.lblETC.TabIndex = 33
        Me.lblETC.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'label19
        '
        Me.label19.Location = New System.Drawing.Point(382, 589)
        Me.label19.Name = "label19"
        Me.label19.Size = New System.Drawing.Size(136, 13)
        Me.label19.TabIndex = 32
        Me.label19.Text = "Estimated Time :"
        '
        'lblTransferSpeed
        '
        Me.lblTransferSpeed.Location = New System.Drawing.Point(529, 565)
        Me.lblTransferSpeed.Name = "lblTransferSpeed"
        Me.lblTransferSpeed.Size = New System.Drawing.Size(184, 13)
        Me.lblTransferSpeed.TabIndex = 31
        Me.lblTransferSpeed.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'label17
        '
        Me.label17.Location = New System.Drawing.Point(382, 565)
        Me.label17.Name = "label17"
        Me.label17.Size = New System.Drawing.Size(136, 13)
        Me.label17.TabIndex = 30
        Me.label17.Text = "Transfer Speed :"
        '
        'lblTransferStatusBytes
        '
        Me.lblTransferStatusBytes.Location = New System.Drawing.Point(529, 541)
        Me.lblTransferStatusBytes.Name = "lblTransferStatusBytes"
        Me.lblTransferStatusBytes.Size = New System.Drawing.Size(184, 13)
        Me.lblTransferStatusBytes.TabIndex = 29
        Me.lblTransferStatusBytes.Text = "9999999999 of 999999999999"
        Me.lblTransferStatusBytes.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblFileSize
        '
        Me.lblFileSize.Location = New System.Drawing.Point(382, 541)
        Me.lblFileSize.Name = "lblFileSize"
        Me.lblFileSize.Size = New System.Drawing.Size(136, 13)
        Me.lblFileSize.TabIndex = 28
        Me.lblFileSize.Text = "Transfer Status (in bytes):"
        '
        'pgBar
        '
        Me.pgBar.Location = New System.Drawing.Point(385, 511)
        Me.pgBar.Name = "pgBar"
        Me.pgBar.Size = New System.Drawing.Size(328, 23)
        Me.pgBar.TabIndex = 27
        '
        'groupBox7
        '
        Me.groupBox7.Controls.Add(Me.txtChunkSize)
        Me.groupBox7.Controls.Add(Me.label24)
        Me.groupBox7.Controls.Add(Me.txtUserPWD)
        Me.groupBox7.Controls.Add(Me.label23)
        Me.groupBox7.Controls.Add(Me.txtUserID)
        Me.groupBox7.Controls.Add(Me.label22)
        Me.groupBox7.Controls.Add(Me.txtURL)
        Me.groupBox7.Controls.Add(Me.label21)
        Me.groupBox7.Location = New System.Drawing.Point(385, 4)
        Me.groupBox7.Name = "groupBox7"
        Me.groupBox7.Size = New System.Drawing.Size(328, 123)
        Me.groupBox7.TabIndex = 11
        Me.groupBox7.TabStop = False
        Me.groupBox7.Text = "Common Parameters"
        '
        'txtChunkSize
        '
        Me.txtChunkSize.Location = New System.Drawing.Point(92, 97)
        Me.txtChunkSize.MaxLength = 6
        Me.txtChunkSize.Name = "txtChunkSize"
        Me.txtChunkSize.Size = New System.Drawing.Size(231, 20)
        Me.txtChunkSize.TabIndex = 15
        Me.txtChunkSize.Text = "100000"
        '
        'label24
        '
        Me.label24.AutoSize = True
        Me.label24.Location = New System.Drawing.Point(12, 101)
        Me.label24.Name = "label24"
        Me.label24.Size = New System.Drawing.Size(61, 13)
        Me.label24.TabIndex = 6
        Me.label24.Text = "Chunk Size"
        '
        'txtUserPWD
        '
        Me.txtUserPWD.Location = New System.Drawing.Point(92, 71)
        Me.txtUserPWD.Name = "txtUserPWD"
        Me.txtUserPWD.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.txtUserPWD.Size = New System.Drawing.Size(231, 20)
        Me.txtUserPWD.TabIndex = 14
        '
        'label23
        '
        Me.label23.AutoSize = True
        Me.label23.Location = New System.Drawing.Point(12, 75)
        Me.label23.Name = "label23"
        Me.label23.Size = New System.Drawing.Size(78, 13)
        Me.label23.TabIndex = 4
        Me.label23.Text = "User Password"
        '
        'txtUserID
        '
        Me.txtUserID.Location = New System.Drawing.Point(92, 45)
        Me.txtUserID.Name = "txtUserID"
        Me.txtUserID.Size = New System.Drawing.Size(231, 20)
        Me.txtUserID.TabIndex = 13
        '
        'label22
        '
        Me.label22.AutoSize = True
        Me.label22.Location = New System.Drawing.Point(12, 49)
        Me.label22.Name = "label22"
        Me.label22.Size = New System.Drawing.Size(43, 13)
        Me.label22.TabIndex = 2
        Me.label22.Text = "User ID"
        '
        'txtURL
        '
        Me.txtURL.Location = New System.Drawing.Point(92, 19)
        Me.txtURL.Name = "txtURL"
        Me.txtURL.Size = New System.Drawing.Size(231, 20)
        Me.txtURL.TabIndex = 12
        Me.txtURL.Text = "http://[Server Name]/atlasconnect/filetransfer.asmx"
        '
        'label21
        '
        Me.label21.AutoSize = True
        Me.label21.Location = New System.Drawing.Point(12, 23)
        Me.label21.Name = "label21"
        Me.label21.Size = New System.Drawing.Size(29, 13)
        Me.label21.TabIndex = 0
        Me.label21.Text = "URL"
        '
        'txtResults
        '
        Me.txtResults.BackColor = System.Drawing.Color.White
        Me.txtResults.Location = New System.Drawing.Point(385, 133)
        Me.txtResults.Name = "txtResults"
        Me.txtResults.ReadOnly = True
        Me.txtResults.ScrollBars = System.Windows.Forms.RichTextBoxScrollBars.ForcedVertical
        Me.txtResults.Size = New System.Drawing.Size(328, 368)
        Me.txtResults.TabIndex = 60
        Me.txtResults.Text = ""
        '
        'ManualTest
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(716, 654)
        Me.Controls.Add(Me.txtResults)
        Me.Controls.Add(Me.lblCopyright)
        Me.Controls.Add(Me.lblETC)
        Me.Controls.Add(Me.label19)
        Me.Controls.Add(Me.lblTransferSpeed)
        Me.Controls.Add(Me.label17)
        Me.Controls.Add(Me.lblTransferStatusBytes)
        Me.Controls.Add(Me.lblFileSize)
        Me.Controls.Add(Me.pgBar)
        Me.Controls.Add(Me.groupBox7)
        Me.Controls.Add(Me.lblVersion)
        Me.Controls.Add(Me.txtInstallID)
        Me.Controls.Add(Me.lblInstallID)
        Me.Controls.Add(Me.btnTest)
        Me.Controls.Add(Me.btnProxySettings)
        Me.Controls.Add(Me.btnServiceConfig)
        Me.Controls.Add(Me.groupBox6)
        Me.Controls.Add(Me.gbPowerUser)
        Me.Controls.Add(Me.btnPowerUser)
        Me.Controls.Add(Me.groupBox4)
        Me.Controls.Add(Me.groupBox3)
        Me.Controls.Add(Me.groupBox2)
        Me.Controls.Add(Me.groupBox1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "ManualTest"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Manual Test"
        Me.groupBox1.ResumeLayout(False)
        Me.groupBox1.PerformLayout()
        Me.groupBox6.ResumeLayout(False)
        Me.groupBox6.PerformLayout()
        Me.gbPowerUser.ResumeLayout(False)
        Me.gbPowerUser.PerformLayout()
        Me.groupBox4.ResumeLayout(False)
        Me.groupBox4.PerformLayout()
        Me.groupBox3.ResumeLayout(False)
        Me.groupBox3.PerformLayout()
        Me.groupBox2.ResumeLayout(False)
        Me.groupBox2.PerformLayout()
        Me.groupBox7.ResumeLayout(False)
        Me.groupBox7.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Private WithEvents groupBox1 As System.Windows.Forms.GroupBox
    Private WithEvents optFileList As System.Windows.Forms.RadioButton
    Private WithEvents optPullMask As System.Windows.Forms.RadioButton
    Private WithEvents optPull As System.Windows.Forms.RadioButton
    Private WithEvents optPush As System.Windows.Forms.RadioButton
    Private WithEvents lblVersion As System.Windows.Forms.Label
    Private WithEvents txtInstallID As System.Windows.Forms.TextBox
    Private WithEvents lblInstallID As System.Windows.Forms.Label
    Private WithEvents btnTest As System.Windows.Forms.Button
    Private WithEvents btnProxySettings As System.Windows.Forms.Button
    Private WithEvents btnServiceConfig As System.Windows.Forms.Button
    Private WithEvents groupBox6 As System.Windows.Forms.GroupBox
    Private WithEvents chkEnableIhe As System.Windows.Forms.CheckBox
    Private WithEvents gbPowerUser As System.Windows.Forms.GroupBox
    Private WithEvents cboRemPullFldr As System.Windows.Forms.ComboBox
    Private WithEvents cboRemPushFldr As System.Windows.Forms.ComboBox
    Private WithEvents label11 As System.Windows.Forms.Label
    Private WithEvents label10 As System.Windows.Forms.Label
    Private WithEvents btnPowerUser As System.Windows.Forms.Button
    Private WithEvents groupBox4 As System.Windows.Forms.GroupBox
    Private WithEvents btnTestExpression As System.Windows.Forms.Button
    Private WithEvents btnRegexHelp2 As System.Windows.Forms.Button
    Private WithEvents btnRegexHelp1 As System.Windows.Forms.Button
    Private WithEvents txtPushFileExpr As System.Windows.Forms.TextBox
    Private WithEvents label9 As System.Windows.Forms.Label
    Private WithEvents txtPushMatchPattern As System.Windows.Forms.TextBox
    Private WithEvents label8 As System.Windows.Forms.Label
    Private WithEvents groupBox3 As System.Windows.Forms.GroupBox
    Private WithEvents txtFileExt As System.Windows.Forms.TextBox
    Private WithEvents label7 As System.Windows.Forms.Label
    Private WithEvents groupBox2 As System.Windows.Forms.GroupBox
    Private WithEvents chkDecompressAfterPull As System.Windows.Forms.CheckBox
    Private WithEvents chkCompressBeforePush As System.Windows.Forms.CheckBox
    Private WithEvents label6 As System.Windows.Forms.Label
    Private WithEvents label5 As System.Windows.Forms.Label
    Private WithEvents cboArchiveMode As System.Windows.Forms.ComboBox
    Private WithEvents label4 As System.Windows.Forms.Label
    Private WithEvents txtRemoteFileName As System.Windows.Forms.TextBox
    Private WithEvents lblPullFile As System.Windows.Forms.Label
    Private WithEvents txtLocalReceiveDir As System.Windows.Forms.TextBox
    Private WithEvents label2 As System.Windows.Forms.Label
    Private WithEvents txtSendFilePath As System.Windows.Forms.TextBox
    Private WithEvents label1 As System.Windows.Forms.Label
    Private WithEvents lblCopyright As System.Windows.Forms.Label
    Private WithEvents lblETC As System.Windows.Forms.Label
    Private WithEvents label19 As System.Windows.Forms.Label
    Private WithEvents lblTransferSpeed As System.Windows.Forms.Label
    Private WithEvents label17 As System.Windows.Forms.Label
    Private WithEvents lblTransferStatusBytes As System.Windows.Forms.Label
    Private WithEvents lblFileSize As System.Windows.Forms.Label
    Private WithEvents pgBar As System.Windows.Forms.ProgressBar
    Private WithEvents groupBox7 As System.Windows.Forms.GroupBox
    Private WithEvents txtChunkSize As System.Windows.Forms.TextBox
    Private WithEvents label24 As System.Windows.Forms.Label
    Private WithEvents txtUserPWD As System.Windows.Forms.TextBox
    Private WithEvents label23 As System.Windows.Forms.Label
    Private WithEvents txtUserID As System.Windows.Forms.TextBox
    Private WithEvents label22 As System.Windows.Forms.Label
    Private WithEvents txtURL As System.Windows.Forms.TextBox
    Private WithEvents label21 As System.Windows.Forms.Label
    Friend WithEvents txtResults As System.Windows.Forms.RichTextBox
    Private WithEvents optIheXca As System.Windows.Forms.RadioButton
    Private WithEvents optIheMpq As System.Windows.Forms.RadioButton
    Private WithEvents optIheXds As System.Windows.Forms.RadioButton
    Private WithEvents txtPatientId As System.Windows.Forms.TextBox
    Private WithEvents Label3 As System.Windows.Forms.Label
    Private WithEvents txtXdsTemplate As System.Windows.Forms.TextBox
    Private WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents btnXdsTemplateBrowse As System.Windows.Forms.Button
    Friend WithEvents OpenFileDialog1 As System.Windows.Forms.OpenFileDialog
    Friend WithEvents optDecryptFile As System.Windows.Forms.RadioButton
    Friend WithEvents optEncryptFile As System.Windows.Forms.RadioButton
    Friend WithEvents optEncryptNone As System.Windows.Forms.RadioButton
    Private WithEvents Label13 As System.Windows.Forms.Label
    Private WithEvents cboEncryptionLevel As System.Windows.Forms.ComboBox
    Private WithEvents Label14 As System.Windows.Forms.Label

End Class

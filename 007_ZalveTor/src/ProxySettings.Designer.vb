<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ProxySettings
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
            Me.gbxUseSystemDefault = New System.Windows.Forms.GroupBox()
            Me.lblComment = New System.Windows.Forms.Label()
            Me.txtProxyPassword = New System.Windows.Forms.TextBox()
            Me.txtProxyUsername = New System.Windows.Forms.TextBox()
            Me.Label4 = New System.Windows.Forms.Label()
            Me.Label3 = New System.Windows.Forms.Label()
            Me.txtPort = New System.Windows.Forms.TextBox()
            Me.Label2 = New System.Windows.Forms.Label()
            Me.txtProxyAddress = New System.Windows.Forms.TextBox()
            Me.Label1 = New System.Windows.Forms.Label()
            Me.rdManualProxy = New System.Windows.Forms.RadioButton()
            Me.rdSystemDef = New System.Windows.Forms.RadioButton()
            Me.rdAutoDetect = New System.Windows.Forms.RadioButton()
            Me.btnProxyOk = New System.Windows.Forms.Button()
            Me.btnProxyCancel = New System.Windows.Forms.Button()
            Me.gbxUseSystemDefault.SuspendLayout()
            Me.SuspendLayout()
            '
            'gbxUseSystemDefault
            '
            Me.gbxUseSystemDefault.Controls.Add(Me.lblComment)
            Me.gbxUseSystemDefault.Controls.Add(Me.txtProxyPassword)
            Me.gbxUseSystemDefault.Controls.Add(Me.txtProxyUsername)
            Me.gbxUseSystemDefault.Controls.Add(Me.Label4)
            Me.gbxUseSystemDefault.Controls.Add(Me.Label3)
            Me.gbxUseSystemDefault.Controls.Add(Me.txtPort)
            Me.gbxUseSystemDefault.Controls.Add(Me.Label2)
            Me.gbxUseSystemDefault.Controls.Add(Me.txtProxyAddress)
            Me.gbxUseSystemDefault.Controls.Add(Me.Label1)
            Me.gbxUseSystemDefault.Controls.Add(Me.rdManualProxy)
            Me.gbxUseSystemDefault.Controls.Add(Me.rdSystemDef)
            Me.gbxUseSystemDefault.Controls.Add(Me.rdAutoDetect)
            Me.gbxUseSystemDefault.Location = New System.Drawing.Point(1, 2)
            Me.gbxUseSystemDefault.Name = "gbxUseSystemDefault"
            Me.gbxUseSystemDefault.Size = New System.Drawing.Size(309, 209)
            Me.gbxUseSystemDefault.TabIndex = 0
            Me.gbxUseSystemDefault.TabStop = False
            Me.gbxUseSystemDefault.Text = "Proxy Setting"
            '
            'lblComment
            '
            Me.lblComment.ForeColor = System.Drawing.Color.RoyalBlue
            Me.lblComment.Location = New System.Drawing.Point(67, 167)
            Me.lblComment.Name = "lblComment"
            Me.lblComment.Size = New System.Drawing.Size(233, 34)
            Me.lblComment.TabIndex = 11
            Me.lblComment.Text = "Leave user name and password empty if no authentication is needed."
            Me.lblComment.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
            '
            'txtProxyPassword
            '
            Me.txtProxyPassword.Location = New System.Drawing.Point(70, 142)
            Me.txtProxyPassword.Name = "txtProxyPassword"
            Me.txtProxyPassword.Size = New System.Drawing.Size(230, 20)
            Me.txtProxyPassword.TabIndex = 7
            '
            'txtProxyUsername
            '
            Me.txtProxyUsername.Location = New System.Drawing.Point(70, 118)
            Me.txtProxyUsername.Name = "txtProxyUsername"
            Me.txtProxyUsername.Size = New System.Drawing.Size(230, 20)
            Me.txtProxyUsername.TabIndex = 6
            '
            'Label4
            '
            Me.Label4.AutoSize = True
            Me.Label4.Location = New System.Drawing.Point(8, 145)
            Me.Label4.Name = "Label4"
            Me.Label4.Size = New System.Drawing.Size(53, 13)
            Me.Label4.TabIndex = 8
            Me.Label4.Text = "Password"
            '
            'Label3
            '
            Me.Label3.AutoSize = True
            Me.Label3.Location = New System.Drawing.Point(8, 121)
            Me.Label3.Name = "Label3"
            Me.Label3.Size = New System.Drawing.Size(58, 13)
            Me.Label3.TabIndex = 7
            Me.Label3.Text = "User name"
            '
            'txtPort
            '
            Me.txtPort.Location = New System.Drawing.Point(240, 93)
            Me.txtPort.Name = "txtPort"
            Me.txtPort.Size = New System.Drawing.Size(60, 20)
            Me.txtPort.TabIndex = 5
            '
            'Label2
            '
            Me.Label2.AutoSize = True
            Me.Label2.Location = New System.Drawing.Point(208, 96)
            Me.Label2.Name = "Label2"
            Me.Label2.Size = New System.Drawing.Size(26, 13)
            Me.Label2.TabIndex = 5
            Me.Label2.Text = "Port"
            '
            'txtProxyAddress
            '
            Me.txtProxyAddress.Location = New System.Drawing.Point(70, 93)
            Me.txtProxyAddress.Name = "txtProxyAddress"
            Me.txtProxyAddress.Size = New System.Drawing.Size(132, 20)
            Me.txtProxyAddress.TabIndex = 4
            '
            'Label1
            '
            Me.Label1.AutoSize = True
            Me.Label1.Location = New System.Drawing.Point(8, 96)
            Me.Label1.Name = "Label1"
            Me.Label1.Size = New System.Drawing.Size(45, 13)
            Me.Label1.TabIndex = 3
            Me.Label1.Text = "Address"
            '
            'rdManualProxy
            '
            Me.rdManualProxy.AutoSize = True
            Me.rdManualProxy.Location = New System.Drawing.Point(11, 65)
            Me.rdManualProxy.Name = "rdManualProxy"
            Me.rdManualProxy.Size = New System.Drawing.Size(115, 17)
            Me.rdManualProxy.TabIndex = 3
            Me.rdManualProxy.Text = "Use manual proxy :"
            Me.rdManualProxy.UseVisualStyleBackColor = True
            '
            'rdSystemDef
            '
            Me.rdSystemDef.AutoSize = True
            Me.rdSystemDef.Location = New System.Drawing.Point(11, 42)
            Me.rdSystemDef.Name = "rdSystemDef"
            Me.rdSystemDef.Size = New System.Drawing.Size(250, 17)
            Me.rdSystemDef.TabIndex = 2
            Me.rdSystemDef.Text = "Use web browser proxy settings (recommended)"
            Me.rdSystemDef.UseVisualStyleBackColor = True
            '
            'rdAutoDetect
            '
            Me.rdAutoDetect.AutoSize = True
            Me.rdAutoDetect.Location = New System.Drawing.Point(11, 19)
            Me.rdAutoDetect.Name = "rdAutoDetect"
            Me.rdAutoDetect.Size = New System.Drawing.Size(67, 17)
            Me.rdAutoDetect.TabIndex = 1
            Me.rdAutoDetect.Text = "No proxy"
            Me.rdAutoDetect.UseVisualStyleBackColor = True
            '
            'btnProxyOk
            '
            Me.btnProxyOk.FlatStyle = System.Windows.Forms.FlatStyle.System
            Me.btnProxyOk.Location = New System.Drawing.Point(154, 217)
            Me.btnProxyOk.Name = "btnProxyOk"
            Me.btnProxyOk.Size = New System.Drawing.Size(75, 23)
            Me.btnProxyOk.TabIndex = 11
            Me.btnProxyOk.Text = "OK"
            Me.btnProxyOk.UseVisualStyleBackColor = True
            '
            'btnProxyCancel
            '
            Me.btnProxyCancel.FlatStyle = System.Windows.Forms.FlatStyle.System
            Me.btnProxyCancel.Location = New System.Drawing.Point(235, 217)
            Me.btnProxyCancel.Name = "btnProxyCancel"
            Me.btnProxyCancel.Size = New System.Drawing.Size(75, 23)
            Me.btnProxyCancel.TabIndex = 12
            Me.btnProxyCancel.Text = "Cancel"
            Me.btnProxyCancel.UseVisualStyleBackColor = True
            '
            'ProxySettings
            '
            Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
            Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
            Me.ClientSize = New System.Drawing.Size(312, 245)
            Me.Controls.Add(Me.btnProxyCancel)
            Me.Controls.Add(Me.btnProxyOk)
            Me.Controls.Add(Me.gbxUseSystemDefault)
            Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
            Me.MaximizeBox = False
            Me.MinimizeBox = False
            Me.Name = "ProxySettings"
            Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
            Me.Text = "Local Area Network (LAN) Settings"
            Me.gbxUseSystemDefault.ResumeLayout(False)
            Me.gbxUseSystemDefault.PerformLayout()
            Me.ResumeLayout(False)

      End Sub
      Friend WithEvents gbxUseSystemDefault As System.Windows.Forms.GroupBox
      Friend WithEvents btnProxyOk As System.Windows.Forms.Button
      Friend WithEvents btnProxyCancel As System.Windows.Forms.Button
      Friend WithEvents rdManualProxy As System.Windows.Forms.RadioButton
      Friend WithEvents rdSystemDef As System.Windows.Forms.RadioButton
      Friend WithEvents rdAutoDetect As System.Windows.Forms.RadioButton
      Friend WithEvents txtProxyPassword As System.Windows.Forms.TextBox
      Friend WithEvents txtProxyUsername As System.Windows.Forms.TextBox
      Friend WithEvents Label4 As System.Windows.Forms.Label
      Friend WithEvents Label3 As System.Windows.Forms.Label
      Friend WithEvents txtPort As System.Windows.Forms.TextBox
      Friend WithEvents Label2 As System.Windows.Forms.Label
      Friend WithEvents txtProxyAddress As System.Windows.Forms.TextBox
      Friend WithEvents Label1 As System.Windows.Forms.Label
      Friend WithEvents lblComment As System.Windows.Forms.Label
End Class

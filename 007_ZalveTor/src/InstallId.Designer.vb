<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class InstallId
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
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.Label1 = New System.Windows.Forms.Label
        Me.txtInstallId = New System.Windows.Forms.TextBox
        Me.btnGenerateId = New System.Windows.Forms.Button
        Me.btnSave = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(11, 20)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(86, 13)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Custom Install ID"
        '
        'txtInstallId
        '
        Me.txtInstallId.Location = New System.Drawing.Point(101, 16)
        Me.txtInstallId.MaxLength = 45
        Me.txtInstallId.Name = "txtInstallId"
        Me.txtInstallId.Size = New System.Drawing.Size(271, 20)
        Me.txtInstallId.TabIndex = 1
        '
        'btnGenerateId
        '
        Me.btnGenerateId.Location = New System.Drawing.Point(154, 42)
        Me.btnGenerateId.Name = "btnGenerateId"
        Me.btnGenerateId.Size = New System.Drawing.Size(138, 23)
        Me.btnGenerateId.TabIndex = 2
        Me.btnGenerateId.Text = "Auto-Generate Install ID"
        Me.btnGenerateId.UseVisualStyleBackColor = True
        '
        'btnSave
        '
        Me.btnSave.Location = New System.Drawing.Point(298, 42)
        Me.btnSave.Name = "btnSave"
        Me.btnSave.Size = New System.Drawing.Size(75, 23)
        Me.btnSave.TabIndex = 3
        Me.btnSave.Text = "Save"
        Me.btnSave.UseVisualStyleBackColor = True
        '
        'InstallId
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(384, 75)
        Me.Controls.Add(Me.btnSave)
        Me.Controls.Add(Me.btnGenerateId)
        Me.Controls.Add(Me.txtInstallId)
        Me.Controls.Add(Me.Label1)
        Me.MaximizeBox = False
        Me.MaximumSize = New System.Drawing.Size(400, 113)
        Me.MinimizeBox = False
        Me.MinimumSize = New System.Drawing.Size(400, 113)
        Me.Name = "InstallId"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Custom Install ID"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents txtInstallId As System.Windows.Forms.TextBox
    Friend WithEvents btnGenerateId As System.Windows.Forms.Button
    Friend WithEvents btnSave As System.Windows.Forms.Button
End Class

' Dialog that loads the current install ID from Utils.DriveSerial, lets the user type or generate
' a replacement, and enables Save only while the text differs from the loaded value.
Imports CyveLor

Public Class InstallId
    Inherits Form

    Private PresentInstallId As String = String.Empty

    Private Sub InstallId_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        btnSave.Enabled = False
        PresentInstallId = Utils.DriveSerial()
        txtInstallId.Text = PresentInstallId
    End Sub

    Private Sub btnGenerateId_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnGenerateId.Click
        Try
            ' Produces an uppercase GUID in the default 36-character format, so the 45-character
            ' cap leaves it whole.
            Dim strNewGuid As String = System.Guid.NewGuid().ToString().ToUpper()
            If strNewGuid.Length > 45 Then
                strNewGuid = strNewGuid.Substring(0, 45)
            End If
            txtInstallId.Text = strNewGuid
        Catch ex As Exception

        End Try
    End Sub

    Private Sub btnSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSave.Click
        ' Stores the trimmed text and closes. Configuration then rereads DriveSerial to display
        ' the new ID.
        Utils.ModifyClientInstallID(txtInstallId.Text.Trim)
        MessageBox.Show("Install ID saved successfully.")
        Me.Close()
    End Sub

    Private Sub txtInstallId_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtInstallId.TextChanged
        If txtInstallId.Text = PresentInstallId Then
            btnSave.Enabled = False
        Else
            btnSave.Enabled = True
        End If
    End Sub

End Class

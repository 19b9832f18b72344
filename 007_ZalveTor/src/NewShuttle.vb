' Checks a proposed shuttle name typed into the form's text box and closes the form only when the
' name passes. Cancelling clears the box before closing, so after the form closes the box holds
' either an accepted name or nothing.
Imports System.Text.RegularExpressions

Public Class NewShuttle

    
    Private Sub btnOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOk.Click
        If txtNewShuttle.Text.Trim().Length = 0 Then
            MessageBox.Show("Please enter a name of the Shuttle to be created.")
            txtNewShuttle.Focus()
        ElseIf txtNewShuttle.Text.Trim().ToUpper() = "AUTOUPDATE" Then
            MessageBox.Show("Shuttle Name doesn't allow the name 'AutoUpdate'.")
            txtNewShuttle.Focus()
        Else

            Dim MsgValue As String = txtNewShuttle.Text.Trim()
            ' This matches any character outside ASCII letters and digits, so "My Shuttle" fails
            ' on its inner space.
            Dim strRegex As String = "[^a-zA-Z0-9]"
            Dim res As Regex = New Regex(strRegex, RegexOptions.Singleline)
            If res.Match(MsgValue).Success Then
                MsgBox("Shuttle Name cannot allow Special Characters", vbInformation)
                txtNewShuttle.Focus()
            Else
                ' The first branch guarantees at least one character here, so Substring cannot
                ' fail. A name such as "9abc" is rejected.
                If IsNumeric(MsgValue.Substring(0, 1)) Then
                    MsgBox("Shuttle Name should start with a Alphabet", vbInformation)
                    txtNewShuttle.Focus()
                Else
                    Me.Close()
                End If
            End If
        End If
    End Sub


    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        ' Clearing the box before closing leaves no partial or rejected name in it.
        txtNewShuttle.Text = String.Empty
        Me.Close()
    End Sub
End Class

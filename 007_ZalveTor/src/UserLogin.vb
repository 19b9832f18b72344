' Runs a login form that checks typed credentials against user entries read from the service's XML
' config file, and records outcomes in a text log that is trimmed by size. The click handler first
' checks that both fields are non-empty. It then calls ValidateClientUser, which fills the shared
' _validUser on a match and sets _loggedUserId. After that it either counts a failure or closes
' the form. Other code reads the result through the shared ValidUser property, where an empty
' string means no successful login.
Imports System.IO
Imports System.Xml
Imports AtlasConnectEncryption

Public Class UserLogin
    ''' <summary>
    ''' Counts failed attempts for this form instance; the third failure closes the form.
    ''' </summary>
    Dim retryNumber As Integer = 0
    ''' <summary>
    ''' Holds the UserID of the config entry whose name matched, or a fresh GUID when the name is
    ''' unknown, and is written as the first field of every log line.
    ''' </summary>
    Private _loggedUserId As String = String.Empty
    ''' <summary>
    ''' Shared, so the result stays readable through ValidUser after the form instance is closed.
    ''' </summary>
    Shared _validUser As String = String.Empty

    Public Shared ReadOnly Property ValidUser() As String
        Get
            Return _validUser
        End Get
    End Property

    Private Sub UserLogin_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            '--------------------------------------------------------------------------------
            ' Make a explicit call to version file to replace the ClickOnce versioning
            '--------------------------------------------------------------------------------
            Dim strFileVersion As System.Version = System.Reflection.Assembly.GetExecutingAssembly().GetName().Version
            lblVersion.Text = "AtlasConnect Version " & strFileVersion.ToString()
            ' Cleared on each load so a name left in the shared field from an earlier login does
            ' not count as a new success.
            _validUser = String.Empty
            Me.Show()
            txtUserName.Focus()
        Catch ex As Exception
            MessageBox.Show(ex.Message + vbCrLf + ex.StackTrace, ex.GetType.ToString, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub btnLogin_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnLogin.Click
        Try

            If txtUserName.Text.Trim.Length = 0 Then
                MsgBox("Please provide User Name.", MsgBoxStyle.OkOnly, "Alert: User Login")
                txtUserName.Text = String.Empty
                txtPassword.Text = String.Empty
                txtUserName.Focus()
                Exit Sub
            End If
            If txtPassword.Text.Trim.Length = 0 Then
                MsgBox("Please provide Password.", MsgBoxStyle.OkOnly, "Alert: User Login")
                txtPassword.Text = String.Empty
                txtPassword.Focus()
                Exit Sub
            End If
            ' The trimmed values are validated, while the log lines below use the untrimmed user
            ' name text.
            ValidateClientUser(txtUserName.Text.Trim, txtPassword.Text.Trim)
            If _validUser.Trim.Length = 0 Then
                retryNumber = retryNumber + 1
                ' retryNumber starts at 0, so attempts 1 and 2 clear the password and allow
                ' another try; attempt 3 makes retryNumber 3, which is greater than 2, and closes
                ' the form with _validUser still empty.
                If retryNumber > 2 Then
                    WriteLog(txtUserName.Text, "Failed login attempt " + retryNumber.ToString)
                    MsgBox("Invalid User Name and Password. Too many login attempts.", MsgBoxStyle.OkOnly, "Alert: Multiple Failed Login Attempts")
                    Me.Close()
                Else
                    WriteLog(txtUserName.Text, "Failed login attempt " + retryNumber.ToString)
                    MsgBox("Login unsuccessful. Please enter valid User Name and Password.", MsgBoxStyle.OkOnly, "Alert: User Login")
                    txtPassword.Text = String.Empty
                End If
            Else
                ' Success is logged only when ManualTest.IsAdministrator is True, whereas both
                ' failure branches above always write to the log.
                If ManualTest.IsAdministrator = True Then WriteLog(txtUserName.Text, "Logged In")
                Me.Close()
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message + vbCrLf + ex.StackTrace, ex.GetType.ToString, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Sub

    Public Sub ValidateClientUser(ByVal strUserName As String, ByVal strPassword As String)
        Try
            Dim validUserTable As DataTable
            ' Reset before matching so a failed call leaves no user from an earlier call in the
            ' shared field.
            _validUser = String.Empty

            validUserTable = GetUserTable()
            Dim configDoc As System.Xml.XmlDocument

            Dim newDataRow As System.Data.DataRow
            configDoc = New XmlDocument
            configDoc.Load(Application.StartupPath & "\atlasconnectservice.exe.config")

            For Each node As XmlNode In configDoc.GetElementsByTagName("Users")(0).ChildNodes
                If node.LocalName = "User" Then
                    newDataRow = validUserTable.NewRow
                    ' Child elements other than these four names are ignored; a missing one leaves
                    ' its column DBNull in that row.
                    For Each childNode As XmlNode In node
                        If childNode.LocalName = "UserID" Then
                            newDataRow("UserID") = childNode.InnerText
                        ElseIf childNode.LocalName = "UserName" Then
                            newDataRow("UserName") = childNode.InnerText
                        ElseIf childNode.LocalName = "Password" Then
                            newDataRow("Password") = childNode.InnerText
                        ElseIf childNode.LocalName = "ISActive" Then
                            newDataRow("ISActive") = childNode.InnerText
                        End If
                    Next
                    validUserTable.Rows.Add(newDataRow)
                End If
            Next
            ' To check for IsActive , it has to be mentioned

            If validUserTable.Select("UserName='" & Encryption.Encrypt(strUserName) & "' and Password = '" & Encryption.ComputeHash(strPassword) & "' and ISActive = '" & Encryption.Encrypt(strUserName & "Y") & "'").Length > 0 Then
                ' Reached only when some row holds the encrypted name, the hash of the password,
                ' and the encryption of the name followed by "Y" as its active flag. The typed
                ' values are transformed and then compared with the stored text as it is.
                _validUser = strUserName
            End If
            ' This lookup uses the name alone, so a known name typed with a wrong password is
            ' still logged under its real UserID.
            If validUserTable.Select("UserName='" & Encryption.Encrypt(strUserName) & "'").Length > 0 Then
                _loggedUserId = CStr(validUserTable.Select("UserName='" & Encryption.Encrypt(strUserName) & "'")(0).Item("UserID"))
            Else
                ' An unknown name gets a new random GUID on each attempt, so its failed attempts
                ' do not share an ID in the log.
                _loggedUserId = Guid.NewGuid.ToString
            End If


        Catch
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' Builds the empty four-column string schema that ValidateClientUser fills; clearing the local
    ''' in Finally does not affect the table already returned.
    ''' </summary>
    Private Function GetUserTable() As DataTable
        Dim dt As New DataTable
        Try
            dt.Columns.Add("UserID", GetType(String))
            dt.Columns.Add("UserName", GetType(String))
            dt.Columns.Add("Password", GetType(String))
            dt.Columns.Add("ISActive", GetType(String))
            Return dt
        Finally
            If Not dt Is Nothing Then
                dt = Nothing
            End If
        End Try
    End Function

    ''' <summary>
    ''' Appends one line in UserID^UserName^date^time^message order; exceptions, including file
    ''' errors, propagate to the message box in btnLogin_Click.
    ''' </summary>
    Private Sub WriteLog(ByVal strUserName As String, ByVal strMessage As String)
        Try
            If Not Directory.Exists(Application.StartupPath & "\Logs") Then
                Directory.CreateDirectory(Application.StartupPath & "\Logs")
            End If
            ' Trimming runs before the append, so the line about to be written is never part of
            ' the rewrite.
            DeleteOldLogs()

            ' The field order UserID^UserName^date^time^message is what DeleteOldLogs parses, so a
            ' "^" typed in the name is left out.
            Using sw As StreamWriter = New StreamWriter(Application.StartupPath & "\Logs\UserLogs.Log", True)
                sw.WriteLine(_loggedUserId & "^" & strUserName.Replace("^", "") & "^" & DateTime.Now.ToString("MM/dd/yyyy") & "^" & DateTime.Now.ToString("HH:mm:ss") & "^" & _
                             strMessage.Trim)
            End Using
        Catch
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Once the log exceeds 1,000,000 bytes, drops leading entries older than 7 days and rewrites
    ''' the remaining lines.
    ''' </summary>
    Private Sub DeleteOldLogs()
        Try
            Dim strFileName As String = Application.StartupPath & "\Logs\UserLogs.Log"
            If File.Exists(strFileName) Then
                Dim fileInfo As New FileInfo(strFileName)
                If fileInfo.Length > 1000000 Then
                    Dim dt As New DataTable
                    dt.Columns.Add("UserID", GetType(String))
                    dt.Columns.Add("UserName", GetType(String))
                    dt.Columns.Add("Date", GetType(String))
                    dt.Columns.Add("Time", GetType(String))
                    dt.Columns.Add("Activity", GetType(String))

                    Dim strLines() As String = IO.File.ReadAllLines(Application.StartupPath & "\Logs\UserLogs.Log")
                    For Each line As String In strLines
                        ' Each line must split into at least five fields or the indexing below
                        ' throws; fields past the fifth are not kept when the file is rewritten.
                        Dim arrItems() As String = line.Split("^"c)
                        Dim newRow As DataRow
                        newRow = dt.NewRow
                        newRow(0) = arrItems(0).ToString
                        newRow(1) = arrItems(1).ToString
                        newRow(2) = arrItems(2).ToString
                        newRow(3) = arrItems(3).ToString
                        newRow(4) = arrItems(4).ToString
                        dt.Rows.Add(newRow)
                    Next
                    Dim dtCount As Integer = dt.Rows.Count - 1


                    For count As Integer = 0 To dtCount
                        ' Stops the loop once every row has been removed, before Rows(count) would
                        ' be read on an empty table.
                        If dt.Rows.Count = 0 Then Exit For
                        ' Parses the MM/dd/yyyy date that WriteLog writes in the third field, in
                        ' the same culture.
                        Dim d As Date = Date.ParseExact(CStr(dt.Rows(count)("Date")), "MM/dd/yyyy", Globalization.CultureInfo.CurrentCulture)
                        If (DateTime.Now - d).TotalDays > 7 Then
                            ' Always removes the first row, and decrementing count lets Next bring
                            ' it back to 0, so row 0 is checked on each pass. For example, with
                            ' entries 10, 9 and 2 days old, the first two are removed and the
                            ' third ends the loop. Only a leading run of old entries goes.
                            dt.Rows.RemoveAt(0)
                            count = count - 1
                            dtCount = dtCount - 1
                        Else
                            Exit For
                        End If
                    Next

                    ' The file is deleted and then rebuilt by appending each remaining row,
                    ' opening the file once per row, in the same five-field order that WriteLog
                    ' uses.
                    File.Delete(strFileName)
                    For count As Integer = 0 To dt.Rows.Count - 1
                        Using sw As StreamWriter = New StreamWriter(Application.StartupPath & "\Logs\UserLogs.Log", True)
                            sw.WriteLine(dt.Rows(count)("UserID") & "^" & dt.Rows(count)("UserName") & "^" & dt.Rows(count)("Date") & "^" & dt.Rows(count)("Time") & "^" & _
                             dt.Rows(count)("Activity"))
                        End Using
                    Next
                End If

            End If
        Catch
            Throw
        End Try
    End Sub
End Class

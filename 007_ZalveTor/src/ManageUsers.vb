' Lets an administrator list, create, edit and delete the login users kept as User elements in the
' service's XML config file, and shows each user's latest activity from a caret-separated log
' file. Every change loads the config file fresh, edits the XML, saves it, and then calls
' LoadUserGrid, which rebuilds the in-memory dtUser table and the grid from disk. dtUser holds
' decrypted names and Y/N flags, and it is what the duplicate and last-active checks query, so
' those checks see the file as of the last reload. _User is the selected user's name: when it is
' empty, Save creates a new user; otherwise Save edits that user.
Imports System.Xml
Imports System.IO

Public Class ManageUsers
    ''' <summary>
    ''' Name of the user picked in the grid. SelectionChanged sets it and CleanSelectedUser clears
    ''' it. Save uses its emptiness to choose between CreateUser and EditUser, and EditUser and
    ''' DeleteUser find the XML node by it.
    ''' </summary>
    Private _User As String = String.Empty
    Private doLoadUserGrid As Boolean = False

    ''' <summary>
    ''' Starts as an empty three-column table; LoadUserGrid replaces it with the decrypted users
    ''' from the config file.
    ''' </summary>
    Private dtUser As DataTable = GetUserTable()
    

#Region " Properties "

    Public Property User() As String
        Get
            Return _User
        End Get
        Set(ByVal value As String)
            _User = value
        End Set
    End Property

#End Region

#Region " Events "

    Private Sub ManageUser_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            Dim ver As Version = Reflection.Assembly.GetExecutingAssembly().GetName().Version
            lblVersion.Text = "SyteFen Version " & ver.ToString
            ' Loads the users and preselects the logged-in user given by UserLogin.ValidUser; any
            ' failure while reading the config file ends up in the message box below.
            LoadUserGrid(UserLogin.ValidUser)
            ArrangeGrid()
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub btnNewUser_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnNewUser.Click
        Try
            ' New, Save and Delete each repeat this admin check before changing anything.
            If ManualTest.IsAdministrator = False Then
                MsgBox(ManualTest.LoggedInUser & " is not part of the Administrators user group.  In order to create the user, you must be a user of windows administrator group.", MsgBoxStyle.Critical, "Security Error")
                Exit Sub
            End If
            ' Clearing _User here is what puts the next Save into create mode.
            CleanSelectedUser()
            Me.txtUserName.Focus()
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub btnSaveUser_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSaveUser.Click
        Try

            If ManualTest.IsAdministrator = False Then
                MsgBox(ManualTest.LoggedInUser & " is not part of the Administrators user group.  In order to save the user, you must be a user of windows administrator group.", MsgBoxStyle.Critical, "Security Error")
                Exit Sub
            End If

            ' Both fields are checked after trimming, so a value of only spaces is rejected, and
            ' the trimmed values are what get stored.
            If Me.txtUserName.Text.Trim.Length = 0 Then
                MsgBox("Please provide User Name.")
                Me.txtUserName.Text = String.Empty
                Me.txtPassword.Text = String.Empty
                Me.txtUserName.Focus()
                Exit Sub
            End If

            ' A password is required when editing too, because EditUser always rewrites the stored
            ' hash.
            If Me.txtPassword.Text.Trim.Length = 0 Then
                MsgBox("Please provide Password.")
                Me.txtPassword.Text = String.Empty
                Me.txtPassword.Focus()
                Exit Sub
            End If

            If _User.Length = 0 Then
                CreateUser(Me.txtUserName.Text.Trim, Me.txtPassword.Text.Trim, Me.chkIsActive.Checked)
            Else
                EditUser(Me.txtUserName.Text.Trim, Me.txtPassword.Text.Trim, Me.chkIsActive.Checked)
            End If

            ' Only the password box is cleared; the reload inside Create or Edit reselects the
            ' saved user and refills the name.
            Me.txtPassword.Text = String.Empty

        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub btnDeleteUser_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDeleteUser.Click
        Try

            If ManualTest.IsAdministrator = False Then
                MsgBox(ManualTest.LoggedInUser & " is not part of the Administrators user group.  In order to delete the user, you must be a user of windows administrator group.", MsgBoxStyle.Critical, "Security Error")
                Exit Sub
            End If

            If _User.Trim.Length = 0 Then
                MsgBox("Please select a user to delete.")
                Exit Sub
            End If

            ' If the selected user is active and is the only active row in dtUser, deletion is
            ' refused, so at least one active user remains. Inactive users skip this check.
            If dtUser.Select("UserName = '" & _User.Trim.Replace("'", "''") & "'")(0)("ISActive").ToString = "Y" Then
                If dtUser.Select("ISActive = 'Y'").Length = 1 Then
                    MsgBox("All Active users shouldn't be deleted.")
                    Exit Sub
                End If
            End If

            Dim Result As DialogResult = MessageBox.Show("Do you want to delete this user", "Delete", MessageBoxButtons.OKCancel)
            If Result.Equals(DialogResult.OK) Then
                DeleteUser(_User.Trim)
            End If

        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub dgvManageUser_SelectionChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgvManageUser.SelectionChanged
        Try
            If dgvManageUser.SelectedRows.Count > 0 Then

                ' This also fires when LoadUserGrid sets a row's Selected, so each reload
                ' refreshes _User, the edit fields and the history panel.
                _User = dgvManageUser.SelectedRows(0).Cells("UserName").Value.ToString.Trim
                Me.txtUserName.Text = _User

                If dgvManageUser.SelectedRows(0).Cells("ISActive").Value.ToString.Trim.Trim = "Y" Then
                    Me.chkIsActive.Checked = True
                Else
                    Me.chkIsActive.Checked = False
                End If

                ' History rows are matched on both the UserID and the decrypted name.
                LoadUserLoginHistory(dgvManageUser.SelectedRows(0).Cells("UserID").Value.ToString.Trim, _User)

            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

#End Region

#Region " Methods "

    Private Sub LoadUserLoginHistory(ByVal userID As String, ByVal userName As String)
        ' Every column is a String, so Date and Time sort as text, and "newest first" holds only
        ' as far as their text order follows time.
        Dim drs As DataRow() = CreateUserLoginTable.Select("UserID='" & userID & "' and UserName = '" & userName.Trim.Replace("'", "''") & "'", "Date DESC, Time DESC")
        Dim dt As DataTable = CreateUserLogTable()

        Dim rcount As Integer = drs.Length
        ' Keeps at most the first five rows after sorting: for example, 12 matching lines give 5
        ' rows, 3 give 3, and none leaves an empty grid.
        If rcount > 5 Then
            rcount = 5
        End If

        For i As Integer = 0 To rcount - 1
            Dim dr As DataRow = dt.NewRow
            dr("Date") = drs(i)("Date")
            dr("Time") = drs(i)("Time")
            dr("Activity") = drs(i)("Activity")
            dt.Rows.Add(dr)
        Next

        dgvUserLog.DataSource = dt
        ArrangeUserLogGrid()

    End Sub

    ''' <summary>
    ''' Builds the empty three-column shape used both for the history panel and for clearing it.
    ''' </summary>
    Private Function CreateUserLogTable() As DataTable
        Dim dt As New DataTable
        dt.Columns.Add("Date", GetType(String))
        dt.Columns.Add("Time", GetType(String))
        dt.Columns.Add("Activity", GetType(String))
        Return dt
    End Function

    ''' <summary>
    ''' Reads the whole log file on every call, one record per line as
    ''' UserID^UserName^Date^Time^Activity. A line such as id^bob^d^t^Login fills the five columns
    ''' in that order; each line needs at least five fields, and any extra fields are ignored.
    ''' </summary>
    Private Function CreateUserLoginTable() As DataTable
        Dim dt As New DataTable
        dt.Columns.Add("UserID", GetType(String))
        dt.Columns.Add("UserName", GetType(String))
        dt.Columns.Add("Date", GetType(String))
        dt.Columns.Add("Time", GetType(String))
        dt.Columns.Add("Activity", GetType(String))

        Dim lines() As String = File.ReadAllLines(Application.StartupPath & "\Logs\UserLogs.Log")
        For i As Integer = 0 To lines.Length - 1
            Dim data() As String = lines(i).Split("^"c)
            Dim dr As DataRow = dt.NewRow
            dr(0) = data(0).ToString
            dr(1) = data(1).ToString
            dr(2) = data(2).ToString
            dr(3) = data(3).ToString
            dr(4) = data(4).ToString
            dt.Rows.Add(dr)
        Next

        Return dt
    End Function

    ''' <summary>
    ''' Rebuilds dtUser from the config file, binds a name-sorted copy to the grid, and selects the
    ''' row whose name equals userName, falling back to the first row.
    ''' </summary>
    Private Sub LoadUserGrid(ByVal userName As String)
        Try
            Dim isSelected As Boolean = False
            Dim _RowIndex As String = String.Empty

            dtUser = Nothing
            dtUser = GetUserTable()

            Dim xMLDoc As XmlDocument = New XmlDocument
            xMLDoc.Load(Application.StartupPath & "\atlasconnectservice.exe.config")
            For Each userNode As XmlNode In xMLDoc.GetElementsByTagName("Users").Item(0).ChildNodes
                If userNode.LocalName = "User" Then
                    Dim dr As DataRow = dtUser.NewRow
                    For Each xNode As XmlNode In userNode
                        If xNode.LocalName = "UserID" Then
                            dr("UserID") = xNode.InnerText
                        ElseIf xNode.LocalName = "UserName" Then
                            ' Names are stored encrypted and are decrypted here, so dtUser and the
                            ' grid hold plain names.
                            dr("UserName") = AtlasConnectEncryption.Encryption.Decrypt(xNode.InnerText)
                        ElseIf xNode.LocalName = "ISActive" Then
                            ' ISActive is stored as the encrypted user name followed by Y or N;
                            ' for example, bob plus Y gives bobY, and only the last character is
                            ' kept.
                            Dim data As String = AtlasConnectEncryption.Encryption.Decrypt(xNode.InnerText)
                            dr("ISActive") = data.Substring(data.Length - 1)
                        End If
                    Next
                    dtUser.Rows.Add(dr)
                End If
            Next

            Dim userView As DataView = dtUser.DefaultView
            userView.Sort = "UserName ASC"
            ' ToTable binds a sorted copy, so the grid rows and dtUser are separate tables; the
            ' later checks query dtUser, not the grid.
            dgvManageUser.DataSource = userView.ToTable

            For Each row As DataGridViewRow In dgvManageUser.Rows
                If row.Cells("UserName").Value = userName Then
                    row.Selected = True
                    row.DataGridView.CurrentCell = row.Cells("UserName")
                    _RowIndex = row.Cells("UserID").Value
                    isSelected = True
                End If
            Next
            If isSelected = False Then
                dgvManageUser.Rows(0).Selected = True
                dgvManageUser.CurrentCell = dgvManageUser(0, 0)
            End If

            dgvManageUser.Columns("UserID").Visible = False

            ' With fewer than two users, Delete is disabled, so the last remaining user cannot be
            ' removed from this form.
            If dgvManageUser.Rows.Count < 2 Then
                btnDeleteUser.Enabled = False
            Else
                btnDeleteUser.Enabled = True
            End If

        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Defines the column order UserName, ISActive, UserID, which ArrangeGrid relies on for indexes
    ''' 0 and 1. The Finally only clears the local variable; the table already returned is
    ''' unaffected.
    ''' </summary>
    Private Function GetUserTable() As DataTable
        Dim dt As DataTable = New DataTable
        Try
            dt.Columns.Add("UserName", GetType(String))
            dt.Columns.Add("ISActive", GetType(String))
            dt.Columns.Add("UserID", GetType(String))
            Return dt
        Catch
            Throw
        Finally
            If Not dt Is Nothing Then
                dt = Nothing
            End If
        End Try
    End Function

    ''' <summary>
    ''' Sizes the name column to 120 and the centred active-flag column to 60; it does nothing when
    ''' the grid is empty.
    ''' </summary>
    Private Sub ArrangeGrid()
        If dgvManageUser.Rows.Count > 0 Then
            For i As Integer = 0 To 1
                If i = 0 Then
                    dgvManageUser.Columns(i).Width = 120
                ElseIf i = 1 Then
                    dgvManageUser.Columns(i).Width = 60
                    dgvManageUser.Columns(i).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
                End If
            Next
        End If
    End Sub

    Private Sub ArrangeUserLogGrid()
        ' Sets the widths for Date, Time and Activity in the order CreateUserLogTable adds them.
        For indx As Integer = 0 To 2
            If indx = 0 Then
                dgvUserLog.Columns(indx).Width = 100
            ElseIf indx = 1 Then
                dgvUserLog.Columns(indx).Width = 100
            ElseIf indx = 2 Then
                dgvUserLog.Columns(indx).Width = 241
            End If
        Next
    End Sub

    Private Sub EditUser(ByVal userName As String, ByVal password As String, ByVal isActive As Boolean)
        Try

            ' Keeping the same name, compared ignoring case, skips the duplicate check, because
            ' dtUser still holds this user's row under its current name and would report it as a
            ' duplicate.
            If Not _User.ToUpper = userName.Trim.ToUpper Then
                If CheckForDuplicateUser(userName) = True Then
                    MsgBox("A user already exists with the same name.")
                    Exit Sub
                End If
            End If

            If isActive = False Then
                ' The user's own row goes by its stored name, so a rename is checked as well.
                If CheckForActiveUser(_User) = True Then
                    MsgBox("This is the only Active User, so this should not be inactive.")
                    Exit Sub
                End If
            End If

            Dim xMLDoc As XmlDocument = New XmlDocument
            xMLDoc.Load(Application.StartupPath & "\atlasconnectservice.exe.config")
            For Each userNode As XmlNode In xMLDoc.GetElementsByTagName("Users").Item(0).ChildNodes
                If userNode.LocalName = "User" Then
                    Dim foundUser As Boolean = False
                    For Each xNode As XmlNode In userNode
                        If xNode.LocalName = "UserName" Then
                            ' Finds the user's node by encrypting the current name and comparing
                            ' the result with the stored text, so the match depends on Encrypt
                            ' giving the same output for the same input.
                            If xNode.InnerText = AtlasConnectEncryption.Encryption.Encrypt(_User.Trim) Then
                                foundUser = True
                                Exit For
                            End If
                        End If
                    Next
                    If foundUser = True Then
                        For Each xNode As XmlNode In userNode
                            If xNode.LocalName = "UserName" Then
                                ' Name, password hash and ISActive are all rewritten. ISActive
                                ' embeds the new name, so a rename must re-encrypt it too.
                                xNode.InnerText = AtlasConnectEncryption.Encryption.Encrypt(userName.Trim)
                            ElseIf xNode.LocalName = "Password" Then
                                xNode.InnerText = AtlasConnectEncryption.Encryption.ComputeHash(password.Trim)
                            ElseIf xNode.LocalName = "ISActive" Then
                                Dim strValue As String = "N"
                                If isActive = True Then strValue = "Y"
                                strValue = userName.Trim & strValue
                                xNode.InnerText = AtlasConnectEncryption.Encryption.Encrypt(strValue)
                            End If
                        Next
                        ' The file is saved only when the user is found, and only the first
                        ' matching node is changed; the reload and the success message run either
                        ' way.
                        xMLDoc.Save(Application.StartupPath & "\atlasconnectservice.exe.config")
                        Exit For
                    End If
                End If
            Next
            ' Reloading with the new name keeps the edited user selected.
            LoadUserGrid(userName)
            MsgBox("Successfully edited the User.")
        Catch
            Throw
        End Try
    End Sub

    Private Sub CreateUser(ByVal userName As String, ByVal password As String, ByVal isActive As Boolean)
        Try
            ' Ensures configuration/Users exists before the append below selects it.
            ValidateUserConfigSection()

            ' Checked against dtUser, that is, the users as of the last reload.
            If CheckForDuplicateUser(userName) = True Then
                MsgBox("A user already exists with the same name.")
                Exit Sub
            End If

            Dim userString As String = "N"
            If isActive = True Then userString = "Y"
            userString = userName.Trim & userString

            Dim xmlDoc As XmlDocument = New XmlDocument
            xmlDoc.Load(Application.StartupPath & "\atlasconnectservice.exe.config")
            Dim xmlUser As XmlElement = xmlDoc.CreateElement("User")


            Dim xmlUserID As XmlElement = xmlDoc.CreateElement("UserID")
            ' A new GUID string becomes the UserID that the log file's first field is matched
            ' against.
            xmlUserID.InnerText = System.Guid.NewGuid.ToString
            xmlUser.AppendChild(xmlUserID)

            Dim xmlUserName As XmlElement = xmlDoc.CreateElement("UserName")
            xmlUserName.InnerText = AtlasConnectEncryption.Encryption.Encrypt(userName.Trim)
            xmlUser.AppendChild(xmlUserName)

            Dim xmlPassword As XmlElement = xmlDoc.CreateElement("Password")
            ' The password is stored with ComputeHash rather than Encrypt, and EditUser uses the
            ' same call.
            xmlPassword.InnerText = AtlasConnectEncryption.Encryption.ComputeHash(password.Trim)
            xmlUser.AppendChild(xmlPassword)

            Dim xmlIsActive As XmlElement = xmlDoc.CreateElement("ISActive")
            xmlIsActive.InnerText = AtlasConnectEncryption.Encryption.Encrypt(userString.Trim)
            xmlUser.AppendChild(xmlIsActive)

            xmlDoc.SelectSingleNode("configuration/Users").AppendChild(xmlUser)
            xmlDoc.Save(Application.StartupPath & "\atlasconnectservice.exe.config")
            LoadUserGrid(userName)
            MsgBox("Successfully created the User.")
        Catch
            Throw
        End Try
    End Sub

    Private Sub DeleteUser(ByVal userName As String)
        Try
            Dim Found As Boolean = False
            Dim xmlDoc As XmlDocument = New XmlDocument
            xmlDoc.Load(Application.StartupPath & "\atlasconnectservice.exe.config")
            For Each userNode As XmlNode In xmlDoc.GetElementsByTagName("Users").Item(0).ChildNodes
                If userNode.LocalName = "User" Then
                    For Each xNode As XmlNode In userNode
                        If xNode.LocalName = "UserName" Then
                            ' Uses the same ciphertext comparison as EditUser. The first matching
                            ' User node is removed and the file is saved at once, and both loops
                            ' then exit, so no other node is touched.
                            If xNode.InnerText = AtlasConnectEncryption.Encryption.Encrypt(userName.Trim) Then
                                userNode.ParentNode.RemoveChild(userNode)
                                Found = True
                                xmlDoc.Save(Application.StartupPath & "\atlasconnectservice.exe.config")
                                Exit For
                            End If
                        End If
                    Next
                    If Found = True Then
                        Exit For
                    End If
                End If
            Next
            ' After deletion, the selection moves back to the logged-in user.
            CleanSelectedUser()
            LoadUserGrid(UserLogin.ValidUser)
            MsgBox("Successfully deleted the User.")
        Catch
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Returns True when dtUser has no active user other than userName, meaning userName is the
    ''' last active one. For example, with bob(Y) and ann(N), CheckForActiveUser("bob") is True,
    ''' while adding an active carl makes it False.
    ''' </summary>
    Private Function CheckForActiveUser(ByVal userName As String)
        Dim result As Boolean = False
        Try
            If dtUser.Select("ISActive = 'Y' and UserName <> '" & userName.Replace("'", "''") & "'").Length >= 1 Then
                result = False
            Else
                result = True
            End If
        Catch
            Throw
        End Try
        Return result
    End Function

    Private Function CheckForDuplicateUser(ByVal userName As String)
        Dim result As Boolean = False
        Try
            ' Looks for a name match after trimming and doubling quotes; for example, o'brien is
            ' searched as 'o''brien'.
            If dtUser.Select("UserName='" & userName.Trim.Replace("'", "''") & "'").Length > 0 Then
                result = True
            End If
        Catch
            Throw
        End Try
        Return result
    End Function

    Private Sub CleanSelectedUser()
        Try
            Me.txtUserName.Text = String.Empty
            Me.txtPassword.Text = String.Empty
            Me.chkIsActive.Checked = False
            _User = String.Empty

            For Each row As DataGridViewRow In dgvManageUser.Rows
                row.Selected = False
            Next

            ' Binding a fresh empty log table clears the history panel while keeping its columns.
            Me.dgvUserLog.DataSource = CreateUserLogTable()

        Catch
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Adds an empty Users element under configuration when it is missing and saves the file;
    ''' otherwise the file is left unchanged.
    ''' </summary>
    Private Sub ValidateUserConfigSection()
        Try
            Dim xmlDoc As XmlDocument = New XmlDocument
            xmlDoc.Load(Application.StartupPath & "\atlasconnectservice.exe.config")
            If xmlDoc.SelectSingleNode("configuration/Users") Is Nothing Then
                Dim root As XmlNode = xmlDoc.SelectSingleNode("configuration")
                Dim usersNode As XmlNode = xmlDoc.CreateNode(XmlNodeType.Element, "Users", "")
                root.AppendChild(usersNode)
                xmlDoc.Save(Application.StartupPath & "\atlasconnectservice.exe.config")
            End If
        Catch
            Throw
        End Try
    End Sub

#End Region

End Class

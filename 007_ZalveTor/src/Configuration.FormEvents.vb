' Runs the configuration form's lifecycle. On load it reads the service key from the service's
' config file, appends it to the client and update service names, fills the shuttle list and
' enables or disables the settings groups. On closing it offers to save pending edits and, for a
' form opened without an owner, offers to start the client service. Closing depends on load,
' because the service name it checks is built there.
Imports System.ComponentModel
Imports CyveLor
Imports System.Xml
Imports System.ServiceProcess

Partial Public Class Configuration
    Inherits System.Windows.Forms.Form

    Private WithEvents txtXdsTemplate As TextBox
    Private WithEvents Label6 As Label

    Public Property User As String
        Get
            Return _User
        End Get
        Set
            _User = Value
        End Set
    End Property

#Region "Properties"
    ''' <summary>
    ''' Load resets this flag to False.
    ''' </summary>
    Public ReadOnly Property ConfigChanged As Boolean
        Get
            Return _configChanged
        End Get
    End Property
#End Region

#Region "Form Events"
    Private Sub Configuration_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Try
            Utils.AtlasTraceDebug("Entered Configuration_Load: Configuration")
            m_ClientConfig = New NorteTor.Config.ClientConfig
            Me.lblWarning.Hide()
            Me.lblWarningMsg.Hide()
            _configChanged = False

            Dim configDoc As New XmlDocument
            configDoc.Load(Application.StartupPath & "\atlasconnectservice.exe.config")

            ' Only the first appSettings element is scanned. If it is absent, indexing yields
            ' Nothing and reading ChildNodes throws, which the Catch below shows in a message box.
            For Each nod As XmlNode In configDoc.GetElementsByTagName("appSettings")(0).ChildNodes
                ' The element name is matched case-insensitively, but the key comparison is
                ' case-sensitive. If the key appears twice, the last match wins.
                If nod.LocalName.ToLower = "add" Then
                    If nod.Attributes("key").Value = "AtlasServiceKey" Then
                        ACServiceKey = nod.Attributes("value").Value
                    End If
                End If
            Next

            ' The names are their current values with the key appended. For example, a base name
            ' "Svc" and key "2" give "Svc2".
            ACClientServiceName &= ACServiceKey
            ACUpdateServiceName &= ACServiceKey

            Dim myAssembly As System.Reflection.Assembly = System.Reflection.Assembly.GetExecutingAssembly()
            Dim myAssemblyName As System.Reflection.AssemblyName = myAssembly.GetName()
            Dim exeVersion As System.Version = myAssemblyName.Version
            Dim pathOfExecutingFile As String = myAssembly.Location
            ' InStrRev is 1-based, so the substring keeps the trailing backslash: "C:\App\x.exe"
            ' gives position 7 and "C:\App\".
            pathOfExecutingFile = pathOfExecutingFile.Substring(0, InStrRev(pathOfExecutingFile, "\"))
            Me.lblVersion.Text = "AtlasConnect Version " & exeVersion.ToString

            ' The drive serial is filled in only for administrators.
            If ManualTest.IsAdministrator Then
                Me.txtInstallID.Text = Utils.DriveSerial()
            End If

            BuildShuttleList("")
            LoadShuttleCBO()
            ShuttleChanged = True

            If Me.cboShuttles.Items.Count > 0 Then
                Me.cboShuttles.SelectedIndex = 0
            Else
                Me.gbException.Enabled = False
                Me.gbGeneralSettings.Enabled = False
                Me.gbPull.Enabled = False
                Me.gbPushSettings.Enabled = False
                Me.gbClientInfo.Enabled = False
                Me.gbPowerUser.Enabled = False
                Me.pnlOtherConfig.Enabled = False
            End If
            ' Calls the handler with Nothing arguments to bring the SMTP authentication controls
            ' into line with the loaded checkbox state.
            chkEnableSmtpAuthentication_CheckedChanged(Nothing, Nothing)
            ValidateIheITIActivated()
            ' Cleared last so that changes made while populating the controls do not trigger a
            ' save prompt on close.
            DataChanged = False
            Utils.AtlasTraceDebug("End Configuration_Load: Configuration")
        Catch ex As Exception
            MessageBox.Show(ex.Message & vbCrLf & ex.StackTrace, ex.GetType().ToString, MessageBoxButtons.OK, MessageBoxIcon.Stop)
        End Try
    End Sub

    Private Sub Configuration_Closing(sender As Object, e As CancelEventArgs) Handles Me.FormClosing
        Try
            Utils.AtlasTraceDebug("Entered Configuration_Closing: Configuration")
            ' A result of 0 calls DataSaved and cancels closing if that returns False. A result of
            ' 2 cancels outright, and any other value lets the form close unsaved.
            Select Case SaveChangedData(Me, DataChanged, Nothing)
                Case 0
                    If Not DataSaved() Then e.Cancel = True
                Case 2
                    e.Cancel = True
            End Select

            ' The service prompt appears only when the form has no owner.
            If Owner Is Nothing Then
                Try
                    ' Any status other than Running prompts the user. Answering anything but Yes
                    ' requests that the service be stopped.
                    If Utils.WindowsServiceStatus(ACClientServiceName, ".") <> ServiceControllerStatus.Running Then
                        Select Case MsgBox("Do you want to start the AtlasConnect Service?", MsgBoxStyle.YesNo)
                            Case MsgBoxResult.Yes
                                Utils.ManageWindowsService(ACClientServiceName, ServiceControllerStatus.Running, ".")
                            Case Else
                                Utils.ManageWindowsService(ACClientServiceName, ServiceControllerStatus.Stopped, ".")
                        End Select
                    ElseIf Utils.WindowsServiceStatus(ACClientServiceName, ".") = ServiceControllerStatus.Stopped Then
                        Select Case MsgBox("AtlasConnect Service is stopped. Do you want to start the service?", MsgBoxStyle.YesNo)
                            Case MsgBoxResult.Yes
                                Utils.ManageWindowsService(ACClientServiceName, ServiceControllerStatus.Running, ".")
                            Case Else
                                Utils.ManageWindowsService(ACClientServiceName, ServiceControllerStatus.Stopped, ".")
                        End Select
                    End If
                Catch ex As ACHandledException
                End Try

            End If
            Utils.AtlasTraceDebug("End Configuration_Closing: Configuration")
        Catch ex As Exception
            MessageBox.Show(ex.Message & vbCrLf & ex.StackTrace, ex.GetType().ToString, MessageBoxButtons.OK, MessageBoxIcon.Stop)
        End Try
    End Sub

    Private Sub Configuration_Activated(sender As Object, e As EventArgs) Handles Me.Activated
        ' Restores the normal cursor whenever the form regains focus.
        Me.Cursor = Cursors.Default
    End Sub

    Private Sub cmdSave_Click(sender As Object, e As EventArgs) Handles cmdSave.Click
        ' The result is ignored and the form stays open whether or not the save succeeded.
        DataSaved()
    End Sub

#End Region

End Class

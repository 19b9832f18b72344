' Lets the user choose between auto-detect, system default and manual proxy modes, and writes that
' choice into an application config file. On load, the owner form's name decides which config
' object supplies the current values. GetProxyValues and GetAddress then copy those values into
' the radio buttons and text boxes. On OK, the checked radio button becomes three True/False
' strings, and SaveProxySettings rewrites the matching appSettings entries in the config file
' chosen by the same owner name.
Imports System.Xml
Imports NorteTor

Public Class ProxySettings
#Region " Members "

      ''' <summary>
      ''' Set only in ProxySettings_Load and read only by GetProxyValues and GetAddress; the save
      ''' path never uses it.
      ''' </summary>
      Private m_ClientConfig As Config.IServiceConfig

#End Region

#Region " Functions "

      Private Sub ProxySettings_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
            Try
                  ' The owner's name, compared case-insensitively, selects the config type. Any
                  ' other name throws, which leaves m_ClientConfig Nothing and the controls at
                  ' their designer state, and the Catch below displays the error.
                  If Owner.Name.ToLower = "manualtest" Then
                        m_ClientConfig = New Config.ClientConfig()
                  ElseIf Owner.Name.ToLower = "configuration" Then
                        m_ClientConfig = New Config.ServiceConfig()
                  Else
                        Throw New Exception("Invalid request")
                  End If
                  Call GetProxyValues()
            Catch ex As Exception
                  MessageBox.Show(ex.Message & vbNewLine & ex.StackTrace, ex.GetType.ToString, MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try

      End Sub

      Private Sub btnProxyOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnProxyOk.Click
            Try
                  ' Auto-detect is saved as NO_PROXY True. The text box values are written in
                  ' every mode, even while the boxes are disabled. If no radio button is checked,
                  ' nothing is saved but the form still closes.
                  If rdAutoDetect.Checked = True Then
                        SaveProxySettings("True", "False", "False", txtProxyAddress.Text, txtPort.Text, txtProxyUsername.Text, txtProxyPassword.Text)
                  ElseIf rdSystemDef.Checked = True Then
                        SaveProxySettings("False", "True", "False", txtProxyAddress.Text, txtPort.Text, txtProxyUsername.Text, txtProxyPassword.Text)
                  ElseIf rdManualProxy.Checked = True Then
                        SaveProxySettings("False", "False", "True", txtProxyAddress.Text, txtPort.Text, txtProxyUsername.Text, txtProxyPassword.Text)
                  End If

                  ' Reached only when the save did not throw, so a failed save leaves the form
                  ' open.
                  Me.Close()

            Catch ex As Exception
                  MessageBox.Show(ex.Message & vbNewLine & ex.StackTrace, ex.GetType.ToString, MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try
      End Sub

      Private Sub btnProxyCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnProxyCancel.Click
            Me.Close()
      End Sub

      ''' <summary>
      ''' Shared by all three radio buttons. Setting another button's Checked to False raises this
      ''' handler again, which takes the same branch, so the cascade ends there. Only manual mode
      ''' enables the address, port and credential boxes.
      ''' </summary>
      Private Sub rdAutoDetect_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles rdManualProxy.CheckedChanged, rdAutoDetect.CheckedChanged, rdSystemDef.CheckedChanged
            If rdAutoDetect.Checked = True Then
                  rdAutoDetect.Checked = True
                  rdSystemDef.Checked = False
                  rdManualProxy.Checked = False
                  txtProxyAddress.Enabled = False
                  txtPort.Enabled = False
                  txtProxyUsername.Enabled = False
                  txtProxyPassword.Enabled = False
            ElseIf rdSystemDef.Checked = True Then
                  rdAutoDetect.Checked = False
                  rdSystemDef.Checked = True
                  rdManualProxy.Checked = False
                  txtProxyAddress.Enabled = False
                  txtPort.Enabled = False
                  txtProxyUsername.Enabled = False
                  txtProxyPassword.Enabled = False
            ElseIf rdManualProxy.Checked = True Then
                  rdAutoDetect.Checked = False
                  rdSystemDef.Checked = False
                  rdManualProxy.Checked = True
                  txtProxyAddress.Enabled = True
                  txtPort.Enabled = True
                  txtProxyUsername.Enabled = True
                  txtProxyPassword.Enabled = True
            End If
      End Sub

      Private Sub txtPort_Validating(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles txtPort.Validating
            ' Rejects non-numeric text, and magnitudes at or above Long.MaxValue, by keeping focus
            ' in the box. Decimals still pass because CLng rounds them, so 12.6 becomes 13 and 080
            ' becomes 80.
            If IsNumeric(txtPort.Text) = False OrElse Math.Abs(CDbl(txtPort.Text)) >= Long.MaxValue Then
                  MsgBox("Port number must be a numeric integer.", MsgBoxStyle.Exclamation, "Validation Error")
                  e.Cancel = True
            Else
                  txtPort.Text = CStr(CLng(txtPort.Text))
            End If
      End Sub

      Private Sub GetProxyValues()
            ' Maps the two flags to a mode: True/False means system default and False/True means
            ' manual. Any other combination, including both True, falls through to auto-detect.
            ' GetAddress runs in every branch.
            If m_ClientConfig.DefaultProxy = True And m_ClientConfig.ManualProxy = False Then
                  rdAutoDetect.Checked = False
                  rdSystemDef.Checked = True
                  rdManualProxy.Checked = False
                  txtProxyAddress.Enabled = False
                  txtPort.Enabled = False
                  txtProxyUsername.Enabled = False
                  txtProxyPassword.Enabled = False
                  Call GetAddress()
            ElseIf m_ClientConfig.DefaultProxy = False And m_ClientConfig.ManualProxy = True Then
                  rdAutoDetect.Checked = False
                  rdSystemDef.Checked = False
                  rdManualProxy.Checked = True
                  txtProxyAddress.Enabled = True
                  txtPort.Enabled = True
                  txtProxyUsername.Enabled = True
                  txtProxyPassword.Enabled = True
                  Call GetAddress()
            Else
                  rdAutoDetect.Checked = True
                  rdSystemDef.Checked = False
                  rdManualProxy.Checked = False
                  txtProxyAddress.Enabled = False
                  txtPort.Enabled = False
                  txtProxyUsername.Enabled = False
                  txtProxyPassword.Enabled = False
                  Call GetAddress()
            End If

      End Sub

      Private Sub GetAddress()
            txtProxyAddress.Text = m_ClientConfig.ProxyAddress
            txtPort.Text = CStr(m_ClientConfig.ProxyPort)
            txtProxyUsername.Text = m_ClientConfig.ProxyUserName
            txtProxyPassword.Text = m_ClientConfig.ProxyPassword
      End Sub

      Private Sub SaveProxySettings(ByVal noProxy As String, ByVal dProxy As String, ByVal mProxy As String, ByVal mAddress As String, ByVal mPort As String, ByVal pUser As String, ByVal pPassword As String)
            ' A fresh document is read from disk on each save, so only the seven keys handled
            ' below are changed in the file.
            Dim m_ConfigDoc As New System.Xml.XmlDocument
            ' Applies the same owner-name rule as ProxySettings_Load. For any other name nothing
            ' is loaded, the appSettings lookup below finds no element, and the resulting
            ' exception is shown by btnProxyOk_Click.
            If Owner.Name.ToLower = "manualtest" Then
                  m_ConfigDoc.Load(Application.StartupPath & "\ZalveTor.exe.config")
            ElseIf Owner.Name.ToLower = "configuration" Then
                  m_ConfigDoc.Load(Application.StartupPath & "\atlasconnectservice.exe.config")
            End If

            ' Only the first appSettings element is scanned, and only existing add entries whose
            ' key matches are changed. Keys missing from the file are not created, and key
            ' matching is case-sensitive.
            For Each nd As XmlNode In m_ConfigDoc.GetElementsByTagName("appSettings")(0).ChildNodes
                  If nd.LocalName.ToLower = "add" Then
                        If nd.Attributes("key").Value = "NO_PROXY" Then
                              nd.Attributes("value").Value = noProxy
                        ElseIf nd.Attributes("key").Value = "DEFAULT_PROXY" Then
                              nd.Attributes("value").Value = dProxy
                        ElseIf nd.Attributes("key").Value = "MANUAL_PROXY" Then
                              nd.Attributes("value").Value = mProxy
                        ElseIf nd.Attributes("key").Value = "PROXYADDRESS" Then
                              nd.Attributes("value").Value = mAddress
                        ElseIf nd.Attributes("key").Value = "PROXY_PORT" Then
                              nd.Attributes("value").Value = mPort
                        ElseIf nd.Attributes("key").Value = "PROXY_USERNAME" Then
                              nd.Attributes("value").Value = pUser
                        ElseIf nd.Attributes("key").Value = "PROXY_PASSWORD" Then
                              nd.Attributes("value").Value = pPassword
                        End If
                  End If

            Next

            ' Saves over the same file that was loaded above.
            If Owner.Name.ToLower = "manualtest" Then
                  m_ConfigDoc.Save(Application.StartupPath & "\ZalveTor.exe.config")
            ElseIf Owner.Name.ToLower = "configuration" Then
                  m_ConfigDoc.Save(Application.StartupPath & "\atlasconnectservice.exe.config")
            End If
      End Sub
#End Region

End Class

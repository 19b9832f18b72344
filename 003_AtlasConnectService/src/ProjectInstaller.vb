<System.ComponentModel.RunInstaller(True)> Public Class ProjectInstaller
    Inherits System.Configuration.Install.Installer

    Dim acServiceKey As String = String.Empty

    'Installer overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Component Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Component Designer
    'It can be modified using the Component Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.ServiceProcessInstaller1 = New System.ServiceProcess.ServiceProcessInstaller()
        Me.ServiceInstaller1 = New System.ServiceProcess.ServiceInstaller()
        '
        'ServiceProcessInstaller1
        '
        Me.ServiceProcessInstaller1.Account = System.ServiceProcess.ServiceAccount.LocalSystem
        Me.ServiceProcessInstaller1.Password = Nothing
        Me.ServiceProcessInstaller1.Username = Nothing
        '
        'ServiceInstaller1
        '
        Me.ServiceInstaller1.DisplayName = "AtlasConnect"
        Me.ServiceInstaller1.ServiceName = "AtlasConnect"
        Me.ServiceInstaller1.StartType = System.ServiceProcess.ServiceStartMode.Automatic
        '
        'ProjectInstaller
        '
        Me.Installers.AddRange(New System.Configuration.Install.Installer() {Me.ServiceProcessInstaller1, Me.ServiceInstaller1})

    End Sub

    Friend WithEvents ServiceProcessInstaller1 As System.ServiceProcess.ServiceProcessInstaller
    Friend WithEvents ServiceInstaller1 As System.ServiceProcess.ServiceInstaller

    Public Sub New()
        MyBase.New()

        'This call is required by the Component Designer.
        InitializeComponent()

        ' Retrieve configuration service key
        Dim xDoc As Xml.Linq.XDocument = Xml.Linq.XDocument.Load(IO.Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly().Location) & "\AtlasConnectService.exe.config")
        Dim serviceKeys = From c In xDoc.Elements("configuration").Elements("appSettings").Elements("add") _
                    Where c.Attribute("key").Value = "AtlasServiceKey" _
                    Select c.Attribute("value").Value.Trim
        ' The key stays empty when no AtlasServiceKey entry exists, giving plain "AtlasConnect"
        ' names. Two entries make Single throw and the installer fails to construct.
        If serviceKeys.Count > 0 Then
            acServiceKey = serviceKeys.Single
        End If

        Dim svcSource As Diagnostics.EventLogInstaller

        ' - Main service event log
        svcSource = New Diagnostics.EventLogInstaller
        ' The source is per instance, so keyed installs log under separate sources.
        svcSource.Source = "AtlasConnect" & acServiceKey

        Me.Installers.Add(svcSource)

        ' - Add new source for AC auto update
        svcSource = New Diagnostics.EventLogInstaller
        ' This source carries no key, so all instances share it, and uninstalling one leaves it.
        svcSource.Source = "ACAutoUpdate"
        svcSource.UninstallAction = System.Configuration.Install.UninstallAction.NoAction

        Me.Installers.Add(svcSource)

        ' Add delete of local machine registry run-time key used in older versions of AC 5
        Dim regRunKey As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("Software\Microsoft\Windows\CurrentVersion\Run", True)
        ' OpenSubKey returns Nothing when the Run key is absent.
        If regRunKey Is Nothing = False _
            AndAlso regRunKey.GetValue("ACServiceController") Is Nothing = False _
            Then
            regRunKey.DeleteValue("ACServiceController")
        End If
        If regRunKey Is Nothing = False Then regRunKey.Close()
    End Sub

    Private Sub ProjectInstaller_AfterInstall(sender As Object, e As System.Configuration.Install.InstallEventArgs) Handles Me.AfterInstall

    End Sub

    Private Sub ProjectInstaller_BeforeInstall(sender As Object, e As System.Configuration.Install.InstallEventArgs) Handles Me.BeforeInstall

        ' These names must match the event source and the Disposed handler. For example, key "02"
        ' gives "AtlasConnect02".
        ServiceInstaller1.DisplayName = "AtlasConnect" & acServiceKey
        ServiceInstaller1.ServiceName = "AtlasConnect" & acServiceKey

    End Sub
    Private Sub ProjectInstaller_BeforeUninstall(sender As Object, e As System.Configuration.Install.InstallEventArgs) Handles Me.BeforeUninstall

        ' Uninstall must target the same keyed name that install created.
        ServiceInstaller1.DisplayName = "AtlasConnect" & acServiceKey
        ServiceInstaller1.ServiceName = "AtlasConnect" & acServiceKey

    End Sub

    Public Overrides Sub Uninstall(ByVal savedState As System.Collections.IDictionary)

        MyBase.Uninstall(savedState)

    End Sub

    Private Sub ProjectInstaller_Disposed(sender As Object, e As EventArgs) Handles Me.Disposed

        ' This runs on every disposal, after install or uninstall.
        Dim acSvcCtrl As New System.ServiceProcess.ServiceController("AtlasConnect" & acServiceKey)

        Try
            If acSvcCtrl.Status = ServiceProcess.ServiceControllerStatus.Running Then
                acSvcCtrl.Stop()
                ' Stop only requests the stop.
                acSvcCtrl.WaitForStatus(ServiceProcess.ServiceControllerStatus.Stopped)
            End If
        Catch ex As InvalidOperationException
            ' Status throws when no service by this name exists, as after an uninstall or a failed
            ' install: there is nothing to stop.
        Finally
            acSvcCtrl.Dispose()
        End Try

    End Sub
End Class

' Names the installed Windows service after the AtlasServiceKey setting of
' AtlasConnectService.exe.config. The constructor reads the key, and the install and uninstall
' handlers both append it to "AtlasCompressService".
Imports System.Collections.Generic
Imports System.ComponentModel
Imports System.Configuration.Install
Imports System.Data.SqlClient


<RunInstaller(True)> Partial Public Class ProjectInstaller
    Inherits System.Configuration.Install.Installer
    Public Sub New()
        MyBase.New()

        'This call is required by the Component Designer.
        InitializeComponent()

        'Read in Key from the File and check if its a Channel Install
        Dim strConfigFilePath As String
        ' The file read is the AtlasConnect service's config beside this assembly, not this
        ' service's own config.
        strConfigFilePath = System.IO.Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly.Location) + "\AtlasConnectService.exe.config"
        Dim xConfigFile As System.Xml.Linq.XDocument = System.Xml.Linq.XDocument.Load(strConfigFilePath)
        Dim strACKeyList As System.Collections.Generic.IEnumerable(Of System.String) = From strAppSettingsKey As System.Xml.Linq.XElement In xConfigFile.Elements("configuration").Elements("appSettings").Elements("add") Where strAppSettingsKey.Attribute("key").Value = "AtlasServiceKey" Select strAppSettingsKey.Attribute("value").Value.Trim()
        ' With no matching entry the key stays empty and the name is plain AtlasCompressService;
        ' Single throws if the key appears twice.
        If strACKeyList.Count > 0 Then
            acServiceKey = strACKeyList.Single
        End If

    End Sub
    ''' <summary>
    ''' VB runs this initializer after MyBase.New and before the constructor body, so the empty
    ''' default never overwrites the key read there.
    ''' </summary>
    Private acServiceKey As String = String.Empty
    Private Sub ProjectInstaller_AfterInstall(ByVal sender As System.Object, ByVal e As System.Configuration.Install.InstallEventArgs) Handles MyBase.AfterInstall

    End Sub

    Private Sub ProjectInstaller_BeforeInstall(ByVal sender As System.Object, ByVal e As System.Configuration.Install.InstallEventArgs) Handles MyBase.BeforeInstall
        ServiceInstaller1.DisplayName = "AtlasCompressService" + acServiceKey
        ServiceInstaller1.ServiceName = "AtlasCompressService" + acServiceKey
    End Sub

    ''' <summary>
    ''' Uninstall rebuilds the same name (key "2" gives AtlasCompressService2), so it removes the
    ''' service that install created.
    ''' </summary>
    Private Sub ProjectInstaller_BeforeUninstall(ByVal sender As System.Object, ByVal e As System.Configuration.Install.InstallEventArgs) Handles MyBase.BeforeUninstall
        ServiceInstaller1.DisplayName = "AtlasCompressService" + acServiceKey
        ServiceInstaller1.ServiceName = "AtlasCompressService" + acServiceKey
    End Sub

    Public Overrides Sub Uninstall(ByVal savedState As System.Collections.IDictionary)

        MyBase.Uninstall(savedState)
    End Sub

End Class

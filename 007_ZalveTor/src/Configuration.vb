Imports System.Collections.Specialized
Imports CyveLor
Imports NorteTor
Imports System.Linq
Imports System.Configuration

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class Configuration
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' The controls exist only after InitializeComponent. Every WithEvents field below is Nothing
    ''' until it returns, so nothing may touch a control before this call.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The Finally makes sure the base form is disposed even if disposing the component
        ' container throws.
        Try
            ' When disposing is False the call comes from finalization, so the managed container
            ' is left alone and only the base class runs.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents btnXdsTemplateBrowse As Button
    Friend WithEvents OpenFileDialog1 As OpenFileDialog
    Friend WithEvents Label23 As Label
    Friend WithEvents optPullDecryptFile As RadioButton
    Friend WithEvents optPullEncryptFile As RadioButton
    Friend WithEvents optPullEncryptNone As RadioButton
    Friend WithEvents Label24 As Label
    Friend WithEvents optPushDecryptFile As RadioButton
    Friend WithEvents optPushEncryptFile As RadioButton
    Friend WithEvents optPushEncryptNone As RadioButton
    Friend WithEvents cboPushEncryptionLevel As ComboBox
    Friend WithEvents Label25 As Label
    Friend WithEvents Label26 As Label
    Friend WithEvents cboPullEncryptionLevel As ComboBox
    Friend WithEvents btnManageUser As Button
    Friend WithEvents chkEncryptConfig As CheckBox
    Friend WithEvents pnlOtherConfig As Panel
    Friend WithEvents btnPushArchiveDirectory As Button
    Friend WithEvents txtPushArchiveDirectory As TextBox
    Friend WithEvents lblPushArchiveDirectory As Label
    Friend WithEvents gbAdditionalMailSettings As GroupBox
    Friend WithEvents txtEmailUserName As TextBox
    Friend WithEvents Label30 As Label
    ''' <summary>
    ''' Being a NumericUpDown, its Value is a Decimal kept between Minimum and Maximum. It needs
    ''' converting before it is used as an integer port, e.g. 25D to 25.
    ''' </summary>
    Friend WithEvents txtMailServerPort As NumericUpDown
    Friend WithEvents chkEnableSsl As CheckBox
    Friend WithEvents chkEnableSmtpAuthentication As CheckBox
    Friend WithEvents txtEmailPassword As TextBox
    Friend WithEvents Label28 As Label
    Friend WithEvents Label29 As Label
    Friend WithEvents chkAlwaysSequential As CheckBox
    Friend WithEvents lblWarning As Label
    Friend WithEvents lblWarningMsg As Label

    ''' <summary>
    ''' This is per instance and resets to False each time the form is created. _configChanged above
    ''' is Shared, so it outlives any single form instance.
    ''' </summary>
    Private mblnWarnedChunkSize As Boolean

    '=====================================================================================================
    '    This is the form that will hold all of the configuration points for the service
    '=====================================================================================================

    Private Shared _configChanged As Boolean = False

    'These variables will be used to facilitate a call to the updates service.
    'I find it best to get the current client version, and where it was installed
    'from this call, as those are values that the update service can use rather my 
    'defining them here and also in the service attestation.
    Private ACServiceKey As String = ""
    Private ACClientServiceName As String = "AtlasConnect"
    Private ACUpdateServiceName As String = "ACUpdateService"
    '===============================================================================================

    Private mShuttleList() As String

    '===============================================================================================

    Private DataChanged As Boolean = False
    Private PreventDataChange As Boolean = False
    Private ShuttleChanged As Boolean
    ''' <summary>
    ''' This starts as Nothing, not an empty string. VB's = operator treats Nothing and "" as equal,
    ''' but String.Equals and .Length do not, and .Length on Nothing throws.
    ''' </summary>
    Private CurrentShuttle As String

    ''' <summary>
    ''' Keys compare without regard to case here. Add on an existing key appends a second value, and
    ''' reading that key then returns both joined by a comma, e.g. "a,b"; the indexer setter or Set
    ''' replaces the value instead.
    ''' </summary>
    Private mSettings As New NameValueCollection()

    ''' <summary>
    ''' [String] is the same type as String. The field starts empty rather than Nothing.
    ''' </summary>
    Private _User As [String] = String.Empty

    ''' <summary>
    ''' Both configuration references are Nothing until assigned, so code reading them must run
    ''' after they are set.
    ''' </summary>
    Private m_ClientConfig As NorteTor.Config.IServiceConfig
    Private m_UserConfig As NorteTor.Config.IShuttleConfig

    Private m_ShuttleParams As LogShuttleParams


End Class

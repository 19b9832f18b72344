' Runs a tray icon that watches and controls one Windows service, named "AtlasConnect" followed by
' a key read from the service's config file. On load it builds that service name and sets up
' logging. It ends itself if another copy from the same executable path is running, then creates
' the ServiceController, the context menu and a five-second timer. Each tick refreshes the service
' status and updates the tray icon, tooltip and enabled menu items to match. The menu handlers
' send stop, pause, continue or start requests, and stops and starts are logged.
Imports System.ServiceProcess
Imports System.Threading
Imports System.Management
Imports System.Runtime.InteropServices
Imports System.Drawing
Imports System.Diagnostics
Imports System.Reflection
Imports System.Security.Principal
Imports System.Text
Imports System.Xml
Imports CyveLor


Public Class ACController

#Region "Variables Declarations"
    ''' <summary>
    ''' Items 0 to 3 are Stop, Pause, Continue and Start, in the order CreateMenu adds them;
    ''' GetServiceStatus enables them by index, so that order must not change.
    ''' </summary>
    Private WithEvents SCContextMenu As ContextMenu
    Private WithEvents SCTimer As Timers.Timer
    Private ACServiceController As ServiceProcess.ServiceController
    Private Shared IsAdministrator As Boolean
    Dim ACServiceKey As String
    ''' <summary>
    ''' Holds only the base name until Load appends the AtlasServiceKey value; a key of "01" gives
    ''' "AtlasConnect01". If no key is found, the appended value is Nothing and the name stays
    ''' "AtlasConnect".
    ''' </summary>
    Dim ACClientServiceName As String = "AtlasConnect"
    Private Shared LoggedInUser As String = String.Empty
#End Region

#Region "Logging Variables Declaration"
    ''' <summary>
    ''' Its Source is set to the full service name in Load, and every entry written here uses
    ''' eventId.
    ''' </summary>
    Private elog As New EventLog()
    Private eventId As Integer = 1309
    Private AppVersion As Version
    Dim localParams As LogLocalParams
    Dim shuttleParams As LogShuttleParams
#End Region


    Private Sub ACController_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        Try

            ' The entry assembly's file name without extension is the name
            ' Process.GetProcessesByName matches against.
            Dim processName As String = System.IO.Path.GetFileNameWithoutExtension(System.Reflection.Assembly.GetEntryAssembly().Location)

            'get service key from the service's config file
            Dim ACXMLDoc As New XmlDocument
            ' If the config file is missing, Load throws here and the catch below shows it,
            ' leaving the timer, icon and controller unset.
            ACXMLDoc.Load(AppDomain.CurrentDomain.BaseDirectory & "\atlasconnectservice.exe.config")
            ' The loop does not stop on a match, so the last matching "add" wins. A file without
            ' appSettings makes the indexer return Nothing and throws, which the catch below
            ' reports.
            For Each xmlitem As XmlNode In ACXMLDoc.GetElementsByTagName("appSettings")(0).ChildNodes
                If xmlitem.LocalName.ToLower = "add" AndAlso xmlitem.Attributes("key").Value = "AtlasServiceKey" Then
                    ACServiceKey = xmlitem.Attributes("value").Value
                End If
            Next

            ACClientServiceName += ACServiceKey

            elog.Source = ACClientServiceName

            AppVersion = System.Reflection.Assembly.GetExecutingAssembly().GetName().Version

            Utils.InitializeLogger("AtlasConnect", ";" & System.Environment.MachineName & "; Version - " & AppVersion.ToString())
            shuttleParams = New LogShuttleParams("", "AtlasConnect", "", ACClientServiceName, False, "")

            Dim ManagementList As New List(Of String)

            Dim ProcessList() As Process = Process.GetProcessesByName(processName)

            ' The count includes this process, so the WMI query runs only when a second process
            ' with the same name exists.
            If ProcessList.Length > 1 Then
                Dim nList As New ArrayList

                ' Only copies started from this exact path are kept; Equals is an ordinal,
                ' case-sensitive comparison, so a same-named copy from another folder does not
                ' count.
                Dim paths As IEnumerable(Of String) = From f In GetApplicationExePath(processName) Where f.Equals(System.Reflection.Assembly.GetEntryAssembly().Location) Select f
                ' More than one match is needed because this process's own path is in the list.
                If (From g In paths Select g).Count > 1 AndAlso Not System.Reflection.Assembly.GetEntryAssembly().Location = "Empty" Then
                    elog.WriteEntry(System.Reflection.Assembly.GetEntryAssembly().Location & " process already running. Process terminated.", EventLogEntryType.Information, eventId)
                    ' Kill ends the process at once, so FormClosed and its cleanup do not run.
                    System.Diagnostics.Process.GetCurrentProcess().Kill()
                End If

            End If

            ' Constructing by name does not look the service up. If no such service exists, the
            ' first status read in GetServiceStatus throws and the tick handler ends the process.
            ACServiceController = New System.ServiceProcess.ServiceController(ACClientServiceName)

            SCNotifyIcon = New NotifyIcon

            ' The icon stays hidden while the menu is built. It has no image until the first tick
            ' five seconds later, since GetServiceStatus is the only place that sets Icon.
            SCNotifyIcon.Visible = False
            SCContextMenu = New System.Windows.Forms.ContextMenu()
            CreateMenu()

            SCNotifyIcon.ContextMenu = SCContextMenu

            SetUpTimer()
            SCNotifyIcon.Visible = True

            Dim CurrentIdentity As WindowsIdentity = WindowsIdentity.GetCurrent()
            Dim CurrentPrincipal As WindowsPrincipal = New WindowsPrincipal(CurrentIdentity)
            IsAdministrator = CurrentPrincipal.IsInRole(WindowsBuiltInRole.Administrator)
            LoggedInUser = CurrentIdentity.Name

        Catch ex As Exception
            ' The form stays open after this, with every step after the failing one skipped.
            MsgBox(ex.GetType.ToString & vbCrLf & ex.Message & vbCrLf & ex.StackTrace, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Returns the path of each running process whose text form mentions processName plus ".exe".
    ''' It pairs each Process with its WMI Win32_Process row by process id to get the executable
    ''' path.
    ''' </summary>
    Private Function GetApplicationExePath(processName As String) As List(Of String)
        Dim localResult As String = Nothing
        Dim result As New List(Of String)
        Dim nList As New ArrayList

        Dim query As String = "SELECT ProcessId, ExecutablePath, CommandLine FROM Win32_Process"
        Using searcher As ManagementObjectSearcher = New ManagementObjectSearcher(query)
            Using results As ManagementObjectCollection = searcher.Get
                ' WMI reports ProcessId as an unsigned 32-bit value, so it is converted through
                ' CUInt before CInt to compare with Process.Id.
                Dim runningProcesses = From p In Process.GetProcesses
                            Join mo In results.Cast(Of ManagementObject)() On p.Id Equals CInt(CUInt(mo("ProcessId")))
                            Select Process = p, Path = DirectCast(mo("ExecutablePath"), String), CommandLine = DirectCast(mo("CommandLine"), String)
                For Each item In runningProcesses
                    ' The anonymous type's ToString gives "{ Process = ..., Path = C:\App\X.exe,
                    ' CommandLine = ... }". Splitting on commas yields the piece " Path =
                    ' C:\App\X.exe", and only the first matching piece per process is used.
                    For Each piece As String In item.ToString.Split(","c)
                        If piece.Contains(processName & ".exe") Then
                            Dim items() As String = piece.Split("="c)
                            ' The text between the first and second "=" of the piece is taken, so
                            ' " C:\App\X.exe" becomes "C:\App\X.exe" after Trim.
                            result.Add(items(1).Trim)
                            Exit For
                        End If
                    Next
                Next
            End Using
        End Using

        If String.IsNullOrWhiteSpace(localResult) Then
            localResult = "Empty"
        End If

        Return result
    End Function
    ''' <summary>
    ''' Stops the timer before disposing the icon and controller so no tick runs against disposed
    ''' objects.
    ''' </summary>
    Private Sub ACController_FormClosed(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        If SCTimer IsNot Nothing Then
            SCTimer.Stop()
            SCTimer.Dispose()
        End If
        If SCNotifyIcon IsNot Nothing Then
            SCNotifyIcon.Visible = False
            SCNotifyIcon.Dispose()
        End If

        If ACServiceController IsNot Nothing Then
            ACServiceController.Dispose()
        End If
    End Sub
    ''' <summary>
    ''' Polls every 5000 ms, repeating until stopped in FormClosed or ExitController.
    ''' </summary>
    Private Sub SetUpTimer()
        SCTimer = New Timers.Timer
        With SCTimer
            .AutoReset = True
            ' Elapsed runs on the form's thread: Mono makes the tray window on the thread that first
            ' sets the icon, and only this one has a message loop.
            .SynchronizingObject = Me
            .Interval = 5000
            .Start()
        End With
    End Sub

    Private Sub CreateMenu()
        SCContextMenu.MenuItems.Add(New MenuItem("Stop", AddressOf StopService))
        SCContextMenu.MenuItems.Add(New MenuItem("Pause", AddressOf PauseService))
        SCContextMenu.MenuItems.Add(New MenuItem("Continue", AddressOf ContinueService))
        SCContextMenu.MenuItems.Add(New MenuItem("Start", AddressOf StartService))
        ' The separator sits at index 4, after the four items addressed by index.
        SCContextMenu.MenuItems.Add("-")
        SCContextMenu.MenuItems.Add(New MenuItem("About", AddressOf AboutBox))
        SCContextMenu.MenuItems.Add(New MenuItem("Exit", AddressOf ExitController))
    End Sub
    ''' <summary>
    ''' Any failure while polling is logged to the event log and ends the process, for example when
    ''' the named service does not exist.
    ''' </summary>
    Public Sub SCTimer_Elapsed(ByVal sender As Object, ByVal e As System.Timers.ElapsedEventArgs) Handles SCTimer.Elapsed
        Try
            GetServiceStatus()
        Catch ex As Exception
            elog.WriteEntry(ex.Message & vbCrLf & ex.StackTrace, EventLogEntryType.Error, eventId)
            Process.GetCurrentProcess.Kill()
        End Try


    End Sub

    Private Sub GetServiceStatus()
        ' ServiceController caches Status until Refresh, so without this call the icon would never
        ' change.
        ACServiceController.Refresh()
        ' Kept so it can be disposed after the new icon is assigned.
        Dim oldIcon As Icon = SCNotifyIcon.Icon
        Select Case ACServiceController.Status
            Case ServiceProcess.ServiceControllerStatus.Paused
                SCNotifyIcon.Icon = New System.Drawing.Icon(AppDomain.CurrentDomain.BaseDirectory & "\Paused_server.ico")
                SCNotifyIcon.Text = ACServiceController.DisplayName & " Service Paused"
                SCContextMenu.MenuItems(0).Enabled = False
                SCContextMenu.MenuItems(1).Enabled = False
                SCContextMenu.MenuItems(2).Enabled = True
                SCContextMenu.MenuItems(3).Enabled = False
            Case ServiceProcess.ServiceControllerStatus.Running
                SCNotifyIcon.Icon = New System.Drawing.Icon(AppDomain.CurrentDomain.BaseDirectory & "\Running_server.ico")
                SCNotifyIcon.Text = ACServiceController.DisplayName & " Service Running"
                SCContextMenu.MenuItems(0).Enabled = True
                SCContextMenu.MenuItems(1).Enabled = True
                SCContextMenu.MenuItems(2).Enabled = False
                SCContextMenu.MenuItems(3).Enabled = False
            Case ServiceProcess.ServiceControllerStatus.Stopped
                SCNotifyIcon.Icon = New System.Drawing.Icon(AppDomain.CurrentDomain.BaseDirectory & "\Stopped_server.ico")
                SCNotifyIcon.Text = ACServiceController.DisplayName & " Service Stopped"
                SCContextMenu.MenuItems(0).Enabled = False
                SCContextMenu.MenuItems(1).Enabled = False
                SCContextMenu.MenuItems(2).Enabled = False
                SCContextMenu.MenuItems(3).Enabled = True
            ' Pending states reuse the paused icon and disable all four actions, so no request is
            ' sent while a transition is in progress.
            Case ServiceProcess.ServiceControllerStatus.StartPending
                SCNotifyIcon.Icon = New System.Drawing.Icon(AppDomain.CurrentDomain.BaseDirectory & "\Paused_server.ico")
                SCNotifyIcon.Text = ACServiceController.DisplayName & " Service Start Pending"
                SCContextMenu.MenuItems(0).Enabled = False
                SCContextMenu.MenuItems(1).Enabled = False
                SCContextMenu.MenuItems(2).Enabled = False
                SCContextMenu.MenuItems(3).Enabled = False
            Case ServiceProcess.ServiceControllerStatus.StopPending
                SCNotifyIcon.Icon = New System.Drawing.Icon(AppDomain.CurrentDomain.BaseDirectory & "\Paused_server.ico")
                SCNotifyIcon.Text = ACServiceController.DisplayName & " Service Stop Pending"
                SCContextMenu.MenuItems(0).Enabled = False
                SCContextMenu.MenuItems(1).Enabled = False
                SCContextMenu.MenuItems(2).Enabled = False
                SCContextMenu.MenuItems(3).Enabled = False
            Case ServiceProcess.ServiceControllerStatus.ContinuePending
                SCNotifyIcon.Icon = New System.Drawing.Icon(AppDomain.CurrentDomain.BaseDirectory & "\Paused_server.ico")
                SCNotifyIcon.Text = ACServiceController.DisplayName & " Service Continue Pending"
                SCContextMenu.MenuItems(0).Enabled = False
                SCContextMenu.MenuItems(1).Enabled = False
                SCContextMenu.MenuItems(2).Enabled = False
                SCContextMenu.MenuItems(3).Enabled = False
            Case ServiceProcess.ServiceControllerStatus.PausePending
                SCNotifyIcon.Icon = New System.Drawing.Icon(AppDomain.CurrentDomain.BaseDirectory & "\Paused_server.ico")
                SCNotifyIcon.Text = ACServiceController.DisplayName & " Service Pause Pending"
                SCContextMenu.MenuItems(0).Enabled = False
                SCContextMenu.MenuItems(1).Enabled = False
                SCContextMenu.MenuItems(2).Enabled = False
                SCContextMenu.MenuItems(3).Enabled = False
        End Select
        ' Each tick loads the state's icon anew; the one it replaces is no longer shown.
        If oldIcon IsNot Nothing Then oldIcon.Dispose()

        ' Runs after the Select to override its enables; a running service that cannot pause ends
        ' up with only Stop enabled.
        If ACServiceController.CanPauseAndContinue = False Then
            SCContextMenu.MenuItems(1).Enabled = False
            SCContextMenu.MenuItems(2).Enabled = False
        End If

    End Sub

    ''' <summary>
    ''' Status here is the value cached at the last tick, up to five seconds old. Stop only sends
    ''' the request; the next tick shows StopPending.
    ''' </summary>
    Private Sub StopService(ByVal sender As Object, ByVal e As EventArgs)
        Try
            If ACServiceController.Status = ServiceProcess.ServiceControllerStatus.Running AndAlso ACServiceController.CanStop = True Then
                ACServiceController.Stop()

                ' Logged only when Stop returned without throwing.
                localParams = New LogLocalParams($"User {LoggedInUser}, stopped service: {ACClientServiceName}", Nothing, Utils.LogTypes.WithoutFile,
                                                     Utils.FileTransferMode.Others, "", "", "", 0, Utils.Event_Code.AtlasConnect_env, Utils.Severity_Level.Error)
                Utils.WriteToALog(localParams, shuttleParams, 2000)
            End If

        Catch ex As Exception
            MsgBox(ex.GetType.ToString & vbCrLf & ex.Message & vbCrLf & ex.StackTrace, MsgBoxStyle.Critical)
        End Try
    End Sub
    Private Sub PauseService(ByVal sender As Object, ByVal e As EventArgs)
        Try
            ' Allowed from any state except Paused, including pending ones, though the menu keeps
            ' Pause disabled in those states.
            If ((ACServiceController.Status <> System.ServiceProcess.ServiceControllerStatus.Paused) AndAlso (ACServiceController.CanPauseAndContinue)) Then
                ACServiceController.Pause()
            End If
        Catch ex As Exception
            MsgBox(ex.GetType.ToString & vbCrLf & ex.Message & vbCrLf & ex.StackTrace, MsgBoxStyle.Critical)
        End Try
    End Sub
    Private Sub ContinueService(ByVal sender As Object, ByVal e As EventArgs)
        Try
            If (ACServiceController.Status = System.ServiceProcess.ServiceControllerStatus.Paused AndAlso ACServiceController.CanPauseAndContinue) Then
                ACServiceController.Continue()
            End If
        Catch ex As Exception
            MsgBox(ex.GetType.ToString & vbCrLf & ex.Message & vbCrLf & ex.StackTrace, MsgBoxStyle.Critical)
        End Try
    End Sub
    Private Sub StartService(ByVal sender As Object, ByVal e As EventArgs)
        Try
            ' There is no CanStart-like check; starting a disabled service throws and the error is
            ' shown in the message box.
            If ACServiceController.Status = ServiceProcess.ServiceControllerStatus.Stopped Then

                ACServiceController.Start()

                ' Like the stop entry, this is written only after Start returned without throwing.
                localParams = New LogLocalParams($"User {LoggedInUser}, started service: {ACClientServiceName}", Nothing, Utils.LogTypes.WithoutFile,
                                                    Utils.FileTransferMode.Others, "", "", "", 0, Utils.Event_Code.AtlasConnect_env, Utils.Severity_Level.Error)
                Utils.WriteToALog(localParams, shuttleParams, 2000)
            End If

        Catch ex As Exception
            MsgBox(ex.GetType.ToString & vbCrLf & ex.Message & vbCrLf & ex.StackTrace, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Shows the assembly version and the full service name built in Load.
    ''' </summary>
    Private Sub AboutBox(ByVal sender As Object, ByVal e As EventArgs)
        Try
            Dim strText = New StringBuilder
            strText.AppendLine("AtlasConnect Service Controller")
            strText.AppendLine("Version: " & AppVersion.ToString())
            strText.Append("Service: " & ACClientServiceName)
            MsgBox(strText.ToString, vbInformation Or vbOKOnly)
        Catch ex As Exception
            MsgBox(ex.GetType.ToString & vbCrLf & ex.Message & vbCrLf & ex.StackTrace, MsgBoxStyle.Critical)
        End Try
    End Sub
    ''' <summary>
    ''' Stops the timer first so no tick touches the disposed icon or controller. The icon is hidden
    ''' before disposal so it does not linger in the tray. Application.Exit then closes the form,
    ''' which runs FormClosed's cleanup after this one.
    ''' </summary>
    Private Sub ExitController(ByVal sender As Object, ByVal e As EventArgs)


        Try
            If SCTimer IsNot Nothing Then
                SCTimer.Stop()
                SCTimer.Dispose()
            End If

            If SCNotifyIcon IsNot Nothing Then
                SCNotifyIcon.Visible = False
                SCNotifyIcon.Dispose()
            End If

            If ACServiceController IsNot Nothing Then
                ACServiceController.Dispose()
            End If

            Application.Exit()

        Catch ex As Exception
            MsgBox(ex.Message & vbCrLf & ex.StackTrace, MsgBoxStyle.Critical)
        End Try
    End Sub
End Class

Imports System.IO
Imports System.ServiceProcess
Imports System.Threading
Imports System.Windows.Forms
Imports CyveLor

''' <summary>
''' The AtlasConnect service (key "Test", no shuttles) run by mono-service from this test's folder,
''' started through the Service Control Manager stand-in as the suite's programs start it.
''' </summary>
Public NotInheritable Class ServiceHost
    Implements IDisposable

    Public Const ServiceName As String = "AtlasConnectTest"
    Public Shared ReadOnly Folder As String = AppDomain.CurrentDomain.BaseDirectory

    Public Sub New()
        If Directory.Exists(Path.Combine(Folder, "Logs")) Then Directory.Delete(Path.Combine(Folder, "Logs"), True)
        File.WriteAllText(Path.Combine(Folder, "atlasconnectservice.exe.config"),
            "<?xml version=""1.0"" encoding=""utf-8""?><configuration><appSettings><add key=""SHUTTLES"" value="""" /><add key=""AtlasServiceKey"" value=""Test"" />" &
            "<add key=""LOOP_WAIT_TIME"" value=""1"" /><add key=""NO_PROXY"" value=""True"" /></appSettings></configuration>")
        Utils.ManageWindowsService(ServiceName, ServiceControllerStatus.Running)
        Utils.WaitForWindowsService(ServiceName, ServiceControllerStatus.Running)
    End Sub

    Public Shared Function ServiceProcessId() As Integer
        Dim lockFile = Path.Combine(Folder, "AtlasConnectService.lock")
        Return If(File.Exists(lockFile), CInt(File.ReadAllText(lockFile).Trim()), 0)
    End Function

    ''' <summary>Polls condition until it holds or the seconds run out; returns its last answer.</summary>
    Public Shared Function WaitFor(condition As Func(Of Boolean), seconds As Integer) As Boolean
        Dim watch = Stopwatch.StartNew()
        Do Until condition()
            If watch.Elapsed.TotalSeconds > seconds Then Return False
            Thread.Sleep(250)
        Loop
        Return True
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        Dim id = ServiceProcessId()
        If Utils.WindowsServiceStatus(ServiceName) = ServiceControllerStatus.Paused Then Process.Start("kill", "-USR2 " & id).WaitForExit()
        File.Delete(Path.Combine(Folder, "AtlasConnectService.lock.paused"))
        Utils.ManageWindowsService(ServiceName, ServiceControllerStatus.Stopped)
        ' mono-service removes its lock file at once; its process is given a while to end.
        If id <> 0 AndAlso Not WaitFor(Function() Not Directory.Exists("/proc/" & id), 15) Then Process.GetProcessById(id).Kill()
    End Sub
End Class

''' <summary>
''' ACController.exe started as its own program (its Main as the entry point) in an application
''' domain of this test's folder, on a thread of its own; Driver reaches its form there.
''' </summary>
Public NotInheritable Class Controller
    Implements IDisposable

    Private ReadOnly domain As AppDomain = AppDomain.CreateDomain("ACController", Nothing, New AppDomainSetup With {.ApplicationBase = ServiceHost.Folder})
    Private ReadOnly program As New Thread(Sub() domain.ExecuteAssembly(Path.Combine(ServiceHost.Folder, "ACController.exe")))
    Public ReadOnly Driver As FormDriver

    Public Sub New()
        program.SetApartmentState(ApartmentState.STA)
        program.Start()
        Driver = CType(domain.CreateInstanceAndUnwrap(GetType(FormDriver).Assembly.FullName, GetType(FormDriver).FullName), FormDriver)
        If Not ServiceHost.WaitFor(Function() Driver.Ready, 30) Then Throw New TimeoutException("ACController did not start.")
    End Sub

    Public Function Ended(seconds As Integer) As Boolean
        Return program.Join(seconds * 1000)
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        If program.IsAlive Then Driver.Close()
        program.Join(10000)
        AppDomain.Unload(domain)
    End Sub
End Class

''' <summary>Runs in the program's application domain: works the tray icon of its ACController form.</summary>
Public Class FormDriver
    Inherits MarshalByRefObject

    Private ReadOnly Property Form As ServiceController.ACController
        Get
            Return Application.OpenForms.OfType(Of ServiceController.ACController)().FirstOrDefault()
        End Get
    End Property

    Private ReadOnly Property TrayIcon As NotifyIcon
        Get
            Return CType(GetType(ServiceController.ACController).GetField("SCNotifyIcon", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(Form), NotifyIcon)
        End Get
    End Property

    Public ReadOnly Property Ready As Boolean
        Get
            Return Form IsNot Nothing AndAlso TrayIcon IsNot Nothing AndAlso TrayIcon.Visible
        End Get
    End Property

    ''' <summary>Whether the tray icon's window was made on the form's thread, whose message loop opens its menu.</summary>
    Public ReadOnly Property TrayOnFormThread As Boolean
        Get
            Dim window = CType(GetType(NotifyIcon).GetField("window", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(TrayIcon), Control)
            Return CBool(Form.Invoke(New Func(Of Boolean)(Function() window.IsHandleCreated AndAlso Not window.InvokeRequired)))
        End Get
    End Property

    ''' <summary>One tick of the program's 5-second status timer.</summary>
    Public Sub Tick()
        Form.SCTimer_Elapsed(Nothing, Nothing)
    End Sub

    ''' <summary>The tooltip, the icon's colour and the menu's Stop, Pause, Continue, Start as "1" (enabled) or "0".</summary>
    Public Function Shown() As String
        Dim items = TrayIcon.ContextMenu.MenuItems
        Return TrayIcon.Text & "|" & TrayIcon.Icon.ToBitmap().GetPixel(8, 8).Name & "|" & String.Concat(Enumerable.Range(0, 4).Select(Function(i) If(items(i).Enabled, "1", "0")))
    End Function

    Private pending As IAsyncResult

    ''' <summary>Clicks a menu item on the form's thread; waits for its handler unless it opens a message box.</summary>
    Public Sub Click(text As String, Optional wait As Boolean = True)
        Dim item = TrayIcon.ContextMenu.MenuItems.Cast(Of MenuItem)().First(Function(m) m.Text = text)
        If wait Then Form.Invoke(New Action(AddressOf item.PerformClick)) Else pending = Form.BeginInvoke(New Action(AddressOf item.PerformClick))
    End Sub

    ''' <summary>The text of the open message box, which is then closed; returns once the clicked handler has.</summary>
    Public Function MessageBoxText() As String
        Dim box As Form = Nothing
        ServiceHost.WaitFor(Function()
                                box = Application.OpenForms.Cast(Of Form)().FirstOrDefault(Function(f) f.GetType().Name = "MessageBoxForm")
                                Return box IsNot Nothing
                            End Function, 10)
        Dim text = CStr(box.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(box))
        box.Invoke(New Action(AddressOf box.Close))
        Form.EndInvoke(pending)
        Return text
    End Function

    Public Sub Close()
        If Form IsNot Nothing Then Form.Invoke(New Action(AddressOf Form.Close))
    End Sub
End Class

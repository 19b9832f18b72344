Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Reflection
Imports System.Runtime.Remoting
Imports System.Runtime.Remoting.Channels
Imports System.Runtime.Remoting.Channels.Tcp
Imports System.Threading
Imports System.Windows.Forms

''' <summary>
''' ZalveTor.exe run as its own program (its Main, no arguments: the Manual Test window) in a process
''' started from this test's folder, so that its Application.StartupPath (the process's first
''' argument on Mono) is this folder; Driver works its forms there over remoting.
''' </summary>
Public NotInheritable Class ZalveTorProgram
    Implements IDisposable

    Public Shared ReadOnly Folder As String = AppDomain.CurrentDomain.BaseDirectory
    Private ReadOnly program As Process
    Public ReadOnly Driver As FormDriver

    ''' <summary>The program's process: ZalveTor.exe in a domain with its own config; the driver is published on the port given.</summary>
    <STAThread>
    Public Shared Sub Main(args As String())
        Dim domain = AppDomain.CreateDomain("ZalveTor", Nothing, New AppDomainSetup With {.ApplicationBase = Folder, .ConfigurationFile = Path.Combine(Folder, "ZalveTor.exe.config")})
        domain.SetData("port", CInt(args(0)))
        domain.DoCallBack(AddressOf FormDriver.Publish)
        domain.ExecuteAssembly(Path.Combine(Folder, "ZalveTor.exe"))
    End Sub

    Public Sub New()
        Dim listener As New TcpListener(IPAddress.Loopback, 0)
        listener.Start()
        Dim port = CType(listener.LocalEndpoint, IPEndPoint).Port
        listener.Stop()
        program = Process.Start(New ProcessStartInfo("mono", """" & Path.Combine(Folder, "ZalveTor.Tests.exe") & """ " & port) With {.UseShellExecute = False, .WorkingDirectory = Folder})
        If ChannelServices.GetChannel("tcp") Is Nothing Then ChannelServices.RegisterChannel(New TcpClientChannel(), False)
        Driver = CType(Activator.GetObject(GetType(FormDriver), "tcp://127.0.0.1:" & port & "/driver"), FormDriver)
        If Not Server.WaitFor(Function()
                                  Try
                                      Return Driver.Ready
                                  Catch ex As Exception
                                      Return False
                                  End Try
                              End Function, 30) Then Throw New TimeoutException("ZalveTor did not start.")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Try
            Driver.Quit()
        Catch ex As Exception
            ' The program has ended.
        End Try
        If Not program.WaitForExit(10000) Then program.Kill()
    End Sub
End Class

''' <summary>
''' Runs in the program's process and application domain. Forms and controls are named as in the designer;
''' every call runs on the program's thread. Message boxes are answered (Answer: "Yes", "No",
''' "OK", "Cancel") and their texts kept; a dialog named in Expect is filled and its button pressed.
''' </summary>
Public Class FormDriver
    Inherits MarshalByRefObject

    Private ReadOnly messages As New List(Of String)
    Private ReadOnly expected As New Dictionary(Of String, String())
    Private answering As Windows.Forms.Timer
    Public Property Answer As String = "Yes"

    Public Shared Sub Publish()
        ChannelServices.RegisterChannel(New TcpServerChannel(New Hashtable From {{"port", AppDomain.CurrentDomain.GetData("port")}, {"bindTo", "127.0.0.1"}}, Nothing), False)
        RemotingServices.Marshal(New FormDriver, "driver")
    End Sub

    Public Overrides Function InitializeLifetimeService() As Object
        Return Nothing
    End Function

    Private ReadOnly Property Main As Form
        Get
            Return Application.OpenForms.OfType(Of ZalveTor.ManualTest)().FirstOrDefault()
        End Get
    End Property

    Public ReadOnly Property Ready As Boolean
        Get
            ' Invoke runs on the program's thread only once the window has its creating thread, which
            ' Mono sets after the handle: until then it would run the call on this thread.
            If Main Is Nothing OrElse Not Main.InvokeRequired Then Return False
            OnUi(Sub()
                     answering = New Windows.Forms.Timer With {.Interval = 100}
                     AddHandler answering.Tick, AddressOf AnswerDialogs
                     answering.Start()
                 End Sub)
            Return True
        End Get
    End Property

    Private Sub OnUi(action As Action)
        Main.Invoke(action)
    End Sub

    Private Function FindForm(name As String) As Form
        Return Application.OpenForms.Cast(Of Form)().Last(Function(f) f.Name = name)
    End Function

    Private Function Find(form As String, control As String) As Control
        Return FindForm(form).Controls.Find(control, True).Single()
    End Function

    Private Sub AnswerDialogs(sender As Object, e As EventArgs)
        For Each form In Application.OpenForms.Cast(Of Form)().ToArray()
            If form.GetType().Name = "MessageBoxForm" Then
                messages.Add(CStr(form.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(form)))
                Dim buttons = CType(form.GetType().GetField("buttons", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(form), Button()).Where(Function(b) b IsNot Nothing)
                Dim pressed = If(buttons.FirstOrDefault(Function(b) b.Text.Replace("&", "") = Answer), buttons.First())
                pressed.PerformClick()
            ElseIf expected.ContainsKey(form.Name) AndAlso form.Visible Then
                Dim values = expected(form.Name)
                expected.Remove(form.Name)
                For i = 0 To values.Length - 2 Step 2
                    form.Controls.Find(values(i), True).Single().Text = values(i + 1)
                Next
                CType(form.Controls.Find(values.Last(), True).Single(), Button).PerformClick()
            End If
        Next
    End Sub

    ''' <summary>Shows a form of ZalveTor (a fresh one) with the named open form as its owner, or none.</summary>
    Public Sub Open(form As String, Optional owner As String = Nothing, Optional user As String = Nothing)
        OnUi(Sub()
                 Dim shown = CType(Activator.CreateInstance(GetType(ZalveTor.ManualTest).Assembly.GetType("ZalveTor." & form)), Form)
                 If user IsNot Nothing Then CallByName(shown, "User", CallType.Let, user)
                 shown.Show(If(owner Is Nothing, Nothing, FindForm(owner)))
             End Sub)
    End Sub

    ''' <summary>When the named dialog opens: sets the Text of controls (name, text, name, text …), then presses the last named button.</summary>
    Public Sub Expect(form As String, ParamArray controlsThenButton As String())
        OnUi(Sub() expected(form) = controlsThenButton)
    End Sub

    Public Function Value(form As String, control As String, Optional [property] As String = "Text") As String
        Dim result As String = Nothing
        OnUi(Sub() result = CStr(CallByName(Find(form, control), [property], CallType.Get)))
        Return result
    End Function

    Public Sub SetValue(form As String, control As String, value As Object, Optional [property] As String = "Text")
        OnUi(Sub() CallByName(Find(form, control), [property], CallType.Let, value))
    End Sub

    Public Function Items(form As String, control As String) As String()
        Dim result As String() = Nothing
        OnUi(Sub() result = CType(Find(form, control), ComboBox).Items.Cast(Of Object)().Select(Function(i) CStr(i)).ToArray())
        Return result
    End Function

    Public Sub Click(form As String, control As String)
        OnUi(Sub() CType(Find(form, control), Button).PerformClick())
    End Sub

    ''' <summary>Raises an event of a control through its On… method, as the control does on user input.</summary>
    Public Sub Raise(form As String, control As String, onEvent As String)
        OnUi(Sub()
                 Dim target = Find(form, control)
                 target.GetType().GetMethod(onEvent, BindingFlags.NonPublic Or BindingFlags.Instance, Nothing, {GetType(EventArgs)}, Nothing).Invoke(target, {EventArgs.Empty})
             End Sub)
    End Sub

    ''' <summary>Validates the form's controls (their Validating handlers); False when one refused.</summary>
    Public Function ValidateForm(form As String) As Boolean
        Dim result As Boolean
        OnUi(Sub() result = FindForm(form).ValidateChildren())
        Return result
    End Function

    Public Function IsOpen(form As String) As Boolean
        Dim result As Boolean
        OnUi(Sub() result = Application.OpenForms.Cast(Of Form)().Any(Function(f) f.Name = form))
        Return result
    End Function

    Public Sub Close(form As String)
        OnUi(Sub() FindForm(form).Close())
    End Sub

    ''' <summary>The texts of the message boxes answered since the last call.</summary>
    Public Function TakeMessages() As String
        Dim result As String = Nothing
        OnUi(Sub()
                 result = String.Join(vbLf, messages)
                 messages.Clear()
             End Sub)
        Return result
    End Function

    Public Sub Quit()
        If Main IsNot Nothing Then OnUi(AddressOf Main.Close)
    End Sub
End Class

' Stand-in for the process lookup of System.Diagnostics.Process that ACController's single-copy
' check makes, compiled as source into ACController only, in its root namespace so that the
' program's plain "Process" names it. On Mono every other managed program's process is named
' after the runtime ("mono-sgen"), so a second copy could never find the first by name; here a
' process of mono that runs an .exe is named after that .exe, as Windows names it.
Imports System.IO

Namespace Global.ServiceController

    Friend Class Process
        ''' <summary>The image of every managed program's process: mono itself.</summary>
        Private Shared ReadOnly Runtime As String = Global.System.Diagnostics.Process.GetCurrentProcess().MainModule.FileName
        Private ReadOnly running As Global.System.Diagnostics.Process

        Private Sub New(running As Global.System.Diagnostics.Process)
            Me.running = running
        End Sub

        Public ReadOnly Property Id As Integer
            Get
                Return running.Id
            End Get
        End Property

        ''' <summary>
        ''' For a process of mono, the name of the first .exe on its command line less the extension;
        ''' else the process's own name.
        ''' </summary>
        Public ReadOnly Property ProcessName As String
            Get
                Try
                    If running.MainModule.FileName = Runtime Then
                        Dim program As String = File.ReadAllText("/proc/" & running.Id & "/cmdline").Split(ControlChars.NullChar).FirstOrDefault(Function(a) a.EndsWith(".exe", StringComparison.OrdinalIgnoreCase))
                        If program IsNot Nothing Then Return Path.GetFileNameWithoutExtension(program)
                    End If
                    Return running.ProcessName
                Catch ex As Exception
                    ' The process has ended, or is not this user's.
                    Return String.Empty
                End Try
            End Get
        End Property

        Public Shared Function GetProcesses() As Process()
            Return Global.System.Diagnostics.Process.GetProcesses().Select(Function(p) New Process(p)).ToArray()
        End Function

        Public Shared Function GetProcessesByName(processName As String) As Process()
            Return GetProcesses().Where(Function(p) String.Equals(p.ProcessName, processName, StringComparison.OrdinalIgnoreCase)).ToArray()
        End Function

        Public Shared Function GetCurrentProcess() As Process
            Return New Process(Global.System.Diagnostics.Process.GetCurrentProcess())
        End Function

        Public Sub Kill()
            running.Kill()
        End Sub
    End Class
End Namespace

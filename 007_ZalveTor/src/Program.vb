Imports CyveLor

''' <summary>
''' Starts ZalveTor: the Manual Test window without arguments, else the command line
''' (ZalveTor.exe /MODE LIST|PUSH|PULL|TESTSHUTTLE /KEY value …).
''' </summary>
Public Class Program
    Inherits Helper

    <STAThread>
    Public Shared Sub Main(ByVal args As String())
        ' Without arguments only the Manual Test window runs; the command-line path below is never
        ' reached.
        If args.Length = 0 Then
            Application.EnableVisualStyles()
            Application.Run(New ManualTest)
            Return
        End If

        Try
            Dim commandHelper As New CommandHelper With {.CommandArguments = args}
            ' When "/?" is present, parsing is skipped, so the check below shows help unless
            ' ParamsAndValues already holds a mode.
            If Not args.Contains("/?") Then commandHelper.ParseCommandArguments()
            ' Help is printed and nothing runs when there is no parsed table or the table lacks
            ' the mode key.
            If commandHelper.ParamsAndValues Is Nothing OrElse Not commandHelper.ParamsAndValues.ContainsKey(Param_Mode) Then
                commandHelper.GetCommandHelp()
                Return
            End If

            Dim behaviour As CommandBase
            Dim userConfig As NorteTor.Config.IShuttleConfig = commandHelper.UserConfig
            ' Every mode other than List, Push and TestShuttle, Pull included, runs the pull
            ' behaviour.
            Select Case New Program().GetModeFromString(CStr(commandHelper.ParamsAndValues(Param_Mode)))
                Case TransferModes.List
                    behaviour = New ListCommandBehaviour
                Case TransferModes.Push
                    behaviour = New PushCommandBehaviour
                Case TransferModes.TestShuttle
                    behaviour = New ShuttleCommandBehaviour
                    ' Only TestShuttle can replace the parsed user config, and only when the
                    ' shuttle parameter is given; that parameter's value builds the ShuttleConfig.
                    If commandHelper.ParamsAndValues.ContainsKey(Param_Shuttle) Then userConfig = New NorteTor.Config.ShuttleConfig(CStr(commandHelper.ParamsAndValues(Param_Shuttle)))
                Case Else
                    behaviour = New PullCommandBehaviour
            End Select
            behaviour.ParamsAndValues = commandHelper.ParamsAndValues
            behaviour.ClientConfig = New NorteTor.Config.ClientConfig()
            behaviour.UserConfig = userConfig
            AddHandler behaviour.WriteLog, AddressOf Console.WriteLine
            behaviour.Execute()
        Catch ex As Exception
            Console.WriteLine(ex.Message)
        End Try
    End Sub
End Class

' Runs a configured shuttle by executing a push and then a pull with this command's own UserConfig
' and ClientConfig, echoing each child's log lines to the console.
Imports CyveLor.Utils

Public Class ShuttleCommandBehaviour
    Inherits CommandBase
    ''' <summary>
    ''' Declared WithEvents, so each new child assigned here has its WriteLog routed to
    ''' consoleClient_WriteLog.
    ''' </summary>
    Private WithEvents consoleClient As CommandBase = Nothing

    ''' <summary>
    ''' Implements base class method
    ''' </summary>
    ''' <remarks></remarks>
    Protected Overrides Sub GetRequiredParamItems()
        Dim paramList As New Hashtable
        paramList.Add(Param_Mode, Status_Required)
        paramList.Add(Param_Shuttle, Status_Required)
        RequiredParamItems = paramList
    End Sub

    ''' <summary>
    ''' Executes shuttle handler and monitors events
    ''' </summary>
    ''' <remarks></remarks>
    Protected Overloads Overrides Sub ExecuteCommand()

        Try
            If UserConfig.PushFiles Then
                Me.consoleClient = New PushCommandBehaviour
                ' With ParamsAndValues set to Nothing, the push command applies no parameter
                ' defaults and relies on the shared UserConfig alone.
                Me.consoleClient.ParamsAndValues = Nothing
                Me.consoleClient.UserConfig = Me.UserConfig
                Me.consoleClient.ClientConfig = Me.ClientConfig
                Me.consoleClient.Execute()
            End If
            If UserConfig.PullFiles Then
                Me.consoleClient = New PullCommandBehaviour
                Me.consoleClient.ParamsAndValues = Nothing
                Me.consoleClient.UserConfig = Me.UserConfig
                Me.consoleClient.ClientConfig = Me.ClientConfig
                Me.consoleClient.Execute()
            End If
            ' Reached only if neither child threw; any exception is rethrown.
            Me.OnWriteLog("Shuttle " & UserConfig.SectionName & " executed successfully.")
        Catch ex As Exception
            Throw
        End Try
    End Sub

    Private Sub consoleClient_WriteLog(ByVal message As String) Handles consoleClient.WriteLog
        Console.WriteLine(message)
    End Sub

    ''' <summary>
    ''' Not called at this scope
    ''' </summary>
    ''' <remarks></remarks>
    Protected Overrides Sub WriteStatistics()
    End Sub
End Class

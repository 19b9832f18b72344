Imports System.ServiceProcess

''' <summary>
''' The AtlasConnect Windows service: runs one Shuttle for each name in the SHUTTLES setting.
''' </summary>
Partial Public Class AtlasConnectService
    Inherits ServiceBase

    ''' <summary>
    ''' The field initializer runs before the constructor body, so the constructor can already read
    ''' the service name from this configuration.
    ''' </summary>
    Private ReadOnly m_ServiceConfig As New NorteTor.Config.ServiceConfig()
    ''' <summary>
    ''' Filled once in OnStart. Pause and continue stop and restart these same instances instead of
    ''' building new ones.
    ''' </summary>
    Private ReadOnly m_Shuttles As New List(Of Shuttle)

    ''' <summary>
    ''' Hands the instance to the service control manager, which then drives OnStart, OnStop,
    ''' OnPause and OnContinue.
    ''' </summary>
    Public Shared Sub Main()
        ServiceBase.Run(New AtlasConnectService())
    End Sub

    Public Sub New()
        ServiceName = m_ServiceConfig.ACClientServiceName
        ' With this set, pause and continue requests reach OnPause and OnContinue rather than
        ' being refused.
        CanPauseAndContinue = True
    End Sub

    Protected Overrides Sub OnStart(ByVal args() As String)
        CyveLor.Utils.InitializeLogger("AtlasConnect", ";" & Environment.MachineName & "; Version - " & m_ServiceConfig.ACClientVersion.ToString())
        ' Entries are split on commas and trimmed, and blank ones are skipped, so "A, ,B" yields
        ' shuttles "A" and "B". A shuttle whose constructor throws is logged under its untrimmed
        ' name and left out, and the rest are still built.
        For Each shuttleName As String In m_ServiceConfig.Shuttles.Split(","c)
            If shuttleName.Trim() <> String.Empty Then
                Try
                    m_Shuttles.Add(New Shuttle(shuttleName.Trim(), m_ServiceConfig))
                Catch ex As Exception
                    LogShuttleError(shuttleName, ex)
                End Try
            End If
        Next
        StartShuttles()
    End Sub

    Protected Overrides Sub OnStop()
        StopShuttles()
    End Sub

    Protected Overrides Sub OnPause()
        StopShuttles()
    End Sub

    Protected Overrides Sub OnContinue()
        StartShuttles()
    End Sub

    ''' <summary>A shuttle that fails to start is logged and leaves the others running.</summary>
    Private Sub StartShuttles()
        For Each shuttle As Shuttle In m_Shuttles
            ' Cleared before each start. StopShuttles sets it back to True, so pause then continue
            ' moves it False, True, False.
            shuttle.mServiceStopped = False
            Try
                shuttle.StartShuttle()
            Catch ex As Exception
                ' Start failures are logged under the shuttle's configured section name, not the
                ' text taken from SHUTTLES.
                LogShuttleError(shuttle.m_ShuttleConfig.SectionName, ex)
            End Try
        Next
    End Sub

    ''' <summary>
    ''' There is no handler here, so an exception from one StopShuttle call ends the loop and
    ''' reaches OnStop or OnPause.
    ''' </summary>
    Private Sub StopShuttles()
        For Each shuttle As Shuttle In m_Shuttles
            shuttle.mServiceStopped = True
            shuttle.StopShuttle()
        Next
    End Sub

    ''' <summary>
    ''' The message always says "could not start", whether construction or StartShuttle failed. The
    ''' service name goes in the process-name slot, and the severity is Error.
    ''' </summary>
    Private Sub LogShuttleError(ByVal shuttleName As String, ByVal ex As Exception)
        CyveLor.Utils.WriteToALog(New CyveLor.LogLocalParams("Shuttle " & shuttleName & " could not start.", ex, CyveLor.Utils.LogTypes.ShuttleLog, CyveLor.Utils.FileTransferMode.Common, "", "", "", 0, CyveLor.Utils.Event_Code.AtlasConnect_Exceptions, CyveLor.Utils.Severity_Level.Error),
                                  New CyveLor.LogShuttleParams("", shuttleName, "", m_ServiceConfig.ACClientServiceName, False, ""))
    End Sub
End Class

Imports CyveLor.CyveLor
Imports CyveLor
Imports AtlasCompression
Imports System.IO
Imports System.Timers

Partial Public Class CompressShuttle

#Region "Class and Global Variables"

    Private EmailTo() As String
    Private EmailFrom As String
    Private EmailServer As String
    Private MailInfo(2) As String
    'For Log4net logging
    Private ACClientServiceName As String = "AtlasConnect"
    Private ACCompressServiceName As String = "AtlasCompressService"

    'For Log4net logging to Port
    Private LogToPort As Boolean = False
    Private LogToPortServerIP As String = String.Empty
    Private LogToPortServerPort As Integer = 9050

    Private localParams As CyveLor.LogLocalParams
    Private shuttleParams As CyveLor.LogShuttleParams
    Private WithEvents mTimerCompressBeforePush As New System.Timers.Timer()
    Private WithEvents mTimerDecompressAfterPull As New System.Timers.Timer()
    Public mCompressServiceConfig As CompressServiceConfig
#End Region

    Public mServiceStopped As Boolean

    ''' <summary>
    ''' Reads the shuttle's section; its timers start with StartShuttle. ACServiceKey is the
    ''' AtlasServiceKey that the installed service names end with.
    ''' </summary>
    Sub New(ByVal SectionName As String, ByVal ACServiceKey As String)
        mCompressServiceConfig = New CompressServiceConfig(SectionName)
        'Set the Interval for File queryTimer
        mTimerCompressBeforePush.Interval = mCompressServiceConfig.IntervalPush * 1000
        mTimerDecompressAfterPull.Interval = mCompressServiceConfig.IntervalPull * 1000

        ACClientServiceName &= ACServiceKey
        ACCompressServiceName &= ACServiceKey
        shuttleParams = New CyveLor.LogShuttleParams(mCompressServiceConfig.UserName, mCompressServiceConfig.SectionName, mCompressServiceConfig.SiteID, ACCompressServiceName, False, "")
        InitiateCyveLorVariables()
        ' The work starts once the AtlasConnect service is seen running.
        mServiceStopped = True
    End Sub

    Public Sub StartShuttle()
        If mCompressServiceConfig.PushFiles And mCompressServiceConfig.CompressBeforePush Then
            mTimerCompressBeforePush.Start()
            WriteActivity("CompressBeforePush Shuttle Started : " & mCompressServiceConfig.SectionName, CyveLor.Utils.FileTransferMode.Push)
        End If
        If mCompressServiceConfig.PullFiles And mCompressServiceConfig.DecompressAfterPull Then
            mTimerDecompressAfterPull.Start()
            WriteActivity("DecompressAfterPull Shuttle Started : " & mCompressServiceConfig.SectionName, CyveLor.Utils.FileTransferMode.Pull)
        End If
    End Sub

    ''' <summary>
    ''' A tick already running finishes its work; with mServiceStopped set it does not restart its
    ''' timer.
    ''' </summary>
    Public Sub StopShuttle()
        mTimerCompressBeforePush.Stop()
        WriteActivity("CompressBeforePush Shuttle Stopped : " & mCompressServiceConfig.SectionName, CyveLor.Utils.FileTransferMode.Push)
        mTimerDecompressAfterPull.Stop()
        WriteActivity("DecompressAfterPull Shuttle Stopped : " & mCompressServiceConfig.SectionName, CyveLor.Utils.FileTransferMode.Pull)
    End Sub

    ''' <summary>Activities are logged in debug or transfer-log mode only.</summary>
    Private Sub WriteActivity(ByVal message As String, ByVal mode As CyveLor.Utils.FileTransferMode)
        If mCompressServiceConfig.TransLogMode Or mCompressServiceConfig.DebugMode Then
            localParams = New CyveLor.LogLocalParams(message, Nothing, CyveLor.Utils.LogTypes.ShuttleLog, mode, "", "", "", 0, CyveLor.Utils.Event_Code.AtlasConnect_Activities, CyveLor.Utils.Severity_Level.Info)
            CyveLor.Utils.WriteToALog(localParams, shuttleParams, 2000)
        End If
    End Sub

    Private Sub WriteError(ByVal ex As Exception, ByVal mode As CyveLor.Utils.FileTransferMode)
        localParams = New CyveLor.LogLocalParams("", ex, CyveLor.Utils.LogTypes.ShuttleLog, mode, "", "", "", 0, CyveLor.Utils.Event_Code.AtlasConnect_Exceptions, CyveLor.Utils.Severity_Level.Error)
        CyveLor.Utils.WriteToALog(localParams, shuttleParams, 2000)
    End Sub

    ''' <summary>
    ''' Zips up to MaxFilesToCompress files of the push folder into one archive for the AtlasConnect
    ''' service to push. The shuttle's compress state is the busy flag shared with that service: a
    ''' tick that finds it set leaves the folder alone.
    ''' </summary>
    Private Sub mTimerCompressBeforePush_Elapsed(ByVal sender As Object, ByVal e As ElapsedEventArgs) Handles mTimerCompressBeforePush.Elapsed
        If Not mCompressServiceConfig.PushFiles Or Not mCompressServiceConfig.CompressBeforePush Then
            Exit Sub
        End If
        Dim flagSet As Boolean = False
        Try
            mTimerCompressBeforePush.Stop()
            If Utils.WindowsServiceStatus(ACClientServiceName, ".") <> ServiceProcess.ServiceControllerStatus.Running Then
                Exit Sub
            End If
            WriteActivity("Entered mTimerCompressBeforePush_Elapsed:" & mCompressServiceConfig.SectionName & " : Timer Elapsed: " & mCompressServiceConfig.IntervalPush & " seconds" & ACCompressServiceName, CyveLor.Utils.FileTransferMode.Push)

            If Utils.GetCompressServiceState(mCompressServiceConfig.SectionName) = 0 Then
                Utils.SetCompressServiceState(mCompressServiceConfig.SectionName, 1)
                flagSet = True
                Utils.CompressBeforePush(mCompressServiceConfig.PushDirectory, mCompressServiceConfig.ArchiveDirectory, mCompressServiceConfig.PushSearchPattern, mCompressServiceConfig.PushMatchExpression, mCompressServiceConfig.PushFileExpression, mCompressServiceConfig.MaxFilesToCompress, mCompressServiceConfig.PullTempExt, mCompressServiceConfig.ArchiveMode, mCompressServiceConfig.ThresholdLimitToArchive, mCompressServiceConfig.SectionName, mCompressServiceConfig.PushHoldDownLoop, ACClientServiceName, ACCompressServiceName, mCompressServiceConfig.AlwaysSequential, True, 2000)
            End If
        Catch ex As Exception
            WriteError(ex, CyveLor.Utils.FileTransferMode.Push)
        Finally
            ' Only the tick that set the flag clears it, so another's compression is not cut short.
            If flagSet Then Utils.SetCompressServiceState(mCompressServiceConfig.SectionName, 0)
            WriteActivity("End mTimerCompressBeforePush_Elapsed: " & ACCompressServiceName, CyveLor.Utils.FileTransferMode.Push)
            If Not mServiceStopped Then mTimerCompressBeforePush.Start()
        End Try
    End Sub

    ''' <summary>
    ''' Extracts the pulled zips into the pull folder; a failed attempt is retried PullHoldDownLoop
    ''' times, two seconds apart. A zip that is empty or cannot be read goes to ACError.
    ''' </summary>
    Private Sub mTimerDecompressAfterPull_Elapsed(ByVal sender As Object, ByVal e As ElapsedEventArgs) Handles mTimerDecompressAfterPull.Elapsed
        If Not mCompressServiceConfig.PullFiles Or Not mCompressServiceConfig.DecompressAfterPull Then
            Exit Sub
        End If
        Try
            mTimerDecompressAfterPull.Stop()
            If Utils.WindowsServiceStatus(ACClientServiceName, ".") <> ServiceProcess.ServiceControllerStatus.Running Then
                Exit Sub
            End If
            WriteActivity("Entered mTimerDecompressAfterPull_Elapsed:" & mCompressServiceConfig.SectionName & " : Timer Elapsed: " & mCompressServiceConfig.IntervalPull & " seconds" & ACCompressServiceName, CyveLor.Utils.FileTransferMode.Pull)

            Dim LoopCount As Integer = 0
            While LoopCount <= mCompressServiceConfig.PullHoldDownLoop
                Try
                    Utils.DecompressAfterPull(mCompressServiceConfig.PullDirectory, mCompressServiceConfig.PullMatchExpression, mCompressServiceConfig.PullFileExpression, mCompressServiceConfig.SectionName, ACCompressServiceName, "*.zip", mCompressServiceConfig.PullHoldDownLoop, mCompressServiceConfig.Url)
                    Exit While
                Catch ex As Exception
                    If LoopCount = mCompressServiceConfig.PullHoldDownLoop Then
                        Throw
                    End If
                    localParams = New CyveLor.LogLocalParams("", ex, CyveLor.Utils.LogTypes.ShuttleLog, CyveLor.Utils.FileTransferMode.Pull, "", "", "", 0, CyveLor.Utils.Event_Code.AtlasConnect_Activities, CyveLor.Utils.Severity_Level.Warn)
                    CyveLor.Utils.WriteToALog(localParams, shuttleParams, 2000)
                    Threading.Thread.Sleep(2000)
                End Try
                LoopCount += 1
            End While
        Catch ex As Exception
            WriteError(ex, CyveLor.Utils.FileTransferMode.Pull)
        Finally
            WriteActivity("End mTimerDecompressAfterPull_Elapsed:  " & ACCompressServiceName, CyveLor.Utils.FileTransferMode.Pull)
            If Not mServiceStopped Then mTimerDecompressAfterPull.Start()
        End Try
    End Sub

#Region "Initialize CyveLor variables"
    ''' <summary>
    ''' Sets the Library Variables to the vars in this progam
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub InitiateCyveLorVariables()
        'Steps to connect CyveLor
        '1. initialize the variables in CyveLor - done once per session
        Utils.LibProcessName = shuttleParams.ProcessName
        ' shuttleParams must be filled in before this runs; otherwise these values are read from
        ' an unset field.
        Utils.LibShuttle = shuttleParams.ShuttleName
        Utils.LibSiteID = shuttleParams.SiteID
    End Sub
#End Region

End Class

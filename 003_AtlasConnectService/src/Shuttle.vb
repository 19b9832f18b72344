' Runs one configured transfer section on timers: pull, push, archive compression,
' compress-before-push and decompress-after-pull, each against an AC server. Transfers go through
' the NorteTor Push/Pull classes or through XDS provide-and-register and retrieve calls. The
' constructor reads the section and service settings, sets each timer's interval after validation,
' and reads the loop wait time and service-name suffix from the executable's config file.
' StartShuttle checks directories and, for XDS, certificates before starting the timers, and
' StopShuttle stops them. The AC server version chooses the pull and push clients and sets
' capability flags on the shared shuttle config; WriteClientSystemInfo fetches it at start, and
' the push and pull ticks fetch it again whenever it is Nothing.
Imports System.ServiceProcess
Imports System.Xml
Imports Atlas.IHE.XDSTransfer

''' <summary>
''' One shuttle per config section. Each timer's Elapsed handler stops its own timer while working
''' and restarts it in a Finally unless the service has stopped or paused meanwhile, so every job
''' runs one at a time per timer.
''' </summary>
Public Class Shuttle

    ''' <summary>
    ''' Public flag read by Xds_PushFiles between files and by the timers' handlers as they end.
    ''' Setting it ends the current XDS push batch after the file being sent, and keeps a handler
    ''' still running from restarting its timer after StopShuttle.
    ''' </summary>
    Public mServiceStopped As Boolean
    ''' <summary>
    ''' Settings for this section. Every handler reads it, and the push and pull handlers also write
    ''' ACServerVersion back into it, so they share it across threads.
    ''' </summary>
    Public m_ShuttleConfig As NorteTor.Config.ShuttleConfig
    ''' <summary>
    ''' Service-wide settings: proxy, service name, LoopWaitTime (used between XDS retries) and
    ''' DisableWriteClientSystemInfo.
    ''' </summary>
    Private m_ServiceConfig As NorteTor.Config.ServiceConfig

    ''' <summary>
    ''' Pull and push do the transfers. Their intervals are assigned in SetACClientTimer only when
    ''' the direction is on and passes validation.
    ''' </summary>
    Private WithEvents mTimerPull As New System.Timers.Timer()
    Private WithEvents mTimerPush As New System.Timers.Timer()
    ''' <summary>
    ''' Archive compression runs on the push interval and is started only for non-XDS push with
    ''' ArchiveMode "3" or "4".
    ''' </summary>
    Private WithEvents mCompressArchive As New System.Timers.Timer()
    ''' <summary>
    ''' Started in StartShuttle whenever either direction is on; its interval is fixed at 300000 ms.
    ''' </summary>
    Private WithEvents mTimerLog As New System.Timers.Timer()

    Private atlasTraceSource As TraceSource
    ''' <summary>
    ''' Chosen by GetACServerVersion from the server version, so both stay Nothing until a version
    ''' fetch succeeds. The non-XDS push and pull ticks rely on that fetch having run first.
    ''' </summary>
    Private pullClient As NorteTor.IPull
    Private pushClient As NorteTor.IPush
    Dim isInstallIdRestricted As Boolean = False

    ' One per thread: the timers' handlers run at once on pool threads, each building its entry here
    ' before writing it.
    <ThreadStatic> Private Shared localParams As CyveLor.LogLocalParams
    ''' <summary>
    ''' Built in the constructor and rebuilt in GetLoopWaitTime, so every log entry after
    ''' construction carries ACCompressServiceName.
    ''' </summary>
    Private shuttleParams As CyveLor.LogShuttleParams
    ''' <summary>
    ''' Milliseconds. It is replaced by LOOP_WAIT_TIME from the config file. Only the compress and
    ''' decompress handlers sleep on it; the XDS retry loops use m_ServiceConfig.LoopWaitTime
    ''' instead.
    ''' </summary>
    Private loopWaitTime As Integer = 2000

    ''' <summary>
    ''' GetLoopWaitTime appends AtlasServiceKey to both names. A key "02", for example, gives
    ''' "AtlasConnect02", the name the compress handlers check with WindowsServiceStatus.
    ''' </summary>
    Private ACClientServiceName As String = "AtlasConnect"
    Private ACCompressServiceName As String = "AtlasConnect"

#Region "Additional Member Variables for this class"
    ''' <summary>
    ''' Compress-before-push and decompress-after-pull run alongside the push and pull timers on
    ''' their own intervals.
    ''' </summary>
    Private WithEvents mTimerCompressBeforePush As New System.Timers.Timer()
    Private WithEvents mTimerDecompressAfterPull As New System.Timers.Timer()
#End Region

    ''' <summary>
    ''' Builds the section config, assigns intervals (which runs push/pull validation and logs
    ''' failures), and reads the loop wait time. No timer starts here; StartShuttle does that.
    ''' </summary>
    Public Sub New(ByVal SectionName As String, ByVal ServiceConfig As NorteTor.Config.ServiceConfig)
        m_ServiceConfig = ServiceConfig
        ' All later setup reads from this object, so it must be built before the trace source,
        ' shuttleParams and timers.
        m_ShuttleConfig = New NorteTor.Config.ShuttleConfig(SectionName)
        atlasTraceSource = New TraceSource(m_ServiceConfig.ACClientServiceName)
        atlasTraceSource.TraceEvent(TraceEventType.Start, 10020101, $"Enter: Shuttle.Constructor")
        ' Provisional. GetLoopWaitTime replaces it with one built from the suffixed
        ' ACCompressServiceName, so validation errors logged by SetACClientTimer just below go out
        ' under this first one.
        shuttleParams = New CyveLor.LogShuttleParams(m_ShuttleConfig.UserName, m_ShuttleConfig.SectionName, m_ShuttleConfig.SiteID, m_ServiceConfig.ACClientServiceName, False, "")
        ' Must come after m_ShuttleConfig exists. Validation messages written here use the
        ' provisional shuttleParams.
        SetACClientTimer()
        ' Reads the executable's config file. A missing file or appSettings element makes the
        ' constructor throw.
        GetLoopWaitTime()
#Region "Additional Code for this class"

        ' Compress-before-push and decompress-after-pull reuse the push and pull intervals, given
        ' in seconds. IntervalPush 60 becomes 60000 ms. A direction that is off may have none (0),
        ' and its timers never start.
        If m_ShuttleConfig.PushFiles Then mTimerCompressBeforePush.Interval = m_ShuttleConfig.IntervalPush * 1000
        ' Logged even when push is off, in which case it shows the timer's default interval.
        atlasTraceSource.TraceEvent(TraceEventType.Information, 11020102, "CompressBeforePush Interval time set: " & mTimerCompressBeforePush.Interval)

        If m_ShuttleConfig.PullFiles Then mTimerDecompressAfterPull.Interval = m_ShuttleConfig.IntervalPull * 1000
        atlasTraceSource.TraceEvent(TraceEventType.Information, 11020103, "DecompressAfterPull Interval time set: " & mTimerDecompressAfterPull.Interval)

#End Region
        atlasTraceSource.TraceEvent(TraceEventType.Start, 10020110, "Exit: Shuttle.Constructor")
    End Sub

    ''' <summary>
    ''' Push and pull intervals are assigned only when the direction is on and its validation passes.
    ''' Validation failures are written to the log.
    ''' </summary>
    Private Sub SetACClientTimer()
        ' ValidatePush returns True when push is off, so the PushFiles test is what skips a
        ' disabled direction. With IntervalPush 30 the interval becomes 30000 ms. If validation
        ' fails, the interval stays at the timer default.
        If ValidatePush() AndAlso m_ShuttleConfig.PushFiles Then
            mTimerPush.Interval = m_ShuttleConfig.IntervalPush * 1000
            atlasTraceSource.TraceEvent(TraceEventType.Information, 10020102, "Push Interval time set: " & mTimerPush.Interval)
        End If
        If ValidatePull() AndAlso m_ShuttleConfig.PullFiles Then
            mTimerPull.Interval = m_ShuttleConfig.IntervalPull * 1000
            atlasTraceSource.TraceEvent(TraceEventType.Information, 10020103, "Pull Interval time set: " & mTimerPull.Interval)
        End If

        ' Shares the push interval; it is not gated on validation as mTimerPush is.
        If m_ShuttleConfig.PushFiles Then mCompressArchive.Interval = m_ShuttleConfig.IntervalPush * 1000
        mTimerLog.Interval = 300000               '5 minutes

        atlasTraceSource.TraceEvent(TraceEventType.Information, 10020104, "Compress Archive Interval time set: " & mCompressArchive.Interval)
        atlasTraceSource.TraceEvent(TraceEventType.Information, 10020105, "Log Interval time set: " & mTimerLog.Interval)
    End Sub

    Private Sub GetACServerVersion()
        ' The server's version string is parsed by System.Version, which throws on a malformed
        ' string. Callers catch that: WriteClientSystemInfo logs and returns, and the tick
        ' handlers log and reset ACServerVersion.
        m_ShuttleConfig.ACServerVersion = New System.Version(NorteTor.Transfer.GetServerVersion(m_ServiceConfig, m_ShuttleConfig))
        atlasTraceSource.TraceEvent(TraceEventType.Information, 10020106, "Get AC Server Version: " & m_ShuttleConfig.ACServerVersion.ToString)

        ' Thresholds compared below. Each comparison uses System.Version ordering, component by
        ' component.
        Dim AC4_0_7_20 As New System.Version("4.0.7.20")
        Dim AC4_0_0_1 As New System.Version("4.0.0.1")
        Dim AC4_0_8_1 As New System.Version("4.0.8.1")
        Dim AC5_0_0_1 As New System.Version("5.0.0.1")

        'If the version is below 4.0.7.20 then there is no server logging of file transfers
        If m_ShuttleConfig.ACServerVersion < AC4_0_7_20 Then
            m_ShuttleConfig.ServerLoggingOfFileTransfer = False
        Else
            m_ShuttleConfig.ServerLoggingOfFileTransfer = True
        End If

        If m_ShuttleConfig.ACServerVersion < AC4_0_0_1 Then
            pullClient = New NorteTor.PullAC1
            pushClient = New NorteTor.PushAC1
        Else
            pullClient = New NorteTor.PullMain
            pushClient = New NorteTor.PushMain
        End If

        If m_ShuttleConfig.ACServerVersion < AC4_0_8_1 Then
            m_ShuttleConfig.Is408AndAboveServer = False
        Else
            m_ShuttleConfig.Is408AndAboveServer = True
        End If


        ' Begin set the initial value of the isInstallIdRestricted flag, which is used to restrict install ID to GUID or not GUID.
        If m_ShuttleConfig.ACServerVersion < AC5_0_0_1 Then
            isInstallIdRestricted = True
        Else
            isInstallIdRestricted = False
        End If
        ' End set the initial value of the isInstallIdRestricted flag

    End Sub

    Public Sub StartShuttle()
        atlasTraceSource.TraceEvent(TraceEventType.Start, 10020301, $"Enter: Shuttle.StartShuttle")

        ' The directory is checked once here. If it is missing, the pull timer is not started and
        ' nothing re-checks until the service is restarted, as the logged message says.
        If m_ShuttleConfig.PullFiles Then
            If Not System.IO.Directory.Exists(m_ShuttleConfig.PullDirectory) Then
                atlasTraceSource.TraceEvent(TraceEventType.Information, 10020303, "Pull directory " & m_ShuttleConfig.PullDirectory & " does not exist for Shuttle: " & m_ShuttleConfig.SectionName & ". Please check the folder and restart the service.")
                localParams = New CyveLor.LogLocalParams("Pull directory " & m_ShuttleConfig.PullDirectory & " does not exist for Shuttle: " & m_ShuttleConfig.SectionName & ". Please check the folder and restart the service.", Nothing, CyveLor.Utils.LogTypes.ShuttleLog, CyveLor.Utils.FileTransferMode.Pull, "", "", "", 0, CyveLor.Utils.Event_Code.AtlasConnect_Activities, CyveLor.Utils.Severity_Level.Error)
                CyveLor.Utils.WriteToALog(localParams, shuttleParams, 2000)
            Else
                ' For XDS pull, the timer starts only if CheckX509Certificate passes; a failure is
                ' logged inside that function and pull stays off.
                If m_ShuttleConfig.EnableXDSPull Then
                    ' The certificate test targets the retrieve-document-set URL, the endpoint the
                    ' XDS pull calls.
                    If CheckX509Certificate(m_ShuttleConfig.RetrieveDocumentSetUrl, IheHelper.IheMode.Pull, CyveLor.Utils.FileTransferMode.Pull) Then
                        mTimerPull.Start()
                        atlasTraceSource.TraceEvent(TraceEventType.Information, 10020304, "Pull Shuttle Timer Started : " & m_ShuttleConfig.SectionName)
                        If m_ShuttleConfig.DebugMode Or m_ShuttleConfig.TransExcepMode Then
                            localParams = New CyveLor.LogLocalParams("Pull Shuttle Timer Started : " & m_ShuttleConfig.SectionName, Nothing, CyveLor.Utils.LogTypes.ShuttleLog, CyveLor.Utils.FileTransferMode.Pull, "", "", "", 0, CyveLor.Utils.Event_Code.AtlasConnect_Activities, CyveLor.Utils.Severity_Level.Info)
                            CyveLor.Utils.WriteToALog(localParams, shuttleParams, 2000)
                        End If
                    End If
                Else
                    ' Non-XDS pull starts with no certificate check.
                    mTimerPull.Start()
                    atlasTraceSource.TraceEvent(TraceEventType.Information, 10020305, "Pull Shuttle Timer Started : " & m_ShuttleConfig.SectionName)
                    If m_ShuttleConfig.DebugMode Or m_ShuttleConfig.TransExcepMode Then
                        localParams = New CyveLor.LogLocalParams("Pull Shuttle Timer Started : " & m_ShuttleConfig.SectionName, Nothing, CyveLor.Utils.LogTypes.ShuttleLog, CyveLor.Utils.FileTransferMode.Pull, "", "", "", 0, CyveLor.Utils.Event_Code.AtlasConnect_Activities, CyveLor.Utils.Severity_Level.Info)
                        CyveLor.Utils.WriteToALog(localParams, shuttleParams, 2000)
                    End If

                End If
            End If
        End If

        ' Push follows the same pattern as pull, checking the provide-and-register URL for XDS
        ' push.
        If m_ShuttleConfig.PushFiles Then
            If Not System.IO.Directory.Exists(m_ShuttleConfig.PushDirectory) Then
                atlasTraceSource.TraceEvent(TraceEventType.Information, 10020307, "Push directory " & m_ShuttleConfig.PushDirectory & " does not exist for Shuttle: " & m_ShuttleConfig.SectionName & ". Please check the folder and restart the service.")
                localParams = New CyveLor.LogLocalParams("Push directory " & m_ShuttleConfig.PushDirectory & " does not exist for Shuttle: " & m_ShuttleConfig.SectionName & ". Please check the folder and restart the service.", Nothing, CyveLor.Utils.LogTypes.ShuttleLog, CyveLor.Utils.FileTransferMode.Push, "", "", "", 0, CyveLor.Utils.Event_Code.AtlasConnect_Activities, CyveLor.Utils.Severity_Level.Error)
                CyveLor.Utils.WriteToALog(localParams, shuttleParams, 2000)
            Else
                If m_ShuttleConfig.EnableXdsPush Then
                    If CheckX509Certificate(m_ShuttleConfig.ProvideAndRegisterUrl, IheHelper.IheMode.Push, CyveLor.Utils.FileTransferMode.Push) Then
                        mTimerPush.Start()
                        atlasTraceSource.TraceEvent(TraceEventType.Information, 10020308, "Push Shuttle Timer Started : " & m_ShuttleConfig.SectionName)
                        If m_ShuttleConfig.DebugMode Or m_ShuttleConfig.TransExcepMode Then
                            localParams = New CyveLor.LogLocalParams("Push Shuttle Timer Started : " & m_ShuttleConfig.SectionName, Nothing, CyveLor.Utils.LogTypes.ShuttleLog, CyveLor.Utils.FileTransferMode.Push, "", "", "", 0, CyveLor.Utils.Event_Code.AtlasConnect_Activities, CyveLor.Utils.Severity_Level.Info)
                            CyveLor.Utils.WriteToALog(localParams, shuttleParams, 2000)
                        End If
                    End If
                Else
                    mTimerPush.Start()
                    atlasTraceSource.TraceEvent(TraceEventType.Information, 10020309, "Push Shuttle Timer Started : " & m_ShuttleConfig.SectionName)
                    If m_ShuttleConfig.DebugMode Or m_ShuttleConfig.TransExcepMode Then
                        localParams = New CyveLor.LogLocalParams("Push Shuttle Timer Started : " & m_ShuttleConfig.SectionName, Nothing, CyveLor.Utils.LogTypes.ShuttleLog, CyveLor.Utils.FileTransferMode.Push, "", "", "", 0, CyveLor.Utils.Event_Code.AtlasConnect_Activities, CyveLor.Utils.Severity_Level.Info)
                        CyveLor.Utils.WriteToALog(localParams, shuttleParams, 2000)
                    End If
                End If
            End If
        End If

        'CompressArchive  <--- (handles compress based on archive mode)
        If m_ShuttleConfig.PushFiles And Not m_ShuttleConfig.EnableXdsPush And (m_ShuttleConfig.ArchiveMode = "3" Or m_ShuttleConfig.ArchiveMode = "4") Then
            mCompressArchive.Start()
            atlasTraceSource.TraceEvent(TraceEventType.Information, 10020310, "Compress Archive Timer Started : " & m_ShuttleConfig.SectionName)
            If m_ShuttleConfig.DebugMode Or m_ShuttleConfig.TransExcepMode Then
                localParams = New CyveLor.LogLocalParams("Compress Archive Timer Started : " & m_ShuttleConfig.SectionName, Nothing, CyveLor.Utils.LogTypes.ShuttleLog, CyveLor.Utils.FileTransferMode.Push, "", "", "", 0, CyveLor.Utils.Event_Code.AtlasConnect_Activities, CyveLor.Utils.Severity_Level.Info)
                CyveLor.Utils.WriteToALog(localParams, shuttleParams, 2000)
            End If
        End If


        'mTimerLog
        If m_ShuttleConfig.PullFiles Or m_ShuttleConfig.PushFiles Then
            mTimerLog.Start()
            atlasTraceSource.TraceEvent(TraceEventType.Information, 10020311, "Logging Timer Started : " & m_ShuttleConfig.SectionName)

            atlasTraceSource.TraceEvent(TraceEventType.Information, 10020312, "Begin calling method WriteACClientComputerInfo")
            WriteClientSystemInfo()
            atlasTraceSource.TraceEvent(TraceEventType.Information, 10020313, "End calling method WriteACClientComputerInfo")
        End If

#Region "Additional Code for this class"

        'mTimerCompressBeforePush
        If m_ShuttleConfig.PushFiles And m_ShuttleConfig.CompressBeforePush Then
            mTimerCompressBeforePush.Start()
            atlasTraceSource.TraceEvent(TraceEventType.Information, 11020204, "CompressBeforePush Shuttle Started : " & m_ShuttleConfig.SectionName)

            If m_ShuttleConfig.DebugMode Or m_ShuttleConfig.TransExcepMode Then
                localParams = New CyveLor.LogLocalParams("CompressBeforePush Shuttle Started : " & m_ShuttleConfig.SectionName, Nothing, CyveLor.Utils.LogTypes.ShuttleLog, CyveLor.Utils.FileTransferMode.Push, "", "", "", 0, CyveLor.Utils.Event_Code.AtlasConnect_Activities, CyveLor.Utils.Severity_Level.Info)
                CyveLor.Utils.WriteToALog(localParams, shuttleParams, 2000)
            End If
        End If

        'mTimerDecompressAfterPull 
        If m_ShuttleConfig.PullFiles And m_ShuttleConfig.DecompressAfterPull Then
            mTimerDecompressAfterPull.Start()
            atlasTraceSource.TraceEvent(TraceEventType.Information, 11020205, "DecompressAfterPull Shuttle Started : " & m_ShuttleConfig.SectionName)

            If m_ShuttleConfig.DebugMode Or m_ShuttleConfig.TransExcepMode Then
                localParams = New CyveLor.LogLocalParams("DecompressAfterPull Shuttle Started : " & m_ShuttleConfig.SectionName, Nothing, CyveLor.Utils.LogTypes.ShuttleLog, CyveLor.Utils.FileTransferMode.Pull, "", "", "", 0, CyveLor.Utils.Event_Code.AtlasConnect_Activities, CyveLor.Utils.Severity_Level.Info)
                CyveLor.Utils.WriteToALog(localParams, shuttleParams, 2000)
            End If
        End If
#End Region

        atlasTraceSource.TraceEvent(TraceEventType.Stop, 10020312, $"Exit: Shuttle.StartShuttle")
    End Sub

    Public Sub StopShuttle()
        ' Stopping a timer does not interrupt an Elapsed handler that is already running; with
        ' mServiceStopped set, it does not restart its timer as it ends. An XDS push batch in
        ' progress also watches mServiceStopped between files.
        atlasTraceSource.TraceEvent(TraceEventType.Start, 10020401, $"Enter: Shuttle.StopShuttle")

        'Stop timers
        mTimerPush.Stop()
        atlasTraceSource.TraceEvent(TraceEventType.Information, 10020402, "Push Shuttle Timer Stopped : " & m_ShuttleConfig.SectionName)
        If m_ShuttleConfig.DebugMode Or m_ShuttleConfig.TransExcepMode Then
            localParams = New CyveLor.LogLocalParams("Push Shuttle Timer Stopped : " & m_ShuttleConfig.SectionName, Nothing, CyveLor.Utils.LogTypes.ShuttleLog, CyveLor.Utils.FileTransferMode.Push, "", "", "", 0, CyveLor.Utils.Event_Code.AtlasConnect_Activities, CyveLor.Utils.Severity_Level.Info)
            CyveLor.Utils.WriteToALog(localParams, shuttleParams, 2000)
        End If

        mTimerPull.Stop()
        atlasTraceSource.TraceEvent(TraceEventType.Information, 10020403, "Pull Shuttle Timer Stopped : " & m_ShuttleConfig.SectionName)
        If m_ShuttleConfig.DebugMode Or m_ShuttleConfig.TransExcepMode Then
            localParams = New CyveLor.LogLocalParams("Pull Shuttle Timer Stopped : " & m_ShuttleConfig.SectionName, Nothing, CyveLor.Utils.LogTypes.ShuttleLog, CyveLor.Utils.FileTransferMode.Pull, "", "", "", 0, CyveLor.Utils.Event_Code.AtlasConnect_Activities, CyveLor.Utils.Severity_Level.Info)
            CyveLor.Utils.WriteToALog(localParams, shuttleParams, 2000)
        End If

        mCompressArchive.Stop()
        atlasTraceSource.TraceEvent(TraceEventType.Information, 10020404, "Archive Compression Timer Stopped : " & m_ShuttleConfig.SectionName)
        If m_ShuttleConfig.DebugMode Or m_ShuttleConfig.TransExcepMode Then
            localParams = New CyveLor.LogLocalParams("Archive Compression Timer Stopped : " & m_ShuttleConfig.SectionName, Nothing, CyveLor.Utils.LogTypes.ShuttleLog, CyveLor.Utils.FileTransferMode.Pull, "", "", "", 0, CyveLor.Utils.Event_Code.AtlasConnect_Activities, CyveLor.Utils.Severity_Level.Info)
            CyveLor.Utils.WriteToALog(localParams, shuttleParams, 2000)
        End If

        mTimerLog.Stop()
        atlasTraceSource.TraceEvent(TraceEventType.Information, 10020405, "Logging Timer Stopped : " & m_ShuttleConfig.SectionName)
        If m_ShuttleConfig.DebugMode Or m_ShuttleConfig.TransExcepMode Then
            localParams = New CyveLor.LogLocalParams("Logging Timer Stopped : " & m_ShuttleConfig.SectionName, Nothing, CyveLor.Utils.LogTypes.ShuttleLog, CyveLor.Utils.FileTransferMode.Pull, "", "", "", 0, CyveLor.Utils.Event_Code.AtlasConnect_Activities, CyveLor.Utils.Severity_Level.Info)
            CyveLor.Utils.WriteToALog(localParams, shuttleParams, 2000)
        End If

#Region "Additional Code for this class"
        mTimerCompressBeforePush.Stop()
        atlasTraceSource.TraceEvent(TraceEventType.Information, 11020302, "CompressBeforePush Shuttle Stopped : " & m_ShuttleConfig.SectionName)
        If m_ShuttleConfig.DebugMode Or m_ShuttleConfig.TransExcepMode Then
            localParams = New CyveLor.LogLocalParams("CompressBeforePush Shuttle Stopped : " & m_ShuttleConfig.SectionName, Nothing, CyveLor.Utils.LogTypes.ShuttleLog, CyveLor.Utils.FileTransferMode.Push, "", "", "", 0, CyveLor.Utils.Event_Code.AtlasConnect_Activities, CyveLor.Utils.Severity_Level.Info)
            CyveLor.Utils.WriteToALog(localParams, shuttleParams, 2000)
        End If

        mTimerDecompressAfterPull.Stop()
        atlasTraceSource.TraceEvent(TraceEventType.Information, 11020303, "DecompressAfterPull Shuttle Stopped : " & m_ShuttleConfig.SectionName)
        If m_ShuttleConfig.DebugMode Or m_ShuttleConfig.TransExcepMode Then
            localParams = New CyveLor.LogLocalParams("DecompressAfterPull Shuttle Stopped : " & m_ShuttleConfig.SectionName, Nothing, CyveLor.Utils.LogTypes.ShuttleLog, CyveLor.Utils.FileTransferMode.Pull, "", "", "", 0, CyveLor.Utils.Event_Code.AtlasConnect_Activities, CyveLor.Utils.Severity_Level.Info)
            CyveLor.Utils.WriteToALog(localParams, shuttleParams, 2000)
        End If
#End Region

        atlasTraceSource.TraceEvent(TraceEventType.Stop, 10020406, $"Exit: Shuttle.StopShuttle")

    End Sub

    'Writes the client info to AC server
    Private Sub WriteClientSystemInfo()

        ' The server version is fetched first because ServerLoggingOfFileTransfer and
        ' isInstallIdRestricted are set from it. A server out of reach is logged and nothing is
        ' sent; StartShuttle goes on, and the push and pull ticks fetch the version again.
        atlasTraceSource.TraceEvent(TraceEventType.Start, 10020501, $"Enter: Shuttle.WriteClientSystemInfo")

        'Decided to get the AC Server version here because if for install ID and user as the server version is nothing
        Try
            ' A failure here leaves ACServerVersion unset and pullClient and pushClient as before,
            ' so the push and pull ticks retry the fetch.
            Call GetACServerVersion()
        Catch ex As Exception
            atlasTraceSource.TraceData(TraceEventType.Error, 10020503, ex)
            localParams = New CyveLor.LogLocalParams("", ex, CyveLor.Utils.LogTypes.ShuttleLog, CyveLor.Utils.FileTransferMode.Pull, "", "", "", 0, CyveLor.Utils.Event_Code.AtlasConnect_Exceptions, CyveLor.Utils.Severity_Level.Error)
            CyveLor.Utils.WriteToALog(localParams, shuttleParams, 2000)
            Exit Sub
        End Try

        If m_ShuttleConfig.ServerLoggingOfFileTransfer = True And m_ServiceConfig.DisableWriteClientSystemInfo = False Then

            Try
                NorteTor.Transfer.WriteClientSystemInfo(m_ServiceConfig, m_ShuttleConfig, isInstallIdRestricted)
                atlasTraceSource.TraceEvent(TraceEventType.Information, 10020502, "Writing client details to AC Server completed")

            Catch ex As Exception
                atlasTraceSource.TraceData(TraceEventType.Error, 10020503, ex)
                localParams = New CyveLor.LogLocalParams("", ex, CyveLor.Utils.LogTypes.ShuttleLog, CyveLor.Utils.FileTransferMode.Pull, "", "", "", 0, CyveLor.Utils.Event_Code.AtlasConnect_Exceptions, CyveLor.Utils.Severity_Level.Error)
                CyveLor.Utils.WriteToALog(localParams, shuttleParams, 2000)
            End Try

        End If

        atlasTraceSource.TraceEvent(TraceEventType.Stop, 10020504, $"Exit: Shuttle.WriteClientSystemInfo")

    End Sub

    Private Sub mTimerPush_Elapsed(ByVal sender As Object, ByVal e As System.Timers.ElapsedEventArgs) Handles mTimerPush.Elapsed
        ' The whole body is skipped if the field is Nothing, so the Finally restart below only
        ' runs when the timer exists.
        If mTimerPush IsNot Nothing Then
            Try
                ' Stopping first means a slow push cannot overlap the next tick. The Finally
                ' restarts the timer, so the interval counts from the end of this run.
                mTimerPush.Stop()

                m_ShuttleConfig.PushTraceSource.TraceEvent(TraceEventType.Start, 10020601, $"Enter: mTimerPush_Elapsed")

                'If changed in each cycle to cope with upgrade and downgrade
                If m_ShuttleConfig.ACServerVersion Is Nothing Then
                    m_ShuttleConfig.PushTraceSource.TraceEvent(TraceEventType.Information, 10020602, "Begin calling method GetACVersion")
                    Call GetACServerVersion()
                    m_ShuttleConfig.PushTraceSource.TraceEvent(TraceEventType.Information, 10020603, "End calling method GetACVersion")
                End If

                ' The logged interval is the configured seconds value, not the millisecond timer
                ' interval.
                If m_ShuttleConfig.TransExcepMode Or m_ShuttleConfig.DebugMode Then
                    localParams = New CyveLor.LogLocalParams("Entered:" & m_ShuttleConfig.SectionName & " : Timer Elapsed: " & m_ShuttleConfig.IntervalPush & " seconds:" & m_ServiceConfig.ACClientServiceName, Nothing, CyveLor.Utils.LogTypes.ShuttleLog, CyveLor.Utils.FileTransferMode.Push, "", "", "", 0, CyveLor.Utils.Event_Code.AtlasConnect_Activities, CyveLor.Utils.Severity_Level.Info)
                    CyveLor.Utils.WriteToALog(localParams, shuttleParams, 2000)
                End If

                ' XDS push sends files one by one through provide-and-register. Otherwise a new
                ' NorteTor.Push built from the current configs pushes through the version-chosen
                ' pushClient.
                If m_ShuttleConfig.EnableXdsPush Then
                    Call Xds_PushFiles()
                Else
                    ' Built fresh on each tick, so it holds no state from an earlier run.
                    Dim clsPush As New NorteTor.Push(m_ShuttleConfig, m_ServiceConfig)
                    clsPush.PushFiles(pushClient)
                End If
            Catch ex As Exception
                ' Clearing the version makes the next tick fetch it again and re-pick pushClient.
                ' An exception from any step, including the fetch itself, lands here.
                m_ShuttleConfig.ACServerVersion = Nothing
                m_ShuttleConfig.PushTraceSource.TraceData(TraceEventType.Error, 10020604, ex)
                localParams = New CyveLor.LogLocalParams("", ex, CyveLor.Utils.LogTypes.ShuttleLog, CyveLor.Utils.FileTransferMode.Push, "", "", "", 0, CyveLor.Utils.Event_Code.AtlasConnect_Exceptions, CyveLor.Utils.Severity_Level.Error)
                CyveLor.Utils.WriteToALog(localParams, shuttleParams, 2000)
            Finally
                ' The timer is not restarted once StopShuttle has set mServiceStopped.
                If Not mServiceStopped Then mTimerPush.Start()

                m_ShuttleConfig.PushTraceSource.TraceEvent(TraceEventType.Stop, 10020605, $"Exit: mTimerPush_Elapsed")

                If m_ShuttleConfig.TransExcepMode Or m_ShuttleConfig.DebugMode Then
                    localParams = New CyveLor.LogLocalParams("End:" & m_ShuttleConfig.SectionName & " : Timer Elapsed: " & m_ShuttleConfig.IntervalPush & " seconds:" & m_ServiceConfig.ACClientServiceName, Nothing, CyveLor.Utils.LogTypes.ShuttleLog, CyveLor.Utils.FileTransferMode.Push, "", "", "", 0, CyveLor.Utils.Event_Code.AtlasConnect_Activities, CyveLor.Utils.Severity_Level.Info)
                    CyveLor.Utils.WriteToALog(localParams, shuttleParams, 2000)
                End If
            End Try
        End If
    End Sub

    Private Sub mTimerPull_Elapsed(ByVal sender As Object, ByVal e As System.Timers.ElapsedEventArgs) Handles mTimerPull.Elapsed
        Try
            ' Stopped first for the same reason as push: ticks never overlap, and the next
            ' interval counts from when this one ends.
            mTimerPull.Stop()

            m_ShuttleConfig.PullTraceSource.TraceEvent(TraceEventType.Start, 10020701, $"Enter: mTimerPull_Elapsed")

            ' Same lazy fetch as push, so the two handlers can both fetch when the version is
            ' Nothing.
            If m_ShuttleConfig.ACServerVersion Is Nothing Then
                m_ShuttleConfig.PullTraceSource.TraceEvent(TraceEventType.Information, 10020702, "Begin calling method GetACVersion")
                Call GetACServerVersion()
                m_ShuttleConfig.PullTraceSource.TraceEvent(TraceEventType.Information, 10020703, "End calling method GetACVersion")
            End If

            If m_ShuttleConfig.TransExcepMode Or m_ShuttleConfig.DebugMode Then
                localParams = New CyveLor.LogLocalParams("Entered:" & m_ShuttleConfig.SectionName & " : Timer Elapsed: " & m_ShuttleConfig.IntervalPull & " seconds " & m_ServiceConfig.ACClientServiceName, Nothing, CyveLor.Utils.LogTypes.ShuttleLog, CyveLor.Utils.FileTransferMode.Pull, "", "", "", 0, CyveLor.Utils.Event_Code.AtlasConnect_Activities, CyveLor.Utils.Severity_Level.Info)
                CyveLor.Utils.WriteToALog(localParams, shuttleParams, 2000)
            End If

            If m_ShuttleConfig.EnableXDSPull Then
                ' The attempt count is PullHoldDownLoop + 1. With PullHoldDownLoop 2, for example,
                ' Xds_PullFiles runs up to three times, with a warning logged and a LoopWaitTime
                ' sleep after each of the first two failures. A negative value runs no attempt.
                For loopCount As Integer = 0 To m_ShuttleConfig.PullHoldDownLoop
                    Try
                        Call Xds_PullFiles()
                        Exit For
                    Catch ex As Exception
                        ' The last failure is rethrown, so the outer Catch logs it as an error and
                        ' resets the server version.
                        If loopCount = m_ShuttleConfig.PullHoldDownLoop Then
                            Throw
                        Else
                            m_ShuttleConfig.PullTraceSource.TraceData(TraceEventType.Error, 10020704, ex)
                            localParams = New CyveLor.LogLocalParams("", ex, CyveLor.Utils.LogTypes.ShuttleLog, CyveLor.Utils.FileTransferMode.Pull, "", "", "", 0, CyveLor.Utils.Event_Code.AtlasConnect_Activities, CyveLor.Utils.Severity_Level.Warn)
                            CyveLor.Utils.WriteToALog(localParams, shuttleParams, 2000)
                            ' Sleeps on the service config's LoopWaitTime, not on the loopWaitTime
                            ' field read from the config file.
                            Threading.Thread.Sleep(m_ServiceConfig.LoopWaitTime)
                        End If
                    End Try
                Next
            Else
                ' Non-XDS pull goes through a fresh NorteTor.Pull using the version-chosen
                ' pullClient, with no retry loop here.
                Dim clsPull As New NorteTor.Pull(m_ShuttleConfig, m_ServiceConfig)
                clsPull.PullFiles(pullClient)
            End If
        Catch ex As Exception
            ' Forces a version fetch on the next pull tick, exactly as the push handler does.
            m_ShuttleConfig.ACServerVersion = Nothing
            m_ShuttleConfig.PullTraceSource.TraceData(TraceEventType.Error, 10020705, ex)
            localParams = New CyveLor.LogLocalParams("", ex, CyveLor.Utils.LogTypes.ShuttleLog, CyveLor.Utils.FileTransferMode.Pull, "", "", "", 0, CyveLor.Utils.Event_Code.AtlasConnect_Exceptions, CyveLor.Utils.Severity_Level.Error)
            CyveLor.Utils.WriteToALog(localParams, shuttleParams, 2000)
        Finally
            ' The restart is skipped after StopShuttle. The exit logs still run either way.
            If Not mServiceStopped Then mTimerPull.Start()

            m_ShuttleConfig.PullTraceSource.TraceEvent(TraceEventType.Stop, 10020706, $"Exit: mTimerPull_Elapsed")

            If m_ShuttleConfig.TransExcepMode Or m_ShuttleConfig.DebugMode Then
                localParams = New CyveLor.LogLocalParams("End:" & m_ShuttleConfig.SectionName & " : Timer Elapsed: " & m_ShuttleConfig.IntervalPull & " seconds " & m_ServiceConfig.ACClientServiceName, Nothing, CyveLor.Utils.LogTypes.ShuttleLog, CyveLor.Utils.FileTransferMode.Pull, "", "", "", 0, CyveLor.Utils.Event_Code.AtlasConnect_Activities, CyveLor.Utils.Severity_Level.Info)
                CyveLor.Utils.WriteToALog(localParams, shuttleParams, 2000)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Called from the push tick with its timer stopped. It builds one request entity from the
    ''' configs and sends each file found in the push directory, retrying each file up to
    ''' PushHoldDownLoop + 1 times.
    ''' </summary>
    Private Sub Xds_PushFiles()
        If m_ShuttleConfig.DebugMode Or m_ShuttleConfig.TransExcepMode Then
            localParams = New CyveLor.LogLocalParams("Entered Xds_PushFiles() : " & m_ServiceConfig.ACClientServiceName, Nothing, CyveLor.Utils.LogTypes.ShuttleLog, CyveLor.Utils.FileTransferMode.Push, "", "", "", 0, CyveLor.Utils.Event_Code.AtlasConnect_Activities, CyveLor.Utils.Severity_Level.Info)
            CyveLor.Utils.WriteToALog(localParams, shuttleParams, 2000)
        End If

        'Setup Entity object
        Dim entity As New Entity.ProvideAndRegisterEntity
        ' Everything except DocFilePath is set once here and reused for every file in the batch.
        With entity
            .Url = m_ShuttleConfig.URL
            .UserName = m_ShuttleConfig.UserName
            .Password = m_ShuttleConfig.Password
            .ProvideAndRegisterUrl = m_ShuttleConfig.ProvideAndRegisterUrl

            .XdsTemplate = m_ShuttleConfig.XdsTemplate
            .DocRepository = m_ShuttleConfig.RemotePushFolder
            .DocArchiveDirectory = m_ShuttleConfig.PushArchiveDirectory
            .MatchPattern = m_ShuttleConfig.PushMatchPattern
            .RenamePattern = m_ShuttleConfig.PushRenPattern
            .ArchiveMode = m_ShuttleConfig.ArchiveMode

            .NoProxy = m_ServiceConfig.NoProxy
            .DefaultProxy = m_ServiceConfig.DefaultProxy
            .ManualProxy = m_ServiceConfig.ManualProxy
            .ProxyAddress = m_ServiceConfig.ProxyAddress
            .ProxyPort = m_ServiceConfig.ProxyPort
            .ProxyUser = m_ServiceConfig.ProxyUserName
            .ProxyPassword = m_ServiceConfig.ProxyPassword

            .ShuttleName = m_ShuttleConfig.SectionName
            .ThresholdLimitToArchive = m_ShuttleConfig.ThresholdLimitToArchive
            .HoldDownLoop = m_ShuttleConfig.PushHoldDownLoop

            .ProcessName = m_ServiceConfig.ACClientServiceName

            .SiteID = m_ShuttleConfig.SiteID
            .ExceptionsMode = m_ShuttleConfig.ExceptionsMode
            .TransLogMode = m_ShuttleConfig.TransExcepMode
            .DebugMode = m_ShuttleConfig.DebugMode

            .LoopWaitTime = m_ServiceConfig.LoopWaitTime
        End With

        ' The file list is read once per call; files that arrive later wait for the next tick. The
        ' AlwaysSequential setting is passed through to GetFile.
        Dim StringArrayFiles() As String = CyveLor.Utils.GetFile(m_ShuttleConfig.PushDirectory, m_ShuttleConfig.PushSearchPattern, m_ShuttleConfig.AlwaysSequential, 5000)

        ' A Nothing result means nothing is sent, and the method still logs its end.
        If StringArrayFiles IsNot Nothing Then

            For Each sFileName As String In StringArrayFiles
                ' Checked before each file, so StopShuttle ends the batch between files but never
                ' interrupts a send in progress.
                If mServiceStopped Then Exit Sub
                ' Only the file path changes between files; the rest of the entity is the one
                ' built above.
                entity.DocFilePath = sFileName
                If m_ShuttleConfig.DebugMode Then
                    localParams = New CyveLor.LogLocalParams("Shuttle Name : " & m_ShuttleConfig.SectionName & vbCrLf & "Push Started: " & sFileName, Nothing, CyveLor.Utils.LogTypes.ShuttleLog, CyveLor.Utils.FileTransferMode.Push, "", "", "", 0, CyveLor.Utils.Event_Code.AtlasConnect_Activities, CyveLor.Utils.Severity_Level.Info)
                    CyveLor.Utils.WriteToALog(localParams, shuttleParams, 2000)
                End If

                'Loop in case of any errors
                For LoopCount As Integer = 0 To m_ShuttleConfig.PushHoldDownLoop
                    Try
                        PnR.ProvideAndRegister.ProvideAndRegisterDocument(entity)

                        Exit For
                    Catch ex As Exception
                        ' The entity is dropped before rethrowing. The remaining files are left
                        ' for the next tick.
                        If LoopCount = m_ShuttleConfig.PushHoldDownLoop Then
                            entity = Nothing
                            Throw
                        Else
                            localParams = New CyveLor.LogLocalParams("", ex, CyveLor.Utils.LogTypes.ShuttleLog, CyveLor.Utils.FileTransferMode.Push, "", "", "", 0, CyveLor.Utils.Event_Code.AtlasConnect_Activities, CyveLor.Utils.Severity_Level.Warn)
                            CyveLor.Utils.WriteToALog(localParams, shuttleParams, 2000)
                            Threading.Thread.Sleep(m_ServiceConfig.LoopWaitTime)
                        End If
                    End Try
                Next

            Next
        End If

        ' Reached only when every listed file was sent or the list was Nothing.
        entity = Nothing

        If m_ShuttleConfig.DebugMode Or m_ShuttleConfig.TransExcepMode Then
            localParams = New CyveLor.LogLocalParams("End Xds_PushFiles() : " & m_ServiceConfig.ACClientServiceName, Nothing, CyveLor.Utils.LogTypes.ShuttleLog, CyveLor.Utils.FileTransferMode.Push, "", "", "", 0, CyveLor.Utils.Event_Code.AtlasConnect_Activities, CyveLor.Utils.Severity_Level.Info)
            CyveLor.Utils.WriteToALog(localParams, shuttleParams, 2000)
        End If

    End Sub

    Private Sub Xds_PullFiles()
        ' Built fresh on every attempt from the current configs. The retry loop calls this method
        ' again rather than reusing an entity.
        Dim entity As New Entity.RetrieveDocumentEntity
        With entity
            .DocFileDirectory = m_ShuttleConfig.PullDirectory
            .Url = m_ShuttleConfig.URL
            .DocumentEntryUniqueId = String.Empty
            .UserName = m_ShuttleConfig.UserName
            .Password = m_ShuttleConfig.Password
            .RegistryStoredQueryUrl = m_ShuttleConfig.RegistryStoredQueryUrl
            .RetrieveDocumentSetUrl = m_ShuttleConfig.RetrieveDocumentSetUrl

            ' These two settings are fixed here rather than read from config.
            .PatientId = "*"
            .XdsPullMode = Atlas.IHE.XDSTransfer.Entity.Xds_PullMode.ValidatePatient

            .TempExtension = m_ShuttleConfig.PullTempExt
            .RemotePullFolder = m_ShuttleConfig.RemotePullFolder
            .MatchPattern = m_ShuttleConfig.PullMatchPattern
            .RenamePattern = m_ShuttleConfig.PullRenPattern
            .SearchPattern = m_ShuttleConfig.PullSearchPattern

            .NoProxy = m_ServiceConfig.NoProxy
            .dProxy = m_ServiceConfig.DefaultProxy
            .mProxy = m_ServiceConfig.ManualProxy
            .mAddress = m_ServiceConfig.ProxyAddress
            .mPort = m_ServiceConfig.ProxyPort
            .pUser = m_ServiceConfig.ProxyUserName
            .pPassword = m_ServiceConfig.ProxyPassword

            .ShuttleName = m_ShuttleConfig.SectionName
            .HoldDownLoop = m_ShuttleConfig.PullHoldDownLoop

            .ProcessName = m_ServiceConfig.ACClientServiceName

            .SiteID = m_ShuttleConfig.SiteID
            .ExceptionsMode = m_ShuttleConfig.ExceptionsMode
            .TransLogMode = m_ShuttleConfig.TransExcepMode
            .DebugMode = m_ShuttleConfig.DebugMode
        End With

        Dim iresult As Integer

        ' The result code is not examined here; only an exception counts as failure to the retry
        ' loop in the pull tick.
        Retrieve.QueryRetrieve.RetrieveDocument(entity, iresult)
    End Sub

    Private Sub mCompressArchive_Elapsed(ByVal sender As Object, ByVal e As System.Timers.ElapsedEventArgs) Handles mCompressArchive.Elapsed
        Try
            ' Stopped for the duration so archive runs never overlap. It is restarted in the
            ' Finally unless the service has stopped.
            mCompressArchive.Stop()
            m_ShuttleConfig.PushTraceSource.TraceEvent(TraceEventType.Start, 10021201, $"Enter: mCompressArchive_Elapsed")

            ' Archives the push archive directory using the section's archive mode and threshold.
            CyveLor.Utils.ArchiveFile(m_ShuttleConfig.SectionName, m_ServiceConfig.ACClientServiceName, m_ShuttleConfig.PushArchiveDirectory, "", m_ShuttleConfig.ArchiveMode, m_ShuttleConfig.ThresholdLimitToArchive, 100, 2000)

        Catch ex As Exception
            m_ShuttleConfig.PushTraceSource.TraceData(TraceEventType.Error, 10021202, ex)
            localParams = New CyveLor.LogLocalParams("", ex, CyveLor.Utils.LogTypes.ShuttleLog, CyveLor.Utils.FileTransferMode.Push, "", "", "", 0, CyveLor.Utils.Event_Code.AtlasConnect_Exceptions, CyveLor.Utils.Severity_Level.Error)
            CyveLor.Utils.WriteToALog(localParams, shuttleParams, 2000)
        Finally
            If m_ShuttleConfig.TransExcepMode Or m_ShuttleConfig.DebugMode Then
                localParams = New CyveLor.LogLocalParams("End mTimerArchive_Elapsed: " & m_ServiceConfig.ACCompressServiceName, Nothing, CyveLor.Utils.LogTypes.ShuttleLog, CyveLor.Utils.FileTransferMode.Push, "", "", "", 0, CyveLor.Utils.Event_Code.AtlasConnect_Activities, CyveLor.Utils.Severity_Level.Warn)
                CyveLor.Utils.WriteToALog(localParams, shuttleParams, 2000)
            End If

            ' Unlike the push and pull handlers, the end log is written before the restart.
            If Not mServiceStopped Then mCompressArchive.Start()
            m_ShuttleConfig.PushTraceSource.TraceEvent(TraceEventType.Stop, 10021203, $"Exit: mCompressArchive_Elapsed")
        End Try
    End Sub

    ''' <summary>
    ''' Returns False, after logging a reason, in three cases: IHE ITI is not activated, no client
    ''' certificate is installed, or the certificate matches but the server returns no user rows for
    ''' the configured credentials. Otherwise it returns True.
    ''' </summary>
    Private Function CheckX509Certificate(ByVal url As String, ByVal iheMode As IheHelper.IheMode, ByVal transferMode As CyveLor.Utils.FileTransferMode) As Boolean
        ' With IHE ITI off, every XDS direction is refused, so StartShuttle never starts its
        ' timer.
        If m_ServiceConfig.ActivateIheITI Then

            Dim x509 As IheHelper.ValidX509 = IheHelper.ValidX509.MatchX509

            ' Check whether the certificate is vaild.
            x509 = IheHelper.TestCertificate(url, iheMode)

            ' If the certificate is valid, check if the username matches.
            If x509 = IheHelper.ValidX509.MatchX509 Then

                ' Reached only after a matching certificate. The first table of the returned
                ' DataSet must exist, and zero rows there is treated as bad credentials.
                Dim dsUser As DataSet = NorteTor.Transfer.GetUsers(m_ServiceConfig, m_ShuttleConfig)
                If dsUser.Tables(0).Rows.Count = 0 Then
                    ' Log the error.
                    localParams = New CyveLor.LogLocalParams("Invalid Username or Password for Shuttle: " & m_ShuttleConfig.SectionName & ".", Nothing, CyveLor.Utils.LogTypes.ShuttleLog, transferMode, "", "", "", 0, CyveLor.Utils.Event_Code.AtlasConnect_Activities, CyveLor.Utils.Severity_Level.Error)
                    CyveLor.Utils.WriteToALog(localParams, shuttleParams, 2000)
                    Return False
                End If
            ElseIf x509 = IheHelper.ValidX509.NoX509ClientCertificate Then
                ' Log the error.
                localParams = New CyveLor.LogLocalParams("X.509 Client Certificate not installed.", Nothing, CyveLor.Utils.LogTypes.ShuttleLog, transferMode, "", "", "", 0, CyveLor.Utils.Event_Code.AtlasConnect_Activities, CyveLor.Utils.Severity_Level.Error)
                CyveLor.Utils.WriteToALog(localParams, shuttleParams, 2000)
                Return False
            End If
        Else
            ' Log the error.
            localParams = New CyveLor.LogLocalParams("XDS.b de-activated. Please check configuration.", Nothing, CyveLor.Utils.LogTypes.ShuttleLog, transferMode, "", "", "", 0, CyveLor.Utils.Event_Code.AtlasConnect_Activities, CyveLor.Utils.Severity_Level.Error)
            CyveLor.Utils.WriteToALog(localParams, shuttleParams, 2000)
            Return False
        End If
        ' Also reached when TestCertificate returns a value other than the two handled above.
        Return True
    End Function

    ''' <summary>
    ''' Returns True when push is off. When push is on, it collects every failed rule into one
    ''' message and logs it as a single error, so a maintainer sees all problems at once.
    ''' </summary>
    Private Function ValidatePush() As Boolean
        Dim sb As New Text.StringBuilder
        Dim ValidationPasses As Boolean = True

        ' The header is added first, but it is logged only if some rule fails.
        If m_ShuttleConfig.PushFiles Then
            sb.AppendLine("Push Validation Error -> Cannot start Push in  shuttle " & m_ShuttleConfig.SectionName)
            sb.AppendLine("")

            ' These checks call Trim on the config strings, so each push setting read here must be
            ' non-Nothing.
            If m_ShuttleConfig.PushDirectory.Trim = String.Empty Then
                ValidationPasses = False
                sb.AppendLine("#Push Settings -> Directory -> Required file path. ")
            End If
            ' The comparison is after trimming and is case-sensitive. "C:\Push " and "C:\Push" are
            ' rejected as the same directory, while "C:\push" and "C:\Push" pass.
            If m_ShuttleConfig.PushDirectory.Trim = m_ShuttleConfig.PushArchiveDirectory.Trim Then
                ValidationPasses = False
                sb.AppendLine("#Push Settings -> Archive directory cannot be same as the push directory. ")
            End If
            If m_ShuttleConfig.PushSearchPattern.Trim = String.Empty Then
                ValidationPasses = False
                sb.AppendLine("#Push Settings -> Search Pattern -> Cannot be empty. ")
            Else
                ' The regex is anchored only at the start and needs a name part, a dot and an
                ' extension part. "*.txt" and "a.b.c" pass, while "txt" fails because it has no
                ' dot.
                Dim searchPatternRegex As New Text.RegularExpressions.Regex("^([\w-*]+)(\.)([\w\*]+)", Text.RegularExpressions.RegexOptions.Singleline)
                Dim match As Text.RegularExpressions.Match = searchPatternRegex.Match(m_ShuttleConfig.PushSearchPattern.Trim)

                If match.Success = False Then
                    ValidationPasses = False
                    sb.AppendLine("#Push Settings -> Search Pattern -> Invalid search pattern.")
                End If
            End If

            ' The value is in seconds. 1 through 99999 pass, and 99999 becomes 99999000 ms, which
            ' still fits an Integer; 0 and 100000 fail.
            If Convert.ToString(m_ShuttleConfig.IntervalPush).Trim = String.Empty Or m_ShuttleConfig.IntervalPush < 1 Or m_ShuttleConfig.IntervalPush > 99999 Then
                ValidationPasses = False
                sb.AppendLine("#Push Settings -> Interval (seconds) -> Minimum time to be is 1 second & Maximum is 99999. ")
            End If
            ' Only emptiness is checked here; the expression itself is not tested.
            If m_ShuttleConfig.PushMatchPattern.Trim = String.Empty Then
                ValidationPasses = False
                sb.AppendLine("#Push Settings -> Match File Expression -> Cannot be empty. This should be ""^([\w-]+)(\.)(\w+)"". ")
            End If
            If m_ShuttleConfig.PushRenPattern.Trim = String.Empty Then
                ValidationPasses = False
                sb.AppendLine("#Push Settings -> Rename File Expression -> Cannot be empty. This should be ""$1$2$3"". ")
            End If
        End If

        ' The whole message is logged once as an Exceptions-code error under the Push transfer
        ' mode.
        If Not ValidationPasses Then
            localParams = New CyveLor.LogLocalParams(sb.ToString, Nothing, CyveLor.Utils.LogTypes.ShuttleLog, CyveLor.Utils.FileTransferMode.Push, "", "", "", 0, CyveLor.Utils.Event_Code.AtlasConnect_Exceptions, CyveLor.Utils.Severity_Level.Error)
            CyveLor.Utils.WriteToALog(localParams, shuttleParams, 2000)
            Return False
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' Mirrors ValidatePush for pull settings. It adds a temporary-extension check and has no
    ''' archive-directory check.
    ''' </summary>
    Private Function ValidatePull() As Boolean
        Dim sb As New Text.StringBuilder
        Dim ValidationPasses As Boolean = True

        ' Returns True without checking anything when pull is off.
        If m_ShuttleConfig.PullFiles Then
            sb.AppendLine("Pull Validation Error -> Cannot start Pull in shuttle " & m_ShuttleConfig.SectionName)
            sb.AppendLine("")
            If m_ShuttleConfig.PullDirectory.Trim = String.Empty Then
                ValidationPasses = False
                sb.AppendLine("#Pull Settings -> Directory -> Required file path. ")
            End If
            ' Emptiness is the only check on the temporary extension.
            If m_ShuttleConfig.PullTempExt.Trim = String.Empty Then
                ValidationPasses = False
                sb.AppendLine("#Pull Settings -> Temporary Extention -> Cannot be empty. This should be "".creating"". ")
            End If
            If m_ShuttleConfig.PullSearchPattern.Trim = String.Empty Then
                ValidationPasses = False
                sb.AppendLine("#Pull Settings -> Search Pattern -> Cannot be empty. ")
            Else
                Dim searchPatternRegex As New Text.RegularExpressions.Regex("^([\w-*]+)(\.)([\w\*]+)", Text.RegularExpressions.RegexOptions.Singleline)
                Dim match As Text.RegularExpressions.Match = searchPatternRegex.Match(m_ShuttleConfig.PullSearchPattern.Trim)
                If match.Success = False Then
                    ValidationPasses = False
                    sb.AppendLine("#Pull Settings -> Search Pattern -> Invalid search pattern.")
                End If
            End If

            ' Same 1 to 99999 second range as push.
            If Convert.ToString(m_ShuttleConfig.IntervalPull).Trim = String.Empty Or m_ShuttleConfig.IntervalPull < 1 Or m_ShuttleConfig.IntervalPull > 99999 Then
                ValidationPasses = False
                sb.AppendLine("#Pull Settings -> Interval (seconds) -> Minimum time to be is 1 second & Maximum is 99999. ")
            End If
            If m_ShuttleConfig.PullMatchPattern.Trim = String.Empty Then
                ValidationPasses = False
                sb.AppendLine("#Pull Settings -> Match File Expression -> Cannot be empty. This should be ""^([\w-]+)(\.)(\w+)"". ")
            End If
            If m_ShuttleConfig.PullRenPattern.Trim = String.Empty Then
                ValidationPasses = False
                sb.AppendLine("#Pull Settings -> Rename File Expression -> Cannot be empty. This should be ""$1$2$3"". ")
            End If
        End If
        If Not ValidationPasses Then
            localParams = New CyveLor.LogLocalParams(sb.ToString, Nothing, CyveLor.Utils.LogTypes.ShuttleLog, CyveLor.Utils.FileTransferMode.Pull, "", "", "", 0, CyveLor.Utils.Event_Code.AtlasConnect_Exceptions, CyveLor.Utils.Severity_Level.Error)
            CyveLor.Utils.WriteToALog(localParams, shuttleParams, 2000)
            Return False
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' Reads two appSettings keys from the executable's config file. LOOP_WAIT_TIME sets
    ''' loopWaitTime, and AtlasServiceKey suffixes the two service names. It then rebuilds
    ''' shuttleParams under the new compress name.
    ''' </summary>
    Private Sub GetLoopWaitTime()
        Dim configDoc As New Xml.XmlDocument
        Dim AtlasServiceKey As String = ""
        ' The path is built from the AppDomain base directory, so the file must sit next to the
        ' executable under this exact name.
        configDoc.Load(System.AppDomain.CurrentDomain.BaseDirectory & "\atlasconnectservice.exe.config")
        Dim dNodeEnum As System.Xml.XmlNodeList = configDoc.GetElementsByTagName("appSettings")

        ' Only the first appSettings element is read. Every element child needs a key attribute,
        ' because its Value is read without a Nothing check.
        For Each dNode As XmlNode In dNodeEnum(0).ChildNodes
            If dNode.NodeType = Xml.XmlNodeType.Element Then
                ' If the key appears more than once, the last occurrence wins, since the loop does
                ' not stop at the first match.
                If dNode.Attributes("key").Value = "AtlasServiceKey" Then
                    AtlasServiceKey = dNode.Attributes("value").Value
                End If
                If dNode.Attributes("key").Value = "LOOP_WAIT_TIME" Then
                    Try
                        ' The value is in seconds. "3" gives 3000 ms, while a non-numeric value or
                        ' one too large for Int32 after multiplying falls back to 2000 ms.
                        loopWaitTime = Convert.ToInt32(dNode.Attributes("value").Value) * 1000
                    Catch
                        loopWaitTime = 2000
                    End Try
                End If
            End If
        Next
        ' Appended after the loop, so a missing key leaves both names as "AtlasConnect".
        ACClientServiceName += AtlasServiceKey
        ACCompressServiceName += AtlasServiceKey

        ' Replaces the shuttleParams built in the constructor. The name is now
        ' ACCompressServiceName, not m_ServiceConfig.ACClientServiceName.
        shuttleParams = New CyveLor.LogShuttleParams(m_ShuttleConfig.UserName, m_ShuttleConfig.SectionName, m_ShuttleConfig.SiteID, ACCompressServiceName, False, "")
    End Sub

#Region "Additional Code for this class"
    ''' <summary>
    ''' Decompresses pulled zip files in the pull directory on the pull interval, with its own retry
    ''' loop. It skips the work while the named service is not running.
    ''' </summary>
    Private Sub mTimerDecompressAfterPull_Elapsed(ByVal sender As System.Object, ByVal e As System.Timers.ElapsedEventArgs) Handles mTimerDecompressAfterPull.Elapsed
        m_ShuttleConfig.DeCompressTraceSource.TraceEvent(TraceEventType.Start, 10021601, "Enter: mTimerDecompressAfterPull_Elapsed")

        Dim LoopCount As Integer = 0
        ' This exit comes before the Try, so the timer is neither stopped nor restarted here and
        ' keeps its normal schedule.
        If Not m_ShuttleConfig.PullFiles Or Not m_ShuttleConfig.DecompressAfterPull Then
            Exit Sub
        End If
        Try
            ' Stopped so that decompress runs never overlap; the Finally below restarts it.
            mTimerDecompressAfterPull.Stop()

            ' Exit Sub inside the Try still runs the Finally, so the timer restarts and the check
            ' repeats on the next tick.
            If CyveLor.Utils.WindowsServiceStatus(ACClientServiceName, ".") <> ServiceProcess.ServiceControllerStatus.Running Then
                m_ShuttleConfig.DeCompressTraceSource.TraceEvent(TraceEventType.Information, 10021602, "Exit as the AtlasConnect service is not running")
                Exit Sub
            End If

            If m_ShuttleConfig.TransExcepMode Or m_ShuttleConfig.DebugMode Then
                localParams = New CyveLor.LogLocalParams("Entered mTimerDecompressAfterPull_Elapsed:" & m_ShuttleConfig.SectionName & " : Timer Elapsed: " & m_ShuttleConfig.IntervalPull & " seconds" & ACCompressServiceName, Nothing, CyveLor.Utils.LogTypes.ShuttleLog, CyveLor.Utils.FileTransferMode.Pull, "", "", "", 0, CyveLor.Utils.Event_Code.AtlasConnect_Activities, CyveLor.Utils.Severity_Level.Warn)
                CyveLor.Utils.WriteToALog(localParams, shuttleParams, 2000)
            End If

            ' Up to PullHoldDownLoop + 1 attempts. With PullHoldDownLoop 1 and LOOP_WAIT_TIME 3, a
            ' first failure logs a warning and waits 3000 ms before the second and last try.
            While LoopCount <= m_ShuttleConfig.PullHoldDownLoop
                Try
                    m_ShuttleConfig.DeCompressTraceSource.TraceEvent(TraceEventType.Information, 10021603, "Enter holddownloop;Loop Count : " & LoopCount)

                    m_ShuttleConfig.DeCompressTraceSource.TraceEvent(TraceEventType.Information, 10021704, "Begin calling method DecompressAfterPull;Pull Directory :" & m_ShuttleConfig.PullDirectory)

                    ' Works only on "*.zip" files in the pull directory, using the pull match and
                    ' rename patterns.
                    CyveLor.Utils.DecompressAfterPull(m_ShuttleConfig.PullDirectory, m_ShuttleConfig.PullMatchPattern, m_ShuttleConfig.PullRenPattern, m_ShuttleConfig.SectionName, ACCompressServiceName, "*.zip", m_ShuttleConfig.PullHoldDownLoop, m_ShuttleConfig.URL)
                    m_ShuttleConfig.DeCompressTraceSource.TraceEvent(TraceEventType.Information, 10021705, " End calling method DecompressAfterPull")
                    Exit While

                Catch ex As Exception
                    ' The last failure is rethrown to the outer Catch, which logs it as an error.
                    If LoopCount = m_ShuttleConfig.PullHoldDownLoop Then
                        Throw
                    End If
                    localParams = New CyveLor.LogLocalParams("", ex, CyveLor.Utils.LogTypes.ShuttleLog, CyveLor.Utils.FileTransferMode.Pull, "", "", "", 0, CyveLor.Utils.Event_Code.AtlasConnect_Activities, CyveLor.Utils.Severity_Level.Warn)
                    CyveLor.Utils.WriteToALog(localParams, shuttleParams, 2000)

                    ' Waits on the field from the config file, not on the service config's
                    ' LoopWaitTime that the XDS loops use.
                    Threading.Thread.Sleep(loopWaitTime)
                End Try
                LoopCount += 1
            End While
            m_ShuttleConfig.DeCompressTraceSource.TraceEvent(TraceEventType.Information, 10021606, "Exit holddownloop")

        Catch ex As Exception
            m_ShuttleConfig.DeCompressTraceSource.TraceEvent(TraceEventType.Information, 10021607, ex.Message)
            localParams = New CyveLor.LogLocalParams("", ex, CyveLor.Utils.LogTypes.ShuttleLog, CyveLor.Utils.FileTransferMode.Pull, "", "", "", 0, CyveLor.Utils.Event_Code.AtlasConnect_Exceptions, CyveLor.Utils.Severity_Level.Error)
            CyveLor.Utils.WriteToALog(localParams, shuttleParams, 2000)

        Finally
            If m_ShuttleConfig.TransExcepMode Or m_ShuttleConfig.DebugMode Then
                localParams = New CyveLor.LogLocalParams("End mTimerDecompressAfterPull_Elapsed:  " & ACCompressServiceName, Nothing, CyveLor.Utils.LogTypes.ShuttleLog, CyveLor.Utils.FileTransferMode.Pull, "", "", "", 0, CyveLor.Utils.Event_Code.AtlasConnect_Activities, CyveLor.Utils.Severity_Level.Warn)
                CyveLor.Utils.WriteToALog(localParams, shuttleParams, 2000)
            End If
            m_ShuttleConfig.DeCompressTraceSource.TraceEvent(TraceEventType.Information, 10021608, "Started decompress after pull timers")
            ' Restarted whether the run succeeded, failed or exited early, unless the service has
            ' stopped.
            If Not mServiceStopped Then mTimerDecompressAfterPull.Start()
        End Try

        m_ShuttleConfig.DeCompressTraceSource.TraceEvent(TraceEventType.Stop, 10021609, $"Exit: mTimerDecompressAfterPull_Elapsed")

    End Sub

    ''' <summary>
    ''' Compresses push-directory files before they are pushed, on the push interval. A per-section
    ''' state of 0 or 1, read with GetCompressServiceState and written with SetCompressServiceState,
    ''' keeps a run from starting while another is marked in progress.
    ''' </summary>
    Private Sub mTimerCompressBeforePush_Elapsed(ByVal sender As System.Object, ByVal e As System.Timers.ElapsedEventArgs) Handles mTimerCompressBeforePush.Elapsed

        m_ShuttleConfig.CompressTraceSource.TraceEvent(TraceEventType.Start, 10021701, $"Enter: mTimerCompressBeforePush_Elapsed")

        ' As with decompress, this exit comes before the Try and leaves the timer running
        ' untouched.
        If Not m_ShuttleConfig.PushFiles Or Not m_ShuttleConfig.CompressBeforePush Then  ' If doesn't need to be pushed then don't
            Exit Sub
        End If

        Try
            mTimerCompressBeforePush.Stop()

            ' Skipped while the suffixed AtlasConnect service is not reported Running; the Finally
            ' still restarts the timer.
            If CyveLor.Utils.WindowsServiceStatus(ACClientServiceName, ".") <> ServiceProcess.ServiceControllerStatus.Running Then
                m_ShuttleConfig.CompressTraceSource.TraceEvent(TraceEventType.Information, 10021702, "Exit as the AtlasConnect service is not running")
                Exit Sub
            End If

            If m_ShuttleConfig.TransExcepMode Or m_ShuttleConfig.DebugMode Then
                localParams = New CyveLor.LogLocalParams("Entered mTimerCompressBeforePush_Elapsed:" & m_ShuttleConfig.SectionName & " : Timer Elapsed: " & m_ShuttleConfig.IntervalPush & " seconds" & ACCompressServiceName, Nothing, CyveLor.Utils.LogTypes.ShuttleLog, CyveLor.Utils.FileTransferMode.Push, "", "", "", 0, CyveLor.Utils.Event_Code.AtlasConnect_Activities, CyveLor.Utils.Severity_Level.Warn)
                CyveLor.Utils.WriteToALog(localParams, shuttleParams, 2000)
            End If

            ' State 0 means no compression is marked running for this section. It is set to 1
            ' before compressing, and a non-zero state makes this tick do nothing.
            If CyveLor.Utils.GetCompressServiceState(m_ShuttleConfig.SectionName) = 0 Then
                CyveLor.Utils.SetCompressServiceState(m_ShuttleConfig.SectionName, 1)

                m_ShuttleConfig.CompressTraceSource.TraceEvent(TraceEventType.Information, 10021703, "Start calling method CompressBeforePush;Push Directory:" & m_ShuttleConfig.PushDirectory)

                ' Passes the push settings plus the pull temporary extension, both service names,
                ' and a flag that is True whenever loopWaitTime is not 0.
                CyveLor.Utils.CompressBeforePush(m_ShuttleConfig.PushDirectory, m_ShuttleConfig.PushArchiveDirectory, m_ShuttleConfig.PushSearchPattern, m_ShuttleConfig.PushMatchPattern, m_ShuttleConfig.PushRenPattern, m_ShuttleConfig.MaxFilesToCompress, m_ShuttleConfig.PullTempExt, m_ShuttleConfig.ArchiveMode, m_ShuttleConfig.ThresholdLimitToArchive, m_ShuttleConfig.SectionName, m_ShuttleConfig.PushHoldDownLoop, ACClientServiceName, ACCompressServiceName, m_ShuttleConfig.AlwaysSequential, loopWaitTime <> 0, 2000)
                m_ShuttleConfig.CompressTraceSource.TraceEvent(TraceEventType.Information, 10021704, "End calling method CompressBeforePush")


                ' Cleared as soon as compression returns normally.
                CyveLor.Utils.SetCompressServiceState(m_ShuttleConfig.SectionName, 0)

            End If

        Catch ex As Exception
            localParams = New CyveLor.LogLocalParams("", ex, CyveLor.Utils.LogTypes.ShuttleLog, CyveLor.Utils.FileTransferMode.Push, "", "", "", 0, CyveLor.Utils.Event_Code.AtlasConnect_Exceptions, CyveLor.Utils.Severity_Level.Error)
            CyveLor.Utils.WriteToALog(localParams, shuttleParams, 2000)

        Finally
            ' Also cleared here, so the state is 0 after every tick that reaches the Try, whether
            ' it succeeded, failed or exited early.
            CyveLor.Utils.SetCompressServiceState(m_ShuttleConfig.SectionName, 0)
            If m_ShuttleConfig.TransExcepMode Or m_ShuttleConfig.DebugMode Then
                localParams = New CyveLor.LogLocalParams("End mTimerCompressBeforePush_Elapsed: " & ACCompressServiceName, Nothing, CyveLor.Utils.LogTypes.ShuttleLog, CyveLor.Utils.FileTransferMode.Push, "", "", "", 0, CyveLor.Utils.Event_Code.AtlasConnect_Activities, CyveLor.Utils.Severity_Level.Warn)
                CyveLor.Utils.WriteToALog(localParams, shuttleParams, 2000)
            End If
            m_ShuttleConfig.CompressTraceSource.TraceEvent(TraceEventType.Information, 10021608, "Started compress before push timers")
            ' Restarted unless StopShuttle has set mServiceStopped, like every other handler.
            If Not mServiceStopped Then mTimerCompressBeforePush.Start()
        End Try

        m_ShuttleConfig.CompressTraceSource.TraceEvent(TraceEventType.Stop, 10021705, $"Exit: mTimerCompressBeforePush_Elapsed")

    End Sub

#End Region

End Class

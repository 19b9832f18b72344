' Runs as a Windows service that keeps a set of compress shuttles in step with the AtlasConnect
' client service. OnStart reads a key and a comma-separated shuttle list from the client's config
' file. It suffixes both service names with that key and builds one CompressShuttle per name into
' a collection keyed by name. A 15-second timer then polls the client service's status and starts
' or stops each shuttle through its mServiceStopped flag. A stop waits while Utils reports a
' nonzero compress state for that shuttle's section. CompressServiceConfig loads one named section
' of the same config file into read-only properties, and accepts each value either encrypted or
' plain.
Imports System.ServiceProcess
Imports CyveLor
Imports System.Timers

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class AtlasCompressService
    Inherits System.ServiceProcess.ServiceBase

    'Required by the Component Designer
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' Filled in OnStart from the trimmed AtlasServiceKey setting. It is appended to both service
    ''' names below and passed to each CompressShuttle constructor. For example, a key of 2 turns
    ''' the names into AtlasConnect2 and AtlasCompressService2.
    ''' </summary>
    Private ACServiceKey As String
    ''' <summary>
    ''' Holds only the base name until OnStart appends the key. The timer then queries the Windows
    ''' service under the combined name, so polling must not begin before OnStart has run.
    ''' </summary>
    Private ACClientServiceName As String = "AtlasConnect"
    ''' <summary>
    ''' Also suffixed with the key in OnStart. It is then passed to shuttleParams, which is its only
    ''' use here.
    ''' </summary>
    Private ACCompressServiceName As String = "AtlasCompressService"
    ''' <summary>
    ''' Raw split of the SHUTTLES value on commas. Entries keep their spaces and may be empty, which
    ''' is why OnStart trims them and skips blank ones.
    ''' </summary>
    Private mShuttleList() As String
    ''' <summary>
    ''' VB Collection keyed by trimmed shuttle name. Adding a second shuttle under a name already
    ''' present throws; the OnStart loop catches and logs that, so a duplicated name keeps only its
    ''' first shuttle.
    ''' </summary>
    Private mShuttleCollection As Collection = New Collection


    ''' <summary>
    ''' Rebuilt before each log write, both in OnStart and in the timer handler, rather than carried
    ''' over between entries.
    ''' </summary>
    Dim localParams As LogLocalParams
    ''' <summary>
    ''' Built once in OnStart, after the compress service name has its key, and reused for every log
    ''' write. The timer handler relies on it being set before mTimer starts.
    ''' </summary>
    Dim shuttleParams As LogShuttleParams

    ''' <summary>
    ''' Interval of 15000 ms, that is 15 seconds. The handler stops the timer on entry and restarts
    ''' it in Finally. This keeps a new tick from starting while one is being handled, and places
    ''' the next tick 15 seconds after the previous handler ends.
    ''' </summary>
    Private WithEvents mTimer As System.Timers.Timer = New System.Timers.Timer(15000)

    'Service overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The Finally lets the base class dispose even if disposing a component throws.
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    ' The main entry point for the process
    <MTAThread()> _
    <System.Diagnostics.DebuggerNonUserCode()> _
    Shared Sub Main()
        Dim ServicesToRun() As System.ServiceProcess.ServiceBase

        ' More than one NT Service may run within the same process. To add
        ' another service to this process, change the following line to
        ' create a second service object.
        ServicesToRun = New System.ServiceProcess.ServiceBase() {New AtlasCompressService}

        ' Run hands control to the Service Control Manager, which then calls OnStart and OnStop.
        ' Main returns only after the service has stopped.
        System.ServiceProcess.ServiceBase.Run(ServicesToRun)
    End Sub

    'NOTE: The following procedure is required by the Component Designer
    'It can be modified using the Component Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        '
        'AtlasCompressService
        '
        Me.ServiceName = "AtlasCompressService"

    End Sub

    ''' <summary>
    ''' Reads the AtlasConnect service's key and shuttles from its config beside this program; each
    ''' shuttle's work starts on the first tick of mTimer that finds the AtlasConnect service running.
    ''' </summary>
    Protected Overrides Sub OnStart(ByVal args() As String)
        Dim config As New System.Xml.XmlDocument
        ' Load throws if the file is absent or malformed, which fails the service start before any
        ' shuttle exists.
        config.Load(System.AppDomain.CurrentDomain.BaseDirectory & "\atlasconnectservice.exe.config")
        ' Selects the value attribute of the add element whose key is AtlasServiceKey. If no such
        ' element exists, SelectSingleNode returns Nothing and reading Value throws, so this
        ' setting is required.
        ACServiceKey = config.SelectSingleNode("configuration/appSettings/add[@key='AtlasServiceKey']/@value").Value.Trim()
        ' SHUTTLES is required in the same way. Splitting "A, B,,C" gives "A", " B", "" and "C";
        ' the loop below trims these and skips the empty one.
        mShuttleList = config.SelectSingleNode("configuration/appSettings/add[@key='SHUTTLES']/@value").Value.Split(","c)
        ' Order matters here: the names are suffixed before shuttleParams is built and before the
        ' timer first polls the client service.
        ACClientServiceName &= ACServiceKey
        ACCompressServiceName &= ACServiceKey
        shuttleParams = New LogShuttleParams("", "", "", ACCompressServiceName, False, "")

        For Each shuttleName As String In mShuttleList
            If shuttleName.Trim() <> String.Empty Then
                Try
                    ' Builds the shuttle and stores it under its trimmed name. A failure in the
                    ' CompressShuttle constructor, or a duplicate key in Add, is caught here, so
                    ' one bad entry does not keep the remaining names from being created.
                    mShuttleCollection.Add(New CompressShuttle(shuttleName.Trim(), ACServiceKey), shuttleName.Trim())
                Catch ex As Exception
                    ' The message uses the untrimmed name, so it shows the entry exactly as it
                    ' appeared in SHUTTLES, spaces included.
                    localParams = New LogLocalParams("Shuttle " & shuttleName & " could not start.", ex, Utils.LogTypes.ShuttleLog, Utils.FileTransferMode.Common, "", "", "", 0, Utils.Event_Code.AtlasConnect_Exceptions, Utils.Severity_Level.Error)
                    Utils.WriteToALog(localParams, shuttleParams, 2000)
                End Try
            End If
        Next
        ' The timer starts only after every listed name has been tried, so the first poll, 15
        ' seconds later, sees the whole collection.
        mTimer.Start()
    End Sub

    ''' <summary>
    ''' Unlike the timer handler, this stops every shuttle at once without consulting
    ''' SafeToStopShuttle, so it does not wait for a nonzero compress state to clear.
    ''' </summary>
    Protected Overrides Sub OnStop()
        ' Stopping the timer first keeps a new tick from starting shuttles while they are being
        ' stopped.
        mTimer.Stop()
        For Each shuttle As CompressShuttle In mShuttleCollection
            ' The flag is set before StopShuttle, the same order the timer handler uses.
            shuttle.mServiceStopped = True
            shuttle.StopShuttle()
        Next
    End Sub

    ''' <summary>
    ''' Starts the shuttles' work while the AtlasConnect service runs and stops it, once no compression
    ''' is under way, while that service is stopped or paused.
    ''' </summary>
    Private Sub mTimer_Elapsed(ByVal sender As Object, ByVal e As ElapsedEventArgs) Handles mTimer.Elapsed
        ' Stopped on entry so that a slow status query or shuttle start cannot let the next tick
        ' begin meanwhile.
        mTimer.Stop()
        Try
            ' The "." names the local machine. Only Running counts as running; Paused, pending and
            ' Stopped states all count as not running, so a paused client also leads to shuttles
            ' being stopped.
            Dim clientRunning As Boolean = Utils.WindowsServiceStatus(ACClientServiceName, ".") = ServiceControllerStatus.Running
            For Each shuttle As CompressShuttle In mShuttleCollection
                ' Each shuttle moves by its own flag. While the client runs, only shuttles flagged
                ' stopped are started, so a shuttle already started is left alone on later ticks.
                If clientRunning And shuttle.mServiceStopped Then
                    ' The flag is cleared before StartShuttle. If StartShuttle throws, the Catch
                    ' below logs it and the flag stays False, so later ticks do not retry the
                    ' start. Shuttles after it in the collection wait until the next tick.
                    shuttle.mServiceStopped = False
                    shuttle.StartShuttle()
                ElseIf Not clientRunning And Not shuttle.mServiceStopped AndAlso SafeToStopShuttle(shuttle.mCompressServiceConfig.SectionName) Then
                    shuttle.mServiceStopped = True
                    shuttle.StopShuttle()
                End If
            Next
        Catch ex As Exception
            ' The message text is empty; the details come from ex itself.
            localParams = New LogLocalParams("", ex, Utils.LogTypes.ShuttleLog, Utils.FileTransferMode.Common, "", "", "", 0, Utils.Event_Code.AtlasConnect_Exceptions, Utils.Severity_Level.Error)
            Utils.WriteToALog(localParams, shuttleParams, 2000)
        Finally
            ' Restarting in Finally keeps polling alive after an error, so the work of a failed
            ' tick is tried again on the next one.
            mTimer.Start()
        End Try
    End Sub

    ''' <summary>
    ''' A shuttle may stop only while its compress state is 0, that is while no compression runs.
    ''' </summary>
    Private Function SafeToStopShuttle(ByVal sectionName As String) As Boolean
        ' Any nonzero state, positive or negative, blocks the stop. The state is read anew on each
        ' call, keyed by the section name.
        If Utils.GetCompressServiceState(sectionName) <> 0 Then
            Return False
        End If

        Return True
    End Function

End Class

''' <summary>
''' Holds one shuttle's settings, read once in the constructor from a named section of the
''' AtlasConnect config file. Every property except ShuttleInstallId just returns a field, so later
''' edits to the file affect only new instances.
''' </summary>
Public Class CompressServiceConfig
    ''' <summary>
    ''' Set only after all keys in the section have been parsed. SafeToStopShuttle takes a
    ''' SectionName value as its lookup key.
    ''' </summary>
    Private mSection As String
    Public ReadOnly Property SectionName() As String
        Get
            Return mSection
        End Get
    End Property

    Private mShuttleInstallId As String
    ''' <summary>
    ''' A field keeps its type default, Nothing, False or 0, when the section has no matching key,
    ''' because the constructor assigns a field only when its key is found.
    ''' </summary>
    Private mPushFiles As Boolean
    Private mCompressBeforePush As Boolean
    Private mMaxFilesToCompress As Integer
    Private mPushSearchPattern As String
    Private mPushMatchExpression As String
    Private mPushFileExpression As String
    Private mPushDirectory As String
    Private mIntervalPush As Integer
    Private mPushHoldDownLoop As Integer
    Private mArchiveMode As String
    Private mThresholdLimitToArchive As Integer
    Private mDebugMode As Boolean
    Private mExceptionsMode As Boolean
    Private mTransLogMode As Boolean
    Private mUrl As String

    Private mPullHoldDownLoop As Integer
    Private mPullFiles As Boolean
    Private mPullDirectory As String
    Private mPullTempExt As String
    Private mPullSearchPattern As String
    Private mPullMatchExpression As String
    Private mPullFileExpression As String
    Private mIntervalPull As Integer
    Private mDecompressAfterPull As Boolean

    Private mAlwaysSequential As Boolean
    Private mSiteId As String
    Private mArchiveDirectory As String
    Private mUserName As String

    Public ReadOnly Property PullSearchPattern() As String
        Get
            Return mPullSearchPattern
        End Get

    End Property

    Public ReadOnly Property PushFiles() As Boolean
        Get
            Return mPushFiles
        End Get

    End Property

    Public ReadOnly Property PullFiles() As Boolean
        Get
            Return mPullFiles
        End Get

    End Property


    Public ReadOnly Property PushMatchExpression() As String
        Get
            Return mPushMatchExpression
        End Get

    End Property

    Public ReadOnly Property PushFileExpression() As String
        Get
            Return mPushFileExpression
        End Get

    End Property


    Public ReadOnly Property PushDirectory() As String
        Get
            Return mPushDirectory
        End Get

    End Property


    Public ReadOnly Property PushSearchPattern() As String
        Get
            Return mPushSearchPattern
        End Get

    End Property

    Public ReadOnly Property CompressBeforePush() As Boolean
        Get
            Return mCompressBeforePush
        End Get

    End Property

    Public ReadOnly Property MaxFilesToCompress() As Integer
        Get
            Return mMaxFilesToCompress
        End Get

    End Property

    Public ReadOnly Property IntervalPush() As Integer
        Get
            Return mIntervalPush
        End Get

    End Property

    ''' <summary>
    ''' Not read from the section: each call returns Utils.DriveSerial, so the value comes from the
    ''' machine rather than the config.
    ''' </summary>
    Public ReadOnly Property ShuttleInstallId() As String
        Get
            Return Utils.DriveSerial
        End Get

    End Property

    Public ReadOnly Property PushHoldDownLoop() As Integer
        Get
            Return mPushHoldDownLoop
        End Get
    End Property

    Public ReadOnly Property PullHoldDownLoop() As Integer
        Get
            Return mPullHoldDownLoop
        End Get
    End Property

    Public ReadOnly Property IntervalPull() As Integer
        Get
            Return mIntervalPull

        End Get

    End Property

    Public ReadOnly Property DecompressAfterPull() As Boolean
        Get
            Return mDecompressAfterPull
        End Get

    End Property

    Public ReadOnly Property AlwaysSequential() As Boolean
        Get
            Return mAlwaysSequential
        End Get
    End Property

    Public ReadOnly Property PullDirectory() As String
        Get
            Return mPullDirectory
        End Get
    End Property

    Public ReadOnly Property PullTempExt() As String
        Get
            Return mPullTempExt
        End Get
    End Property

    Public ReadOnly Property PullMatchExpression() As String
        Get
            Return mPullMatchExpression
        End Get
    End Property

    Public ReadOnly Property PullFileExpression() As String
        Get
            Return mPullFileExpression
        End Get
    End Property

    Public ReadOnly Property ArchiveMode() As String
        Get
            Return mArchiveMode
        End Get
    End Property

    ''' <summary>
    ''' Declared as String over an Integer field, so a stored 500 is returned as "500" through
    ''' implicit conversion.
    ''' </summary>
    Public ReadOnly Property ThresholdLimitToArchive() As String
        Get
            Return mThresholdLimitToArchive
        End Get
    End Property

    Public ReadOnly Property DebugMode() As Boolean
        Get
            Return mDebugMode
        End Get
    End Property

    Public ReadOnly Property ExceptionsMode() As Boolean
        Get
            Return mExceptionsMode
        End Get
    End Property

    Public ReadOnly Property TransLogMode() As Boolean
        Get
            Return mTransLogMode
        End Get
    End Property

    Public ReadOnly Property Url() As String
        Get
            Return mUrl
        End Get
    End Property

    Public ReadOnly Property SiteID() As String
        Get
            Return mSiteId
        End Get
    End Property

    Public ReadOnly Property ArchiveDirectory() As String
        Get
            Return mArchiveDirectory
        End Get
    End Property

    Public ReadOnly Property UserName() As String
        Get
            Return mUserName
        End Get
    End Property

    ''' <summary>
    ''' An element whose tag is SectionName must exist somewhere in the config, and the first one
    ''' found is used. If none exists, index 0 of the list yields nothing and reading ChildNodes
    ''' throws, so the constructor fails.
    ''' </summary>
    Public Sub New(ByVal SectionName As String)
        Dim myConfig As System.Xml.XmlDocument = New System.Xml.XmlDocument

        ' This reads the client service's config file from this service's own base directory, so
        ' both executables must share a folder. BaseDirectory has no trailing separator under
        ' mono-service, so one is added.
        myConfig.Load(System.AppDomain.CurrentDomain.BaseDirectory & "\atlasconnectservice.exe.config")

        ' Each child must carry a key attribute; a child with no attributes, such as an XML
        ' comment, leaves Attributes as Nothing and throws. Keys that match none of the tests are
        ' ignored, and a key given twice keeps its last value.
        For Each mynode As System.Xml.XmlNode In myConfig.GetElementsByTagName(SectionName)(0).ChildNodes

            ' Each value is first tried as encrypted text. If Decrypt throws for any reason, the
            ' bare Catch falls back to the raw attribute, so one section may mix encrypted and
            ' plain entries.
            If (mynode.Attributes("key").Value = "PUSH_DIRECTORY") Then
                Try
                    mPushDirectory = AtlasConnectEncryption.Encryption.Decrypt(mynode.Attributes("value").Value)
                Catch
                    mPushDirectory = mynode.Attributes("value").Value
                End Try
                ' Continue For skips the remaining key tests once one matches; every block below
                ' follows this same shape.
                Continue For
            End If

            If (mynode.Attributes("key").Value = "PUSH_FILES") Then
                Try
                    ' The CBool call sits inside the Try too. If Decrypt returns text CBool
                    ' rejects, the Catch converts the raw value instead, and if that also fails
                    ' the exception leaves the constructor. CBool accepts True or False in any
                    ' case, and numeric text, so "0" gives False and "1" gives True.
                    mPushFiles = CBool(AtlasConnectEncryption.Encryption.Decrypt(mynode.Attributes("value").Value))
                Catch
                    mPushFiles = CBool(mynode.Attributes("value").Value)
                End Try

                Continue For
            End If

            If (mynode.Attributes("key").Value = "PUSH_SEARCH_PATTERN") Then
                Try
                    mPushSearchPattern = AtlasConnectEncryption.Encryption.Decrypt(mynode.Attributes("value").Value)
                Catch
                    mPushSearchPattern = mynode.Attributes("value").Value
                End Try

                Continue For
            End If


            If (mynode.Attributes("key").Value = "PUSH_MATCH_EXPR") Then
                Try
                    mPushMatchExpression = AtlasConnectEncryption.Encryption.Decrypt(mynode.Attributes("value").Value)
                Catch
                    mPushMatchExpression = mynode.Attributes("value").Value
                End Try

                Continue For
            End If

            If (mynode.Attributes("key").Value = "PUSH_FILE_EXPR") Then
                Try
                    mPushFileExpression = AtlasConnectEncryption.Encryption.Decrypt(mynode.Attributes("value").Value)
                Catch
                    mPushFileExpression = mynode.Attributes("value").Value
                End Try

                Continue For
            End If


            If (mynode.Attributes("key").Value = "COMPRESS_BEFORE_PUSH") Then
                Try
                    mCompressBeforePush = CBool(AtlasConnectEncryption.Encryption.Decrypt(mynode.Attributes("value").Value))
                Catch
                    mCompressBeforePush = CBool(mynode.Attributes("value").Value)
                End Try

                Continue For
            End If


            If (mynode.Attributes("key").Value = "MAX_FILES_TO_COMPRESS") Then

                Try
                    ' CInt parses the text and rounds halves to even, so "2.5" gives 2 and "3.5"
                    ' gives 4. Non-numeric text in both forms throws out of the constructor.
                    mMaxFilesToCompress = CInt(AtlasConnectEncryption.Encryption.Decrypt(mynode.Attributes("value").Value))
                Catch
                    mMaxFilesToCompress = CInt(mynode.Attributes("value").Value)
                End Try

                Continue For
            End If


            If (mynode.Attributes("key").Value = "PUSH_PROCESS_INTERVAL") Then

                Try
                    ' No range check is made here, so 0 or a negative value is passed on unchanged
                    ' through IntervalPush.
                    mIntervalPush = CInt(AtlasConnectEncryption.Encryption.Decrypt(mynode.Attributes("value").Value))
                Catch
                    mIntervalPush = CInt(mynode.Attributes("value").Value)
                End Try

                Continue For
            End If

            If (mynode.Attributes("key").Value = "PULL_FILES") Then
                Try
                    mPullFiles = CBool(AtlasConnectEncryption.Encryption.Decrypt(mynode.Attributes("value").Value))
                Catch
                    mPullFiles = CBool(mynode.Attributes("value").Value)
                End Try

                Continue For
            End If

            If (mynode.Attributes("key").Value = "PULL_PROCESS_INTERVAL") Then

                Try
                    mIntervalPull = CInt(AtlasConnectEncryption.Encryption.Decrypt(mynode.Attributes("value").Value))
                Catch
                    mIntervalPull = CInt(mynode.Attributes("value").Value)
                End Try

                Continue For
            End If

            If (mynode.Attributes("key").Value = "DECOMPRESS_AFTER_PULL") Then
                Try
                    mDecompressAfterPull = CBool(AtlasConnectEncryption.Encryption.Decrypt(mynode.Attributes("value").Value))
                Catch
                    mDecompressAfterPull = CBool(mynode.Attributes("value").Value)
                End Try

                Continue For
            End If

            If (mynode.Attributes("key").Value = "PULL_DIRECTORY") Then
                Try
                    mPullDirectory = AtlasConnectEncryption.Encryption.Decrypt(mynode.Attributes("value").Value)
                Catch
                    mPullDirectory = mynode.Attributes("value").Value
                End Try

                Continue For
            End If

            If (mynode.Attributes("key").Value = "PULL_TEMP_EXT") Then
                Try
                    mPullTempExt = AtlasConnectEncryption.Encryption.Decrypt(mynode.Attributes("value").Value)
                Catch
                    mPullTempExt = mynode.Attributes("value").Value
                End Try

                Continue For
            End If


            If (mynode.Attributes("key").Value = "PULL_SEARCH_PATTERN") Then
                Try
                    mPullSearchPattern = AtlasConnectEncryption.Encryption.Decrypt(mynode.Attributes("value").Value)
                Catch
                    mPullSearchPattern = mynode.Attributes("value").Value
                End Try

                Continue For
            End If

            If (mynode.Attributes("key").Value = "PULL_MATCH_EXPR") Then
                Try
                    mPullMatchExpression = AtlasConnectEncryption.Encryption.Decrypt(mynode.Attributes("value").Value)
                Catch
                    mPullMatchExpression = mynode.Attributes("value").Value
                End Try

                Continue For
            End If

            If (mynode.Attributes("key").Value = "PULL_FILE_EXPR") Then
                Try
                    mPullFileExpression = AtlasConnectEncryption.Encryption.Decrypt(mynode.Attributes("value").Value)
                Catch
                    mPullFileExpression = mynode.Attributes("value").Value
                End Try

                Continue For
            End If

            If (mynode.Attributes("key").Value = "PUSH_HOLD_DOWN_LOOP") Then
                Try
                    mPushHoldDownLoop = CInt(AtlasConnectEncryption.Encryption.Decrypt(mynode.Attributes("value").Value))
                Catch
                    mPushHoldDownLoop = CInt(mynode.Attributes("value").Value)
                End Try

                Continue For
            End If

            If (mynode.Attributes("key").Value = "PULL_HOLD_DOWN_LOOP") Then
                Try
                    mPullHoldDownLoop = CInt(AtlasConnectEncryption.Encryption.Decrypt(mynode.Attributes("value").Value))
                Catch
                    mPullHoldDownLoop = CInt(mynode.Attributes("value").Value)
                End Try

                Continue For
            End If

            ' Kept as text; no check here limits it to particular modes.
            If (mynode.Attributes("key").Value = "ARCHIVE_MODE") Then
                Try
                    mArchiveMode = AtlasConnectEncryption.Encryption.Decrypt(mynode.Attributes("value").Value)
                Catch
                    mArchiveMode = mynode.Attributes("value").Value

                End Try

                Continue For
            End If

            If (mynode.Attributes("key").Value = "THRESHOLD_LIMIT_TO_ARCHIVE") Then
                Try
                    ' Parsed as an integer here, although ThresholdLimitToArchive hands it out as
                    ' a string.
                    mThresholdLimitToArchive = CInt(AtlasConnectEncryption.Encryption.Decrypt(mynode.Attributes("value").Value))
                Catch
                    mThresholdLimitToArchive = CInt(mynode.Attributes("value").Value)
                End Try

                Continue For
            End If

            If (mynode.Attributes("key").Value = "ARCHIVE_DIRECTORY") Then
                Try
                    mArchiveDirectory = AtlasConnectEncryption.Encryption.Decrypt(mynode.Attributes("value").Value)
                Catch
                    mArchiveDirectory = mynode.Attributes("value").Value
                End Try

                Continue For
            End If

            If (mynode.Attributes("key").Value = "USER_NAME") Then
                Try
                    mUserName = AtlasConnectEncryption.Encryption.Decrypt(mynode.Attributes("value").Value)
                Catch
                    mUserName = mynode.Attributes("value").Value
                End Try

                Continue For
            End If

            If (mynode.Attributes("key").Value = "SITE_ID") Then
                Try
                    mSiteId = AtlasConnectEncryption.Encryption.Decrypt(mynode.Attributes("value").Value)
                Catch
                    mSiteId = mynode.Attributes("value").Value
                End Try

                Continue For
            End If

            If (mynode.Attributes("key").Value = "DEBUG_MODE") Then
                Try
                    mDebugMode = CBool(AtlasConnectEncryption.Encryption.Decrypt(mynode.Attributes("value").Value))
                Catch
                    mDebugMode = CBool(mynode.Attributes("value").Value)
                End Try

                Continue For
            End If

            If (mynode.Attributes("key").Value = "EXCEPTIONS_MODE") Then
                Try
                    mExceptionsMode = CBool(AtlasConnectEncryption.Encryption.Decrypt(mynode.Attributes("value").Value))
                Catch
                    mExceptionsMode = CBool(mynode.Attributes("value").Value)

                End Try

                Continue For
            End If

            If (mynode.Attributes("key").Value = "TRANSLOG_MODE") Then
                Try
                    mTransLogMode = CBool(AtlasConnectEncryption.Encryption.Decrypt(mynode.Attributes("value").Value))
                Catch
                    mTransLogMode = CBool(mynode.Attributes("value").Value)
                End Try

                Continue For
            End If

            If (mynode.Attributes("key").Value = "ALWAYS_SEQUENTIAL") Then
                Try
                    mAlwaysSequential = CBool(AtlasConnectEncryption.Encryption.Decrypt(mynode.Attributes("value").Value))
                Catch
                    mAlwaysSequential = CBool(mynode.Attributes("value").Value)
                End Try

                Continue For
            End If


            ' This last test needs no Continue For, because nothing follows it in the loop body.
            If (mynode.Attributes("key").Value = "URL") Then
                Try
                    mUrl = AtlasConnectEncryption.Encryption.Decrypt(mynode.Attributes("value").Value)
                Catch
                    mUrl = mynode.Attributes("value").Value
                End Try

            End If

        Next

        ' Stores the name exactly as passed in, once every child of the section has been read.
        mSection = SectionName
    End Sub

End Class

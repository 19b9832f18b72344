' Runs one transfer command through a fixed template that subclasses fill in: Execute builds the
' log context, has the subclass fill RequiredParamItems, checks those keys against
' ParamsAndValues, then calls ExecuteCommand and WriteStatistics. For types other than
' ShuttleCommandBehaviour, the run is also timed and logged, and the server version is queried
' first to choose the pull/push clients and set feature flags on UserConfig. UserConfig and
' ClientConfig must be assigned before Execute is called. Progress and log text reach listeners
' through the WriteLog, FileChunkPulled and FileChunkPushed events.
Imports NorteTor
Imports NorteTor.PullAC1
Imports NorteTor.PushAC1
Imports CyveLor
Imports CyveLor.Utils
Imports Atlas.IHE.XDSTransfer
Imports CyveLor.Utils.EncryptDecrypt

Public MustInherit Class CommandBase

    Inherits Helper
    ''' <summary>
    ''' Uses a 12-hour clock with milliseconds and an AM/PM marker, for the Started and Completed
    ''' log lines.
    ''' </summary>
    Protected Const datetimeFormat = "MM/dd/yyyy hh:mm:ss:fff tt"

#Region "Private Members"
    Protected ACRunningProcess As String = "AtlasConnect Client"
    ''' <summary>
    ''' Elapsed seconds of the latest timed run, set after ExecuteCommand and before
    ''' WriteStatistics, so WriteStatistics can read it.
    ''' </summary>
    Protected TransactionTimeDifference As Double
    ''' <summary>
    ''' Reset to 0 at the start of each timed run, so totals do not carry over between Execute calls
    ''' on the same instance.
    ''' </summary>
    Protected TotalFileSize As Double = 0
    Protected TotalTransferSpeed As Double = 0
    ''' <summary>
    ''' Captured when a timed run starts and sent with every FileChunkPulled event.
    ''' </summary>
    Private startDatetime As DateTime
    Private endDatetime As DateTime
#End Region

#Region "Protected Members"
    Protected ShuttleTransferUrl As String = String.Empty
    Protected localParams As LogLocalParams
    Protected shuttleParams As LogShuttleParams
    Private _requiredParamItems As Hashtable = Nothing
    Private _userConfig As Config.IShuttleConfig
    Private _clientConfig As Config.IServiceConfig
    Private _paramsAndValues As Hashtable = Nothing
    Private _isPowerUser As Boolean?
    Dim _encrDecr As EncryptDecrypt = Nothing
    ''' <summary>
    ''' Default value returned by EncrLevel; nothing in this class changes it.
    ''' </summary>
    Private _encrLevel As String = "AES"
#End Region

#Region "Public Members"

    Public Event WriteLog(message As String)
    ''' <summary>
    ''' Unlike FileChunkPushed, this event also carries the run's start time, so a listener can work
    ''' out a rate.
    ''' </summary>
    Public Event FileChunkPulled(ByVal CurrentSize As Long, ByVal FileName As String, ByVal RemoteFileSize As Long, ByVal StartDatetime As DateTime)
    Public Event FileChunkPushed(ByVal CurrentSize As Long, ByVal FileName As String, ByVal LocalFileSize As Long)


    Public Property ClientConfig As Config.IServiceConfig
        Set(value As Config.IServiceConfig)
            _clientConfig = value
        End Set
        Get
            Return _clientConfig
        End Get
    End Property

    Public Property UserConfig As Config.IShuttleConfig
        Set(value As Config.IShuttleConfig)
            _userConfig = value

        End Set
        Get
            Return _userConfig
        End Get
    End Property

    Public Property IsPowerUser As Boolean?
        Set(value As Boolean?)
            _isPowerUser = value
        End Set
        Get
            Return _isPowerUser
        End Get
    End Property

    ''' <summary>
    ''' Keys are the Param_* switch strings from Helper; when this is Nothing, the
    ''' required-parameter check passes without looking at anything.
    ''' </summary>
    Public Property ParamsAndValues As Hashtable
        Set(ByVal value As Hashtable)
            _paramsAndValues = value
        End Set
        Get
            Return _paramsAndValues
        End Get
    End Property


#End Region

#Region "Protected Methods"

    Protected Sub OnWriteLog(ByVal message As String)
        RaiseEvent WriteLog(message)
    End Sub

    Protected Sub OnFileChunkPulled(ByVal CurrentSize As Long, ByVal FileName As String, ByVal RemoteFileSize As Long)
        RaiseEvent FileChunkPulled(CurrentSize, FileName, RemoteFileSize, startDatetime)
    End Sub

    Protected Sub OnFileChunkPushed(ByVal CurrentSize As Long, ByVal FileName As String, ByVal LocalFileSize As Long)
        RaiseEvent FileChunkPushed(CurrentSize, FileName, LocalFileSize)
    End Sub

#End Region

    ''' <summary>
    ''' An ACHandledException is rethrown without logging. Any other exception is logged, with the
    ''' mode taken from /MODE, and is then rethrown.
    ''' </summary>
    Public Sub Execute()

        Dim requiredParams As String() = Nothing

        Try
            ' Built first so that the catch block has a log context, which means UserConfig must
            ' already be set.
            shuttleParams = New LogShuttleParams(UserConfig.UserName, UserConfig.SectionName)
            ' Compares the exact runtime type name. A matching type skips the timing, the version
            ' lookup and the statistics, and does nothing, without throwing, when required
            ' parameters are missing.
            If Me.GetType().Name = "ShuttleCommandBehaviour" Then
                GetRequiredParamItems()
                If ValidateParamRequiredStatus(requiredParams) Then
                    ExecuteCommand()
                End If
                Return
            End If

            GetRequiredParamItems()
            'If command executed by power users all params are optional
            'Else validate if all required parameters are provided or not
            'If not throw Message

            If ValidateParamRequiredStatus(requiredParams) Then
                TotalFileSize = 0
                startDatetime = DateTime.Now
                Me.OnWriteLog("Started: " + startDatetime.ToString(datetimeFormat) + ControlChars.NewLine)
                ' Must run before ExecuteCommand, because it assigns pullClient, pushClient and
                ' the version flags for this server.
                GetACServerVersion()
                ExecuteCommand()
                endDatetime = DateTime.Now
                ' Example: a start at 10:00:00.000 and an end at 10:00:02.500 give 2500 ms / 1000
                ' = 2.5 seconds.
                TransactionTimeDifference = endDatetime.Subtract(startDatetime).TotalMilliseconds / 1000.0
                WriteStatistics()
                OnWriteLog("Completed: " & endDatetime.ToString(datetimeFormat) & ControlChars.NewLine)
            Else
                Throw New ACHandledException("One or more required parameters are missing. Please provide all the required parameters and their values.")
            End If

        Catch aex As ACHandledException
            Throw

        Catch ex As Exception
            ' The null-conditional index gives Nothing when the table is Nothing or has no /MODE
            ' entry, and the If then falls back to TESTSHUTTLE.
            localParams = New LogLocalParams("", ex, LogTypes.Exception, GetModeFromString(If(ParamsAndValues?(Param_Mode), "TESTSHUTTLE")), "", "", "", 0, Utils.Event_Code.Unhandled_Exception_Encountered, Severity_Level.High)

            WriteToALog(localParams, shuttleParams)

            Throw
        Finally
        End Try

    End Sub

#Region "Required Parameter Implementations"

    ''' <summary>
    ''' Implementations assign RequiredParamItems here: a Hashtable that maps each switch key to
    ''' Status_Required or Status_Optional.
    ''' </summary>
    Protected MustOverride Sub GetRequiredParamItems()
    ''' <summary>
    ''' The getter is private, so subclasses can write this table but only the validation here reads
    ''' it.
    ''' </summary>
    Protected Property RequiredParamItems As Hashtable
        Private Get
            Return _requiredParamItems
        End Get
        Set(ByVal value As Hashtable)
            _requiredParamItems = value
        End Set
    End Property
    ''' <summary>
    ''' Collects the keys marked Status_Required, finds those missing from ParamsAndValues, and
    ''' succeeds only when none are missing; requiredParams receives every required key as a string.
    ''' Example: {/MODE:"1", /URL:"1", /CHUNKSIZE:"0"} checked against {/MODE} leaves /URL missing
    ''' and returns False.
    ''' </summary>
    Private Function ValidateParamRequiredStatus(ByRef requiredParams As String()) As Boolean

        Dim result As Boolean = False
        'Return True for Power User
        If ParamsAndValues Is Nothing Then
            Return True
        End If

        Dim requiredList = From item As DictionaryEntry In RequiredParamItems
                           Where item.Value = Status_Required
                           Select item.Key

        ' Deferred query; it is evaluated only when Count runs.
        Dim invalidParams = From item In requiredList
                            Where Not Me.ParamsAndValues.ContainsKey(item)


        requiredParams = (From o As Object In requiredList.ToArray() Select Convert.ToString(o)).ToArray

        If invalidParams.Count = 0 Then
            result = True
        Else
            result = False
        End If

        Return result
    End Function

#End Region

    Protected MustOverride Sub ExecuteCommand()

    Protected MustOverride Sub WriteStatistics()

    Private Sub GetACServerVersion()
        Dim clientVer = "4.0.7.20"
        UserConfig.ACServerVersion = New System.Version(Transfer.GetServerVersion(Me.ClientConfig, Me.UserConfig))
        If UserConfig.ACServerVersion < New System.Version(clientVer) Then
            UserConfig.ServerLoggingOfFileTransfer = False
        Else
            UserConfig.ServerLoggingOfFileTransfer = True
        End If
        If UserConfig.ACServerVersion < New System.Version("4.0.0.1") Then
            pullClient = New PullAC1()
            pushClient = New PushAC1()
        Else
            pullClient = New PullMain()
            pushClient = New PushMain()
        End If

        If (UserConfig.ACServerVersion < New System.Version("4.0.8.1")) Then
            UserConfig.Is408AndAboveServer = False
        Else
            UserConfig.Is408AndAboveServer = True
        End If
    End Sub

#Region "Protected Properties"
    ''' <summary>
    ''' WithEvents lets subclasses handle client events; GetACServerVersion replaces both clients on
    ''' every timed run.
    ''' </summary>
    Protected WithEvents pullClient As IPull

    Protected WithEvents pushClient As IPush
    Protected ReadOnly Property EncrDecr() As EncryptDecrypt
        Get
            Return _encrDecr
        End Get
    End Property

    Protected ReadOnly Property EncrLevel() As String
        Get
            Return _encrLevel
        End Get
    End Property

#End Region

End Class

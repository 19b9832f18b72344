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

    Sub New(ByVal SectionName As String)
        mCompressServiceConfig = New CompressServiceConfig(SectionName)
        'Set the Interval for File queryTimer
        mTimerCompressBeforePush.Interval = mCompressServiceConfig.IntervalPush * 1000
        mTimerDecompressAfterPull.Interval = mCompressServiceConfig.IntervalPull * 1000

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

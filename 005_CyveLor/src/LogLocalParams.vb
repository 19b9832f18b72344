''' <summary>
''' What one log entry says: read by Utils.WriteToALog.
''' </summary>
Public Class LogLocalParams
    Public Property Message As String
    ''' <summary>
    ''' In spite of its name, this holds the Exception object itself and not its text. It may be
    ''' Nothing.
    ''' </summary>
    Public Property ExceptionMessage As Exception
    Public Property LogType As Utils.LogTypes
    Public Property TransferMode As Utils.FileTransferMode
    Public Property FileName As String
    Public Property FileLocation As String
    Public Property FileStatus As String
    ''' <summary>
    ''' Callers with no file, such as the service's shuttle error log, pass 0 here and empty strings
    ''' for the file fields.
    ''' </summary>
    Public Property FileSize As Long
    Public Property EventCode As Utils.Event_Code
    Public Property Severity As Utils.Severity_Level

    ''' <summary>
    ''' When eventCode and severity are omitted they default to Information and Low. The service's
    ''' error logging passes AtlasConnect_Exceptions and Error instead.
    ''' </summary>
    Public Sub New(ByVal message As String, ByVal exception As Exception, ByVal logType As Utils.LogTypes, ByVal transferMode As Utils.FileTransferMode, ByVal fileName As String, ByVal fileLocation As String, ByVal fileStatus As String, ByVal fileSize As Long, Optional ByVal eventCode As Utils.Event_Code = Utils.Event_Code.Information, Optional ByVal severity As Utils.Severity_Level = Utils.Severity_Level.Low)
        ' Only Message turns Nothing into an empty string. The other string arguments are stored
        ' as given.
        Me.Message = If(message, String.Empty)
        Me.ExceptionMessage = exception
        Me.LogType = logType
        Me.TransferMode = transferMode
        Me.FileName = fileName
        Me.FileLocation = fileLocation
        Me.FileStatus = fileStatus
        Me.FileSize = fileSize
        Me.EventCode = eventCode
        Me.Severity = severity
    End Sub
End Class

''' <summary>
''' Who and where a log entry comes from: read by Utils.WriteToALog.
''' </summary>
Public Class LogShuttleParams
    Public Property UserName As String
    Public Property ShuttleName As String
    Public Property SiteID As String
    Public Property ProcessName As String
    Public Property WebLog As Boolean
    Public Property Url As String
    ''' <summary>
    ''' The constructor never sets this, so it stays Nothing unless assigned afterwards.
    ''' </summary>
    Public Property IPAddress As String

    ''' <summary>
    ''' Only userName and shuttleName are required. The rest default to empty strings or False.
    ''' </summary>
    Public Sub New(ByVal userName As String, ByVal shuttleName As String, Optional ByVal siteID As String = "", Optional ByVal processName As String = "", Optional ByVal webLog As Boolean = False, Optional ByVal url As String = "")
        Me.UserName = userName
        Me.ShuttleName = shuttleName
        Me.SiteID = siteID
        Me.ProcessName = processName
        Me.WebLog = webLog
        Me.Url = url
    End Sub
End Class

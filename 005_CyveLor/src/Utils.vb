' Shared helpers for a Windows service that pushes and pulls files: they write log entries through
' ACLogger, start, stop and query Windows services, keep an install ID encrypted in the service's
' config, pack outgoing files into zip archives, unpack pulled archives, and archive or delete
' handled files. Push work runs from CompressBeforePush through GetFileWithExcludeList and
' RenameFileEx, and sends files that stay empty through ArchiveFile and WriteToALog. Pull work
' runs from DecompressAfterPull through ValidateZipFile into DecompressAfterPull_FromTemp.
' WriteToALog builds its text and property bag with GenerateLogMessage, which fills the shared
' sysInfo, assemblyVersion and localZone caches on first use and keeps them for the process.
' Archives are written under a temporary extension and renamed to .zip once closed, and the
' cleanup passes rename leftovers under that extension and delete stray .tmp files.
Imports System.IO
Imports System.ServiceProcess
Imports System.Threading
Imports Atlas.Connectivity.Library.Logging
Imports System.Text
Imports System.Management
Imports System.Xml
Imports System.Text.RegularExpressions
Imports AtlasConnectEncryption
Imports System.Net
Imports System.Net.Mail
Imports System.IO.Compression

''' <summary>
''' Every field and method here is Shared, so a value set by one caller, such as
''' transferLogDelimiter or the cached sysInfo, is seen by every caller and thread in the process.
''' </summary>
Public Class Utils
    Private Const FileEncryptionKey As String = "YOUR_FILE_ENCRYPTION_KEY"
    ''' <summary>
    ''' The ANSI entry point fills the passed string in place and returns the title length, or 0
    ''' when the process has no console.
    ''' </summary>
    Declare Function GetConsoleTitle Lib "kernel32" Alias "GetConsoleTitleA" (lpConsoleTitle As String, nSize As Integer) As Integer
    ''' <summary>
    ''' These values go straight to ShowWindow as nCmdShow: 0 hides, 1 shows normally and 2
    ''' minimizes; SW_NORMAL is the same value as SW_SHOWNORMAL.
    ''' </summary>
    Public Enum WindowVisibilityMode
        SW_HIDE = &H0
        SW_SHOWNORMAL = &H1
        SW_NORMAL = &H1
        SW_SHOWMINIMIZED = &H2
    End Enum
    ''' <summary>
    ''' Once stored, names that share a value cannot be told apart: a code set to
    ''' PUSH_EMPTY_FILE_SKIPPING equals Event_Code.Warning, which is how WriteToALog routes it, and
    ''' _9005_GET_AC_USER_ROLE passes any test against Information.
    ''' </summary>
    Public Enum Event_Code
        ServiceStart = 9001
        ServiceStop = 9002
        ShuttleBegin = 9003
        ShuttleEnd = 9004
        _9005_GET_AC_USER_ROLE = 9005
        Information = 9005
        _9006_ACCLIENT_SERVICE_INFO = 9006
        Warning = 9006
        Exception = 9007
        ' The codes the parts log with share the value of the level they are written at.
        AtlasConnect_Activities = Information
        AtlasConnect_env = Information
        Atlas_Auto_Update_Information = Information
        ServiceStatusChanged = Information
        NoBytesTransferred = Warning
        PUSH_EMPTY_FILE_SKIPPING = Warning
        PUSH_ERROR_OCCURED_CONTINUE_PUSH = Warning
        AtlasConnect_Exceptions = Exception
        PullDecryptionError = Exception
        Unhandled_Exception_Encountered = Exception
        UnknownTransferError = Exception
    End Enum
    ''' <summary>
    ''' WriteToALog branches on these: AtnaLog is never written, TransferLog only when the shuttle
    ''' parameters mark a web log, AutoUpdateLog always as a warning, and Signin, Signout and
    ''' AuditLog take the web-log path; GenerateLogMessage records the name as LogType.
    ''' </summary>
    Public Enum LogTypes
        TransferLog
        EventLog
        Signin
        Signout
        AtnaLog
        AuditLog
        AutoUpdateLog
        ShuttleLog
        WithoutFile
        GeneralPull
        Normal
        [Error]
        Information
        Exception
    End Enum
    Public Enum LoggingMode As Integer
        ExceptionsOnly
        TransactionsAndExceptionsMode
        DebugMode
    End Enum
    Public Enum Severity_Level As Integer
        ' Info/Information/Informational, Warn/Warning and Error, the names the parts log with, are
        ' Low, Medium and High. Mono's ToString of a value with several names gives the one at a
        ' fixed place among them (here the third 0, the second 20, the first 40), so each level's
        ' own name stands there.
        Info = 0
        Information = 0
        Low = 0
        Informational = 0
        _20_AC_SERVICE = 20
        Medium = 20
        Warn = 20
        Warning = 20
        High = 40
        _40_AC_SERVICE = 40
        [Error] = 40
        ''' <summary>
        ''' Critical is the only level whose value carries a single name, so its ToString is always
        ''' Critical.
        ''' </summary>
        Critical = 60
    End Enum
    Public Enum LogCategory
        [General]
        Important
        CsvLog
    End Enum
    Public Enum FileTransferMode
        Push
        Pull
        Common
        Others
        NotSpecified
        NA
        File
        Temp
        None
    End Enum

    ''' <summary>
    ''' Separates the fields of each line WriteToCSVLogs builds; because it is public and shared,
    ''' changing it changes every later CSV line in the process.
    ''' </summary>
    Public Shared transferLogDelimiter As String = ","

    Public Enum EncryptDecrypt
        None
        Encrypt
        Decrypt
    End Enum
    ''' <summary>
    ''' ArchiveFile takes this as a reader around its moves and deletes, waiting at most 300000 ms
    ''' for it.
    ''' </summary>
    Public Shared SystemWideLock As New ReaderWriterLock
    Public Shared blnLogToPort As Boolean = False
    Public Shared strLogToPortServerIP As String = String.Empty
    Public Shared intLogToPortServerPort As Integer = 9050
    ''' <summary>
    ''' Created on first use by WriteJobErrorToEventLog or GenerateLogMessage and kept for the
    ''' process; SendMail builds its own SystemInfo instead.
    ''' </summary>
    Public Shared sysInfo As SystemInfo = Nothing
    Private Shared assemblyVersion As String = Nothing
    ''' <summary>
    ''' Set on first use by GenerateLogMessage, which reads the current UTC offset from it for each
    ''' entry.
    ''' </summary>
    Public Shared localZone As TimeZone = Nothing
    Public Shared fileLogDirectory As String = String.Empty
    Private Shared disableServerLogging As Boolean = False
    ''' <summary>
    ''' Cache for GetInstalledDotNetVersion; it stays empty when the registry lookup finds nothing,
    ''' so that lookup runs again next time.
    ''' </summary>
    Private Shared currentDotNetVersion As String = String.Empty
    Public Shared rootFolderPath As String = String.Empty
    Public Shared LibProcessName As String = String.Empty
    Public Shared LibShuttle As String = String.Empty
    Public Shared LibSiteID As String = String.Empty

    ''' <summary>
    ''' With a null class name FindWindow matches a top-level window by its exact title and returns
    ''' 0 when none matches.
    ''' </summary>
    Public Declare Function FindWindow Lib "user32" Alias "FindWindowA" (lpClassName As String, lpWindowName As String) As Integer
    Public Declare Function ShowWindow Lib "user32" Alias "ShowWindow" (hwnd As Integer, nCmdShow As Integer) As Integer
    Public Declare Sub ZeroMemory Lib "kernel32" Alias "ZeroMemory" (addr As IntPtr, size As Integer)

    ''' <summary>
    ''' Hides, shows or minimizes the process's own console window, found by reading the console
    ''' title and then looking that title up as a top-level window. A process with no console gets a
    ''' title length of 0 and nothing is changed.
    ''' </summary>
    Public Shared Sub ManageWindowState(WindowsMode As WindowVisibilityMode)
        Dim lpBuffer As String, titleLength As Long
        Dim readerLock As New System.Threading.ReaderWriterLock
        readerLock.AcquireReaderLock(Timeout.Infinite)
        Try
            ' Only 256 characters of the 512-space buffer are offered to the API, so a longer
            ' title is cut there.
            lpBuffer = Space(512)
            titleLength = GetConsoleTitle(lpBuffer, 256)
            If titleLength > 0 Then
                ' Left keeps just the returned length, dropping the terminator and padding, so
                ' FindWindow gets the exact title.
                lpBuffer = Left(lpBuffer, titleLength)
                ' A title containing CMD in any case, such as a plain command-prompt window, is
                ' left alone; IndexOf gives -1 when it is absent.
                If lpBuffer.ToUpper.IndexOf("CMD") <= -1 Then
                    ' When FindWindow finds no window it returns 0, and ShowWindow is still called
                    ' with that handle.
                    ShowWindow(FindWindow(vbNullString, lpBuffer), WindowsMode)
                End If
            End If
        Finally
            readerLock.ReleaseReaderLock()
        End Try
    End Sub

    ''' <summary>
    ''' Counts what Split yields, so n delimiters give n + 1 pieces, empty ones included:
    ''' "C:\a\b.txt" with "\" gives 3, and a trailing "\" adds an empty fourth. Any exception, such
    ''' as a Nothing InString, yields 1.
    ''' </summary>
    Public Shared Function CountDelimitedPieces(ByVal InString As String, ByVal InDelim As String) As Integer

        Try
            Return InString.Split(PathDelimiters(InDelim)).Length
        Catch ex As Exception
            Return 1
        End Try
    End Function
    ''' <summary>
    ''' The first character of InDelim; a "\" also splits at "/", the path separator of the files
    ''' Mono lists on Linux.
    ''' </summary>
    Private Shared Function PathDelimiters(ByVal InDelim As String) As Char()
        Return If(InDelim = "\", {"\"c, "/"c}, {CType(InDelim, Char)})
    End Function
    ''' <summary>
    ''' Lists every service on MachineName ("." is the local machine) and stops at the first whose
    ''' ServiceName matches; exceptions from GetServices, such as an unreachable machine, reach the
    ''' caller.
    ''' </summary>
    Public Shared Function WindowsServiceExists(ServiceName As String, Optional MachineName As String = ".") As Boolean

        Dim foundOne As Boolean = False
        Dim readerLock As New System.Threading.ReaderWriterLock
        readerLock.AcquireReaderLock(Timeout.Infinite)
        Try
            Dim services() As ServiceProcess.ServiceController = ServiceProcess.ServiceController.GetServices(MachineName)
            Dim i As Integer
            For i = 0 To services.Length - 1
                ' String.Equals here is ordinal and case-sensitive, so a name that differs from
                ' the registered one only in case counts as absent.
                If services(i).ServiceName.Equals(ServiceName) Then
                    foundOne = True
                    Exit For
                End If
            Next
        Finally
            readerLock.ReleaseReaderLock()
        End Try
        Return foundOne

    End Function
    ''' <summary>
    ''' Binds a new controller for each call, so every call queries the service control manager
    ''' afresh; reading Status throws InvalidOperationException when no such service exists on
    ''' MachineName.
    ''' </summary>
    Public Shared Function WindowsServiceStatus(ServiceName As String, Optional MachineName As String = ".") As ServiceProcess.ServiceControllerStatus

        Using mcService = New ServiceController()
            Dim readerLock As New System.Threading.ReaderWriterLock()
            readerLock.AcquireReaderLock(Timeout.Infinite)
            mcService.MachineName = MachineName
            mcService.ServiceName = ServiceName
            readerLock.ReleaseReaderLock()
            Return mcService.Status
        End Using
    End Function
    ''' <summary>
    ''' Issues a single stop or start request for the named service and returns without waiting for
    ''' it to take effect.
    ''' </summary>
    Public Shared Sub ManageWindowsService(ServiceName As String, StatustoSet As ServiceProcess.ServiceControllerStatus, Optional MachineName As String = ".")

        ' Routine to stop or start a Windows Service
        Dim mcService = New ServiceController()

        mcService.MachineName = MachineName
        mcService.ServiceName = ServiceName

        ' Only Stopped and Running are acted on: a stop is sent only to a running service and a
        ' start only to a stopped one, so a paused or pending service, or any other target status,
        ' is left as it is. A caller that needs the new state reached has to follow with
        ' WaitForWindowsService.
        Select Case (StatustoSet)
            Case ServiceControllerStatus.Stopped
                If (mcService.Status = ServiceControllerStatus.Running) Then
                    mcService.Stop()
                End If
            Case ServiceControllerStatus.Running
                If (mcService.Status = ServiceControllerStatus.Stopped) Then
                    mcService.Start()
                End If
        End Select


    End Sub
''' <summary>
''' Blocks until the service reports StatustoSet; WaitForStatus is given no timeout, so it waits
''' however long that takes. It only polls, so the start or stop must have been requested elsewhere,
''' for instance by ManageWindowsService.
''' </summary>
Public  Shared Sub WaitForWindowsService(ServiceName As String, StatustoSet As ServiceProcess.ServiceControllerStatus, Optional MachineName As String = ".")

        Dim readerLock As New System.Threading.ReaderWriterLock
        ' Wait infinitely for the writer lock.
        readerLock.AcquireWriterLock(Timeout.Infinite)

        Dim mcService = New ServiceController()

        mcService.MachineName = MachineName
        mcService.ServiceName = ServiceName

        mcService.WaitForStatus(StatustoSet)
        readerLock.ReleaseWriterLock()

    End Sub
    ''' <summary>
    ''' Picks pieces out of a delimited string with the splitting rules of PathDelimiters, in one of
    ''' two modes chosen by EndPiece; CompressBeforePush and ArchiveFile use it to take path parts
    ''' apart.
    ''' </summary>
    Public Shared Function GetDelimitedPiece(ByVal InString As String, ByVal InDelim As String, ByVal Piece As Integer, Optional ByVal EndPiece As Integer = 0) As String
        Try
            ' With EndPiece 0, Piece is a 1-based index: "C:\a\b.txt" with Piece 3 gives "b.txt",
            ' and Piece 0 or one past the last piece raises an index error that the Catch turns
            ' into an empty string.
            If EndPiece = 0 Then
                Return (InString.Split(PathDelimiters(InDelim))(Piece - 1))
            Else
                Dim joinedPieces As New StringBuilder
                Dim pieces As String()

                pieces = InString.Split(PathDelimiters(InDelim))
                For i As Integer = 0 To EndPiece - 1
                    If i = 0 Then
                        joinedPieces.Append(pieces(i))
                    Else
                        joinedPieces.Append("\" & pieces(i))
                    End If
                Next
                Return (joinedPieces.ToString())
            End If
        Catch
            ' Every failure, including an EndPiece larger than the piece count, yields an empty
            ' string instead of an exception.
            Return ""
        End Try
    End Function
    ''' <summary>
    ''' Sends one high-priority plain message per recipient through the given SMTP server, appending
    ''' the computer name and assembly version to the subject.
    ''' </summary>
    Public Shared Sub SendMail(ByVal mailSubject As String, ByVal mailBody As String, ByVal EmailToList() As String, ByVal EmailFrom As String, ByVal EmailServer As String)
        ' A fresh SystemInfo per call; the shared sysInfo cache is not touched here.
        Dim sysInfo As New SystemInfo
        ' Nothing is sent unless there is a recipient list, a sender and a server; an empty list
        ' sends nothing either.
        If Not EmailToList Is Nothing And EmailFrom <> "" And EmailServer <> "" Then
            ' Each recipient gets a separate message and SmtpClient, so a malformed address
            ' (MailAddress throws FormatException) or a send failure ends the loop and the later
            ' recipients get nothing.
            For Each s As String In EmailToList
                ' from, to, subject, and body
                Dim fromAddress As New MailAddress(EmailFrom)
                Dim toAddress As New MailAddress(s)
                Dim msg As New MailMessage(fromAddress, toAddress)
                With msg
                    Dim assemblyVersion As String = System.Reflection.Assembly.GetExecutingAssembly.FullName.Split(Convert.ToChar(","))(1).Trim
                    .Subject = mailSubject & " " & sysInfo.ComputerName & " " & assemblyVersion
                    .Body = mailBody
                    .Priority = MailPriority.High
                End With
                Dim SmtpServer As New SmtpClient(EmailServer)

                SmtpServer.Send(msg)
            Next
        End If
    End Sub
    ''' <summary>
    ''' Writes a job failure at the Important category with TraceEventType.Error, passing the job
    ''' both as a call argument and as the JobName property next to the machine's HTML-encoded
    ''' IPAddress.
    ''' </summary>
    Public Shared Sub WriteJobErrorToEventLog(message As String, job As String)
        Dim errorProperties As Dictionary(Of String, Object) = New Dictionary(Of String, Object)()
        If (sysInfo Is Nothing) Then
            sysInfo = New SystemInfo
        End If
        errorProperties.Add("JobName", job)
        errorProperties.Add("IPAddress", WebUtility.HtmlEncode(sysInfo.IPAddress))
        ACLogger.Log().Write(message, ACLogger.LogCategory.Important, 99, Atlas.Connectivity.Library.Logging.ACLogger.Events.ServiceEventError, TraceEventType.Error, job, errorProperties)
    End Sub
    ''' <summary>
    ''' Turns one log request into at most one ACLogger write: GenerateLogMessage builds the text
    ''' and property bag, then the log type, the WebLog flag and the event code choose category and
    ''' trace type. Some combinations write nothing at all.
    ''' </summary>
    Public Shared Sub WriteToALog(ByVal localParams As LogLocalParams, ByVal shuttleParams As LogShuttleParams, Optional ByVal loopWaitTime As Integer = 2000)
        Dim logTime As String = String.Empty
        Dim errorProperties As Dictionary(Of String, Object) = New Dictionary(Of String, Object)()
        ' AutoUpdateLog and ordinary entries take local time, while sign-in, sign-out, audit and
        ' web entries take UTC.
        If (localParams.LogType = LogTypes.AutoUpdateLog) Then
            logTime = String.Format("{0:yyyyMMddHHmmssfff}", DateTime.Now)
        ElseIf (localParams.LogType = LogTypes.Signin Or localParams.LogType = LogTypes.Signout Or localParams.LogType = LogTypes.AuditLog Or shuttleParams.WebLog) Then
            logTime = String.Format("{0:yyyyMMddHHmmssfff}", DateTime.UtcNow)
        Else
            logTime = String.Format("{0:yyyyMMddHHmmssfff}", DateTime.Now)
        End If
        ' GenerateLogMessage fills errorProperties with Add, which throws on a repeated key, so
        ' the dictionary has to be new for every call.
        Dim message As StringBuilder = GenerateLogMessage(localParams, shuttleParams, logTime, errorProperties)

        ' AtnaLog entries are built but never written.
        If (localParams.LogType <> LogTypes.AtnaLog) Then
            ' AutoUpdateLog entries always go out as Important warnings, whatever their event code
            ' or severity.
            If (localParams.LogType = LogTypes.AutoUpdateLog) Then
                'Write value to the log
                ACLogger.Log().Write(message.ToString(), ACLogger.LogCategory.Important, 99, localParams.EventCode, TraceEventType.Warning, "", errorProperties)
            ElseIf (localParams.LogType = LogTypes.Signin Or localParams.LogType = LogTypes.Signout Or localParams.LogType = LogTypes.AuditLog Or shuttleParams.WebLog) Then
                ' For sign-in, sign-out, audit and web entries a 9006 code becomes a General
                ' warning and 9007 an Important error; every other code, e.g. 9005, falls to the
                ' branch below.
                If localParams.EventCode = Event_Code.Warning Then
                    ACLogger.Log().Write(message.ToString(), ACLogger.LogCategory.General, 99, localParams.EventCode, TraceEventType.Warning, "", errorProperties)
                ElseIf localParams.EventCode = Event_Code.Exception Then
                    ACLogger.Log().Write(message.ToString(), ACLogger.LogCategory.Important, 99, localParams.EventCode, TraceEventType.Error, "", errorProperties)
                Else
                    ' Web entries of other log types go out as Information, while sign-in,
                    ' sign-out and audit entries pass their own Severity as the trace type, with
                    ' or without WebLog.
                    If Not (localParams.LogType = LogTypes.Signin) And Not (localParams.LogType = LogTypes.Signout) And Not (localParams.LogType = LogTypes.AuditLog) And shuttleParams.WebLog = True Then
                        ACLogger.Log().Write(message.ToString(), ACLogger.LogCategory.General, 99, localParams.EventCode, TraceEventType.Information, "", errorProperties)
                    Else
                        ACLogger.Log().Write(message.ToString(), ACLogger.LogCategory.General, 99, localParams.EventCode, localParams.Severity, "", errorProperties)
                    End If
                End If
            ElseIf (localParams.LogType <> LogTypes.TransferLog) Then
                ' Remaining types other than TransferLog are written only for 9005, 9006 and 9007,
                ' so ServiceStart (9001) writes nothing here. Example: an EventLog entry coded
                ' PUSH_EMPTY_FILE_SKIPPING, which is 9006, goes out as an Important warning.
                If localParams.EventCode = Event_Code.Warning Then
                    ACLogger.Log().Write(message.ToString(), ACLogger.LogCategory.Important, 99, localParams.EventCode, TraceEventType.Warning, "", errorProperties)
                ElseIf localParams.EventCode = Event_Code.Exception Then
                    ACLogger.Log().Write(message.ToString(), ACLogger.LogCategory.Important, 99, localParams.EventCode, TraceEventType.Error, "", errorProperties)
                ElseIf localParams.EventCode = Event_Code.Information Then
                    ACLogger.Log().Write(message.ToString(), ACLogger.LogCategory.General, 99, localParams.EventCode, TraceEventType.Information, "", errorProperties)
                End If
            End If
        End If
        logTime = Nothing
    End Sub
    ''' <summary>
    ''' Hands the product name and mail subject to ACLogger.Log; every write in this class calls the
    ''' parameterless ACLogger.Log().
    ''' </summary>
    Public Shared Sub InitializeLogger(ByVal productName As String, ByVal emailSubject As String)
        ACLogger.Log(productName, emailSubject)
    End Sub
    Public Shared Sub ReInitializeLogger()
        ACLogger.ReInitializeLog()
    End Sub

    ''' <summary>
    ''' Appends one comma-separated transfer line through ACLogger at the CsvLog category as
    ''' Information, with no property bag.
    ''' </summary>
    Public Shared Sub WriteToCSVLogs(ByVal shuttle As String, ByVal fileName As String, ByVal transferMode As String, ByVal fileSize As Long, ByVal message As String)
        Dim csvLogMessage As String = Nothing
        ' Field order is time, shuttle, mode, file name, message, size: shuttle S1, mode Push,
        ' file a.hl7, message Sent and 120 bytes give "<time>,S1,Push,a.hl7,Sent,120Bytes". Fields
        ' are not quoted, so a comma inside one adds a column.
        csvLogMessage = String.Format("{0:yyyy/MM/dd HH:mm:ss:fff}", DateTime.Now) & transferLogDelimiter & shuttle & transferLogDelimiter & transferMode & transferLogDelimiter & fileName & transferLogDelimiter & message & transferLogDelimiter & fileSize & "Bytes"
        ' The timestamp format above uses ":" before the milliseconds, so readers of these lines
        ' must split the time on that.
        ACLogger.Log().Write(csvLogMessage, Utils.LogCategory.CsvLog, 99, Atlas.Connectivity.Library.Logging.ACLogger.Events.TransferLog, TraceEventType.Information, String.Empty, Nothing)
    End Sub
    ''' <summary>
    ''' Builds the entry text and fills the caller's property bag with assembly, shuttle, event,
    ''' time-zone and machine details; the three shared caches it uses are filled here on first
    ''' call.
    ''' </summary>
    Private Shared Function GenerateLogMessage(ByVal localParams As LogLocalParams, ByVal shuttleParams As LogShuttleParams, ByVal logTime As String, ByRef errorProperties As Dictionary(Of String, Object)) As StringBuilder
        Dim logMessage As StringBuilder = New StringBuilder()

        If (assemblyVersion Is Nothing) Then
            assemblyVersion = System.Reflection.Assembly.GetExecutingAssembly.FullName.Split(Convert.ToChar(","))(1).Trim
        End If
        If (sysInfo Is Nothing) Then
            sysInfo = New SystemInfo
        End If
        If (localZone Is Nothing) Then
            localZone = TimeZone.CurrentTimeZone
        End If

        ' The text is the message, then the formatted exception, each followed by a newline; with
        ' neither, the text is empty and only the properties say anything.
        If Not localParams.Message = String.Empty Then
            logMessage.Append(localParams.Message)
            logMessage.Append(ControlChars.NewLine)
        End If
        If Not localParams.ExceptionMessage Is Nothing Then
            logMessage.Append(GetExceptionString(localParams.ExceptionMessage))
            logMessage.Append(ControlChars.NewLine)
        End If

        ' Every value is HTML-encoded before it goes into the bag, e.g. "a<b" becomes "a&lt;b".
        errorProperties.Add("Assembly", WebUtility.HtmlEncode(assemblyVersion))

        errorProperties.Add("LogType", WebUtility.HtmlEncode(localParams.LogType.ToString))

        errorProperties.Add("Shuttle", WebUtility.HtmlEncode(shuttleParams.ShuttleName))
        errorProperties.Add("UserName", WebUtility.HtmlEncode(shuttleParams.UserName))
        errorProperties.Add("SiteId", WebUtility.HtmlEncode(shuttleParams.SiteID))

        ' URL and Client IPAddress are added only for sign-in, sign-out, audit and web entries; a
        ' missing client address is stored as an empty string without encoding.
        If (localParams.LogType = LogTypes.Signin Or localParams.LogType = LogTypes.Signout Or localParams.LogType = LogTypes.AuditLog Or shuttleParams.WebLog = True) Then
            errorProperties.Add("URL", WebUtility.HtmlEncode(shuttleParams.Url))
            If String.IsNullOrEmpty(shuttleParams.IPAddress) Then
                errorProperties.Add("Client IPAddress", String.Empty)
            Else
                errorProperties.Add("Client IPAddress", WebUtility.HtmlEncode(shuttleParams.IPAddress))
            End If
        End If

        errorProperties.Add("TransferMode", WebUtility.HtmlEncode(localParams.TransferMode.ToString))
        errorProperties.Add("EventCode", WebUtility.HtmlEncode(localParams.EventCode.ToString))
        errorProperties.Add("Severity", WebUtility.HtmlEncode(localParams.Severity.ToString))
        errorProperties.Add("ProcessName", WebUtility.HtmlEncode(shuttleParams.ProcessName))
        ' The local zone's UTC offset at the time of writing, as a TimeSpan string such as
        ' "-05:00:00" or "05:30:00", so it follows daylight saving.
        errorProperties.Add("TimeZone", WebUtility.HtmlEncode(localZone.GetUtcOffset(System.DateTime.Now).ToString()))

        ' Transfer logs skip the hardware and OS fields; the machine's IPAddress is added for
        ' every type.
        If (localParams.LogType <> LogTypes.TransferLog) Then
            errorProperties.Add("Manufacturer", WebUtility.HtmlEncode(sysInfo.Manufacturer))
            errorProperties.Add("Model", WebUtility.HtmlEncode(sysInfo.Model))
            errorProperties.Add("OSName", WebUtility.HtmlEncode(sysInfo.OsName))
            errorProperties.Add("OSVersion", WebUtility.HtmlEncode(sysInfo.OSVersion))
            errorProperties.Add("SystemType", WebUtility.HtmlEncode(sysInfo.SystemType))
            errorProperties.Add("TotalPhysicalMemory", WebUtility.HtmlEncode(sysInfo.TotalPhysicalMemory))
            errorProperties.Add("WindowsDirectory", WebUtility.HtmlEncode(sysInfo.WindowsDirectory))
        End If
        errorProperties.Add("IPAddress", WebUtility.HtmlEncode(sysInfo.IPAddress))

        Return logMessage
    End Function
    ''' <summary>
    ''' Formats an exception as its type and message, the whole inner-exception chain between marker
    ''' lines, and its stack trace.
    ''' </summary>
    Public Shared Function GetExceptionString(ByVal ex As Exception) As String
        Dim output As New System.Text.StringBuilder
        output.AppendLine(ex.GetType.ToString)
        output.AppendLine(ex.Message)

        If (ex.InnerException IsNot Nothing) Then
            ' Inner exceptions recurse, so a chain of three gives two marked blocks, the second
            ' inside the first, and the outer stack trace comes after the whole block.
            output.AppendLine("!!!----- Begin Inner Expection: " & ex.InnerException.GetType.ToString & " -----!!!")
            output.Append(GetExceptionString(ex.InnerException))
            output.AppendLine("!!!----- End Inner Expection: " & ex.InnerException.GetType.ToString & " -----!!!")
        End If

        output.AppendLine(ex.StackTrace)

        ' The text is HTML-decoded before return, so entity text such as "&amp;" in a message
        ' comes back as "&".
        Return WebUtility.HtmlDecode(output.ToString)
    End Function
    ''' <summary>
    ''' Rewrites a file name when matchPattern matches anywhere in it and returns it unchanged
    ''' otherwise; CompressBeforePush and DecompressAfterPull_FromTemp use it to rename entries and
    ''' extracted files.
    ''' </summary>
    Public Shared Function RenameFileEx(ByVal oFileName As String, ByVal matchPattern As String, ByVal newPattern As String) As String
        Dim myRegex As New Regex(matchPattern, RegexOptions.Singleline)
        If myRegex.Match(oFileName).Success Then
            ' Regex.Replace rewrites every match and newPattern may use group references:
            ' "^(.*)\.txt$" with "$1.hl7" turns "r1.txt" into "r1.hl7".
            Return Regex.Replace(oFileName, matchPattern, newPattern)
        Else
            Return oFileName
        End If
    End Function
    ''' <summary>
    ''' IDs are looked up in order: the registry ClientInstallID, then the first non-empty physical
    ''' media serial from WMI, then the C: volume serial. The config is saved only when an ID was
    ''' found. Comments among the appSettings are passed over, here and in the other install-id
    ''' lookups.
    ''' </summary>
    Public Shared Function updateOldClientInstallID() As String
        Dim newInstallID As String = ""
        Dim configFile As String = AppDomain.CurrentDomain.BaseDirectory() & "\atlasconnectservice.exe.config"
        Dim xmlDocs As New XmlDocument
        xmlDocs.Load(configFile)

        Dim appSettingNode As XmlNode = xmlDocs.SelectSingleNode("configuration/appSettings")
        Dim myKey As Microsoft.Win32.RegistryKey = Nothing

        myKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("SOFTWARE\Atlas\AtlasConnect", True)

        ' A missing key or value gives Trim(Nothing), an empty string, so both fall through to the
        ' hardware lookups.
        If myKey Is Nothing OrElse Trim(myKey.GetValue("ClientInstallID")) = "" Then

            Dim searchPhysicalMedia As New System.Management.ManagementClass("Win32_PhysicalMedia")

            Dim collection As System.Management.ManagementObjectCollection = searchPhysicalMedia.GetInstances
            Dim objItem As System.Management.ManagementObject

            For Each objItem In collection
                ' Media without a serial, or with one blank after trimming, are passed over.
                If objItem("SerialNumber") <> Nothing Then
                    newInstallID = Trim(objItem("SerialNumber").ToString)
                    If newInstallID <> "" Then
                        Exit For
                    End If
                End If
            Next

            If newInstallID = "" Then
                newInstallID = DriveVolSerial()
            End If


        Else
            newInstallID = myKey.GetValue("ClientInstallID")
        End If

        If newInstallID <> "" Then
            ' Each element child of appSettings must carry a key attribute; one without it raises
            ' a null reference in this test.
            For Each xmlNode As XmlNode In appSettingNode.ChildNodes

                If xmlNode.NodeType = XmlNodeType.Element AndAlso xmlNode.Attributes("key").Value = "SHUTTLE_INSTALL_ID" Then
                    ' The ID is cut to 45 characters only when a SHUTTLE_INSTALL_ID entry is
                    ' found, so a 50-character serial is stored and returned as its first 45; with
                    ' no such entry the full value comes back.
                    If newInstallID.Length > 45 Then
                        newInstallID = newInstallID.Substring(0, 45)

                    End If
                    ' Stored encrypted; DriveSerial decrypts it on read.
                    xmlNode.Attributes("value").Value = AtlasConnectEncryption.Encryption.Encrypt(newInstallID)
                End If

            Next

            xmlDocs.Save(configFile)
        End If

        Return newInstallID
    End Function

    ''' <summary>
    ''' Overwrites every SHUTTLE_INSTALL_ID entry in the service's config with the given ID.
    ''' </summary>
    Public Shared Sub ModifyClientInstallID(strInstallID As String)
        Dim configFile As String = AppDomain.CurrentDomain.BaseDirectory() & "\atlasconnectservice.exe.config"
        Dim xmlDocs As New XmlDocument
        xmlDocs.Load(configFile)

        Dim appSettingNode As XmlNode = xmlDocs.SelectSingleNode("configuration/appSettings")

        For Each xmlNode As XmlNode In appSettingNode.ChildNodes

            If xmlNode.NodeType = XmlNodeType.Element AndAlso xmlNode.Attributes("key").Value = "SHUTTLE_INSTALL_ID" Then
                ' A non-blank ID is cut to 45 characters and encrypted; a blank or Nothing one is
                ' stored as an empty plain value, e.g. "   " becomes "", which makes DriveSerial
                ' look the ID up again.
                If Not String.IsNullOrWhiteSpace(strInstallID) Then
                    If strInstallID.Length > 45 Then
                        strInstallID = strInstallID.Substring(0, 45)
                    End If
                    xmlNode.Attributes("value").Value = AtlasConnectEncryption.Encryption.Encrypt(strInstallID)
                Else
                    xmlNode.Attributes("value").Value = If(strInstallID, String.Empty).Trim
                End If

            End If

        Next

        ' The config is written back even when no entry matched.
        xmlDocs.Save(configFile)
    End Sub

    ''' <summary>
    ''' Makes a new random ID, stores it encrypted in every SHUTTLE_INSTALL_ID entry and returns it
    ''' in plain text, so a call replaces any ID stored before.
    ''' </summary>
    Public Shared Function getClientInstallID() As String
        Dim newInstallID As String = ""

        Dim uid As Guid = Guid.NewGuid()

        ' An uppercase GUID in its 36-character hyphenated form, so the 45-character cap below
        ' never shortens it.
        newInstallID = Trim(uid.ToString.ToUpper)

        If newInstallID.Length > 45 Then
            newInstallID = newInstallID.Substring(0, 45)
        End If

        Dim configFile As String = AppDomain.CurrentDomain.BaseDirectory() & "\atlasconnectservice.exe.config"

        Dim xmlDocs As New XmlDocument
        xmlDocs.Load(configFile)

        Dim appSettingNode As XmlNode = xmlDocs.SelectSingleNode("configuration/appSettings")

        ' Every matching entry gets the same encrypted value.
        For Each xmlNode As XmlNode In appSettingNode.ChildNodes

            If xmlNode.NodeType = XmlNodeType.Element AndAlso xmlNode.Attributes("key").Value = "SHUTTLE_INSTALL_ID" Then
                xmlNode.Attributes("value").Value = AtlasConnectEncryption.Encryption.Encrypt(newInstallID)
            End If

        Next
        xmlDocs.Save(configFile)


        Return newInstallID
    End Function

    ''' <summary>
    ''' Reads the VolumeSerialNumber of logical disk C: through WMI; Get loads the object before the
    ''' property is read, and a Nothing serial trims to an empty string.
    ''' </summary>
    Public Shared Function DriveVolSerial() As String
        Dim myDisk As New System.Management.ManagementObject("win32_logicaldisk.deviceid=""c:""")
        myDisk.Get()
        Return Trim(myDisk("VolumeSerialNumber"))
    End Function

    ''' <summary>
    ''' Returns the install ID, taking it from the config when present and otherwise finding and
    ''' storing one.
    ''' </summary>
    Public Shared Function DriveSerial() As String
        Dim installID As String = ""
        Dim configFile As String = AppDomain.CurrentDomain.BaseDirectory() & "\atlasconnectservice.exe.config"

        Dim xmlDocs As New XmlDocument
        xmlDocs.Load(configFile)

        Dim appSettingNode As XmlNode = xmlDocs.SelectSingleNode("configuration/appSettings")

        ' With several SHUTTLE_INSTALL_ID entries the last one read wins.
        For Each xmlNode As XmlNode In appSettingNode.ChildNodes

            If xmlNode.NodeType = XmlNodeType.Element AndAlso xmlNode.Attributes("key").Value = "SHUTTLE_INSTALL_ID" Then
                installID = xmlNode.Attributes("value").Value
            End If

        Next
        ' A stored value is decrypted and returned. With none, updateOldClientInstallID is tried
        ' and a new GUID from getClientInstallID is the last resort; both store what they return,
        ' so later calls decrypt the same ID.
        If installID.Length > 0 Then
            installID = AtlasConnectEncryption.Encryption.Decrypt(installID)
        Else
            installID = updateOldClientInstallID()

            If installID = "" Then
                installID = getClientInstallID()
            End If


        End If
        Return installID
    End Function

    ''' <summary>
    ''' Decides whether a zip can be processed: an archive with at least one entry passes and stays
    ''' where it is, while an empty one is moved to acErrorFolder and gives False.
    ''' </summary>
    Private Shared Function ValidateZipFile(ByVal tempZipFile As String, ByVal acErrorFolder As String, ByRef atlasTraceSource As TraceSource) As Boolean
        Try
            Using openZipFile As ZipArchive = ZipFile.OpenRead(tempZipFile)
                If openZipFile.Entries.Count > 0 Then
                    Return True
                Else
                    ' acErrorFolder must end with a backslash because the file name is appended
                    ' directly. MoveFileToDirectory creates the folder when it is missing. The
                    ' archive is closed first, since Windows moves no file that is open.
                    Dim moveToErrorFile As String = acErrorFolder & System.IO.Path.GetFileName(tempZipFile)
                    openZipFile.Dispose()
                    MoveFileToDirectory(tempZipFile, moveToErrorFile, atlasTraceSource)
                    atlasTraceSource.TraceEvent(TraceEventType.Information, ApplicationEventId.ServiceDecompressFileValidationFailed, "CheckZip failed for temp zip file. Moved temp zip file: " & tempZipFile & " to " & moveToErrorFile)
                    Return False
                End If
            End Using
        Catch ex As Exception
            ' A file that cannot be opened as a zip, such as a truncated download, is also moved
            ' to the error folder, and the exception then goes on to the caller.
            Dim moveToErrorFile As String = acErrorFolder & System.IO.Path.GetFileName(tempZipFile)
            MoveFileToDirectory(tempZipFile, moveToErrorFile, atlasTraceSource)
            atlasTraceSource.TraceEvent(TraceEventType.Information, ApplicationEventId.ServiceDecompressFileValidationFailed, "CheckZip failed for temp zip file. Moved temp zip file: " & tempZipFile & " to " & moveToErrorFile)
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Unpacks pulled zip archives in DirectoryPath through a temp subfolder, moves their content
    ''' back into DirectoryPath, then removes junk files. Only the trace source name comes from
    ''' ShuttleName.
    ''' </summary>
    Public Shared Sub DecompressAfterPull(ByVal DirectoryPath As String, ByVal MatchExpression As String, ByVal FileExpression As String, ByVal ShuttleName As String, ByVal ProcessName As String, Optional ByVal zipExt As String = "*.zip", Optional ByVal HoldDownLoop As Integer = 50, Optional ByVal Url As String = "")
        Dim filePath As String ' Declare variable
        Dim zipFiles() As String = Nothing
        ' All extraction happens in this temp subfolder, which is deleted with its contents at the
        ' end of a run that found files.
        Dim tempDirectory = DirectoryPath & "\temp"
        Dim atlasTraceSource As New TraceSource(ShuttleName & "_Decompress")

        atlasTraceSource.TraceEvent(TraceEventType.Start, ApplicationEventId.ServiceDecompressBegin, "Enter: DecompressAfterPull")

        ' Only "*.*" and "*.zip", in any case, start unpacking; any other pattern goes straight to
        ' the junk-file cleanup.
        If zipExt.ToLower = "*.*" Or zipExt.ToLower = "*.zip" Then

            zipFiles = Directory.GetFiles(DirectoryPath, zipExt)

            If zipFiles.Length > 0 Then

                If Not Directory.Exists(tempDirectory) Then
                    Directory.CreateDirectory(tempDirectory)
                    atlasTraceSource.TraceEvent(TraceEventType.Information, ApplicationEventId.ServiceDecompressDirectoryCreate, "Created temp directory " & tempDirectory)
                End If

                Dim TempZipFiles() As String
                TempZipFiles = Directory.GetFiles(tempDirectory, "*.zip")

                ' Archives left in temp by an earlier interrupted run are finished before new ones
                ' are moved in.
                For Each tempZipFile In TempZipFiles
                    DecompressAfterPull(tempZipFile, tempDirectory, DirectoryPath, MatchExpression, FileExpression, ShuttleName, ProcessName, atlasTraceSource)
                Next

                For Each filePath In zipFiles
                    ' With "*.*" the list holds every file; only names with a .zip extension, in
                    ' any case, are unpacked, and the rest stay put.
                    If Path.GetExtension(filePath).ToLower = ".zip" Then
                        Dim tempZipFile As String = tempDirectory & "\" & System.IO.Path.GetFileName(filePath)

                        ' A same-named archive already in temp is processed first, which removes
                        ' it from temp, so the File.Move below does not collide with it.
                        If (System.IO.File.Exists(tempZipFile)) Then
                            DecompressAfterPull(tempZipFile, tempDirectory, DirectoryPath, MatchExpression, FileExpression, ShuttleName, ProcessName, atlasTraceSource)
                        End If

                        File.Move(filePath, tempZipFile)
                        atlasTraceSource.TraceEvent(TraceEventType.Information, ApplicationEventId.ServiceDecompressToTempDirectory, "Zip file moved to temp directory. File: " & tempZipFile)

                        DecompressAfterPull(tempZipFile, tempDirectory, DirectoryPath, MatchExpression, FileExpression, ShuttleName, ProcessName, atlasTraceSource)

                    End If
                Next

                ' Everything still in temp is deleted with the folder once all archives are
                ' handled.
                If Directory.Exists(tempDirectory) Then
                    Dim tempDirFiles() As String
                    tempDirFiles = Directory.GetFiles(tempDirectory)
                    Directory.Delete(tempDirectory, True)
                    atlasTraceSource.TraceEvent(TraceEventType.Information, ApplicationEventId.ServiceDecompressTempDirectoryDelete, "Temporary directory deleted " & tempDirectory)
                End If
            End If

        End If

        'Delete junk files
        Dim dirInfo As New DirectoryInfo(DirectoryPath)
        ' Names containing ".creating." with both dots are junk: "r1.creating.hl7" is deleted
        ' while "r1.creating" is kept.
        Dim junkFiles() As String = (From fil In dirInfo.EnumerateFiles.AsParallel Where fil.Name.Contains(".creating.") Select fil Select p = fil).Select(Function(x) x.FullName).ToArray

        If (junkFiles.Length > 0) Then

            atlasTraceSource.TraceEvent(TraceEventType.Information, ApplicationEventId.ServiceDecompressDeleteJunkFiles, "Junk files detected:" & String.Join(",", junkFiles))
            For Each junkFile As String In junkFiles
                File.Delete(junkFile)
                atlasTraceSource.TraceEvent(TraceEventType.Information, ApplicationEventId.ServiceDecompressDeletedJunkFiles, "Junk file deleted:" & junkFile)
            Next

        End If


        atlasTraceSource.TraceEvent(TraceEventType.Stop, ApplicationEventId.ServiceDecompressEnd, "Exit: DecompressAfterPull")

    End Sub

    ''' <summary>
    ''' Validates one archive in temp and, when it passes, extracts it and moves its content into
    ''' DirectoryPath.
    ''' </summary>
    Private Shared Sub DecompressAfterPull(tempZipFile As String, tempDirectory As String, DirectoryPath As String, MatchExpression As String, FileExpression As String, ShuttleName As String, ProcessName As String, ByRef atlasTraceSource As TraceSource)
        ' A rejected archive ends up in DirectoryPath\ACError and is not extracted.
        Dim acErrorFolder As String = DirectoryPath & "\" & "ACError\"

        If ValidateZipFile(tempZipFile, acErrorFolder, atlasTraceSource) Then
            atlasTraceSource.TraceEvent(TraceEventType.Information, ApplicationEventId.ServiceDecompressTempFileBegin, ">>>>> Begin decompressing the file" & tempZipFile & " <<<<<")
            DecompressAfterPull_FromTemp(New System.IO.FileInfo(tempZipFile), tempDirectory, DirectoryPath, MatchExpression, FileExpression, ShuttleName, ProcessName)
            atlasTraceSource.TraceEvent(TraceEventType.Information, ApplicationEventId.ServiceDecompressTempFileEnd, ">>>>> End decompressing the file" & tempZipFile & " <<<<<")
        End If
    End Sub
    ''' <summary>
    ''' Extracts one archive into tempDirectory, deletes it, then empties tempDirectory into
    ''' DirectoryPath, renaming data files on the way.
    ''' </summary>
    Private Shared Sub DecompressAfterPull_FromTemp(ByVal zipFileInfo As System.IO.FileInfo, ByVal tempDirectory As String, ByVal DirectoryPath As String, ByVal MatchExpression As String, ByVal FileExpression As String, ByVal ShuttleName As String, ByVal ProcessName As String)
        Dim atlasTraceSource As New TraceSource(ShuttleName & "_Decompress")

        atlasTraceSource.TraceEvent(TraceEventType.Start, ApplicationEventId.ServiceDecompressFromTempBegin, "Enter: DecompressAfterPull_FromTemp")

        If zipFileInfo.Exists Then
            ' ExtractToDirectory does not overwrite, so an entry whose name already exists in temp
            ' raises an IOException out of this method.
            ZipFile.ExtractToDirectory(zipFileInfo.FullName, tempDirectory)
            atlasTraceSource.TraceEvent(TraceEventType.Information, ApplicationEventId.ServiceDecompressFromTempExtract, "Extracted zip file to temp directory:" & zipFileInfo.FullName)
        End If

        If zipFileInfo.Exists Then
            ' The archive is deleted once extracted, leaving its content and any leftovers in
            ' temp.
            zipFileInfo.Delete()
            atlasTraceSource.TraceEvent(TraceEventType.Information, ApplicationEventId.ServiceDecompressFromTempDeleteZip, "Deleted Zip File: " & zipFileInfo.FullName)
            zipFileInfo = Nothing
        End If


        Dim TempDirFiles() As String
        ' Every file in temp is handled here, not only those that came out of this archive.
        TempDirFiles = Directory.GetFiles(tempDirectory)
        Dim filePath As String

        For Each filePath In TempDirFiles
            ' Extensions are compared case-sensitively, so "a.ZIP" is renamed and moved like a
            ' data file, not handled as a zip.
            If (System.IO.Path.GetExtension(filePath)) <> ".zip" And (System.IO.Path.GetExtension(filePath)) <> ".tmp" And (System.IO.Path.GetExtension(filePath)) <> ".PendingOverwrite" Then
                Dim renamedFilePath As String = System.IO.Path.GetFileName(filePath)
                ' Without both expressions the files keep their names.
                If MatchExpression <> "" And FileExpression <> "" Then
                    ' Example: "r1.txt" with MatchExpression "\.txt$" and FileExpression ".hl7"
                    ' lands as DirectoryPath\r1.hl7.
                    renamedFilePath = RenameFileEx(renamedFilePath, MatchExpression, FileExpression)
                End If
                renamedFilePath = DirectoryPath & "\" & renamedFilePath
                ' A file of the target name already in DirectoryPath is deleted first, so the
                ' newest pull replaces it.
                If (System.IO.File.Exists(renamedFilePath)) Then
                    System.IO.File.Delete(renamedFilePath)
                End If
                If (System.IO.File.Exists(filePath)) Then
                    Dim fileInfo As New System.IO.FileInfo(filePath)
                    fileInfo.MoveTo(renamedFilePath)
                    atlasTraceSource.TraceEvent(TraceEventType.Information, ApplicationEventId.ServiceDecompressFromTempToMainDirectory, "Moved file from temp directory to main directory:" & renamedFilePath)
                End If
                renamedFilePath = Nothing
            ElseIf (System.IO.Path.GetExtension(filePath)) = ".zip" Then
                Dim renamedZipFilePath As String = DirectoryPath & "\" & System.IO.Path.GetFileName(filePath)
                If (System.IO.File.Exists(renamedZipFilePath)) Then
                    System.IO.File.Delete(renamedZipFilePath)
                    atlasTraceSource.TraceEvent(TraceEventType.Information, ApplicationEventId.ServiceDecompressFromTempDeleteExistingZip, "Deleted existing zip file from main directory before moving the file:" & renamedZipFilePath)
                End If
                If (System.IO.File.Exists(filePath)) Then
                    Dim fileInfo As New System.IO.FileInfo(filePath)
                    fileInfo.MoveTo(renamedZipFilePath)
                    atlasTraceSource.TraceEvent(TraceEventType.Information, ApplicationEventId.ServiceDecompressFromTempZipToMainDirectory, "Moved zip file from temp directory to main directory:" & renamedZipFilePath)
                End If
                renamedZipFilePath = Nothing
            Else
                If (System.IO.File.Exists(filePath)) Then
                    System.IO.File.Delete(filePath)
                    atlasTraceSource.TraceEvent(TraceEventType.Information, ApplicationEventId.ServiceDecompressFromTempDeleteTemp, "Deleted temporary file from temp directory:" & filePath)
                End If
            End If
        Next
        atlasTraceSource.TraceEvent(TraceEventType.Stop, ApplicationEventId.ServiceDecompressFromTempEnd, "Exit: DecompressAfterPull_FromTemp")
    End Sub

    ''' <summary>
    ''' Packs up to MaxFilestoCompress waiting files from DirectoryPath into one queued archive,
    ''' deletes the packed sources, then finishes or rejects queued archives left by earlier runs
    ''' and removes stray .tmp files. Files that stay empty are archived and logged instead of
    ''' packed. An empty DirectoryPath does nothing.
    ''' </summary>
    Public Shared Sub CompressBeforePush(ByVal DirectoryPath As String, ByVal archiveDirectory As String, ByVal SearchPattern As String, ByVal MatchExpression As String, ByVal FileExpression As String, ByVal MaxFilestoCompress As Integer, ByVal TempExt As String, ByVal ArchiveMode As String, ByVal ThresholdLimitToArchive As Integer, ByVal SectionName As String, Optional ByVal HoldDownLoop As Integer = 100, Optional ByVal ACClientServiceName As String = "AtlasConnect", Optional ByVal ACCompressServiceName As String = "AtlasConnect", Optional ByVal AlwaysSequential As Boolean = True, Optional ByVal IsServiceMode As Boolean = True, Optional ByVal loopWaitTime As Integer = 2000)
        Dim nLoop As Integer
        Dim filePath As String
        Dim fileInfo As System.IO.FileInfo = Nothing
        Dim filesToCompress() As String = Nothing
        Dim queuedZipName As String = String.Empty
        Dim tempZipFilePath As String = String.Empty
        Dim abofTempFile As String = String.Empty
        Dim acErrorFolder As String = String.Empty
        Dim atlasTraceSource As New TraceSource(SectionName & "_Compress")
        Dim ShuttleParams As LogShuttleParams

        atlasTraceSource.TraceEvent(TraceEventType.Start, ApplicationEventId.ServiceCompressBegin, "Enter: CompressBeforePush")

        If DirectoryPath <> "" Then

            ' File extensions are lowercased before the test but these entries are not, so TempExt
            ' must be lowercase to be excluded.
            Dim excludeExtensions As String() = {TempExt, ".tmp", ".zip", ".7z"}
            ' True is passed for ordering, so files are taken oldest write time first, ties broken
            ' by path.
            filesToCompress = GetFileWithExcludeList(DirectoryPath & "\", SearchPattern, excludeExtensions, True, MaxFilestoCompress)
            ' The name is Queued_ followed by the date as yyyyMMdd and the time as HHmmssfff; the
            ' archive is written under TempExt and renamed to .zip only after it is closed.
            queuedZipName = "Queued_" & Format(Today(), "yyyyMMdd") & "_" & Format(Now(), "HHmmssfff")
            tempZipFilePath = DirectoryPath & "\" & queuedZipName & TempExt
            abofTempFile = DirectoryPath & "\" & queuedZipName & ".zip"
            acErrorFolder = DirectoryPath & "\" & "ACError\"

            ' Nothing is packed when no file qualifies, the pattern is "*.zip" or
            ' MaxFilestoCompress is 0; the leftover handling below still runs.
            If filesToCompress.Count = 0 Or SearchPattern.ToLower = "*.zip" Or MaxFilestoCompress = 0 Then

                atlasTraceSource.TraceEvent(TraceEventType.Verbose, ApplicationEventId.ServiceCompressNotRequired, "File Compression not started. File count:0; SearchPattern:" & SearchPattern & "; MaxFileToCompress:0")

            Else
                atlasTraceSource.TraceEvent(TraceEventType.Information, ApplicationEventId.ServiceCompressToFileBegin, ">>>>> Begin compressing to file" & abofTempFile & " <<<<<")
                atlasTraceSource.TraceEvent(TraceEventType.Information, ApplicationEventId.ServiceCompressFilesSelected, "Total files selected to compress:" & filesToCompress.Length)
                Using openZipFile As ZipArchive = ZipFile.Open(tempZipFilePath, ZipArchiveMode.Create)

                    For Each filePath In filesToCompress
                        atlasTraceSource.TraceEvent(TraceEventType.Information, ApplicationEventId.ServiceCompressSingleFile, "Begin compressing file:" & filePath)
                        nLoop = 0
                        ' A file still at 0 bytes is checked again up to HoldDownLoop more times
                        ' with loopWaitTime between checks: with the defaults 100 and 2000 that is
                        ' 101 checks and about 202 seconds for one file.
                        Do While nLoop <= HoldDownLoop
                            ' File check for push operation
                            fileInfo = New System.IO.FileInfo(filePath)
                            If fileInfo.Length > 0 Then
                                Exit Do
                            Else
                                atlasTraceSource.TraceEvent(TraceEventType.Information, ApplicationEventId.ServiceCompressSingleZeroKbFile, "Holddown check for 0kb file. Count:" & nLoop)
                                nLoop = nLoop + 1
                                Thread.Sleep(loopWaitTime)
                            End If
                        Loop
                        ' The length from the last check decides whether the file is packed or
                        ' archived as empty.
                        If fileInfo.Length > 0 Then
                            Dim renamedFilePath As String = IO.Path.GetFileName(filePath)
                            If MatchExpression <> "" And FileExpression <> "" Then
                                renamedFilePath = RenameFileEx(renamedFilePath, MatchExpression, FileExpression)
                            End If
                            ' The entry is named after any RenameFileEx rewrite; the source keeps
                            ' its name on disk.
                            ZipFileExtensions.CreateEntryFromFile(openZipFile, filePath, renamedFilePath, Compression.CompressionLevel.Optimal)
                            atlasTraceSource.TraceEvent(TraceEventType.Information, ApplicationEventId.ServiceCompressSingleFileAdded, "File added to zip:" & renamedFilePath)
                        Else
                            Dim archiveFileName As String = GetDelimitedPiece(filePath, "\", 0, CountDelimitedPieces(filePath, "\") - 1) & "\ARCHIVE\" & GetDelimitedPiece(filePath, "\", CountDelimitedPieces(filePath, "\"), 0) 'Modified to concat ARCHIVE to the path
                            ' A file that stayed empty goes to archiveDirectory under its own name
                            ' through ArchiveFile with ArchiveMode, and a warning is logged. If
                            ' every selected file was empty, the archive ends with no entries.
                            archiveFileName = archiveDirectory & "\" & IO.Path.GetFileName(filePath)
                            ArchiveFile(SectionName, ACCompressServiceName, archiveFileName, filePath, ArchiveMode, ThresholdLimitToArchive)
                            ShuttleParams = New LogShuttleParams("", SectionName, "", ACCompressServiceName, False, "")
                            WriteToALog(New LogLocalParams(SectionName & ": """ & fileInfo.FullName & """ is a 0 kb file and moved to local archive without pushing.", Nothing, Utils.LogTypes.EventLog, FileTransferMode.Push, "", "", "", 0, Event_Code.Warning, Severity_Level.High), ShuttleParams, 2000)
                            atlasTraceSource.TraceEvent(TraceEventType.Information, ApplicationEventId.ServiceCompressSingleZeroKbFileMoved, fileInfo.FullName & """ is a 0 kb file and moved to local archive without pushing.")
                        End If

                        fileInfo = Nothing

                        ' Checked after each file so that a stopped or paused client ends the
                        ' batch early; the archive is still closed and renamed, and only the files
                        ' handled so far are deleted below.
                        If (IsServiceMode = True) AndAlso (Utils.WindowsServiceStatus(ACClientServiceName) = ServiceControllerStatus.Stopped Or Utils.WindowsServiceStatus(ACClientServiceName) = ServiceControllerStatus.Paused) Then
                            atlasTraceSource.TraceEvent(TraceEventType.Information, ApplicationEventId.ServiceCompressClientStop, "AtlasConnectService is in Stopped/Paused state. Exiting method.")
                            filesToCompress = filesToCompress.Take(Array.IndexOf(filesToCompress, filePath) + 1).ToArray()
                            Exit For
                        End If

                    Next
                    atlasTraceSource.TraceEvent(TraceEventType.Information, ApplicationEventId.ServiceCompressFileSaved, "Zip file saved:" & tempZipFilePath)
                End Using

                'Adding abofTempFile extention and removing original filenamte extension
                System.IO.File.Move(tempZipFilePath, abofTempFile)

                atlasTraceSource.TraceEvent(TraceEventType.Information, ApplicationEventId.ServiceCompressZipExtension, "Renamed temp zip file " & tempZipFilePath & " to " & abofTempFile)

                ' Sources are deleted only after the archive was closed and renamed, so a failure
                ' while packing leaves them for the next run. An IOException, such as a file still
                ' held open, is retried HoldDownLoop times with loopWaitTime between tries and
                ' rethrown on the last; File.Delete raises nothing for a path ArchiveFile already
                ' moved.
                For Each filePath In filesToCompress
                    nLoop = 0
                    Do While nLoop <= HoldDownLoop
                        Try
                            System.IO.File.Delete(filePath)
                            atlasTraceSource.TraceEvent(TraceEventType.Information, ApplicationEventId.ServiceCompressFileDeleted, "File deleted:" & filePath)
                            Exit Do
                        Catch ex As IO.IOException
                            If nLoop = HoldDownLoop Then
                                Throw ex
                            Else
                                atlasTraceSource.TraceData(TraceEventType.Error, ApplicationEventId.ServiceCompressFileDeleteFailed, ex)
                                Thread.Sleep(loopWaitTime)
                                nLoop = nLoop + 1
                            End If
                        End Try
                    Loop
                Next

                atlasTraceSource.TraceEvent(TraceEventType.Information, ApplicationEventId.ServiceCompressToFileEnd, ">>>>> End compressing to file" & abofTempFile & " <<<<<")
            End If

            'Starting pre - queue clean up.

            Dim remainingQueuedFiles As String()

            ' Queued archives left under TempExt by earlier runs are validated: good ones become
            ' .zip, empty or unreadable ones go to ACError, and an unreadable one's exception ends
            ' this method.
            remainingQueuedFiles = Directory.GetFiles(DirectoryPath, "Queued_*" & TempExt)

            For Each remainingQueuedFile As String In remainingQueuedFiles

                If ValidateZipFile(remainingQueuedFile, acErrorFolder, atlasTraceSource) Then
                    Dim AbofRenamedTempfile As String = remainingQueuedFile.Replace(TempExt, ".zip")
                    System.IO.File.Move(remainingQueuedFile, AbofRenamedTempfile)
                    atlasTraceSource.TraceEvent(TraceEventType.Information, ApplicationEventId.ServiceCompressQueuedFileRenamed, "Renamed temp file " & remainingQueuedFile & " to " & AbofRenamedTempfile)
                End If
            Next

            Dim remainingTmpFiles As String()
            ' Every .tmp file in DirectoryPath is deleted at the end.
            remainingTmpFiles = Directory.GetFiles(DirectoryPath, "*.tmp")

            For Each remainingTmpFile As String In remainingTmpFiles
                System.IO.File.Delete(remainingTmpFile)
                atlasTraceSource.TraceEvent(TraceEventType.Information, ApplicationEventId.ServiceCompressTmpFileCleanUp, "Deleted temp file: " & remainingTmpFile)
            Next

        End If
    End Sub

    ''' <summary>
    ''' Moves a file to an exact destination path, replacing an existing file and creating a missing
    ''' folder.
    ''' </summary>
    Public Shared Sub MoveFileToDirectory(ByVal sourceFileName As String, ByVal destFileName As String, ByVal atlasTraceSource As TraceSource)
        For i As Integer = 0 To 2
            Try
                ' An existing destination is deleted first, so the move replaces it.
                If File.Exists(destFileName) Then
                    File.Delete(destFileName)
                    atlasTraceSource.TraceEvent(TraceEventType.Information, ApplicationEventId.DeleteFileExists, "Deleted file as file already exists in the folder: " & destFileName)
                End If

                File.Move(sourceFileName, destFileName)
                Exit For
            Catch ex As DirectoryNotFoundException
                Dim destinationFolder As String = System.IO.Path.GetDirectoryName(destFileName)

                If Not Directory.Exists(destinationFolder) Then
                    Directory.CreateDirectory(destinationFolder)
                    atlasTraceSource.TraceEvent(TraceEventType.Information, ApplicationEventId.MoveFileToFolderCreated, "Directory created: " & destinationFolder)
                End If

                If i = 1 Then
                    Throw
                Else
                    atlasTraceSource.TraceData(TraceEventType.Error, ApplicationEventId.FileNotMoved, ex)
                End If
            End Try
        Next
    End Sub

    ''' <summary>
    ''' Adds one file to the newest numbered archive beside zipFilePath, moving to the next number
    ''' when that archive is full.
    ''' </summary>
    Public Shared Sub SendToZip(filePath As String, zipFilePath As String, maxFilestoCompress As Integer)

        ' Archives are named base_n plus the extension, and the number is read from position 9 of
        ' the name, so the base is expected to be eight characters, such as a yyyyMMdd name.
        Dim directoryToCheck As New DirectoryInfo(Path.GetDirectoryName(zipFilePath))
        Dim archiveCount As Integer

        'Get the last archive file number
        Dim resultSet As ParallelQuery(Of Integer) = (From p In directoryToCheck.EnumerateFiles("????????_*" & Path.GetExtension(zipFilePath)).AsParallel Where p.Name.StartsWith(Path.GetFileNameWithoutExtension(zipFilePath)) Select Convert.ToInt32(Path.GetFileNameWithoutExtension(p.FullName).Substring(9)))

        ' The highest existing number is reused, so files keep going into the latest archive until
        ' it fills: with ABCDEFGH_1.zip and ABCDEFGH_3.zip present the target is ABCDEFGH_3.zip,
        ' and with none it is ABCDEFGH_1.zip. A non-numeric suffix makes Convert.ToInt32 throw.
        If resultSet.Count > 0 Then
            archiveCount = resultSet.ToArray.Max
        Else
            archiveCount = 1
        End If

        Dim archiveZipFile As String = Path.GetDirectoryName(zipFilePath) & "\" & Path.GetFileNameWithoutExtension(zipFilePath) & "_" & Convert.ToString(archiveCount) & Path.GetExtension(zipFilePath)

        ''Send to specified archive file name. If the file has already exists then check if the file has not exceeded no. of files specified in maxFilestoCompress  
        Do
            ' A missing archive is created holding just this file.
            If System.IO.File.Exists(archiveZipFile) = False Then
                Using openZipFile As ZipArchive = ZipFile.Open(archiveZipFile, ZipArchiveMode.Create)
                    ZipFileExtensions.CreateEntryFromFile(openZipFile, filePath, Path.GetFileName(filePath), Compression.CompressionLevel.Optimal)
                End Using
                Exit Do
            Else
                Dim isSuccess As Boolean = False
                Using openZipFile As ZipArchive = ZipFile.Open(archiveZipFile, ZipArchiveMode.Update)

                    ' An archive already holding maxFilestoCompress entries is left alone and the
                    ' next number is tried, e.g. _4 after a full _3.
                    If openZipFile.Entries.Count >= maxFilestoCompress Then
                        archiveZipFile = Path.GetDirectoryName(zipFilePath) & "\" & Path.GetFileNameWithoutExtension(zipFilePath) & "_" & Convert.ToString(archiveCount + 1) & Path.GetExtension(zipFilePath)
                    Else
                        ZipFileExtensions.CreateEntryFromFile(openZipFile, filePath, Path.GetFileName(filePath), Compression.CompressionLevel.Optimal)
                        isSuccess = True
                    End If
                End Using

                If isSuccess = True Then
                    Exit Do
                End If
            End If
        Loop

        'Delete any temporary files left over from previous operations
        Dim missedTemporaryFiles() As FileInfo = directoryToCheck.GetFiles("*.tmp")

        ' Leftover .tmp files in the archive folder are removed after each add.
        For Each missedTemporary As FileInfo In missedTemporaryFiles
            missedTemporary.Delete()
        Next
    End Sub

    ''' <summary>
    ''' Packs the files inside the date-named subfolders of archiveFolder into numbered archives
    ''' placed in archiveFolder itself, and deletes subfolders that have been emptied. ArchiveFile
    ''' mode 3 calls this.
    ''' </summary>
    Public Shared Sub SendToZip(ByVal SectionName As String, ByVal ACRunningServiceName As String, ByVal archiveFolder As String, ByVal searchPattern As String, ByVal MaxFilestoCompress As Integer, tempExt As String)
        Dim filesToZip() As String = Nothing
        Dim todayFolderArchive As Boolean = False
        Dim ShuttleParams As LogShuttleParams

        If Directory.Exists(archiveFolder) Then

            Dim acArchiveDirectoryInfo As New DirectoryInfo(archiveFolder)
            ' Subfolders are handled in name order, which for yyyyMMdd names is oldest first.
            Dim allArchiveFolders() As DirectoryInfo = (From p As DirectoryInfo In acArchiveDirectoryInfo.GetDirectories() Order By p.Name).ToArray()

            For Each archiveFolderInfo As DirectoryInfo In allArchiveFolders

                Do
                    Dim excludeExtensions As String() = {tempExt, ".tmp"}
                    ' Each pass takes up to MaxFilestoCompress files, oldest write first, skipping
                    ' tempExt and .tmp.
                    filesToZip = GetFileWithExcludeList(archiveFolderInfo.FullName, searchPattern, excludeExtensions, True, MaxFilestoCompress)

                    ' A folder named with today's date in yyyyMMdd form may still be receiving
                    ' files.
                    todayFolderArchive = IIf(archiveFolderInfo.Name.Trim = Date.Today.ToString("yyyyMMdd"), True, False)

                    'todayFolderArchive = True when a file is being pulled while others are already being pushed in Common Mode process 
                    If filesToZip.Length > 0 Then
                        ' Today's folder is packed only in full batches, an older folder whatever
                        ' its count. With 100 per batch, an older folder of 250 files gives
                        ' batches of 100, 100 and 50, while today's gives two batches and keeps
                        ' 50.
                        If (todayFolderArchive = True And filesToZip.Length >= MaxFilestoCompress) Or (todayFolderArchive = False) Then

                            Dim archiveZipFile As String = archiveFolder & "\" & archiveFolderInfo.Name & ".zip"
                            Dim archiveCount As Integer

                            'Get the last archive file number
                            Dim resultSet As ParallelQuery(Of Integer) = (From p In acArchiveDirectoryInfo.EnumerateFiles("????????_*" & Path.GetExtension(archiveZipFile)).AsParallel Where p.Name.StartsWith(Path.GetFileNameWithoutExtension(archiveZipFile)) Select Convert.ToInt32(Path.GetFileNameWithoutExtension(p.FullName).Substring(9)))

                            If resultSet.Count > 0 Then
                                ' Unlike the single-file overload, a new archive is always started
                                ' one past the highest number: with folder_2.zip present the next
                                ' is folder_3.zip.
                                archiveCount = resultSet.ToArray.Max + 1
                            Else
                                archiveCount = 1
                            End If

                            Using openZipFile As ZipArchive = ZipFile.Open(archiveFolder & "\" & Path.GetFileNameWithoutExtension(archiveZipFile) & "_" & Convert.ToString(archiveCount) & Path.GetExtension(archiveZipFile), ZipArchiveMode.Create)

                                For Each filePath As String In filesToZip
                                    ZipFileExtensions.CreateEntryFromFile(openZipFile, filePath, Path.GetFileName(filePath), Compression.CompressionLevel.Optimal)
                                Next
                            End Using

                            ' Sources are deleted only after the archive is closed.
                            For Each filePath As String In filesToZip
                                IO.File.Delete(filePath)
                            Next

                        End If

                        ' Up to 5000 .tmp files in the subfolder are deleted after each pass.
                        Dim tempFiles() As String = GetFile(archiveFolderInfo.FullName, "*.tmp", False, 5000)
                        For Each tempFile As String In tempFiles
                            IO.File.Delete(tempFile)
                        Next

                    ElseIf todayFolderArchive = False Then 'Delete files only on non-today folder as it is yet to be used for zipping

                        ' An emptied subfolder other than today's is deleted with anything left in
                        ' it; a failure whose message says it is in use by another process is not
                        ' logged, and others are logged as a low-severity warning.
                        Try
                            archiveFolderInfo.Delete(True)
                        Catch ex As Exception
                            'Restricted Log
                            If Not ex.Message.ToLower.Contains("it is being used by another process") Then
                                ShuttleParams = New LogShuttleParams("", SectionName, "", ACRunningServiceName, False, "")
                                WriteToALog(New LogLocalParams(String.Empty, ex, Utils.LogTypes.EventLog, FileTransferMode.Push, "", "", "", 0, Event_Code.Warning, Severity_Level.Low), ShuttleParams, 2000)
                            End If
                        End Try

                    End If

                Loop While filesToZip.Length >= MaxFilestoCompress

            Next
        End If

    End Sub

    ''' <summary>
    ''' Works like the single-file SendToZip, but writes the listed attachments before the main file
    ''' so that all of them land in the same archive.
    ''' </summary>
    Public Shared Sub SendWithAttachmentToZip(filePath As String, attachmentFilePaths As List(Of String), zipFilePath As String, maxFilestoCompress As Integer)

        ' Numbering here counts any name that starts with the base name and ends in the extension,
        ' not only the eight-character-plus-underscore pattern.
        Dim directoryToCheck As New DirectoryInfo(Path.GetDirectoryName(zipFilePath))

        Dim archiveCount As Integer

        'Get the last archive file number
        Dim resultSet As ParallelQuery(Of Integer) = (From p In directoryToCheck.EnumerateFiles("*" & Path.GetExtension(zipFilePath)).AsParallel Where p.Name.StartsWith(Path.GetFileNameWithoutExtension(zipFilePath)) Select Convert.ToInt32(Path.GetFileNameWithoutExtension(p.FullName).Substring(9)))

        If resultSet.Count > 0 Then
            archiveCount = resultSet.ToArray.Max
        Else
            archiveCount = 1
        End If

        Dim archiveZipFile As String = Path.GetDirectoryName(zipFilePath) & "\" & Path.GetFileNameWithoutExtension(zipFilePath) & "_" & Convert.ToString(archiveCount) & Path.GetExtension(zipFilePath)

        ''Send to specified archive file name. If the file has already exists then check if the file has not exceeded no. of files specified in maxFilestoCompress  
        Do
            If System.IO.File.Exists(archiveZipFile) = False Then
                Using openZipFile As ZipArchive = ZipFile.Open(archiveZipFile, ZipArchiveMode.Create)

                    'Zipping the attachments
                    If Not attachmentFilePaths Is Nothing Then
                        For Each attachmentFilePath As String In attachmentFilePaths
                            ZipFileExtensions.CreateEntryFromFile(openZipFile, attachmentFilePath, Path.GetFileName(attachmentFilePath), Compression.CompressionLevel.Optimal)
                        Next
                    End If
                    'Zipping the main file
                    ZipFileExtensions.CreateEntryFromFile(openZipFile, filePath, Path.GetFileName(filePath), Compression.CompressionLevel.Optimal)
                End Using
                Exit Do
            Else
                Dim isSuccess As Boolean = False
                Using openZipFile As ZipArchive = ZipFile.Open(archiveZipFile, ZipArchiveMode.Update)

                    ' The entry count includes attachments, so an archive can be full with fewer
                    ' main files in it than maxFilestoCompress.
                    If openZipFile.Entries.Count >= maxFilestoCompress Then
                        archiveZipFile = Path.GetDirectoryName(zipFilePath) & "\" & Path.GetFileNameWithoutExtension(zipFilePath) & "_" & Convert.ToString(archiveCount + 1) & Path.GetExtension(zipFilePath)
                    Else

                        If Not attachmentFilePaths Is Nothing Then
                            For Each attachmentFilePath As String In attachmentFilePaths
                                ZipFileExtensions.CreateEntryFromFile(openZipFile, attachmentFilePath, Path.GetFileName(attachmentFilePath), Compression.CompressionLevel.Optimal)
                            Next
                        End If
                        ZipFileExtensions.CreateEntryFromFile(openZipFile, filePath, Path.GetFileName(filePath), Compression.CompressionLevel.Optimal)
                        isSuccess = True
                    End If
                End Using

                If isSuccess = True Then
                    Exit Do
                End If
            End If
        Loop

        'Delete any temporary files left over from previous operations
        Dim missedTemporaryFiles() As FileInfo = directoryToCheck.GetFiles("*.tmp")

        For Each missedTemporary As FileInfo In missedTemporaryFiles
            missedTemporary.Delete()
        Next

    End Sub

    ''' <summary>
    ''' Packs files from directoryPath into timestamped archives, one full batch of
    ''' maxFilestoCompress files per pass, until fewer than a batch remain.
    ''' </summary>
    Public Shared Sub CompressArchive(ByVal directoryPath As String, ByVal searchPattern As String, ByVal maxFilestoCompress As Integer, ByVal tempExt As String, Optional ByVal acClientServiceName As String = "AtlasConnect")

        Dim filesToZip() As String = Nothing
        Dim abofTempZipFile As String = String.Empty
        Dim tempZipFilePath As String = String.Empty

        ' With 50 per batch and 120 files, two archives of 50 are made and 20 files wait for a
        ' later call.
        Do

            If directoryPath = "" Then
                Exit Do
            Else

                Dim excludeExtensions As String() = {tempExt, ".tmp", ".zip", ".7z"}
                filesToZip = GetFileWithExcludeList(directoryPath & "\", searchPattern, excludeExtensions, True, maxFilestoCompress)

                If filesToZip.Count < maxFilestoCompress Then
                    Exit Do
                Else

                    ' Named Archive_ with the date as yyyyMMdd and the time as HHmmssfff, written
                    ' under tempExt.
                    abofTempZipFile = "Archive_" & Format(Today(), "yyyyMMdd") & "_" & Format(Now(), "HHmmssfff")
                    tempZipFilePath = directoryPath & "\" & abofTempZipFile & tempExt

                    If filesToZip Is Nothing Or searchPattern.ToLower = "*.zip" Or maxFilestoCompress = 0 Then
                        'Nothing
                    Else
                        Try

                            Using openZipFile As ZipArchive = ZipFile.Open(tempZipFilePath, ZipArchiveMode.Create)

                                For Each filePath As String In filesToZip
                                    ZipFileExtensions.CreateEntryFromFile(openZipFile, filePath, Path.GetFileName(filePath), Compression.CompressionLevel.Optimal)
                                Next

                            End Using

                            ' Sources are deleted only after the archive is closed.
                            For Each filePath As String In filesToZip
                                If IO.File.Exists(filePath) Then
                                    IO.File.Delete(filePath)
                                End If
                            Next

                        Catch ex As Exception
                            Throw
                        Finally
                            ' Finally runs on success and failure alike: every tempExt file in the
                            ' folder, including one left unfinished by an exception, is renamed to
                            ' .zip, and all .tmp files are deleted.
                            Dim tempFiles() As String = Directory.GetFiles(directoryPath, "*" & tempExt)

                            For Each tempFile As String In tempFiles

                                Dim fileInfo As New System.IO.FileInfo(tempFile)
                                If fileInfo.Exists Then
                                    System.IO.File.Move(tempFile, tempFile.Replace(tempExt, ".zip"))
                                End If
                            Next

                            'Picks tmp files left over if any
                            Dim renameTmpTempFiles() As String = Directory.GetFiles(directoryPath, "*.tmp")

                            For Each renameTmpTempFile As String In renameTmpTempFiles
                                System.IO.File.Delete(renameTmpTempFile)
                            Next

                        End Try
                    End If
                End If

            End If

        Loop While filesToZip.Length >= maxFilestoCompress

    End Sub

    ''' <summary>
    ''' Same batching as CompressArchive, but only one batch per call. Each message's listed
    ''' attachments from attachmentDirectory go into the archive just before it.
    ''' </summary>
    Public Shared Sub CompressArchiveWithAttachment(ByVal directoryPath As String, ByVal attachmentDirectory As String, ByVal searchPattern As String, ByVal maxFilestoCompress As Integer, ByVal tempExt As String, Optional ByVal acClientServiceName As String = "AtlasConnect")
        Dim filesToZip() As String = Nothing
        Dim abofTempZipFile As String = String.Empty
        Dim tempZipFilePath As String = String.Empty

        If directoryPath = "" Then
            Exit Sub
        End If

        Dim excludeExtensions As String() = {tempExt, ".tmp", ".zip", ".7z"}
        filesToZip = GetFileWithExcludeList(directoryPath & "\", searchPattern, excludeExtensions, True, maxFilestoCompress)

        ' With fewer than maxFilestoCompress messages nothing is packed this call.
        If filesToZip.Count < maxFilestoCompress Then
            Exit Sub
        End If

        abofTempZipFile = "Archive_" & Format(Today(), "yyyyMMdd") & "_" & Format(Now(), "HHmmssfff")
        tempZipFilePath = directoryPath & "\" & abofTempZipFile & tempExt

        If filesToZip Is Nothing Or searchPattern.ToLower = "*.zip" Or maxFilestoCompress = 0 Then
            Exit Sub
        End If
        Try

            Dim attachmentFolderInfo As DirectoryInfo = New DirectoryInfo(attachmentDirectory)
            Dim attachmentFolderName As String = attachmentFolderInfo.Name


            Using openZipFile As ZipArchive = ZipFile.Open(tempZipFilePath, ZipArchiveMode.Create)
                'Zipping the msgFiles and attachmentFiles

                For Each filePath As String In filesToZip
                    Try
                        ' Attachment names come from the first line of the message; see
                        ' GetHL7AttachmentFileList.
                        Dim attachmentFileListInPrimaryFile() As String = GetHL7AttachmentFileList(filePath)

                        'Zipping the attachments if they exist
                        If Not attachmentFileListInPrimaryFile Is Nothing Then
                            For Each attachmentFile As String In attachmentFileListInPrimaryFile
                                Dim attachmentFilePath = attachmentDirectory & "\" & attachmentFile
                                ' Attachments that are absent, or whose names lead out of the
                                ' attachment folder, are skipped without error.
                                If File.Exists(attachmentFilePath) AndAlso Path.GetFullPath(attachmentFilePath).StartsWith(Path.GetFullPath(attachmentDirectory & "\")) Then
                                    ZipFileExtensions.CreateEntryFromFile(openZipFile, attachmentFilePath, Path.GetFileName(attachmentFilePath), Compression.CompressionLevel.Optimal)
                                End If
                            Next
                        End If

                        'Zipping the msg file
                        ZipFileExtensions.CreateEntryFromFile(openZipFile, filePath, Path.GetFileName(filePath), Compression.CompressionLevel.Optimal)

                    Catch ex As Exception
                        Throw
                    End Try

                    ' The client service is checked after every message. When it is stopping or
                    ' pausing, the archive is closed with the files added so far, and only those
                    ' are deleted below; CompressBeforePush checks Stopped and Paused instead.
                    If (WindowsServiceStatus(acClientServiceName) = ServiceControllerStatus.StopPending) Or (WindowsServiceStatus(acClientServiceName) = ServiceControllerStatus.PausePending) Then
                        'AtlasConnect is trying to update. Quit zipping...
                        filesToZip = filesToZip.Take(Array.IndexOf(filesToZip, filePath) + 1).ToArray()
                        Exit For
                    End If
                Next
            End Using


            'Delete msg and attachment files
            For Each filePath As String In filesToZip

                ' The first line is read again here, so each message must still exist until its
                ' attachments are deleted; attachments removed with an earlier message fail the
                ' Exists test and are passed over.
                Dim attachmentFileListInPrimaryFile() As String = GetHL7AttachmentFileList(filePath)

                'Deleting the attachments if they exist
                If Not attachmentFileListInPrimaryFile Is Nothing Then
                    For Each attachmentFile As String In attachmentFileListInPrimaryFile
                        Dim attachmentFilePath = attachmentDirectory & "\" & attachmentFile
                        If File.Exists(attachmentFilePath) AndAlso Path.GetFullPath(attachmentFilePath).StartsWith(Path.GetFullPath(attachmentDirectory & "\")) Then
                            IO.File.Delete(attachmentFilePath)
                        End If
                    Next
                End If

                'Delete the file too
                If IO.File.Exists(filePath) Then
                    IO.File.Delete(filePath)
                End If


            Next

        Catch ex As Exception
            Throw
        Finally
            ' As in CompressArchive, every tempExt file is renamed to .zip and .tmp files are
            ' deleted, even after an exception.
            Dim tempFiles() As String = Directory.GetFiles(directoryPath, "*" & tempExt)

            For Each tempFile As String In tempFiles

                Dim fileInfo As New System.IO.FileInfo(tempFile)
                If fileInfo.Exists Then
                    System.IO.File.Move(tempFile, tempFile.Replace(tempExt, ".zip"))
                End If
            Next

            'Picks tmp files left over if any
            Dim renameTmpTempFiles() As String = Directory.GetFiles(directoryPath, "*.tmp")

            For Each renameTmpTempFile As String In renameTmpTempFiles
                System.IO.File.Delete(renameTmpTempFile)
            Next

        End Try

    End Sub

    ''' <summary>
    ''' Reads the attachment names from the first line of a message file: field index 13 after
    ''' splitting on "|", split again on "^".
    ''' </summary>
    Private Shared Function GetHL7AttachmentFileList(ByVal hl7FilePath As String) As String()
        Dim attachmentFilenames() As String = Nothing
        Dim hl7MshFields() As String
        Dim aboHl7AttachmentCol As Integer = 13 '14th Column

        Dim streamReader As StreamReader = New StreamReader(hl7FilePath)
        If Not streamReader Is Nothing Then

            ' Only the first line is read, and the reader is closed right after it.
            Dim hl7MshRow As String = streamReader.ReadLine()
            streamReader.Close()

            If Not hl7MshRow Is Nothing Then

                ' In "MSH|^~\&|A|B|C|D|T||ORU^R01|1|P|2.5|x|f1.pdf^f2.pdf" index 13 is
                ' "f1.pdf^f2.pdf", giving f1.pdf and f2.pdf.
                hl7MshFields = hl7MshRow.Split(New String() {"|"}, StringSplitOptions.None)

                ' A line with 13 or fewer fields, or an empty file, gives Nothing; an empty field
                ' 13 gives one empty name, which the callers' File.Exists test then passes over.
                If hl7MshFields.Length > aboHl7AttachmentCol Then

                    attachmentFilenames = hl7MshFields(aboHl7AttachmentCol).Split(New String() {"^"}, StringSplitOptions.None)

                Else
                    attachmentFilenames = Nothing
                End If

            End If

        End If

        Return attachmentFilenames

    End Function

    ''' <summary>
    ''' Disposes of a handled file by the ArchiveMode string: move it to a fixed path, delete it,
    ''' pack dated archive folders, do nothing, or by default move it into a dated subfolder. Moves
    ''' and deletes are retried on IO errors.
    ''' </summary>
    Public Shared Sub ArchiveFile(ByVal SectionName As String, ByVal ACRunningServiceName As String, ByVal FolderName As String, ByVal FilePath As String, ByVal ArchiveMode As String, Optional ByVal ThresholdLimitToArchive As Integer = 1000, Optional ByVal HoldDownLoop As Integer = 100, Optional loopWaitTime As Integer = 2000)
        Dim nLoop As Integer

        ' The lock is held for the whole operation; if it is not granted within 300000 ms
        ' AcquireReaderLock throws and nothing is moved.
        SystemWideLock.AcquireReaderLock(300000)
        Try
            Select Case ArchiveMode
                ' Mode 1 moves FilePath to FolderName, a full target file path, replacing any file
                ' already there.
                Case "1"
                    Dim folderNameDirectory As String
                    folderNameDirectory = Path.GetDirectoryName(FolderName)
                    nLoop = 0
                    Do While nLoop <= HoldDownLoop
                        Try
                            If File.Exists(FolderName) Then
                                File.Delete(FolderName)
                            End If
                            File.Move(FilePath, FolderName)
                            Exit Do
                        Catch ex As IO.DirectoryNotFoundException            'When archive directory or process directory doesnt exist
                            If Not Directory.Exists(folderNameDirectory) Then
                                Directory.CreateDirectory(folderNameDirectory)
                            End If
                            If nLoop = HoldDownLoop Then Throw
                            nLoop = nLoop + 1
                        Catch ex As IO.IOException        'When file is open at the destination folder in a remote server or a local machine
                            If nLoop = HoldDownLoop Then Throw
                            Thread.Sleep(loopWaitTime)
                            nLoop = nLoop + 1
                        End Try
                    Loop
                ' Mode 2 deletes the source with the same retry rules and keeps no copy.
                Case "2"
                    nLoop = 0
                    Do While nLoop <= HoldDownLoop
                        Try
                            If File.Exists(FilePath) Then
                                File.Delete(FilePath)
                            End If
                            Exit Do
                        Catch ex As IO.IOException        'When file is open at a remote server or a local machine
                            If nLoop = HoldDownLoop Then Throw
                            Thread.Sleep(loopWaitTime)
                            nLoop = nLoop + 1
                        End Try
                    Loop
                ' Mode 3 leaves FilePath alone and packs the date folders under FolderName through
                ' SendToZip, ThresholdLimitToArchive files per archive, with .creating as the
                ' temporary extension.
                Case "3"
                    SendToZip(SectionName, ACRunningServiceName, FolderName, "*.*", ThresholdLimitToArchive, ".creating")
                Case "6"
                Case Else
                    'Archive mode = "1" is more appropraite if archive date folder need not be created.
                    Dim folderNameDirectory As String
                    ' Any other mode moves the file, under its own name, into a yyyyMMdd subfolder
                    ' of FolderName's folder: FolderName D:\Arc\x.hl7 and FilePath D:\In\x.hl7
                    ' give D:\Arc\<today>\x.hl7.
                    folderNameDirectory = Path.GetDirectoryName(FolderName) & "\" & Format(Today(), "yyyyMMdd")
                    nLoop = 0
                    Do While nLoop <= HoldDownLoop
                        Try
                            'Delete the target file if exists
                            Dim archiveFileName As String = folderNameDirectory & "\" & GetDelimitedPiece(FilePath, "\", CountDelimitedPieces(FilePath, "\"), 0)
                            If File.Exists(archiveFileName) Then
                                File.Delete(archiveFileName)
                            End If
                            'Move the new file
                            File.Move(FilePath, archiveFileName)
                            Exit Do
                        Catch ex As IO.DirectoryNotFoundException            'When archive directory or process directory doesnt exist
                            If Not Directory.Exists(folderNameDirectory) Then
                                Directory.CreateDirectory(folderNameDirectory)
                            End If
                            If nLoop = HoldDownLoop Then Throw
                            nLoop = nLoop + 1
                        Catch ex As IO.IOException        'When file is open at the destination folder in a remote server or a local machine
                            If nLoop = HoldDownLoop Then Throw
                            Thread.Sleep(loopWaitTime)
                            nLoop = nLoop + 1
                        End Try
                    Loop
            End Select
        Finally
            SystemWideLock.ReleaseLock()
        End Try
    End Sub

    ''' <summary>
    ''' Goes to whatever Trace listeners the process has configured.
    ''' </summary>
    Public Shared Sub AtlasTraceDebug(ByVal strMessage As String)
        Trace.WriteLine(strMessage)
    End Sub
    ''' <summary>
    ''' Stores ServiceState as a DWORD value named after the shuttle under a LocalMachine key,
    ''' creating the key when missing; writing under LocalMachine needs administrative rights.
    ''' </summary>
    Public Shared Sub SetCompressServiceState(ByVal Shuttle As String, ByVal ServiceState As Integer)
        ' Routine to Store Compress service state in the registry so that AtlasConnectSeervice will stop / start only when compress is complete
        Dim myKey As Microsoft.Win32.RegistryKey = Nothing
        myKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("SOFTWARE\Atlas\AtlasCompressService", True)
        If myKey Is Nothing Then
            myKey = Microsoft.Win32.Registry.LocalMachine.CreateSubKey("SOFTWARE\Atlas\AtlasCompressService")
        End If
        myKey.SetValue(Shuttle, ServiceState)
        myKey.Close()
    End Sub
    ''' <summary>
    ''' A missing key is created with this shuttle set to 0, and a missing value also reads as 0
    ''' because CInt(Nothing) is 0. The key is opened writable, so reading needs the same rights as
    ''' writing.
    ''' </summary>
    Public Shared Function GetCompressServiceState(ByVal Shuttle As String) As Integer
        ' Routine to get Compress service state from the registry so that AtlasConnectSeervice will stop / start only when compress is complete
        Dim myKey As Microsoft.Win32.RegistryKey = Nothing
        myKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("SOFTWARE\Atlas\AtlasCompressService", True)
        If myKey Is Nothing Then
            myKey = Microsoft.Win32.Registry.LocalMachine.CreateSubKey("SOFTWARE\Atlas\AtlasCompressService")
            myKey.SetValue(Shuttle, 0)
        End If
        Return CInt(myKey.GetValue(Shuttle))
    End Function
    ''' <summary>
    ''' Lists full paths of files matching MatchPattern, skipping .creating files in any case,
    ''' capped at FileCount.
    ''' </summary>
    Public Shared Function GetFile(ByVal Path As String, ByVal MatchPattern As String, Optional ByVal cfgAlwaysSequential As Boolean = False, Optional ByVal FileCount As Integer = 5000) As String()
        Dim folderInfo As New DirectoryInfo(Path)
        Dim folderFILES() As String
        folderInfo.Refresh()

        ' FileCount 0 means no cap: it becomes the count of all files in the folder, which is at
        ' least the number of matches.
        If FileCount = 0 Then
            FileCount = Directory.GetFiles(Path).Count()
        End If

        ' Sequential order is oldest write time first, ties broken by full path; otherwise plain
        ' path order. With FileCount 2 and files written at 9:00, 9:05 and 9:10, the first two
        ' come back.
        If cfgAlwaysSequential = True Then 'If service is configed to always PUSH  files sequentially by file last write date/time
            folderFILES = (From fil In folderInfo.EnumerateFiles(MatchPattern).AsParallel
                           Where fil.Extension.ToLower <> ".creating"
                           Select fil
                           Order By fil.LastWriteTime, fil.FullName
                           Take FileCount
                           Select p = fil
                           ).Select(Function(x) x.FullName).ToArray
        Else
            folderFILES = (From fil In folderInfo.EnumerateFiles(MatchPattern).AsParallel
                           Where fil.Extension.ToLower <> ".creating"
                           Select fil
                           Order By fil.FullName
                           Take FileCount
                           Select p = fil
                           ).Select(Function(x) x.FullName).ToArray
        End If

        GetFile = folderFILES
    End Function
    ''' <summary>
    ''' Lists full paths of matching files whose extension is not in excludeExtensions, in the same
    ''' orders as GetFile.
    ''' </summary>
    Public Shared Function GetFileWithExcludeList(ByVal Path As String, ByVal MatchPattern As String, ByVal excludeExtensions As String(), Optional ByVal cfgAlwaysSequential As Boolean = False, Optional ByVal FileCount As Integer = 5000) As String()
        Dim folderInfo As New DirectoryInfo(Path)
        Dim folderFiles() As String

        folderInfo.Refresh()


        ' Nothing excludes only .creating. File extensions are lowercased but the list is not, so
        ' entries must be lowercase; a file without an extension is excluded only if "" is listed.
        If excludeExtensions Is Nothing Then
            excludeExtensions = {".creating"}
        End If

        ' Unlike GetFile, FileCount 0 returns nothing.
        If cfgAlwaysSequential = True Then 'If service is configed to always PUSH  files sequentially by file last write date/time

            folderFiles = (From fil As FileInfo In folderInfo.EnumerateFiles(MatchPattern).AsParallel
                           Where Array.IndexOf(excludeExtensions, fil.Extension.ToLower) = -1
                           Select fil
                           Order By fil.LastWriteTime, fil.FullName
                           Take FileCount
                           Select p = fil
                           ).Select(Function(x) x.FullName).ToArray
        Else

            folderFiles = (From fil As FileInfo In folderInfo.EnumerateFiles(MatchPattern).AsParallel
                           Where Array.IndexOf(excludeExtensions, fil.Extension.ToLower) = -1
                           Select fil
                           Order By fil.FullName
                           Take FileCount
                           Select p = fil
                           ).Select(Function(x) x.FullName).ToArray
        End If


        GetFileWithExcludeList = folderFiles
    End Function

    ''' <summary>
    ''' Every file ending in tempExtension, oldest write first, as full paths with no count limit.
    ''' </summary>
    Public Shared Function GetCreatingFile(ByVal Path As String, ByVal tempExtension As String) As String()
        Dim folderInfo As New DirectoryInfo(Path)
        Dim folderFILES() As String
        folderInfo.Refresh()

        folderFILES = (From fil In folderInfo.EnumerateFiles("*" & tempExtension).AsParallel
                 Select fil
                 Order By fil.LastWriteTime
                 Select p = fil).Select(Function(x) x.FullName).ToArray

        GetCreatingFile = folderFILES
    End Function

    ''' <summary>
    ''' Like GetFile but returns bare names, sorts by name, and excludes one extension compared
    ''' case-insensitively on both sides; FileCount 0 returns nothing.
    ''' </summary>
    Public Shared Function FileList(ByVal Path As String, ByVal MatchPattern As String, ByVal excludeExtensions As String, Optional ByVal cfgAlwaysSequential As Boolean = False, Optional ByVal FileCount As Integer = 5000) As String()
        Dim folderInfo As New DirectoryInfo(Path)
        Dim folderFILES() As String
        folderInfo.Refresh()

        If excludeExtensions Is Nothing Then
            excludeExtensions = ".creating"
        End If

        If cfgAlwaysSequential = True Then 'If service is configed to always PUSH  files sequentially by file last write date/time
            folderFILES = (From fil In folderInfo.EnumerateFiles(MatchPattern).AsParallel
                           Where fil.Extension.ToLower <> excludeExtensions.ToLower()
                           Select fil
                           Order By fil.LastWriteTime, fil.Name
                           Take FileCount
                           Select p = fil
                           ).Select(Function(x) x.Name).ToArray
        Else
            folderFILES = (From fil In folderInfo.EnumerateFiles(MatchPattern).AsParallel
                           Where fil.Extension.ToLower <> excludeExtensions.ToLower()
                           Select fil
                           Order By fil.Name
                           Take FileCount
                           Select p = fil
                           ).Select(Function(x) x.Name).ToArray
        End If

        FileList = folderFILES
    End Function
    ''' <summary>
    ''' Returns the full path of the subfolder written most recently, by sorting a DataView on Date
    ''' descending; subfolders A written earlier and B later give B. With no subfolders the empty
    ''' string the array starts with comes back.
    ''' </summary>
    Public Shared Function GetFolder(ByVal Path As String) As String
        Dim column As System.Data.DataColumn
        Dim row As System.Data.DataRow
        Dim table As System.Data.DataTable = New System.Data.DataTable()
        'Create Column 1 (Folder)
        column = New System.Data.DataColumn()
        column.DataType = System.Type.GetType("System.String")
        column.ColumnName = "Folder"
        table.Columns.Add(column)
        'Create Column 2 (Date)
        column = New System.Data.DataColumn()
        column.DataType = System.Type.GetType("System.DateTime")
        column.ColumnName = "Date"
        table.Columns.Add(column)
        'Get a DataView from the table
        Dim view As DataView = table.DefaultView
        view.Sort = "Date Desc"

        Dim dirInfo As New DirectoryInfo(Path)
        Dim folders As DirectoryInfo() = dirInfo.GetDirectories()
        For Each folder As DirectoryInfo In folders
            'Populate the DataTable
            row = table.NewRow()
            row("Folder") = folder.FullName
            row("Date") = folder.LastWriteTime
            table.Rows.Add(row)
        Next
        Dim i As Integer = 0
        Dim myfolders() As String = {""}
        For Each rowView As DataRowView In view
            ReDim Preserve myfolders(i)
            myfolders(i) = rowView("Folder")
            i += 1
        Next
        GetFolder = myfolders(0)

    End Function

    ''' <summary>
    ''' Brings a config up to date: adds the Users section with a default user, the system.net and
    ''' runtime sections when absent, decrypts listed sections unless encryptConfig is set, and
    ''' fills blank archive folders. It may start a restart and returns True when it does not throw.
    ''' </summary>
    Public Shared Function UpgradeConfig(ByVal configpath As String, Optional ByVal encryptConfig As Boolean = False, Optional ByVal processName As String = "") As Boolean
        Dim needsRestart As Boolean = False

        Dim configDocument As New System.Xml.XmlDocument
        configDocument.Load(configpath)

        ' Everything up to the runtime check runs only when there is no Users element.
        If (configDocument.SelectSingleNode("configuration/Users") Is Nothing) Then

            Dim sectionNode As XmlNode = configDocument.CreateNode(XmlNodeType.Element, "section", "")
            Dim nameAttr As XmlAttribute = configDocument.CreateAttribute("name")
            nameAttr.Value = "Users"
            sectionNode.Attributes.Append(nameAttr)

            Dim typeAttr As XmlAttribute = configDocument.CreateAttribute("type")
            typeAttr.Value = "System.Configuration.NameValueSectionHandler"
            sectionNode.Attributes.Append(typeAttr)

            ' configSections is created as the first child of configuration, where the .NET
            ' configuration system requires it.
            If configDocument.GetElementsByTagName("configSections").Count = 0 Then
                Dim configSectionsNode As XmlNode = configDocument.CreateNode(XmlNodeType.Element, "configSections", "")

                If configDocument.SelectSingleNode("configuration").HasChildNodes Then
                    configDocument.SelectSingleNode("configuration").InsertBefore(configSectionsNode, configDocument.SelectSingleNode("configuration").ChildNodes(0))
                Else
                    configDocument.SelectSingleNode("configuration").AppendChild(configSectionsNode)
                End If

            End If

            configDocument.GetElementsByTagName("configSections")(0).AppendChild(sectionNode)

            If configDocument.SelectSingleNode("configuration/system.net") Is Nothing Then

                Dim systemNetNode As XmlNode = configDocument.CreateNode(XmlNodeType.Element, "system.net", "")

                Dim connectionManagementNode As XmlElement = configDocument.CreateElement("connectionManagement")
                Dim addNode As XmlElement = configDocument.CreateElement("add")

                Dim maxConnAttr As XmlAttribute = configDocument.CreateAttribute("maxconnection")
                maxConnAttr.Value = "200"

                Dim addressAttr As XmlAttribute = configDocument.CreateAttribute("address")
                addressAttr.Value = "*"

                addNode.Attributes.Append(maxConnAttr)
                addNode.Attributes.Append(addressAttr)

                connectionManagementNode.AppendChild(addNode)
                systemNetNode.AppendChild(connectionManagementNode)

                ' system.net goes after the second child of configuration and allows 200
                ' connections to any address.
                configDocument.SelectSingleNode("configuration").InsertAfter(systemNetNode, configDocument.SelectSingleNode("configuration").ChildNodes(1))
            End If

            Dim usersNode As XmlNode = configDocument.CreateNode(XmlNodeType.Element, "Users", "")

            Dim usernode As XmlElement = configDocument.CreateElement("User")

            Dim userid As XmlElement = configDocument.CreateElement("UserID")
            ' The default user gets a new GUID as its ID and encrypted name and active values,
            ' while its password is stored as a ComputeHash result, not encrypted text.
            userid.InnerText = Guid.NewGuid().ToString
            usernode.AppendChild(userid)
            Dim username As XmlElement = configDocument.CreateElement("UserName")
            username.InnerText = AtlasConnectEncryption.Encryption.Encrypt("root")
            usernode.AppendChild(username)
            Dim pwd As XmlElement = configDocument.CreateElement("Password")
            pwd.InnerText = AtlasConnectEncryption.Encryption.ComputeHash("CHANGE_ME")
            usernode.AppendChild(pwd)
            Dim isActive As XmlElement = configDocument.CreateElement("ISActive")
            isActive.InnerText = AtlasConnectEncryption.Encryption.Encrypt("rootY")
            usernode.AppendChild(isActive)

            usersNode.AppendChild(usernode)
            ' Users goes after the third child; positions count every child node, comments
            ' included.
            configDocument.SelectSingleNode("configuration").InsertAfter(usersNode, configDocument.SelectSingleNode("configuration").ChildNodes(2))
        End If

        If (configDocument.SelectSingleNode("configuration/runtime") Is Nothing) Then
            Dim runtimeNode As XmlNode = configDocument.CreateNode(XmlNodeType.Element, "runtime", "")
            ' Binding elements must be in the asm.v1 namespace for the runtime to read them.
            Dim assemblyBindingNode As XmlElement = configDocument.CreateElement("assemblyBinding", "urn:schemas-microsoft-com:asm.v1")
            Dim dependentAssemblyNode As XmlElement = configDocument.CreateElement("dependentAssembly", "urn:schemas-microsoft-com:asm.v1")

            Dim assemblyIdentity As XmlElement = configDocument.CreateElement("assemblyIdentity", "urn:schemas-microsoft-com:asm.v1")
            assemblyIdentity.SetAttribute("name", "Newtonsoft.Json")
            assemblyIdentity.SetAttribute("publicKeyToken", "30ad4fe6b2a6aeed")
            assemblyIdentity.SetAttribute("culture", "neutral")
            dependentAssemblyNode.AppendChild(assemblyIdentity)

            Dim bindingRedirect As XmlElement = configDocument.CreateElement("bindingRedirect", "urn:schemas-microsoft-com:asm.v1")
            bindingRedirect.SetAttribute("oldVersion", "0.0.0.0-8.0.0.0")
            bindingRedirect.SetAttribute("newVersion", "8.0.0.0")
            dependentAssemblyNode.AppendChild(bindingRedirect)

            assemblyBindingNode.AppendChild(dependentAssemblyNode)
            runtimeNode.AppendChild(assemblyBindingNode)

            configDocument.SelectSingleNode("configuration").InsertAfter(runtimeNode, configDocument.SelectSingleNode("configuration").ChildNodes(3))
            ' Binding redirects are read when a process starts, so adding them asks for the
            ' restart below.
            needsRestart = True
        End If

        ' The first appSettings "add" holds a comma-separated list of section names. A name with
        ' no section under configuration is passed over.
        Dim newSections() As String = configDocument.SelectNodes("configuration/appSettings/add").Item(0).Attributes("value").Value.Split(",")

        For Each shuttleName As String In newSections

            If shuttleName <> "" AndAlso configDocument.SelectSingleNode("configuration/" & shuttleName) IsNot Nothing Then
                Dim shuttleNode As System.Xml.XmlNode = configDocument.SelectSingleNode("configuration/" & shuttleName)
                Dim shuttleDirectory As String = String.Empty

                For Each node As System.Xml.XmlNode In shuttleNode.ChildNodes
                    Try
                        ' With encryptConfig False every value except USER_PASSWORD is decrypted
                        ' in place; a value that fails to decrypt, such as one already plain, is
                        ' left as it is.
                        If encryptConfig = False Then
                            If node.Attributes("key").Value <> "USER_PASSWORD" Then
                                node.Attributes("value").Value = AtlasConnectEncryption.Encryption.Decrypt(node.Attributes("value").Value)
                            End If
                        End If
                    Catch
                    Finally
                        ' Read after the decrypt attempt, so PUSH_DIRECTORY holds the decrypted
                        ' path when decryption ran; every child must carry a key attribute, since
                        ' this runs even after a failure.
                        If node.Attributes("key").Value = "PUSH_DIRECTORY" Then
                            shuttleDirectory = node.Attributes("value").Value
                        End If
                    End Try
                Next

                For Each node As System.Xml.XmlNode In shuttleNode.ChildNodes
                    If node.Attributes("key").Value = "ARCHIVE_DIRECTORY" Then
                        ' A blank ARCHIVE_DIRECTORY becomes PUSH_DIRECTORY plus \Archive, e.g.
                        ' D:\Push gives D:\Push\Archive; without a PUSH_DIRECTORY in the section
                        ' the result is just \Archive.
                        If node.Attributes("value").Value.Trim = String.Empty Then
                            node.Attributes("value").Value = shuttleDirectory & "\Archive"
                        End If
                    End If
                Next

            End If

        Next


        configDocument.Save(configpath)

        ''Restart scenario
        If needsRestart And processName = "" Then

            ' Only when the runtime section was added and no processName was given: the SelfUpdate
            ' executable beside this assembly is started with the quoted argument restart, and
            ' this call waits until it exits.
            Dim cmdargs As String = """restart"""

            Dim selfupdater As String = System.IO.Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly.Location) + "\" + "SelfUpdate.exe"

            Dim startinfo As New ProcessStartInfo(selfupdater, cmdargs)
            startinfo.RedirectStandardOutput = True
            startinfo.RedirectStandardError = True
            startinfo.WindowStyle = ProcessWindowStyle.Normal
            startinfo.UseShellExecute = False

            System.Diagnostics.Process.Start(startinfo).WaitForExit()
        End If

        ' The result is True on every path that does not throw.
        Return True
    End Function

    ''' <summary>
    ''' Tells whether the drive holding folderPath has at least diskSpaceAlertMargin megabytes free.
    ''' </summary>
    Public Shared Function CheckFreeDriveSpace(folderPath As String, diskSpaceAlertMargin As Long) As Boolean

        Dim dInfo As DriveInfo = Nothing

        Dim isNetworkPath As Boolean = False

        ' UNC paths and mapped network drives are not measured and always pass.
        If (folderPath.StartsWith("\\")) Then
            isNetworkPath = True
        Else
            dInfo = New DriveInfo(folderPath)

            If (dInfo.DriveType = DriveType.Network) Then
                isNetworkPath = True
            Else
                isNetworkPath = False
            End If
        End If

        If (isNetworkPath = True) Then
            Return True
            ' Network path: ignore and proceed
        Else
            ' The margin is in megabytes: 500 becomes 524,288,000 bytes, so a drive with 400 MB
            ' free gives False. TotalFreeSpace counts all free space regardless of the caller's
            ' quota, and a negative margin makes Convert.ToUInt64 throw OverflowException.
            If Convert.ToDecimal(dInfo.TotalFreeSpace) < Convert.ToDecimal(Convert.ToUInt64(diskSpaceAlertMargin) * 1024 * 1024) Then
                Return False
            Else
                Return True
            End If
        End If

    End Function

    ''' <summary>
    ''' Thresholds are tested from the highest down, so the first reached wins: 393295 up to 394253
    ''' gives "4.6", 394254 or more gives "4.6.1", and anything below 379893 gives the not-detected
    ''' text.
    ''' </summary>
    Public Shared Function CheckFor45DotVersion(releaseKey As Integer) As String
        If releaseKey >= 394254 Then
            Return "4.6.1"
        ElseIf releaseKey >= 393295 Then
            Return "4.6"
        ElseIf releaseKey >= 379893 Then
            Return "4.5.2"
        End If
        Return "No 4.5 or later version detected"
    End Function

    ''' <summary>
    ''' Returns the installed framework version text from the Release value in the registry,
    ''' computed once and cached.
    ''' </summary>
    Public Shared Function GetInstalledDotNetVersion() As String
        ' When the key or its Release value is missing, nothing is cached, an empty string is
        ' returned and the registry is read again on the next call.
        If currentDotNetVersion = String.Empty Then
            Dim minVersionToCheck As New Version("4.5")
            Dim productVersion As New Version("4.6")
            If productVersion.CompareTo(minVersionToCheck) >= 0 Then
                ' The 32-bit registry view is read whatever the bitness of the process.
                Using ndpKey As Microsoft.Win32.RegistryKey = Microsoft.Win32.RegistryKey.OpenBaseKey(Microsoft.Win32.RegistryHive.LocalMachine, Microsoft.Win32.RegistryView.Registry32).OpenSubKey("SOFTWARE\Microsoft\NET Framework Setup\NDP\v4\Full\")
                    If (Not ndpKey Is Nothing) AndAlso Not ndpKey.GetValue("Release") Is Nothing Then
                        currentDotNetVersion = CheckFor45DotVersion(CInt(ndpKey.GetValue("Release")))

                    End If
                End Using
            Else
                Throw New Exception("Version 4.6 or later is not detected.Pre requisite check failed.")
            End If
        End If
        Return currentDotNetVersion
    End Function
End Class

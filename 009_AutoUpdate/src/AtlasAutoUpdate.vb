Imports CyveLor.Utils
Imports System.Configuration
Imports System.Xml
Imports System.Net
Imports System.Text

Partial Public Class AtlasAutoUpdate

#Region "Enums"

    ''' <summary>
    ''' Numeric values match the INTERVAL setting read into the interval field, which
    ''' GetNextUpdateDateTime switches on to choose daily, weekly or monthly scheduling.
    ''' </summary>
    Public Enum UpdateModes
        Daily = 1
        Weekly = 2
        Monthly = 3
    End Enum

    ''' <summary>
    ''' Numbering matches DayOfWeek (Sunday = 0 to Saturday = 6), the same scale weekMonthDay is
    ''' compared against in weekly mode.
    ''' </summary>
    Public Enum UpdateWeeks
        Sunday = 0
        Monday = 1
        Tuesday = 2
        Wednesday = 3
        Thursday = 4
        Friday = 5
        Saturday = 6
    End Enum

#End Region

#Region "Shared Variables"

    ''' <summary>
    ''' The proxy flags are filled from CBool results stored as strings, so they hold the text
    ''' "True" or "False" and are compared against those literals in InitializeAutoUpdate and
    ''' AddProxySettings.
    ''' </summary>
    Private Shared noProxy As String
    Private Shared defaultProxy As String
    Private Shared manualProxy As String
    Private Shared proxyAddress As String
    Private Shared proxyPort As Integer

    Private Shared proxyUsername As String
    Private Shared proxyPassword As String
    Private Shared emailToList() As String
    Private Shared emailFrom As String
    Private Shared emailServer As String
    Private Shared appFolderName As String
    Private Shared webFolderName As String
    ''' <summary>
    ''' A value of 1 enables the automatic check; ValidateAutoUpdate and InitializeAutoUpdate do
    ''' nothing for any other value.
    ''' </summary>
    Private Shared autoManual As Integer
    Private Shared interval As Integer
    Private Shared updateTime As DateTime
    ''' <summary>
    ''' Holds a day of the week (0 to 6) in weekly mode and a day of the month (1 to 31) in monthly
    ''' mode.
    ''' </summary>
    Private Shared weekMonthDay As Integer
    ''' <summary>
    ''' The scheme and host part of the update URL, cut out in GetConfigValues.
    ''' </summary>
    Private Shared actualIP As Object
    ''' <summary>
    ''' The next scheduled check; it is also passed to SelfUpdate.Exe as its argument.
    ''' </summary>
    Private Shared dateTimeToCheck As DateTime
    ''' <summary>
    ''' When True, the next InitializeAutoUpdate call runs a check regardless of the schedule; that
    ''' call clears it.
    ''' </summary>
    Private Shared startFlag As Boolean
    Private Shared msiFileName As String
    Private Shared currentAssembly As System.Reflection.Assembly
    Private Shared applicationPath As String
    Private Shared localParams As CyveLor.LogLocalParams
    Private Shared shuttleParams As CyveLor.LogShuttleParams

#End Region

#Region "Functions"

    ''' <summary>
    ''' Only validates when the automatic mode is on; every failing rule adds a line to one message
    ''' and a single exception carries them all, so a successful call always returns True.
    ''' </summary>
    Public Shared Function ValidateAutoUpdate() As Boolean
        Dim message As New StringBuilder()
        Dim blnValidate As Boolean = True

        If autoManual = 1 Then
            message.AppendLine("AutoUpdate Validation Error: Auto Update not started.")
            message.AppendLine("")

            If webFolderName.Trim() = String.Empty Then
                blnValidate = False
                message.AppendLine("Auto Update->Auto Update URL-> Cannot be empty.")
            End If
            If webFolderName.Contains("[") Or webFolderName.Contains("]") Then
                blnValidate = False
                message.AppendLine("Auto Update->Auto Update URL-> Invalid URL.")
            End If
        End If

        If blnValidate = False Then
            Throw New Exception(message.ToString)
        End If
        Return True
    End Function


    Public Shared Sub InitializeAutoUpdate()
        Dim pUpdateData As Byte() = Nothing
        Dim pReceiveUpdate As Boolean = False
        Dim udtStream As System.IO.FileStream = Nothing

        Try
            ' Rescheduling happens before the download, so a failing check still waits for the
            ' next slot instead of retrying on every call.
            If (startFlag OrElse Now >= dateTimeToCheck) Then
                startFlag = False
                dateTimeToCheck = GetNextUpdateDateTime()

                If (autoManual = 1) Then

                    ' The running assembly's version is sent to the server; a True result is
                    ' treated as meaning pUpdateData holds the package bytes.
                    Dim assemblyVersion As Version = currentAssembly.GetName().Version

                    Using objFileTransfer As New AtlasConnect.FileTransfer
                        ' A proxy is configured only when NO_PROXY was read as false.
                        If (noProxy = "False") Then
                            AddProxySettings(objFileTransfer)
                        End If
                        objFileTransfer.Url = webFolderName
                        pReceiveUpdate = objFileTransfer.AutoUpdate(assemblyVersion.ToString(), pUpdateData)
                    End Using

                    If (pReceiveUpdate) Then
                        Dim strUpdatePath As String = applicationPath & msiFileName
                        ' The old package is removed because FileMode.CreateNew throws if the file
                        ' already exists.
                        If (System.IO.File.Exists(strUpdatePath)) Then
                            System.IO.File.Delete(strUpdatePath)
                        End If

                        udtStream = New IO.FileStream(strUpdatePath, IO.FileMode.CreateNew)
                        udtStream.Write(pUpdateData, 0, pUpdateData.Length)

                        ' Closing before ProcessUpdate makes sure the package is fully written and
                        ' released; clearing the variable stops Finally from closing it a second
                        ' time.
                        udtStream.Close()
                        udtStream = Nothing
                        pUpdateData = Nothing


                        ProcessUpdate()

                    Else
                        ServiceLog("No Updates found for AtlasConnect." & vbCrLf & "Next Check for updates will be done at " & String.Format("{0:MM/dd/yyyy hh:mm tt}", dateTimeToCheck), Event_Code.Atlas_Auto_Update_Information)
                    End If
                End If
            End If
        Catch
            Throw
        Finally
            ' Releases the file if writing failed partway.
            If Not udtStream Is Nothing Then
                udtStream.Close()
                udtStream = Nothing
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Starts SelfUpdate.Exe from the application folder and blocks until it exits. The next check
    ''' time is formatted as MM/dd/yyyy hh:mm tt and wrapped in quotes, so its space-separated parts
    ''' arrive as one argument.
    ''' </summary>
    Private Shared Sub ProcessUpdate()
        Try
            Dim udtProcess As Process
            Dim udtStartInfo As New ProcessStartInfo(applicationPath & "SelfUpdate.Exe", """" & String.Format("{0:MM/dd/yyyy hh:mm tt}""", dateTimeToCheck))
            udtProcess = Process.Start(udtStartInfo)
            udtProcess.WaitForExit()
        Catch
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Combines today's date with the time of day from updateTime and then moves the result forward
    ''' to the first future slot.
    ''' </summary>
    Private Shared Function GetNextUpdateDateTime() As DateTime
        Dim retValue As DateTime
        Dim dtCheck As DateTime

        Try
            ' An interval outside 1 to 3 leaves dtCheck at DateTime.MinValue, so Now >=
            ' dateTimeToCheck holds on every following call.
            Select Case interval
                Case UpdateModes.Daily
                    dtCheck = Date.Now().Date + " " + updateTime
                    ' Daily uses <=, so a slot equal to now moves to tomorrow. For example, at
                    ' 03:00 with a 02:00 setting, the result is tomorrow at 02:00.
                    If dtCheck <= Date.Now() Then
                        dtCheck = dtCheck.AddDays(1)
                    End If
                Case UpdateModes.Weekly
                    Dim day As Integer

                    dtCheck = Date.Now().Date + " " + updateTime
                    ' With weekMonthDay = 5 (Friday) on a Wednesday (3), the result is 5 - 3 = 2
                    ' days ahead. On a Saturday (6), it is 7 - 6 + 5 = 6 days ahead. On the same
                    ' day with the time already passed, it is 7 days ahead.
                    If dtCheck.DayOfWeek() = weekMonthDay Then
                        If (dtCheck < Date.Now()) Then
                            dtCheck = dtCheck.AddDays(7)
                        End If
                    ElseIf dtCheck.DayOfWeek() < weekMonthDay Then
                        day = weekMonthDay - dtCheck.DayOfWeek()
                        dtCheck = dtCheck.AddDays(day)
                    Else
                        day = 7 - dtCheck.DayOfWeek() + weekMonthDay
                        dtCheck = dtCheck.AddDays(day)
                    End If

                Case UpdateModes.Monthly
                    ' ValidateMonthDate needs a day in 1 to 31 to find a matching month.
                    If weekMonthDay < 1 Or weekMonthDay > 31 Then
                        Throw New Exception("Day value (" & weekMonthDay & ") saved in configuration is wrong.")
                    End If

                    ' A day missing from this month moves to the next month that has it; for
                    ' example, day 31 in April gives May 31. AddMonths clamps, so a passed January
                    ' 31 becomes the last day of February.
                    dtCheck = ValidateMonthDate(Date.Now.Date, weekMonthDay).Date + " " + updateTime
                    If (dtCheck < Date.Now()) Then
                        dtCheck = dtCheck.AddMonths(1)
                    End If

            End Select
            retValue = dtCheck

        Catch
            Throw
        End Try

        Return retValue

    End Function

    ''' <summary>
    ''' Parses M/d/yyyy text with the invariant culture; if the day does not exist in that month
    ''' (such as 30 in February), it recurses into the following month. Callers keep dayVal within 1
    ''' to 31.
    ''' </summary>
    Private Shared Function ValidateMonthDate(ByVal currentDate As Date, ByVal dayVal As Integer) As DateTime
        Dim udtvalue As String = currentDate.Month & "/" & dayVal & "/" & currentDate.Year
        Dim retValue As DateTime
        If Not Date.TryParseExact(udtvalue, "M/d/yyyy", System.Globalization.CultureInfo.InvariantCulture, System.Globalization.DateTimeStyles.None, retValue) Then
            retValue = ValidateMonthDate(currentDate.AddMonths(1), dayVal)
        End If
        Return retValue
    End Function
    ''' <summary>
    ''' The signature fits RemoteCertificateValidationCallback; it accepts a certificate only when
    ''' there are no SSL policy errors.
    ''' </summary>
    Private Shared Function ValidateCertificate(ByVal sender As Object, ByVal certificate As System.Security.Cryptography.X509Certificates.X509Certificate, ByVal chain As System.Security.Cryptography.X509Certificates.X509Chain, ByVal sslPolicyErrors As System.Net.Security.SslPolicyErrors) As Boolean
        Return sslPolicyErrors = System.Net.Security.SslPolicyErrors.None
    End Function

    ''' <summary>
    ''' The system default proxy takes precedence over the manual settings. When neither flag is
    ''' "True", the proxy of webService is left unchanged.
    ''' </summary>
    Private Shared Sub AddProxySettings(ByRef webService As AtlasConnect.FileTransfer)
        Try
            If (defaultProxy = "True") Then
                webService.Proxy = System.Net.WebRequest.DefaultWebProxy
            ElseIf (manualProxy = "True") Then
                If proxyAddress.ToLower.StartsWith("http") Then

                    Dim proxyUrl = proxyAddress + ":" + proxyPort.ToString()
                    Dim objProxy As New WebProxy(proxyUrl, True)

                    ' Credentials are attached only when a user name is configured.
                    If (proxyUsername <> "") Then
                        objProxy.Credentials = New NetworkCredential(proxyUsername, proxyPassword)
                    End If

                    webService.Proxy = objProxy
                Else
                    Dim objProxy As New WebProxy(proxyAddress, proxyPort)

                    objProxy.BypassProxyOnLocal = True

                    If (proxyUsername <> "") Then
                        objProxy.Credentials = New NetworkCredential(proxyUsername, proxyPassword)
                    End If

                    webService.Proxy = objProxy
                End If
            End If
        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Scheduling values come from the application's own settings through ConfigurationManager, and
    ''' their implicit conversions throw on non-numeric or non-date text. Proxy and email settings
    ''' are parsed directly from atlasconnectservice.exe.config in the folder of the executing
    ''' assembly.
    ''' </summary>
    Private Shared Sub GetConfigValues()

        autoManual = ConfigurationManager.AppSettings("MANUALDOWNLOAD")

        appFolderName = ConfigurationManager.AppSettings("APPFOLDERNAME")
        webFolderName = ConfigurationManager.AppSettings("WEB")
        interval = ConfigurationManager.AppSettings("INTERVAL")
        updateTime = ConfigurationManager.AppSettings("UPDATETIME")
        weekMonthDay = ConfigurationManager.AppSettings("WEEKMONTHDAY")

        actualIP = webFolderName.Substring(0, webFolderName.IndexOf("/", webFolderName.IndexOf(":") + 3))


        Dim udtDoc As New XmlDocument()
        Dim udtAppPath As String = System.Reflection.Assembly.GetExecutingAssembly().Location.Substring(0, InStrRev(System.Reflection.Assembly.GetExecutingAssembly().Location, "\"))
        udtDoc.Load(udtAppPath & "\atlasconnectservice.exe.config")
        Dim udtNode As XmlNode

        ' Only the first appSettings element is read. Nodes other than "add", such as comments,
        ' are skipped.
        For Each udtNode In udtDoc.GetElementsByTagName("appSettings")(0).ChildNodes        'Loop through each tags in the appSettings section 
            If udtNode.LocalName.ToLower() = "add" Then

                Dim udtKey As String = udtNode.Attributes("key").Value.ToString()

                'Check the key values and get the coresponding config values for those keys.
                If udtKey = "NO_PROXY" Then
                    ' CBool throws on text that is not a Boolean; the stored string becomes "True"
                    ' or "False".
                    noProxy = CBool(udtNode.Attributes("value").Value)
                ElseIf udtKey = "DEFAULT_PROXY" Then
                    defaultProxy = CBool(udtNode.Attributes("value").Value)
                ElseIf udtKey = "MANUAL_PROXY" Then
                    manualProxy = CBool(udtNode.Attributes("value").Value)
                ElseIf udtKey = "PROXYADDRESS" Then
                    proxyAddress = udtNode.Attributes("value").Value.ToString()
                ElseIf udtKey = "PROXY_PORT" Then
                    ' An empty port falls back to 8080.
                    If udtNode.Attributes("value").Value = "" Then
                        proxyPort = "8080"
                    Else
                        proxyPort = udtNode.Attributes("value").Value
                    End If
                ElseIf udtKey = "PROXY_USERNAME" Then
                    proxyUsername = udtNode.Attributes("value").Value.ToString()
                ElseIf udtKey = "PROXY_PASSWORD" Then
                    proxyPassword = udtNode.Attributes("value").Value.ToString()
                ElseIf udtKey = "EXCEPTION_EMAIL_TO_LIST" Then
                    ' Addresses are split on commas without trimming, so spaces around entries
                    ' remain.
                    emailToList = udtNode.Attributes("value").Value.Split(CType(",", Char))
                ElseIf udtKey = "EXCEPTION_EMAIL_FROM" Then
                    emailFrom = udtNode.Attributes("value").Value
                ElseIf udtKey = "EXCEPTION_EMAIL_SERVER" Then
                    emailServer = udtNode.Attributes("value").Value
                End If
            End If
        Next

    End Sub

#End Region

End Class

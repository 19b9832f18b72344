Imports System.IO
Imports Xunit

Public Class LoggingTests
    Private Shared Function LastLine(fileName As String) As String
        ' Logs lie in a Logs folder under the test program's folder.
        Return File.ReadAllLines(Path.Combine(BaseDirectory, "Logs", fileName)).Last()
    End Function

    <Fact>
    Public Sub AnEntryIsWrittenToTheLogFileAndATransferToTheTransferLog()
        Utils.InitializeLogger("AtlasConnect", "test")
        Utils.WriteToALog(New LogLocalParams("Pushed a.txt", Nothing, Utils.LogTypes.EventLog, Utils.FileTransferMode.Push, "a.txt", "", "", 10, Utils.Event_Code.Information, Utils.Severity_Level.Low), New LogShuttleParams("user", "S1", "site", "proc", False, ""))
        Dim columns = LastLine("AtlasConnect.log").Split(ControlChars.Tab)
        ' After the first column, the next five hold event code, severity, mode, shuttle and
        ' process name.
        Assert.Equal({"Information", "Low", "Push", "S1", "proc"}, columns.Skip(1).Take(5).ToArray())
        ' The message goes last, wrapped in braces.
        Assert.Equal("{Pushed a.txt}", columns.Last())

        Utils.WriteToCSVLogs("S1", "a.txt", "Push", 10, "done")
        ' The transfer CSV line ends with shuttle, mode, file, status and the size followed by
        ' Bytes.
        Assert.EndsWith(",S1,Push,a.txt,done,10Bytes", LastLine("TransferLog.csv"))
    End Sub

    <Fact>
    Public Sub AnExceptionIsLoggedWithItsTextAndAShuttleCodeOutsideTheWebBranchIsNot()
        Utils.InitializeLogger("AtlasConnect", "test")
        Dim shuttle = New LogShuttleParams("user", "S1")
        Utils.WriteToALog(New LogLocalParams("Pull failed", New IOException("disk gone"), Utils.LogTypes.EventLog, Utils.FileTransferMode.Pull, "", "", "", 0, Utils.Event_Code.Exception, Utils.Severity_Level.Error), shuttle)
        Dim line = LastLine("AtlasConnect.log")
        ' The event code column starts with "Exception".
        Assert.StartsWith("Exception", line.Split(ControlChars.Tab)(1))
        ' Error is logged as the level the log viewer offers.
        Assert.Equal("High", line.Split(ControlChars.Tab)(2))
        ' The exception's type name and its message are written with a space between them.
        Assert.Contains("System.IO.IOException disk gone", line)

        Utils.WriteToALog(New LogLocalParams("Shuttle began", Nothing, Utils.LogTypes.ShuttleLog, Utils.FileTransferMode.Pull, "", "", "", 0, Utils.Event_Code.ShuttleBegin, Utils.Severity_Level.Info), shuttle)
        ' The last line is unchanged, so nothing was written for this ShuttleLog entry.
        Assert.Equal(line, LastLine("AtlasConnect.log"))
    End Sub
End Class

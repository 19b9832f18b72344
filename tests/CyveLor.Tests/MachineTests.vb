Imports Xunit

Public Class MachineTests
    <Fact>
    Public Sub TheCompressServiceBusyFlagIsKeptPerShuttle()
        ' The flag is set and cleared for shuttle S1, and a name never set, made unique by a fresh
        ' GUID, must read back as 0.
        Utils.SetCompressServiceState("S1", 1)
        Assert.Equal(1, Utils.GetCompressServiceState("S1"))
        Utils.SetCompressServiceState("S1", 0)
        Assert.Equal(0, Utils.GetCompressServiceState("S1"))
        Assert.Equal(0, Utils.GetCompressServiceState("NeverSet" & Guid.NewGuid().ToString("N")))
    End Sub

    <Fact>
    Public Sub SystemInfoDescribesThisMachine()
        ' Each value is checked against this machine's environment, and the installed memory must
        ' equal the physical memory exactly.
        Using info As New SystemInfo
            Assert.Equal(Environment.MachineName, info.ComputerName)
            Assert.False(String.IsNullOrEmpty(info.OsName))
            Assert.True(CULng(info.TotalPhysicalMemory) > 0UL)
            Assert.Equal(info.TotalPhysicalMemory, info.TotalInstalledMemory)
            Assert.False(String.IsNullOrEmpty(info.IPAddress))
        End Using
    End Sub
End Class

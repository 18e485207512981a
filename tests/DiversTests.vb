Public Class DiversTests

    <Fact>
    Public Sub DetectionProcessFindsOnlyRunningProcesses()
        Assert.True(DetectionProcess(Process.GetCurrentProcess().ProcessName))
        Assert.False(DetectionProcess("aucun" & Guid.NewGuid().ToString("N")))
    End Sub
End Class

''' <summary>
''' BegProcess succeeds once per process until EndProcess clears it; InitProcesses resets the flags
''' first.
''' </summary>
Public Class ProcTests
    <Fact>
    Public Sub BegProcessRefusesASecondRunUntilEnded()
        InitProcesses()
        Assert.True(BegProcess(ciProcSearchList))
        Assert.False(BegProcess(ciProcSearchList))
        EndProcess(ciProcSearchList)
        Assert.True(BegProcess(ciProcSearchList))
        EndProcess(ciProcSearchList)
    End Sub
End Class

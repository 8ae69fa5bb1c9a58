Imports Xunit

Public Class ExcelGuardTests
    <Fact>
    Public Sub FindsTheExcelStandInOnlyWhileItRuns()
        Assert.False(isExcelRunning())
        Using excel As Process = WebRegisterTests.startStandIn("EXCEL.exe")
            ' The pause gives the started process time to load before isExcelRunning looks for it.
            Threading.Thread.Sleep(1000)
            Assert.True(isExcelRunning())
            ' Closing its input ends the program, and the wait must succeed before the last check.
            excel.StandardInput.Close()
            Assert.True(excel.WaitForExit(10000))
        End Using
        Assert.False(isExcelRunning())
    End Sub
End Class

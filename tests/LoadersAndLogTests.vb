Imports Lorvivex.LicenseManagementSystem.LogSystem

Public Class LoadersAndLogTests

    <Fact>
    Public Sub SimpleFileLoggerAppendsStampedLines()
        Dim path = IO.Path.GetTempFileName()
        Dim logger As New SimpleFileLogger(path)
        logger.LogToFile("primero")
        logger.LogToFile("segundo")
        Dim lines = File.ReadAllLines(path)
        Assert.Equal(2, lines.Length)
        Assert.EndsWith(" - segundo", lines(1))
        Assert.True(Date.TryParse(lines(0).Split({" - "}, StringSplitOptions.None)(0), Nothing))
        File.Delete(path)
    End Sub

    <Fact>
    Public Sub SimpleFileLoggerWithoutPathDoesNothing()
        Dim logger As New SimpleFileLogger("")
        logger.LogToFile("nada")
        Assert.Equal("", logger.Path)
    End Sub

End Class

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

    <Fact>
    Public Sub CMC7FactoryListsPathsTriedWithoutLibrary()
        Dim ex = Assert.ThrowsAny(Of Exception)(Function() New Lorvivex.CMC7Reader.Interfaces.CMC7Factory().GetCMC7Reader("p.bin"))
        Assert.Contains("CMC7Reader.dll---", ex.Message)
        Assert.Contains("Failed Com instanciation", ex.Message)
    End Sub
End Class

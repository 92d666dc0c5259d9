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
        ' The text before the first " - " must parse as a date, so each line is stamped before its
        ' message.
        Assert.True(Date.TryParse(lines(0).Split({" - "}, StringSplitOptions.None)(0), Nothing))
        File.Delete(path)
    End Sub


    ''' <summary>
    ''' Runs the factories in an application domain whose folder holds their interface libraries but
    ''' neither plug-in, as a program shipped without them.
    ''' </summary>
    <Fact>
    Public Sub FactoriesWithoutTheirPlugins()
        Dim folder = NewTempFolder()
        ' The test assembly and both interface libraries are copied into the temp folder; the
        ' plug-in assemblies are not.
        For Each name In {"Security.Tests.dll", "Lorvivex.CMC7Reader.Interfaces.dll", "Lorvivex.BarcodeReader.Interfaces.dll"}
            File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, name), Path.Combine(folder, name))
        Next
        ' ApplicationBase is the temp folder, so assembly probing in the new domain sees only the
        ' copied libraries.
        Dim domain = AppDomain.CreateDomain("sin-plugins", Nothing, New AppDomainSetup With {.ApplicationBase = folder})
        Try
            ' The callback runs inside the new domain. Results come back as strings through
            ' SetData and GetData, which can still be read before the domain is unloaded.
            domain.DoCallBack(AddressOf LoadWithoutPlugins)
            ' When its plug-in is missing, the barcode factory returns Nothing instead of
            ' throwing.
            Assert.Equal("Nothing", domain.GetData("barcode"))
            Dim message = CStr(domain.GetData("cmc7"))
            ' The CMC7 factory throws instead, and its message starts with the expected plug-in
            ' path under the domain's base folder.
            Assert.StartsWith(Path.Combine(folder, "CMC7Reader.dll") & "---Failed Com instanciation --- ", message)
        Finally
            AppDomain.Unload(domain)
        End Try
    End Sub

    ''' <summary>
    ''' Shared, so the delegate given to DoCallBack carries no test instance into the other domain.
    ''' </summary>
    Private Shared Sub LoadWithoutPlugins()
        Dim barcode = New Lorvivex.BarcodeReader.Interfaces.BarcodeReaderFactory().CreateBarcodeReader()
        AppDomain.CurrentDomain.SetData("barcode", If(barcode Is Nothing, "Nothing", barcode.GetType().FullName))
        Try
            Call New Lorvivex.CMC7Reader.Interfaces.CMC7Factory().GetCMC7Reader("p.bin")
        Catch ex As Exception
            AppDomain.CurrentDomain.SetData("cmc7", ex.Message)
        End Try
    End Sub
End Class

Imports System.Text
Imports Lorvivex.LicenseManagementSystem.Misc
Imports Lorvivex.LicenseManagementSystem.Misc.Main
Imports Lorvivex.LicenseManagementSystem.LogSystem.Main

Public Class MiscTests

    ''' <summary>
    ''' These are the places the MAC file may be written. The tests take the first one that exists
    ''' as the file the extractor produced.
    ''' </summary>
    Private Shared ReadOnly MpfPaths As String() = {
        Environment.GetEnvironmentVariable("ALLUSERSPROFILE") + "\Lorvivex\Licenses\mpf.bin",
        Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) + "\Lorvivex\Licenses\mpf.bin",
        Environment.GetEnvironmentVariable("APPDATA") & "\Lorvivex\Licenses\mpf.bin"}

    ''' <summary>
    ''' Rebuilds the TripleDes cipher for the MAC file: the first 24 characters of an MD5 hex string
    ''' become the key bytes, and a fixed 8-byte vector is used. This lets the tests read the file
    ''' and forge it.
    ''' </summary>
    Private Shared Function MpfCipher() As TripleDes
        Dim key = Encoding.UTF8.GetBytes(New HashCalculator().getMD5Hash("<MAC_PERSISTENCE_PASSPHRASE>").Substring(0, 24))
        Return New TripleDes(key, {8, 7, 6, 5, 4, 3, 2, 1})
    End Function

    <Fact>
    Public Sub MachineIdIsStableSha512AndKeepsTheMacFile()
        Dim extractor As ISysInfoExtractor = MiscIoC.Container.Resolve(Of ISysInfoExtractor)()
        Dim id = extractor.IdUniqueComputer()
        ' 128 uppercase hex digits is the length of a SHA-512 digest written as hex.
        Assert.Matches("^[0-9A-F]{128}$", id)
        ' An extractor built directly, not resolved from the container, gives the same id, so the
        ' id does not depend on the instance.
        Assert.Equal(id, New SysInfoExtractor().IdUniqueComputer())

        Dim written = MpfPaths.First(Function(p) File.Exists(p))
        ' The decrypted text is a 128-character hash followed by the MAC, so Substring(128) yields
        ' the MAC that the parameters report.
        Dim plain = Encoding.UTF8.GetString(MpfCipher().Decrypt(File.ReadAllBytes(written)))
        Dim parameters = extractor.CreationParametersForIdUniqueComputer()
        Assert.Equal(plain.Substring(128), parameters("PhysicalMAC"))
        Assert.Equal(Environment.MachineName, parameters("NetBiosName"))
        Assert.Equal(Environment.MachineName, New SysInfoExtractor().GetSysInfo(SysInfoEnum.NetBIOSName))
        Assert.EndsWith("GB", New SysInfoExtractor().GetSysInfo(SysInfoEnum.RAMInfo))
    End Sub

    <Fact>
    Public Sub TamperedMacFileIsRewritten()
        Dim extractor As New SysInfoExtractor()
        extractor.IdUniqueComputer()
        Dim written = MpfPaths.First(Function(p) File.Exists(p))
        Dim hash As New HashCalculator()
        ' The forged text has a hash of the right length, but it is the hash of a different
        ' string, so it does not match the MAC text that follows it.
        Dim forged = hash.CalculateStringHashSHA512("otra") & "forjada"
        File.WriteAllBytes(written, MpfCipher().Encrypt(Encoding.UTF8.GetBytes(forged)))

        Dim parameters = extractor.CreationParametersForIdUniqueComputer()

        ' The extractor rejects the forged file instead of reporting its MAC, and it rewrites the
        ' file so the stored hash matches the stored MAC.
        Assert.NotEqual("forjada", parameters("PhysicalMAC"))
        Dim plain = Encoding.UTF8.GetString(MpfCipher().Decrypt(File.ReadAllBytes(written)))
        Assert.Equal(hash.CalculateStringHashSHA512(plain.Substring(128)), plain.Substring(0, 128))
    End Sub

    <Fact>
    Public Sub HashesMatchKnownValues()
        Dim hash As New HashCalculator()
        Assert.Equal("900150983cd24fb0d6963f7d28e17f72", hash.getMD5Hash("abc"))
        ' Nothing gives an empty string rather than an exception.
        Assert.Equal("", hash.getMD5Hash(Nothing))
        ' For the same input, the stream hash is uppercase and dash-separated, unlike the plain
        ' lowercase hex that getMD5Hash returns.
        Assert.Equal("90-01-50-98-3C-D2-4F-B0-D6-96-3F-7D-28-E1-7F-72", hash.CalculateStreamHashMD5(New MemoryStream(Encoding.UTF8.GetBytes("abc"))))
        Assert.StartsWith("DDAF35A193617ABA", hash.CalculateStringHashSHA512("abc"))
        ' 64 is the SHA-512 digest length in bytes, so the array overload returns raw bytes, not
        ' hex.
        Assert.Equal(64, hash.CalculateArrayHashSHA512({1, 2, 3}).Length)
        Assert.Equal("a9993e364706816aba3e25717850c26c9cd0d89d", SHA1.Demo.CreateStringHash("abc"))
        ' The verification accepts an uppercase hash while CreateStringHash emits lowercase, so
        ' the comparison ignores case.
        Assert.True(SHA1.Demo.VerifyStringAgainstHash("abc", "A9993E364706816ABA3E25717850C26C9CD0D89D"))
    End Sub

    <Fact>
    Public Sub RandomKeysFollowTheirAlphabetAndGroups()
        Dim generator As IRandomKeysGenerator = New RandomKeysGenerator()
        Dim key = generator.Generate()
        ' The default key is 25 characters; the alphabet leaves out I, O, U, V and the digit 0.
        Assert.Matches("^[A-HJ-NP-TW-Z1-9]{25}$", key)
        ' Each of the twelve pairs starting at 0, 2, … 22 holds exactly one digit; the 25th
        ' character is not checked.
        For i = 0 To 22 Step 2
            Assert.Equal(1, key.Substring(i, 2).Count(Function(c) Char.IsDigit(c)))
        Next
        generator.AllowLowerCase = True
        Dim lower = generator.Generate(4, 3)
        ' With lowercase allowed, Generate(4, 3) gives 12 characters. The lowercase range also
        ' leaves out h, l, u and v.
        Assert.Matches("^[a-gi-km-tw-zA-HJ-NP-TW-Z1-9]{12}$", lower)
        ' A zero or negative size throws.
        Assert.Throws(Of Exception)(Function() generator.Generate(0, 3))
        Assert.Throws(Of Exception)(Function() generator.Generate(4, -1))
    End Sub

    <Fact>
    Public Sub GenericInterfaceIsFoundByAnyOfItsForms()
        ' List(Of Integer) implements IEnumerable(Of Integer), not IEnumerable(Of Object). A True
        ' result shows the check matches the generic definition whatever its type arguments.
        Assert.True(GenericUtils.InterfaceImplementsInterface(Of List(Of Integer), IEnumerable(Of Object))())
        ' String implements IEnumerable(Of Char) but not IList(Of Char), so the check is False.
        Assert.False(GenericUtils.InterfaceImplementsInterface(Of String, IList(Of Char))())
    End Sub

    <Fact>
    Public Sub DeprecatedDiskKeyReadsTheFixedDrive()
        Dim unidad = "", tamano = "", serie = ""
        ' The drive letter, size and serial come back through ByRef arguments, and the serial is
        ' written as hex.
        Assert.True(New DeprecatedIDUniqueCalculator().LeerDatosDisco(unidad, tamano, serie))
        Assert.Matches("^[0-9A-F]+$", serie)
        ' Codificar("AB") is the hex of the summed character codes: 65 + 66 = 131, which is "83".
        Assert.Equal(Hex(Asc("A") + Asc("B")), New DeprecatedIDUniqueCalculator().Codificar("AB"))
    End Sub

    <Fact>
    Public Sub ChronometerAndLogs()
        Dim chrono As New Chronometer()
        chrono.StartChrono()
        Threading.Thread.Sleep(20)
        Dim ticks = chrono.StopChrono()
        ' StopChrono returns Stopwatch ticks, so dividing by Frequency gives seconds. 0.015 leaves
        ' a margin under the 20 ms sleep.
        Assert.True(ticks / Stopwatch.Frequency >= 0.015)

        Dim writer As New StringWriter()
        Dim traceListener As New TextWriterTraceListener(writer)
        ' The listener is added only around the two log calls and flushed before it is removed, so
        ' the writer holds their output and nothing more.
        Trace.Listeners.Add(traceListener)
        Log.LogError("fallo de prueba")
        Log.LogInformation("dato de prueba")
        traceListener.Flush()
        Trace.Listeners.Remove(traceListener)
        ' TextWriterTraceListener writes the event type and id 0 before each message.
        Assert.Contains("Error: 0 : fallo de prueba", writer.ToString())
        Assert.Contains("Information: 0 : dato de prueba", writer.ToString())
    End Sub
End Class

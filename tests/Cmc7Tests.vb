Imports System.Drawing
Imports GdPicture9
Imports Lorvivex.CMC7Reader
Imports Lorvivex.CMC7Reader.Interfaces

''' <summary>
''' Tests the CMC7 reader on synthetic lines drawn by Cmc7Drawing, with patterns built from the same
''' drawing code. The pattern file is generated once and shared. Tests that read set
''' EstadoLicencia.PermisoEjecutar themselves, and Dispose clears it again.
''' </summary>
Public Class Cmc7Tests
    Implements IDisposable

    ''' <summary>
    ''' 35 symbols: digits, plus letters that Symbols maps to 10 and above. The expected RawRead
    ''' shows D as [S3], E as [S1], F as [S2] and H as [S5].
    ''' </summary>
    Private Const Linea As String = "D1234567H0049D1234H4212345678F9012E"
    ''' <summary>
    ''' Shared and Lazy: the slow pattern build runs on first use and serves every test of the
    ''' class.
    ''' </summary>
    Private Shared ReadOnly _patterns As New Lazy(Of String)(AddressOf PatternFile)

    Public Sub Dispose() Implements IDisposable.Dispose
        EndWatches()
        EstadoLicencia.PermisoEjecutar = False
    End Sub

    ''' <summary>A whole cheque at 300 dpi: some text and a signature above, the CMC7 line at the bottom.</summary>
    Private Shared Function Cheque() As Bitmap
        ' The image is 2060 by 900 at 300 dpi, with the line drawn from y 810. The text and the
        ' curve above it must not disturb locating the line.
        Dim bmp = Line(Symbols(Linea), 2060, 900, 810)
        Using g = Graphics.FromImage(bmp), font As New Font(FontFamily.GenericSansSerif, 40)
            g.DrawString("Páguese por este cheque", font, Brushes.Black, 100, 200)
            ' The curve ends at y 760, above the line.
            g.DrawBezier(New Pen(Color.Black, 3), 1300, 500, 1500, 650, 1600, 700, 1800, 760)
        End Using
        Return bmp
    End Function

    Private Shared Function Reader() As ICMC7Reader
        ' Each call builds a new reader on the same pattern file.
        Return New CMC7Factory().GetCMC7Reader(_patterns.Value)
    End Function

    Private Shared Sub AssertLine(lectura As ICMC7Read)
        Assert.False(lectura.Error, lectura.ErrorMessage)
        Assert.Equal("[S3]1234567[S5]0049[S3]1234[S5]4212345678[S2]9012[S1]", lectura.RawRead)
        ' The fields are cut from the raw read at the special characters. IdentificationCode is
        ' the account number followed by the 9 after [S2].
        Assert.Equal({"1234567", "0049", "1234", "4212345678", "42123456789"},
                     {lectura.CheckNumber, lectura.Bank, lectura.Office, lectura.AccountNumber, lectura.IdentificationCode})
        Assert.Equal(EnumCheckType.CC, lectura.EnumCheckType)
        Assert.True(lectura.GlobalConfidence > 0.5D)
    End Sub

    <Fact>
    Public Sub FactoryLoadsTheReaderWithItsPatternFile()
        Dim r = Reader()
        Assert.Equal("Lorvivex.CMC7Reader.LectorCMC7", r.GetType().FullName)
        Assert.Equal(_patterns.Value, r.PatternFilePath)
        ' A missing pattern file fails at construction, with FileNotFoundException.
        Dim ex = Assert.ThrowsAny(Of Exception)(Function() New LectorCMC7("/no/existe.bin"))
        Assert.IsType(Of IO.FileNotFoundException)(ex)
    End Sub

    <Fact>
    Public Sub UnlicensedReadsAndLicenceRequestsAreRefused()
        Dim r = Reader()
        ' Without permission the read returns an error instead of throwing.
        Dim lectura = r.ReadCMC7(Cheque())
        Assert.True(lectura.Error)
        Assert.Equal("License not found / No Dispone de Licencia", lectura.ErrorMessage)
        Assert.False(r.CheckLicense())
        WhenShown(Of Lorvivex.LicenseManagementSystem.ZaldaRen.frmUntrustedClientData)(Sub(f) f.CmdCancel.PerformClick())
        Assert.False(r.AskLicense())
        Assert.Equal("El Usuario ha cancelado el proceso de Registro", EstadoLicencia.TextoParaIntegrador)
    End Sub

    <Fact>
    Public Sub ReadsAWholeChequeFromFileBitmapAndImageId()
        EstadoLicencia.PermisoEjecutar = True
        Dim r = Reader()
        AssertLine(r.ReadCMC7(Cheque()))
        Dim path = IO.Path.Combine(NewTempFolder(), "cheque.png")
        ' Png300 adds a 300 dpi resolution to the file, so the path overload sees what a scanner
        ' would write.
        Png300.Save(Cheque(), path)
        AssertLine(r.ReadCMC7(path))
        Dim id = New GdPictureImaging().CreateGdPictureImageFromBitmap(Cheque())
        AssertLine(r.ReadCMC7(id))
        Dim missing = r.ReadCMC7(path & ".no")
        Assert.True(missing.Error)
        Assert.EndsWith("file do not exists", missing.ErrorMessage)
    End Sub

    <Fact>
    Public Sub ReadsAStripAlreadyCutToTheLine()
        EstadoLicencia.PermisoEjecutar = True
        ' A strip 1500 by 90 with the line at y 27 tests reading when the line is already cut out.
        AssertLine(Reader().ReadCMC7FromPartialImage(Line(Symbols(Linea), 1500, 90, 27)))
    End Sub

    <Fact>
    Public Sub SpecialCharacterDisplayIsConfigurable()
        Dim r = Reader()
        ' A digit cannot be given a display text; only special characters can.
        Assert.ThrowsAny(Of Exception)(Sub() r.ConfigureSpecialCharacter(EnumCMC7.Siete, "7"))
        r.ConfigureSpecialCharacter(EnumCMC7.S1, "<")
        Try
            Assert.Equal("<", New CaracterCMC7 With {.Character = EnumCMC7.S1}.Value)
            Assert.Equal("_", New CaracterCMC7().Value)
        Finally
            ' Restored in Finally: the text set through r shows on a CaracterCMC7 made without it,
            ' so the setting outlives the reader.
            r.ConfigureSpecialCharacter(EnumCMC7.S1, "[S1]")
        End Try
    End Sub

    <Fact>
    Public Sub PearsonScoreAndPatternVector()
        Dim pearson As New Lorvivex.CMC7Reader.Lorvivex.Math.Metrics.PearsonCorrelation()
        Assert.Equal(1.0, pearson.GetSimilarityScore({True, False, True, False}, {True, False, True, False}), 6)
        Assert.Equal(-1.0, pearson.GetSimilarityScore({True, False, True, False}, {False, True, False, True}), 6)
        ' A constant vector has no variance, and the score is 0 rather than an error.
        Assert.Equal(0.0, pearson.GetSimilarityScore({True, True, True}, {True, False, True}))
        Using bmp As New Bitmap(33, 39)
            Using g = Graphics.FromImage(bmp)
                g.Clear(Color.White)
            End Using
            bmp.SetPixel(1, 0, Color.Black)
            bmp.SetPixel(0, 2, Color.Black)
            Dim v = New CalculadorDePatronesPearson().CalcularPatron(bmp).GetVector
            ' 1287 is 33 × 39: one entry per pixel.
            Assert.Equal(1287, v.Length)
            ' Row-major with width 33: pixel (1, 0) is index 1, and pixel (0, 2) is 2 × 33 = 66;
            ' black pixels are True.
            Assert.Equal({1, 66}, Enumerable.Range(0, v.Length).Where(Function(i) v(i)).ToArray())
        End Using
    End Sub

    <Fact>
    Public Sub HeuristicReviewFixesUnsureSpecials()
        ' Every character starts with confidence 0.95.
        Dim lectura As New LecturaCMC7(Symbols(Linea).Select(Function(s) CType(New CaracterCMC7 With {.Character = s, .Confidence = 0.95D}, ICMC7Character)).ToList())
        lectura.CMC7Characters(0).Character = EnumCMC7.Ocho
        lectura.CMC7Characters(0).Confidence = 0.5D
        lectura.CMC7Characters(29).Confidence = 0.5D
        lectura.CMC7Characters(3).Confidence = 0.1D
        Dim revisada = New RepasoEuristico().Repasar(lectura)
        ' Position 0 was turned into Ocho at 0.5. The review restores S3 there and sets 0.4.
        ' Position 29 (the F, an S2) rises from 0.5 to 1. The digit at position 3 keeps its 0.1.
        Assert.Equal(EnumCMC7.S3, revisada.CMC7Characters(0).Character)
        Assert.Equal(0.4D, revisada.CMC7Characters(0).Confidence)
        Assert.Equal(1D, revisada.CMC7Characters(29).Confidence)
        Assert.Equal(0.1D, revisada.CMC7Characters(3).Confidence)
        Assert.Throws(Of ArgumentNullException)(Function() New RepasoEuristico().Repasar(Nothing))
    End Sub
End Class

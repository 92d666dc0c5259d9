Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports GdPicture9
Imports Lorvivex.CMC7Reader
Imports Lorvivex.CMC7Reader.Interfaces

''' <summary>
''' Test CMC7 characters: seven vertical bars whose six gaps are two long and four short, a distinct
''' pair of long gaps for each of the 15 symbols (index = EnumCMC7 value), at 300 dpi.
''' </summary>
Public Module Cmc7Drawing
    Public Const Pitch As Integer = 40

    Private Function LongGaps(symbol As Integer) As Integer()
        Dim k = 0
        For i = 0 To 5
            For j = i + 1 To 5
                If k = symbol Then Return {i, j}
                k += 1
            Next
        Next
        Throw New ArgumentException()
    End Function

    ''' <summary>
    ''' Draws one symbol. Samples 0 to 2 have long gaps of 5 to 7 pixels; sample 3, for the lines
    ''' read back, has 7 and a wider first bar, so that it equals no sample of the pattern file.
    ''' </summary>
    Public Sub DrawSymbol(g As Graphics, symbol As Integer, x As Integer, y As Integer, Optional sample As Integer = 3)
        Dim gaps = LongGaps(symbol)
        For b = 0 To 6
            Dim bar = If(b = 0 AndAlso sample = 3, 3, 2)
            g.FillRectangle(Brushes.Black, x, y, bar, 36)
            If b < 6 Then x += bar + If(gaps.Contains(b), 5 + Math.Min(sample, 2), 1)
        Next
    End Sub

    ''' <summary>A 300 dpi white image with the symbols drawn as one line.</summary>
    Public Function Line(symbols As IList(Of Integer), width As Integer, height As Integer, lineTop As Integer, Optional sample As Integer = 3) As Bitmap
        Dim bmp As New Bitmap(width, height)
        bmp.SetResolution(300, 300)
        Using g = Graphics.FromImage(bmp)
            g.Clear(Color.White)
            For i = 0 To symbols.Count - 1
                DrawSymbol(g, symbols(i), 60 + i * Pitch, lineTop, sample)
            Next
        End Using
        Return bmp
    End Function

    ''' <summary>The symbols of a line: EnumCMC7 values, or -1 for none.</summary>
    Public Function Symbols(text As String) As List(Of Integer)
        Return text.Select(Function(c) If(Char.IsDigit(c), CInt(c.ToString()), 10 + "DEFGH".IndexOf(c))).ToList()
    End Function

    ''' <summary>
    ''' Writes a pattern file with the first commit's own builder members, from sample lines of the
    ''' 15 symbols run through the same preprocessing as recognition.
    ''' </summary>
    Public Function PatternFile() As String
        Dim path = IO.Path.Combine(NewTempFolder(), "patrones.bin")
        Dim imaging As New GdPictureImaging()
        Dim samples(14) As List(Of PatronPearson(Of Boolean))
        For s = 0 To 14
            samples(s) = New List(Of PatronPearson(Of Boolean))
        Next
        For sample = 0 To 2
            Dim id = imaging.CreateGdPictureImageFromBitmap(Line(Enumerable.Range(0, 15).ToList(), 700, 60, 12, sample))
            Dim boxes = New DelimitadorDeCaracteres(imaging, id).Delimitar(15)
            Assert.Equal(15, boxes.Count)
            imaging.FxStretchContrast(id)
            Dim clone = imaging.CreateClonedGdPictureImage(id)
            imaging.FxErode(clone)
            imaging.ConvertTo1BppAT(clone, 15)
            For s = 0 To 14
                Dim part = imaging.CreateClonedGdPictureImageArea(clone, boxes(s).Left, boxes(s).Top, boxes(s).Width, boxes(s).Height)
                imaging.Resize(part, 33, 39, InterpolationMode.HighQualityBicubic)
                samples(s).Add(New CalculadorDePatronesPearson().CalcularPatron(imaging.GetBitmapFromGdPictureImage(part)))
                imaging.ReleaseGdPictureImage(part)
            Next
            imaging.ReleaseGdPictureImage(clone)
            imaging.ReleaseGdPictureImage(id)
        Next
        Dim repository = RepositorioPatronesPearson.Instance
        repository.SetDimension(14)
        For s = 0 To 14
            repository.EstablecerElemento(s, samples(s).ToArray())
        Next
        Call New Serializer().Serialize(path, repository)
        ' Unloaded again, so that the reader loads the file it is given.
        repository.SetDimension(-1)
        Return path
    End Function
End Module

''' <summary>
''' Saves a PNG that says 300 dpi, as a scanner writes it (libgdiplus writes no resolution).
''' </summary>
Public Module Png300
    Public Sub Save(bmp As Bitmap, path As String)
        Dim png As Byte()
        Using ms As New MemoryStream()
            bmp.Save(ms, Imaging.ImageFormat.Png)
            png = ms.ToArray()
        End Using
        Dim data = {0, 0, 46, 35, 0, 0, 46, 35, 1}.Select(Function(b) CByte(b)).ToArray()
        Dim physical = PngChunk("pHYs", data)
        ' The signature (8 bytes) and IHDR (25 bytes) come first.
        File.WriteAllBytes(path, png.Take(33).Concat(physical).Concat(png.Skip(33)).ToArray())
    End Sub

    Private Function PngChunk(type As String, data As Byte()) As Byte()
        Dim body = System.Text.Encoding.ASCII.GetBytes(type).Concat(data).ToArray()
        Dim crc = UInteger.MaxValue
        For Each b In body
            crc = crc Xor b
            For k = 0 To 7
                crc = If((crc And 1UI) <> 0, (crc >> 1) Xor &HEDB88320UI, crc >> 1)
            Next
        Next
        crc = Not crc
        Return BigEndian(CUInt(data.Length)).Concat(body).Concat(BigEndian(crc)).ToArray()
    End Function

    Private Function BigEndian(value As UInteger) As Byte()
        Return BitConverter.GetBytes(value).Reverse().ToArray()
    End Function
End Module

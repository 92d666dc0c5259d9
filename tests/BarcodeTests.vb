Imports System.Drawing
Imports System.Windows.Forms
Imports GdPicture9
Imports Lorvivex.BarcodeReader
Imports Lorvivex.BarcodeReader.Interfaces
Imports ZXing

''' <summary>
''' Tests the barcode reader from BarcodeReaderFactory on bitmaps drawn with ZXing's BarcodeWriter,
''' and on PNG files and GdPicture image ids. Permission is set by writing
''' EstadoLicencia.PermisoEjecutar directly. Dispose ends watches and turns permission off, so no
''' test inherits it.
''' </summary>
Public Class BarcodeTests
    Implements IDisposable

    Public Sub Dispose() Implements IDisposable.Dispose
        EndWatches()
        EstadoLicencia.PermisoEjecutar = False
    End Sub

    Private Shared Function Reader() As Lorvivex.BarcodeReader.Interfaces.IBarCodeReader
        Return New BarcodeReaderFactory().CreateBarcodeReader()
    End Function

    Private Shared Function Page(ParamArray codes As Tuple(Of BarcodeFormat, String, Point)()) As Bitmap
        ' 1000 by 700 holds every placement used below; the furthest is at (600, 50) and (50,
        ' 400), and each code is 300 by 150.
        Return Page(New Size(1000, 700), codes)
    End Function

    ''' <summary>A white page with the given codes drawn at the given places.</summary>
    Private Shared Function Page(size As Size, ParamArray codes As Tuple(Of BarcodeFormat, String, Point)()) As Bitmap
        ' Each code image is 300 by 150 with a 10-pixel margin, drawn with its top-left corner at
        ' the given point. For example, a code at (350, 275) covers x 350 to 650 and y 275 to 425.
        Dim bmp As New Bitmap(size.Width, size.Height)
        Using g = Graphics.FromImage(bmp)
            g.Clear(Color.White)
            For Each c In codes
                Dim writer As New BarcodeWriter With {.Format = c.Item1, .Options = New Common.EncodingOptions With {.Width = 300, .Height = 150, .Margin = 10}}
                Using code = writer.Write(c.Item2)
                    g.DrawImage(code, c.Item3)
                End Using
            Next
        End Using
        Return bmp
    End Function

    Private Shared Function Code(format As BarcodeFormat, value As String, Optional x As Integer = 50, Optional y As Integer = 50) As Tuple(Of BarcodeFormat, String, Point)
        ' Places the code at (50, 50) unless x and y are given.
        Return Tuple.Create(format, value, New Point(x, y))
    End Function

    <Fact>
    Public Sub FactoryLoadsTheReaderAndUnlicensedScansAreRefused()
        Dim r = Reader()
        Assert.Equal("Lorvivex.BarcodeReader.BarcodeReader", r.GetType().FullName)
        ' Without permission, scan returns a single result flagged Error instead of throwing.
        Dim result = r.scan(Page(Code(BarcodeFormat.QR_CODE, "hola")), EnumBarcodeType.QRCode)
        Assert.Single(result)
        Assert.True(result(0).Error)
        Assert.Equal("License not found / No Dispone de Licencia", result(0).ErrorMessage)
        Assert.False(r.CheckLicense())
    End Sub

    <Fact>
    Public Sub AskLicenseIsRefusedAndHandledByCode()
        ' The user cancels the client data: CancelledByUser.
        WhenShown(Of Lorvivex.LicenseManagementSystem.ZaldaRen.frmUntrustedClientData)(Sub(f) f.CmdCancel.PerformClick())
        ' The first request stops at the cancelled client data, and the integrator text says so.
        Assert.False(Reader().AskLicense())
        Assert.Equal("El Usuario ha cancelado el proceso de Registro", EstadoLicencia.TextoParaIntegrador)
        ' The data is sent and the server refuses: a code without a handler of its own.
        WhenShown(Of Lorvivex.LicenseManagementSystem.ZaldaRen.frmUntrustedClientData)(
            Sub(f)
                f.TxtCIF.Text = "B1" : f.TxtName.Text = "N" : f.TxtAddress.Text = "A" : f.TxtCity.Text = "C"
                f.TxtPhone.Text = "912345678" : f.TxtMail.Text = "a@b.es" : f.CmdOk.PerformClick()
            End Sub)
        WhenShown(Of Lorvivex.LicenseManagementSystem.ZaldaRen.frmDistributor)(Sub(f) f.CmdOk.PerformClick())
        ' With both dialogs accepted and the request refused, AskLicense returns False and
        ' permission stays off.
        Assert.False(Reader().AskLicense())
        Assert.Equal("Error sin determinar", EstadoLicencia.TextoParaIntegrador)
        Assert.False(EstadoLicencia.PermisoEjecutar)
    End Sub

    <Fact>
    Public Sub ReadsEachSymbology()
        ' Set directly, so the scans run without any licence request.
        EstadoLicencia.PermisoEjecutar = True
        Dim r = Reader()
        Dim found = r.scan(Page(Code(BarcodeFormat.CODE_128, "ABC-123", 350, 275)), EnumBarcodeType.OneD)
        Assert.Equal("ABC-123", Assert.Single(found).Value)
        ' The code spans x 350 to 650 with its bars inside the 10-pixel margins. Corner 0 must lie
        ' on its left half and corner 1 on its right.
        Assert.InRange(found(0).CornersCoordenates(0).X, 350, 450)
        Assert.InRange(found(0).CornersCoordenates(1).X, 550, 650)
        Dim qr = Assert.Single(r.scan(Page(Code(BarcodeFormat.QR_CODE, "https://example.org/qr", 400, 300)), EnumBarcodeType.QRCode))
        Assert.Equal("https://example.org/qr", qr.Value)
        Assert.InRange(qr.CornersCoordenates(0).X, 400, 560)
        ' The QR is drawn from y 300 to 450; corner 2 must lie low in it, between y 380 and 600.
        Assert.InRange(qr.CornersCoordenates(2).Y, 380, 600)
        Dim pdf = Assert.Single(r.scan(Page(Code(BarcodeFormat.PDF_417, "PDF417 de prueba", 350, 275)), EnumBarcodeType.PDF417))
        Assert.Equal("PDF417 de prueba", pdf.Value)
        ' A two-dimensional result carries no 1D subtype.
        Assert.Equal(EnumBarcode1DFormat.None, pdf.Barcode1DSubtype)
    End Sub

    <Fact>
    Public Sub FindsDataMatrixAnywhereOnAnA4Page()
        EstadoLicencia.PermisoEjecutar = True
        ' 2480 by 3508 is an A4 page at 300 dpi. The two codes sit near the top right and the
        ' bottom left, so both far corners must be searched.
        Dim bmp = Page(New Size(2480, 3508), Code(BarcodeFormat.DATA_MATRIX, "ARRIBA", 2000, 200), Code(BarcodeFormat.DATA_MATRIX, "ABAJO", 150, 3100))
        Dim found = Reader().scan(bmp, EnumBarcodeType.DataMatrix)
        ' Results come in page order, the upper code first.
        Assert.Equal({"ARRIBA", "ABAJO"}, found.Select(Function(x) x.Value))
        Assert.InRange(found(0).CornersCoordenates(0).X, 2000, 2300)
    End Sub

    <Fact>
    Public Sub ScansFilesImageIdsRegionsAndCounts()
        EstadoLicencia.PermisoEjecutar = True
        Dim r = Reader()
        ' Two Code 128 codes stacked at y 50 and y 400, and an EAN-13 to the right of the first.
        Dim bmp = Page(Code(BarcodeFormat.CODE_128, "UNO", 50, 50), Code(BarcodeFormat.CODE_128, "DOS", 50, 400), Code(BarcodeFormat.EAN_13, "5901234123457", 600, 50))
        Dim path = IO.Path.Combine(NewTempFolder(), "codigos.png")
        bmp.Save(path, System.Drawing.Imaging.ImageFormat.Png)

        ' The file overload gives the three values in no asserted order, so they are sorted first.
        Assert.Equal({"5901234123457", "DOS", "UNO"}, r.Scan(path, EnumBarcodeType.OneD).Select(Function(x) x.Value).OrderBy(Function(v) v))
        Dim gd As New GdPictureImaging()
        Dim id = gd.CreateGdPictureImageFromBitmap(bmp)
        Assert.Equal(3, r.Scan(id, EnumBarcodeType.OneD).Count)
        ' The four numbers select an area that holds only the lower Code 128 (y 400 to 550). The
        ' returned corner is in page coordinates, not area coordinates.
        Dim region = r.Scan(id, EnumBarcodeType.OneD, 0, 350, 500, 300)
        Assert.Equal("DOS", Assert.Single(region).Value)
        Assert.InRange(region(0).CornersCoordenates(0).Y, 400, 550)
        ' Called after the area scan, so that later scans on this reader cover the whole page.
        r.ResetCoords()

        ' With an expected number of 1, only one of the three codes is returned.
        r.ExpectedNumber = 1
        Assert.Single(r.Scan(id, EnumBarcodeType.OneD))
        r.ExpectedNumber = Integer.MinValue
        r.Disable1DBarcodeSubtype(EnumBarcode1DFormat.Code128)
        ' With subtypes off and no expected number, one code is asked for.
        Assert.Equal("5901234123457", Assert.Single(r.Scan(id, EnumBarcodeType.OneD)).Value)
        ' Both subtypes on the page are now disabled, so nothing is found.
        r.Disable1DBarcodeSubtype(EnumBarcode1DFormat.EAN13)
        Assert.Empty(r.Scan(id, EnumBarcodeType.OneD))
        r.ResetDisable1DBarcodeSubtypes()
        ' Released only after the last scan that uses the id.
        gd.ReleaseGdPictureImage(id)

        ' A missing path gives a single result whose Value is "ERROR", not an exception.
        Dim missing = Assert.Single(r.Scan(path & ".no", EnumBarcodeType.OneD))
        Assert.Equal({"ERROR", "File not found / No existe el archivo"}, {missing.Value, missing.ErrorMessage})
        ' Overwriting the PNG with text keeps the path valid but makes the image unreadable.
        File.WriteAllText(path, "no es una imagen")
        Assert.Equal("Bad Image Format / Formato de imagen incorrecto", Assert.Single(r.Scan(path, EnumBarcodeType.OneD)).ErrorMessage)
    End Sub

    <Fact>
    Public Sub StoredTypeAndRegionDriveTheShortOverloads()
        EstadoLicencia.PermisoEjecutar = True
        Dim r = Reader()
        Dim bmp = Page(Code(BarcodeFormat.QR_CODE, "arriba", 50, 50), Code(BarcodeFormat.QR_CODE, "abajo", 50, 400))
        ' The stored BarcodeType and ScanMode are what the one-argument scan uses.
        r.BarcodeType = EnumBarcodeType.QRCode
        r.ScanMode = EnumScanMode.Quality
        Assert.Equal(2, r.scan(bmp).Count)
        ' Top, Width and Height stored on the reader limit the short overload to the lower QR at y
        ' 400; Left is not set.
        r.Top = 350 : r.Width = 400 : r.Height = 350
        Assert.Equal("abajo", Assert.Single(r.scan(bmp)).Value)
        r.ResetCoords()
    End Sub
End Class

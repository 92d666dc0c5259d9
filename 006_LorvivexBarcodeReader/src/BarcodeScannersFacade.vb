Imports GdPicture9
Imports Lorvivex.BarcodeReader.Interfaces

''' <summary>
''' One entry point over the scanners of BarcodeScannersFactory: CodeBarType selects the scanner and
''' every other member hands on to it. Results are numbered from 1.
''' </summary>
Friend Class BarcodeScannersFacade
    ''' <summary>
    ''' One factory per facade, reused each time CodeBarType changes.
    ''' </summary>
    Private ReadOnly _factory As New BarcodeScannersFactory
    ''' <summary>
    ''' Stays Nothing until CodeBarType is set, and every other member calls through it, so the type
    ''' must be assigned before any scan or query.
    ''' </summary>
    Private _scanner As IBarcodeScanner

    Public WriteOnly Property CodeBarType As EnumBarcodeType
        Set(value As EnumBarcodeType)
            ' Setting a type replaces the scanner that all following calls go to.
            _scanner = _factory.GetBarcodeScanner(value, True)
        End Set
    End Property

    Public Function DoScan(ImageID As Integer, ScanMode As EnumScanMode) As GdPictureStatus
        Return _scanner.DoScan(ImageID, ScanMode)
    End Function

    Public Function DoScan(ImageID As Integer, ScanMode As EnumScanMode, ExpectedItems As Integer) As GdPictureStatus
        Return _scanner.DoScan(ImageID, ScanMode, ExpectedItems)
    End Function

    ''' <summary>
    ''' 1D only: the expected count and the mask of 1D formats to read, with the default scan mode.
    ''' </summary>
    Public Function DoScan(ImageID As Integer, ExpectedItems As Integer, Formats As EnumBarcode1DFormat) As GdPictureStatus
        ' DirectCast succeeds only while the current scanner is a OneDScanner; with any other type
        ' set this overload throws InvalidCastException, and it always scans with
        ' EnumScanMode.Speed.
        Return DirectCast(_scanner, OneDScanner).DoScan(ImageID, EnumScanMode.Speed, ExpectedItems, Formats)
    End Function

    Public Function BarcodeCount() As Integer
        Return _scanner.BarcodeCount()
    End Function

    Public Sub Clear()
        _scanner.Clear()
    End Sub

    Public Function Value(i As Integer) As String
        Return _scanner.Value(i)
    End Function

    ''' <summary>
    ''' The result index is forwarded unchanged here and in the other per-result members; the facade
    ''' does not check it against BarcodeCount.
    ''' </summary>
    Public Function X1(i As Integer) As Integer
        Return _scanner.X1(i)
    End Function
    Public Function Y1(i As Integer) As Integer
        Return _scanner.Y1(i)
    End Function
    Public Function X2(i As Integer) As Integer
        Return _scanner.X2(i)
    End Function
    Public Function Y2(i As Integer) As Integer
        Return _scanner.Y2(i)
    End Function
    Public Function X3(i As Integer) As Integer
        Return _scanner.X3(i)
    End Function
    Public Function Y3(i As Integer) As Integer
        Return _scanner.Y3(i)
    End Function
    Public Function X4(i As Integer) As Integer
        Return _scanner.X4(i)
    End Function
    Public Function Y4(i As Integer) As Integer
        Return _scanner.Y4(i)
    End Function

    Public Function SkewAngle(i As Integer) As Integer
        Return _scanner.SkewAngle(i)
    End Function

    Public Function Rows(i As Integer) As Integer
        Return _scanner.Rows(i)
    End Function

    Public Function Columns(i As Integer) As Integer
        Return _scanner.Columns(i)
    End Function

    Public Function Confidence(i As Integer) As Integer
        Return _scanner.Confidence(i)
    End Function

    Public Function HasCheckSum(i As Integer) As Boolean
        Return _scanner.HasCheckSum(i)
    End Function

    ''' <summary>
    ''' In spite of its name this returns the scanner's BarcodeVersion for result i.
    ''' </summary>
    Public Function ReaderVersion(i As Integer) As Integer
        Return _scanner.BarcodeVersion(i)
    End Function

    Public Function Barcode1DSubtype(i As Integer) As EnumBarcode1DFormat
        Return _scanner.Barcode1dSubtype(i)
    End Function
End Class

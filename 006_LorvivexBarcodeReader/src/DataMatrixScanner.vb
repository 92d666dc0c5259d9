' Adapts the imaging library's Data Matrix reader to the common scanner interface, so callers scan
' and read results the same way for every symbology. DoScan runs the reader on an image held by
' the shared imaging object. BarcodeCount and the index-based getters then read that reader's
' results, and Clear discards them.
Imports GdPicture9
Imports Lorvivex.BarcodeReader.Interfaces

Friend Class DataMatrixScanner
    Implements IBarcodeScanner

    ''' <summary>
    ''' Copied from the shared instance when the scanner is constructed, so every DataMatrixScanner
    ''' uses one imaging object and one stored result list; two instances are not independent.
    ''' </summary>
    Private Property GDPic As GdPictureImaging = GDPictureInstance.GDPicture

    Function BarcodeCount() As Integer Implements IBarcodeScanner.BarcodeCount
        Return GDPic.BarcodeDataMatrixReaderGetBarcodeCount
    End Function

    Sub Clear() Implements IBarcodeScanner.Clear
        GDPic.BarcodeDataMatrixReaderClear()
    End Sub

    Public Function Columns(ByVal BarcodeNumber As Integer) As Integer Implements IBarcodeScanner.Columns
        Return GDPic.BarcodeDataMatrixReaderGetBarcodeColumns(BarcodeNumber)
    End Function

    ''' <summary>
    ''' Always 100 whatever the index, so this value cannot rank Data Matrix reads against each
    ''' other.
    ''' </summary>
    Function Confidence(ByVal BarcodeNumber As Integer) As Integer Implements IBarcodeScanner.Confidence
        Return 100
    End Function

    ''' <summary>
    ''' ImageID names an image already held by the shared imaging object, and the library's status
    ''' is returned unchanged for the caller to check.
    ''' </summary>
    Function DoScan(ImageID As Integer) As GdPictureStatus Implements IBarcodeScanner.DoScan
        Return GDPic.BarcodeDataMatrixReaderDoScan(ImageID)
    End Function

    Function DoScan(ImageID As Integer, ScanMode As EnumScanMode) As GdPictureStatus Implements IBarcodeScanner.DoScan
        Return GDPic.BarcodeDataMatrixReaderDoScan(ImageID, ScanMode)
    End Function

    ''' <summary>
    ''' ExpectedItems is passed straight to the reader with no range check here.
    ''' </summary>
    Function DoScan(ImageID As Integer, ScanMode As EnumScanMode, ByVal ExpectedItems As Integer) As GdPictureStatus Implements IBarcodeScanner.DoScan
        Return GDPic.BarcodeDataMatrixReaderDoScan(ImageID, ScanMode, ExpectedItems)
    End Function

    ''' <summary>
    ''' HasCheckSum, BarcodeVersion, SkewAngle and Barcode1dSubtype ignore the index and return
    ''' False, -1, 0 and None for every Data Matrix barcode.
    ''' </summary>
    Function HasCheckSum(ByVal BarcodeNumber As Integer) As Boolean Implements IBarcodeScanner.HasCheckSum
        Return False
    End Function

    Function BarcodeVersion(ByVal BarcodeNumber As Integer) As Integer Implements IBarcodeScanner.BarcodeVersion
        Return -1
    End Function

    Public Function Rows(ByVal BarcodeNumber As Integer) As Integer Implements IBarcodeScanner.Rows
        Return GDPic.BarcodeDataMatrixReaderGetBarcodeRows(BarcodeNumber)
    End Function

    Function SkewAngle(ByVal BarcodeNumber As Integer) As Integer Implements IBarcodeScanner.SkewAngle
        Return 0
    End Function

    Public Function Value(ByVal BarcodeNumber As Integer) As String Implements IBarcodeScanner.Value
        Return GDPic.BarcodeDataMatrixReaderGetBarcodeValue(BarcodeNumber)
    End Function


    ''' <summary>
    ''' Each X and Y getter forwards BarcodeNumber unchanged to the matching reader call; together
    ''' they give four coordinate pairs per barcode, taken from the last Data Matrix scan.
    ''' </summary>
    Function X1(ByVal BarcodeNumber As Integer) As Integer Implements IBarcodeScanner.X1
        Return GDPic.BarcodeDataMatrixReaderGetBarcodeX1(BarcodeNumber)
    End Function

    Function X2(ByVal BarcodeNumber As Integer) As Integer Implements IBarcodeScanner.X2
        Return GDPic.BarcodeDataMatrixReaderGetBarcodeX2(BarcodeNumber)
    End Function

    Function X3(ByVal BarcodeNumber As Integer) As Integer Implements IBarcodeScanner.X3
        Return GDPic.BarcodeDataMatrixReaderGetBarcodeX3(BarcodeNumber)
    End Function

    Function X4(ByVal BarcodeNumber As Integer) As Integer Implements IBarcodeScanner.X4
        Return GDPic.BarcodeDataMatrixReaderGetBarcodeX4(BarcodeNumber)
    End Function

    Function Y1(ByVal BarcodeNumber As Integer) As Integer Implements IBarcodeScanner.Y1
        Return GDPic.BarcodeDataMatrixReaderGetBarcodeY1(BarcodeNumber)
    End Function

    Function Y2(ByVal BarcodeNumber As Integer) As Integer Implements IBarcodeScanner.Y2
        Return GDPic.BarcodeDataMatrixReaderGetBarcodeY2(BarcodeNumber)
    End Function

    Function Y3(ByVal BarcodeNumber As Integer) As Integer Implements IBarcodeScanner.Y3
        Return GDPic.BarcodeDataMatrixReaderGetBarcodeY3(BarcodeNumber)
    End Function

    Function Y4(ByVal BarcodeNumber As Integer) As Integer Implements IBarcodeScanner.Y4
        Return GDPic.BarcodeDataMatrixReaderGetBarcodeY4(BarcodeNumber)
    End Function

    Function Barcode1dSubtype(BarcodeNumber As Integer) As Interfaces.EnumBarcode1DFormat Implements IBarcodeScanner.Barcode1dSubtype
        Return EnumBarcode1DFormat.None
    End Function
End Class

' Adapts the imaging library's PDF417 reader to the common scanner interface through the shared
' imaging object. After DoScan, BarcodeCount and the index-based getters read that reader's
' results, including row and column counts and a confidence value, and Clear empties them. Skew
' angle, checksum, version and 1D subtype are fixed at 0, False, -1 and None.
Imports GdPicture9
Imports Lorvivex.BarcodeReader.Interfaces

Friend Class PDF417Scanner
    Implements IBarcodeScanner

    ''' <summary>
    ''' Taken from the shared instance when this object is built. Replacing
    ''' GDPictureInstance.GDPicture later does not change scanners that already exist.
    ''' </summary>
    Private Property GDPic As GdPictureImaging = GDPictureInstance.GDPicture

    Function BarcodeCount() As Integer Implements IBarcodeScanner.BarcodeCount
        Return GDPic.BarcodePDF417ReaderGetBarcodeCount
    End Function

    Sub Clear() Implements IBarcodeScanner.Clear
        ' Clearing acts on the shared reader, so it also removes the results that any other
        ' PDF417Scanner would read.
        GDPic.BarcodePDF417ReaderClear()
    End Sub

    Public Function Columns(ByVal BarcodeNumber As Integer) As Integer Implements IBarcodeScanner.Columns
        Return GDPic.BarcodePDF417ReaderGetBarcodeColumns(BarcodeNumber)
    End Function

    Function Confidence(ByVal BarcodeNumber As Integer) As Integer Implements IBarcodeScanner.Confidence
        ' If the library's confidence has a fraction, CInt rounds half to even, so 87.5 becomes 88
        ' and 86.5 becomes 86.
        Return CInt(GDPic.BarcodePDF417ReaderGetBarcodeConfidence(BarcodeNumber))
    End Function

    Function DoScan(ImageID As Integer) As GdPictureStatus Implements IBarcodeScanner.DoScan
        Return GDPic.BarcodePDF417ReaderDoScan(ImageID)
    End Function

    Function DoScan(ImageID As Integer, ScanMode As EnumScanMode) As GdPictureStatus Implements IBarcodeScanner.DoScan
        Return GDPic.BarcodePDF417ReaderDoScan(ImageID, ScanMode)
    End Function

    ''' <summary>
    ''' ExpectedItems is forwarded unchanged, and unlike the 1D scanner no extra reader options are
    ''' passed.
    ''' </summary>
    Function DoScan(ImageID As Integer, ScanMode As EnumScanMode, ByVal ExpectedItems As Integer) As GdPictureStatus Implements IBarcodeScanner.DoScan
        Return GDPic.BarcodePDF417ReaderDoScan(ImageID, ScanMode, ExpectedItems)
    End Function

    ''' <summary>
    ''' Gives the same fixed answer for every index, and the index is not checked.
    ''' </summary>
    Function HasCheckSum(ByVal BarcodeNumber As Integer) As Boolean Implements IBarcodeScanner.HasCheckSum
        Return False
    End Function

    Function BarcodeVersion(ByVal BarcodeNumber As Integer) As Integer Implements IBarcodeScanner.BarcodeVersion
        Return -1
    End Function

    ''' <summary>
    ''' Rows and Columns come from the reader here, while the 1D and QR scanners return -1 for both.
    ''' </summary>
    Public Function Rows(ByVal BarcodeNumber As Integer) As Integer Implements IBarcodeScanner.Rows
        Return GDPic.BarcodePDF417ReaderGetBarcodeRows(BarcodeNumber)
    End Function

    Public Function SkewAngle(ByVal BarcodeNumber As Integer) As Integer Implements IBarcodeScanner.SkewAngle
        Return 0
    End Function

    Public Function Value(ByVal BarcodeNumber As Integer) As String Implements IBarcodeScanner.Value
        Return GDPic.BarcodePDF417ReaderGetBarcodeValue(BarcodeNumber)
    End Function

    ''' <summary>
    ''' Each coordinate getter forwards BarcodeNumber unchanged; the four X/Y pairs for a barcode
    ''' are read from the results of the last PDF417 scan.
    ''' </summary>
    Function X1(ByVal BarcodeNumber As Integer) As Integer Implements IBarcodeScanner.X1
        Return GDPic.BarcodePDF417ReaderGetBarcodeX1(BarcodeNumber)
    End Function

    Function X2(ByVal BarcodeNumber As Integer) As Integer Implements IBarcodeScanner.X2
        Return GDPic.BarcodePDF417ReaderGetBarcodeX2(BarcodeNumber)
    End Function

    Function X3(ByVal BarcodeNumber As Integer) As Integer Implements IBarcodeScanner.X3
        Return GDPic.BarcodePDF417ReaderGetBarcodeX3(BarcodeNumber)
    End Function

    Function X4(ByVal BarcodeNumber As Integer) As Integer Implements IBarcodeScanner.X4
        Return GDPic.BarcodePDF417ReaderGetBarcodeX4(BarcodeNumber)
    End Function

    Function Y1(ByVal BarcodeNumber As Integer) As Integer Implements IBarcodeScanner.Y1
        Return GDPic.BarcodePDF417ReaderGetBarcodeY1(BarcodeNumber)
    End Function

    Function Y2(ByVal BarcodeNumber As Integer) As Integer Implements IBarcodeScanner.Y2
        Return GDPic.BarcodePDF417ReaderGetBarcodeY2(BarcodeNumber)
    End Function

    Function Y3(ByVal BarcodeNumber As Integer) As Integer Implements IBarcodeScanner.Y3
        Return GDPic.BarcodePDF417ReaderGetBarcodeY3(BarcodeNumber)
    End Function

    Function Y4(ByVal BarcodeNumber As Integer) As Integer Implements IBarcodeScanner.Y4
        Return GDPic.BarcodePDF417ReaderGetBarcodeY4(BarcodeNumber)
    End Function

    Function Barcode1dSubtype(BarcodeNumber As Integer) As EnumBarcode1DFormat Implements IBarcodeScanner.Barcode1dSubtype
        Return EnumBarcode1DFormat.None
    End Function
End Class

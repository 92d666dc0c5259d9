' Adapts the imaging library's QR reader to the common scanner interface through the shared
' imaging object. After DoScan, BarcodeCount and the index-based getters read this reader's
' results, including a confidence value and the code version, and Clear empties them. Columns and
' Rows return -1, SkewAngle 0, HasCheckSum False and Barcode1dSubtype None. Unlike the other
' scanners, this class is Public, so code outside the assembly can create it directly.
Imports GdPicture9
Imports Lorvivex.BarcodeReader.Interfaces

Public Class QRScanner
    Implements IBarcodeScanner

    ''' <summary>
    ''' Captured from the shared instance at construction, so all QRScanner objects, cached or not,
    ''' read one result list.
    ''' </summary>
    Private Property GDPic As GdPictureImaging = GDPictureInstance.GDPicture

    Function BarcodeCount() As Integer Implements IBarcodeScanner.BarcodeCount
        Return GDPic.BarcodeQRReaderGetBarcodeCount
    End Function

    Sub Clear() Implements IBarcodeScanner.Clear
        GDPic.BarcodeQRReaderClear()
    End Sub

    Public Function Columns(ByVal BarcodeNumber As Integer) As Integer Implements IBarcodeScanner.Columns
        Return -1
    End Function

    Function Confidence(ByVal BarcodeNumber As Integer) As Integer Implements IBarcodeScanner.Confidence
        ' If the library's confidence has a fraction, CInt rounds half to even, so 92.5 becomes 92
        ' and 93.5 becomes 94.
        Return CInt(GDPic.BarcodeQRReaderGetBarcodeConfidence(BarcodeNumber))
    End Function

    Function DoScan(ImageID As Integer) As GdPictureStatus Implements IBarcodeScanner.DoScan
        Return GDPic.BarcodeQRReaderDoScan(ImageID)
    End Function

    Function DoScan(ImageID As Integer, ScanMode As EnumScanMode) As GdPictureStatus Implements IBarcodeScanner.DoScan
        Return GDPic.BarcodeQRReaderDoScan(ImageID, ScanMode)
    End Function

    ''' <summary>
    ''' ExpectedItems goes straight to the reader, and no check is made on it here.
    ''' </summary>
    Function DoScan(ImageID As Integer, ScanMode As EnumScanMode, ByVal ExpectedItems As Integer) As GdPictureStatus Implements IBarcodeScanner.DoScan
        Return GDPic.BarcodeQRReaderDoScan(ImageID, ScanMode, ExpectedItems)
    End Function
    Function HasCheckSum(ByVal BarcodeNumber As Integer) As Boolean Implements IBarcodeScanner.HasCheckSum
        Return False
    End Function

    ''' <summary>
    ''' This is the only scanner whose BarcodeVersion comes from the reader; the 1D, Data Matrix and
    ''' PDF417 scanners all return -1.
    ''' </summary>
    Function BarcodeVersion(ByVal BarcodeNumber As Integer) As Integer Implements IBarcodeScanner.BarcodeVersion
        Return GDPic.BarcodeQRReaderGetVersion(BarcodeNumber)
    End Function

    Public Function Rows(ByVal BarcodeNumber As Integer) As Integer Implements IBarcodeScanner.Rows
        Return -1
    End Function

    Public Function SkewAngle(ByVal BarcodeNumber As Integer) As Integer Implements IBarcodeScanner.SkewAngle
        Return 0
    End Function

    Public Function Value(ByVal BarcodeNumber As Integer) As String Implements IBarcodeScanner.Value
        ' Value and the coordinate getters pass BarcodeNumber through unchanged, so the index must
        ' be one the reader accepts for the most recent QR scan.
        Return GDPic.BarcodeQRReaderGetBarcodeValue(BarcodeNumber)
    End Function

    Function X1(ByVal BarcodeNumber As Integer) As Integer Implements IBarcodeScanner.X1
        Return GDPic.BarcodeQRReaderGetBarcodeX1(BarcodeNumber)
    End Function

    Function X2(ByVal BarcodeNumber As Integer) As Integer Implements IBarcodeScanner.X2
        Return GDPic.BarcodeQRReaderGetBarcodeX2(BarcodeNumber)
    End Function

    Function X3(ByVal BarcodeNumber As Integer) As Integer Implements IBarcodeScanner.X3
        Return GDPic.BarcodeQRReaderGetBarcodeX3(BarcodeNumber)
    End Function

    Function X4(ByVal BarcodeNumber As Integer) As Integer Implements IBarcodeScanner.X4
        Return GDPic.BarcodeQRReaderGetBarcodeX4(BarcodeNumber)
    End Function

    Function Y1(ByVal BarcodeNumber As Integer) As Integer Implements IBarcodeScanner.Y1
        Return GDPic.BarcodeQRReaderGetBarcodeY1(BarcodeNumber)
    End Function

    Function Y2(ByVal BarcodeNumber As Integer) As Integer Implements IBarcodeScanner.Y2
        Return GDPic.BarcodeQRReaderGetBarcodeY2(BarcodeNumber)
    End Function

    Function Y3(ByVal BarcodeNumber As Integer) As Integer Implements IBarcodeScanner.Y3
        Return GDPic.BarcodeQRReaderGetBarcodeY3(BarcodeNumber)
    End Function

    Function Y4(ByVal BarcodeNumber As Integer) As Integer Implements IBarcodeScanner.Y4
        Return GDPic.BarcodeQRReaderGetBarcodeY4(BarcodeNumber)
    End Function

    Function Barcode1dSubtype(BarcodeNumber As Integer) As EnumBarcode1DFormat Implements IBarcodeScanner.Barcode1dSubtype
        Return EnumBarcode1DFormat.None
    End Function
End Class

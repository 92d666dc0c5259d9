' Adapts the imaging library's 1D reader to the common scanner interface, working through the
' shared imaging object like the other scanners. This reader also reports checksum presence, skew
' angle and the detected 1D type, while Columns, Rows and BarcodeVersion return -1 and Confidence
' returns 100. An extra DoScan overload outside the interface takes an EnumBarcode1DFormat value,
' and it can be reached only through a OneDScanner reference.
Imports GdPicture9
Imports Lorvivex.BarcodeReader.Interfaces
Friend Class OneDScanner
    Implements IBarcodeScanner

    ''' <summary>
    ''' Read once at construction from the shared instance, so all OneDScanner objects share one
    ''' reader and one result list.
    ''' </summary>
    Private Property GDPic As GdPictureImaging = GDPictureInstance.GDPicture

    Function BarcodeCount() As Integer Implements IBarcodeScanner.BarcodeCount
        Return GDPic.Barcode1DReaderGetBarcodeCount
    End Function

    ''' <summary>
    ''' Clears results on the shared object, which affects every OneDScanner, cached or not.
    ''' </summary>
    Sub Clear() Implements IBarcodeScanner.Clear
        GDPic.Barcode1DReaderClear()
    End Sub

    Public Function Columns(ByVal BarcodeNumber As Integer) As Integer Implements IBarcodeScanner.Columns
        Return -1
    End Function

    Function Confidence(ByVal BarcodeNumber As Integer) As Integer Implements IBarcodeScanner.Confidence
        Return 100
    End Function

    Function DoScan(ImageID As Integer) As GdPictureStatus Implements IBarcodeScanner.DoScan
        Return GDPic.Barcode1DReaderDoScan(ImageID)
    End Function

    Function DoScan(ImageID As Integer, ScanMode As EnumScanMode) As GdPictureStatus Implements IBarcodeScanner.DoScan
        Return GDPic.Barcode1DReaderDoScan(ImageID, ScanMode)
    End Function

    ''' <summary>
    ''' This interface overload passes Barcode1DReaderNone and True as the third and fourth
    ''' arguments, ahead of ExpectedItems.
    ''' </summary>
    Function DoScan(ImageID As Integer, ScanMode As EnumScanMode, ByVal ExpectedItems As Integer) As GdPictureStatus Implements IBarcodeScanner.DoScan
        Return GDPic.Barcode1DReaderDoScan(ImageID, ScanMode, Barcode1DReaderType.Barcode1DReaderNone, True, ExpectedItems)
    End Function

    ''' <summary>
    ''' Unlike the interface overload, this passes the caller's DisabledSubtypes in the reader-type
    ''' position and False as the fourth argument. A caller holding only an IBarcodeScanner cannot
    ''' call it.
    ''' </summary>
    Function DoScan(ImageID As Integer, ScanMode As EnumScanMode, ByVal ExpectedItems As Integer, ByVal DisabledSubtypes As Interfaces.EnumBarcode1DFormat) As GdPictureStatus
        Return GDPic.Barcode1DReaderDoScan(ImageID, ScanMode, DisabledSubtypes, False, ExpectedItems)
    End Function

    Function HasCheckSum(ByVal BarcodeNumber As Integer) As Boolean Implements IBarcodeScanner.HasCheckSum
        Return GDPic.Barcode1DReaderBarcodeHasChecksum(BarcodeNumber)
    End Function

    Function BarcodeVersion(ByVal BarcodeNumber As Integer) As Integer Implements IBarcodeScanner.BarcodeVersion
        Return -1
    End Function

    Public Function Rows(ByVal BarcodeNumber As Integer) As Integer Implements IBarcodeScanner.Rows
        Return -1
    End Function

    Public Function SkewAngle(ByVal BarcodeNumber As Integer) As Integer Implements IBarcodeScanner.SkewAngle
        ' CInt rounds the reader's skew angle to the nearest whole number with halves going to
        ' even, so 2.5 gives 2 and 3.5 gives 4.
        Return CInt(GDPic.Barcode1DReaderGetBarcodeSkewAngle(BarcodeNumber))
    End Function

    Public Function Value(ByVal BarcodeNumber As Integer) As String Implements IBarcodeScanner.Value
        Return GDPic.Barcode1DReaderGetBarcodeValue(BarcodeNumber)
    End Function


    Function X1(ByVal BarcodeNumber As Integer) As Integer Implements IBarcodeScanner.X1
        Return GDPic.Barcode1DReaderGetBarcodeX1(BarcodeNumber)
    End Function

    Function X2(ByVal BarcodeNumber As Integer) As Integer Implements IBarcodeScanner.X2
        Return GDPic.Barcode1DReaderGetBarcodeX2(BarcodeNumber)
    End Function

    Function X3(ByVal BarcodeNumber As Integer) As Integer Implements IBarcodeScanner.X3
        Return GDPic.Barcode1DReaderGetBarcodeX3(BarcodeNumber)
    End Function

    Function X4(ByVal BarcodeNumber As Integer) As Integer Implements IBarcodeScanner.X4
        Return GDPic.Barcode1DReaderGetBarcodeX4(BarcodeNumber)
    End Function

    Function Y1(ByVal BarcodeNumber As Integer) As Integer Implements IBarcodeScanner.Y1
        Return GDPic.Barcode1DReaderGetBarcodeY1(BarcodeNumber)
    End Function

    Function Y2(ByVal BarcodeNumber As Integer) As Integer Implements IBarcodeScanner.Y2
        Return GDPic.Barcode1DReaderGetBarcodeY2(BarcodeNumber)
    End Function

    Function Y3(ByVal BarcodeNumber As Integer) As Integer Implements IBarcodeScanner.Y3
        Return GDPic.Barcode1DReaderGetBarcodeY3(BarcodeNumber)
    End Function

    Function Y4(ByVal BarcodeNumber As Integer) As Integer Implements IBarcodeScanner.Y4
        Return GDPic.Barcode1DReaderGetBarcodeY4(BarcodeNumber)
    End Function

    Function Barcode1dSubtype(BarcodeNumber As Integer) As EnumBarcode1DFormat Implements IBarcodeScanner.Barcode1dSubtype
        ' The library's type value is converted to EnumBarcode1DFormat by its underlying number,
        ' so the result depends on the two enums sharing values.
        Return GDPic.Barcode1DReaderGetBarcodeType(BarcodeNumber)
    End Function
End Class

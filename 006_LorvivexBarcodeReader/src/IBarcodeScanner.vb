' Declares a barcode reader contract over GdPicture9 types. A DoScan call takes an image
' identifier, with an optional scan mode and expected item count, and returns a GdPictureStatus.
' Results are then read through getters that take a barcode number.
Imports GdPicture9
Friend Interface IBarcodeScanner
    Function DoScan(ImageID As Integer) As GdPictureStatus
    Function DoScan(ImageID As Integer, ScanMode As EnumScanMode) As GdPictureStatus
    Function DoScan(ImageID As Integer, ScanMode As EnumScanMode, ExpectedItems As Integer) As GdPictureStatus

    Sub Clear()

    ''' <summary>
    ''' Every getter from here on takes the same BarcodeNumber, so all properties of one result are
    ''' read with a single index.
    ''' </summary>
    Function HasCheckSum(BarcodeNumber As Integer) As Boolean
    Function BarcodeCount() As Integer
    Function SkewAngle(BarcodeNumber As Integer) As Integer
    Function Value(BarcodeNumber As Integer) As String
    Function Barcode1dSubtype(BarcodeNumber As Integer) As EnumBarcode1DFormat

    Function X1(BarcodeNumber As Integer) As Integer
    Function X2(BarcodeNumber As Integer) As Integer
    Function X3(BarcodeNumber As Integer) As Integer
    Function X4(BarcodeNumber As Integer) As Integer

    Function Y1(BarcodeNumber As Integer) As Integer
    Function Y2(BarcodeNumber As Integer) As Integer
    Function Y3(BarcodeNumber As Integer) As Integer
    Function Y4(BarcodeNumber As Integer) As Integer

    Function Columns(BarcodeNumber As Integer) As Integer
    Function Rows(BarcodeNumber As Integer) As Integer
    Function Confidence(BarcodeNumber As Integer) As Integer
    Function BarcodeVersion(BarcodeNumber As Integer) As Integer
End Interface

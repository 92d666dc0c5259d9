' Holds the result of reading one barcode: decoded text, corner points, geometry, confidence,
' checksum flag, version and 1D subtype, plus an error flag and message. Each data property has
' the same name as a getter on the scanner classes, several of which return fixed -1, 0, False or
' None for some symbologies.
Imports Lorvivex.BarcodeReader.Interfaces

Public Class BarcodeResponse
    Implements IBarcodeResponse

    Public Property Value As String Implements Interfaces.IBarcodeResponse.Value

    Public Property CornersCoordenates As Drawing.Point() Implements Interfaces.IBarcodeResponse.CornersCoordenates

    Public Property SkewAngle As Integer Implements Interfaces.IBarcodeResponse.SkewAngle

    Public Property Columns As Integer Implements Interfaces.IBarcodeResponse.Columns

    Public Property Rows As Integer Implements Interfaces.IBarcodeResponse.Rows

    Public Property Confidence As Integer Implements Interfaces.IBarcodeResponse.Confidence

    Public Property HasCheckSum As Boolean Implements Interfaces.IBarcodeResponse.HasCheckSum

    Public Property BarcodeVersion As Integer Implements Interfaces.IBarcodeResponse.BarcodeVersion

    Public Property Barcode1DSubtype As Interfaces.EnumBarcode1DFormat Implements Interfaces.IBarcodeResponse.Barcode1DSubtype

    ''' <summary>
    ''' A new response starts as a success with an empty message, so only a failure needs to set
    ''' these two properties.
    ''' </summary>
    Public Property [Error] As Boolean = False Implements IBarcodeResponse.[Error]

    Public Property ErrorMessage As String = String.Empty Implements IBarcodeResponse.ErrorMessage
End Class

Imports System.Drawing

Public Interface IBarcodeResponse

    Property Value As String

    Property CornersCoordenates As Point()

    ''' <summary>
    ''' Return  probable Skew Angle
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Property SkewAngle() As Integer

    ''' <summary>
    ''' Number of rows of the barcode
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Property Rows() As Integer

    ''' <summary>
    ''' Number of columns of the barcode
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Property Columns() As Integer

    ''' <summary>
    ''' Confidence level of recognised string
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Property Confidence() As Integer

    ''' <summary>
    ''' Return is have control sum
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Property HasCheckSum() As Boolean

    Property BarcodeVersion() As Integer

    ''' <summary>
    ''' Holds a single EnumBarcode1DFormat member, and None (0) is the unset value.
    ''' </summary>
    Property Barcode1DSubtype() As EnumBarcode1DFormat

    ''' <summary>
    ''' A response can report a failure instead of a read, so check Error before using Value.
    ''' ErrorMessage goes with it.
    ''' </summary>
    Property [Error]() As Boolean

    Property ErrorMessage() As String

End Interface

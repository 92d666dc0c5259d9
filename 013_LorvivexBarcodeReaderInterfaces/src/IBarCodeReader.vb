Imports System.ComponentModel
Imports System.Drawing
Imports System.Runtime.InteropServices

''' <summary>
''' Motos data used to process an image and return the values inside the different barcodes
''' </summary>
Public Interface IBarCodeReader

    ''' <summary>
    ''' Overloads of scan and scanCOM that have a type argument name the barcode type directly.
    ''' Those without one take no other type input than this property.
    ''' </summary>
    Property BarcodeType() As EnumBarcodeType 'Type of barcoe, to seleact different scanning areas

    ''' <summary>
    ''' Only 0 has a special meaning here, which is to read every barcode found. The contract gives
    ''' negative values no meaning. It also does not say whether a scan stops or fails when the
    ''' count found differs.
    ''' </summary>
    Property ExpectedNumber() As Integer 'Expected number of barcodes to identify. 0 If is not know and want to read all barcodes

    ''' <summary>
    ''' Left, Top, Width and Height hold the same area that the six-argument overloads take as left,
    ''' top, width and height. Those overloads pass the area with each call. The other overloads
    ''' take no area argument, so these properties are their only area input.
    ''' </summary>
    Property Left() As Integer 'Left of the Area of the image to read

    Property Top() As Integer   'Top of the Area of the image to read

    ''' <summary>
    ''' Width and Height are Integer, so zero or negative values can be set. This contract gives
    ''' them no meaning.
    ''' </summary>
    Property Width() As Integer 'Width of the Area of the image to read

    Property Height() As Integer    'Height of the Area of the image to read

    ''' <summary>
    ''' The mode is set only here, because no scan or scanCOM overload takes it as an argument. It
    ''' applies to every later call on this object until it is changed.
    ''' </summary>
    Property ScanMode() As EnumScanMode

    ''' <summary>
    ''' Resets the area held in Left, Top, Width and Height. The values it resets to are left to the
    ''' implementation.
    ''' </summary>
    Sub ResetCoords()

    ''' <summary>
    ''' Takes one EnumBarcode1DFormat. Because the members are single bits, a combined value is also
    ''' a valid argument. This contract does not say whether such a value disables every bit in it.
    ''' Passing None, or the same subtype twice, has no meaning set here.
    ''' </summary>
    Sub Disable1DBarcodeSubtype(OneDSubtype As EnumBarcode1DFormat)

    ''' <summary>
    ''' Returns the subtypes given to Disable1DBarcodeSubtype as an array. Generic types such as
    ''' List(Of T) cannot be exposed to COM. For that case the List-returning scan overloads are
    ''' marked ComVisible(False), and scanCOM offers the same calls returning arrays.
    ''' </summary>
    Function Get1DDisabledSubtypes() As EnumBarcode1DFormat()

    ''' <summary>
    ''' Undoes every earlier Disable1DBarcodeSubtype call on this object.
    ''' </summary>
    Sub ResetDisable1DBarcodeSubtypes()

    ''' <summary>
    ''' Scan a Bitmap passed by arguments, and return the values of the recognised barcodes
    ''' </summary>
    ''' <param name="bmp">Bitmap to scan the barcodes</param>
    ''' <returns>List with all the values readed</returns>
    ''' <remarks></remarks>
    <ComVisible(False)>
    Function scan(ByVal bmp As Bitmap) As List(Of IBarcodeResponse)

    ''' <summary>
    ''' Scan the image for the first barcodes
    ''' </summary>
    ''' <param name="imgPointer"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <ComVisible(False)>
    Function scan(imgPointer As Integer) As List(Of IBarcodeResponse)

    ''' <summary>
    ''' Scan the Path of a file passed by arguments, and return the values of the recognised barcodes
    ''' </summary>
    ''' <param name="Path">Path of the file to scan the barcodes</param>
    ''' <returns>List with all the values readed</returns>
    ''' <remarks></remarks>
    <ComVisible(False)>
    Function scan(Path As String) As List(Of IBarcodeResponse)

    ''' <summary>
    ''' Scan a Bitmap passed by arguments, and return the values of the recognised barcodes
    ''' </summary>
    ''' <param name="bmp">Bitmap to scan the barcodes</param>
    ''' <returns>List with all the values readed</returns>
    ''' <remarks></remarks>
    <ComVisible(False)>
    Function scan(ByVal bmp As Bitmap, type As EnumBarcodeType) As List(Of IBarcodeResponse)

    ''' <summary>
    ''' Scan the image for the first barcodes
    ''' </summary>
    ''' <param name="ImagePointer"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <ComVisible(False)>
    Function scan(ImagePointer As Integer, type As EnumBarcodeType) As List(Of IBarcodeResponse)

    ''' <summary>
    ''' Scan the Path of a file passed by arguments, and return the values of the recognised barcodes
    ''' </summary>
    ''' <param name="Path">Path of the file to scan the barcodes</param>
    ''' <returns>List with all the values readed</returns>
    ''' <remarks></remarks>
    <ComVisible(False)>
    Function scan(Path As String, type As EnumBarcodeType) As List(Of IBarcodeResponse)

    ''' <summary>
    ''' Scan a Bitmap passed by arguments, and return the values of the recognised barcodes
    ''' </summary>
    ''' <param name="bmp">Bitmap to scan the barcodes</param>
    ''' <returns>List with all the values readed</returns>
    ''' <remarks></remarks>
    <ComVisible(False)>
    Function scan(ByVal bmp As Bitmap, type As EnumBarcodeType, left As Integer, top As Integer, width As Integer, height As Integer) As List(Of IBarcodeResponse)

    ''' <summary>
    ''' Scan the Path of a file passed by arguments, and return the values of the recognised barcodes
    ''' </summary>
    ''' <param name="Path">Path of the file to scan the barcodes</param>
    ''' <param name="left">Left coord to limit the search</param>
    ''' <param name="top">Top coord to limit the search</param>
    ''' <param name="width">Width of the search area</param>
    ''' <param name="height">Height of the search area</param>
    ''' <returns>List with all the values readed</returns>
    ''' <remarks></remarks>
    <ComVisible(False)>
    Function scan(Path As String, type As EnumBarcodeType, left As Integer, top As Integer, width As Integer, height As Integer) As List(Of IBarcodeResponse)

    ''' <summary>
    ''' Scan the image passed by arguments, and return the values of the recognised barcodes
    ''' </summary>
    ''' <param name="ImagePointer">Pointer of the image to scan the barcodes</param>
    ''' <param name="left">Left coord to limit the search</param>
    ''' <param name="top">Top coord to limit the search</param>
    ''' <param name="width">Width of the search area</param>
    ''' <param name="height">Height of the search area</param>
    ''' <returns>List with all the values readed</returns>
    ''' <remarks></remarks>
    <ComVisible(False)>
    Function scan(ImagePointer As Integer, type As EnumBarcodeType, left As Integer, top As Integer, width As Integer, height As Integer) As List(Of IBarcodeResponse)

#Region "Methods to work on COM interfaces"

    ''' <summary>
    ''' Scan a Bitmap passed by arguments, and return the values of the recognised barcodes
    ''' </summary>
    ''' <param name="bmp">Bitmap to scan the barcodes</param>
    ''' <returns>List with all the values readed</returns>
    ''' <remarks></remarks>
    <EditorBrowsable(EditorBrowsableState.Never)>
    <Obsolete("To used only in COM integrations")>
    Function scanCOM(ByVal bmp As Bitmap) As IBarcodeResponse()

    ''' <summary>
    ''' Scan the image for the first barcodes
    ''' </summary>
    ''' <param name="imgPointer"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <EditorBrowsable(EditorBrowsableState.Never)>
    <Obsolete("To used only in COM integrations")>
    Function scanCOM(imgPointer As Integer) As IBarcodeResponse()

    ''' <summary>
    ''' Scan the Path of a file passed by arguments, and return the values of the recognised barcodes
    ''' </summary>
    ''' <param name="Path">Path of the file to scan the barcodes</param>
    ''' <returns>List with all the values readed</returns>
    ''' <remarks></remarks>
    <EditorBrowsable(EditorBrowsableState.Never)>
    <Obsolete("To used only in COM integrations")>
    Function scanCOM(Path As String) As IBarcodeResponse()

    ''' <summary>
    ''' Scan a Bitmap passed by arguments, and return the values of the recognised barcodes
    ''' </summary>
    ''' <param name="bmp">Bitmap to scan the barcodes</param>
    ''' <returns>List with all the values readed</returns>
    ''' <remarks></remarks>
    <EditorBrowsable(EditorBrowsableState.Never)>
    <Obsolete("To used only in COM integrations")>
    Function scanCOM(ByVal bmp As Bitmap, type As EnumBarcodeType) As IBarcodeResponse()

    ''' <summary>
    ''' Scan the image for the first barcodes
    ''' </summary>
    ''' <param name="ImagePointer"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <EditorBrowsable(EditorBrowsableState.Never)>
    <Obsolete("To used only in COM integrations")>
    Function scanCOM(ImagePointer As Integer, type As EnumBarcodeType) As IBarcodeResponse()

    ''' <summary>
    ''' Scan the Path of a file passed by arguments, and return the values of the recognised barcodes
    ''' </summary>
    ''' <param name="Path">Path of the file to scan the barcodes</param>
    ''' <returns>List with all the values readed</returns>
    ''' <remarks></remarks>
    <EditorBrowsable(EditorBrowsableState.Never)>
    <Obsolete("To used only in COM integrations")>
    Function scanCOM(Path As String, type As EnumBarcodeType) As IBarcodeResponse()

    ''' <summary>
    ''' Scan a Bitmap passed by arguments, and return the values of the recognised barcodes
    ''' </summary>
    ''' <param name="bmp">Bitmap to scan the barcodes</param>
    ''' <returns>List with all the values readed</returns>
    ''' <remarks></remarks>
    <EditorBrowsable(EditorBrowsableState.Never)>
    <Obsolete("To used only in COM integrations")>
    Function scanCOM(ByVal bmp As Bitmap, type As EnumBarcodeType, left As Integer, top As Integer, width As Integer, height As Integer) As IBarcodeResponse()

    ''' <summary>
    ''' Scan the image passed by arguments, and return the values of the recognised barcodes
    ''' </summary>
    ''' <param name="ImagePointer">Pointer of the image to scan the barcodes</param>
    ''' <param name="left">Left coord to limit the search</param>
    ''' <param name="top">Top coord to limit the search</param>
    ''' <param name="width">Width of the search area</param>
    ''' <param name="height">Height of the search area</param>
    ''' <returns>List with all the values readed</returns>
    ''' <remarks></remarks>
    <EditorBrowsable(EditorBrowsableState.Never)>
    <Obsolete("To used only in COM integrations")>
    Function scanCOM(ImagePointer As Integer, type As EnumBarcodeType, left As Integer, top As Integer, width As Integer, height As Integer) As IBarcodeResponse()

    ''' <summary>
    ''' Scan the Path of a file passed by arguments, and return the values of the recognised barcodes
    ''' </summary>
    ''' <param name="Path">Path of the file to scan the barcodes</param>
    ''' <param name="left">Left coord to limit the search</param>
    ''' <param name="top">Top coord to limit the search</param>
    ''' <param name="width">Width of the search area</param>
    ''' <param name="height">Height of the search area</param>
    ''' <returns>List with all the values readed</returns>
    ''' <remarks></remarks>
    <EditorBrowsable(EditorBrowsableState.Never)>
    <Obsolete("To used only in COM integrations")>
    Function scanCOM(Path As String, type As EnumBarcodeType, left As Integer, top As Integer, width As Integer, height As Integer) As IBarcodeResponse()
#End Region

    ''' <summary>
    ''' Takes no arguments, so license data comes from the implementation, not from the caller. The
    ''' contract does not say whether scan checks it first.
    ''' </summary>
    Function CheckLicense() As Boolean
    ''' <summary>
    ''' Whether AskLicense depends on CheckLicense having been called first is not set by this
    ''' contract.
    ''' </summary>
    Function AskLicense() As Boolean
End Interface

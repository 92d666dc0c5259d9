' Scans a bitmap, an existing GdPicture image handle or an image file for barcodes through a
' shared GdPicture instance and a per-reader scanner facade, returning one BarcodeResponse per
' barcode found. Each full scan checks the license, loads the image into a handle when given a
' bitmap or path, sets the facade's barcode type, runs RealizarScan, copies the facade's results
' with ExtractData, then clears the facade and releases any handle it created itself. Overloads
' without a type or region fall back to the BarcodeType and Left/Top/Width/Height properties.
' Overloads with a region set the ROI on the shared GdPicture instance before delegating. Failures
' come back as a single response with Error set and Value "ERROR" rather than as exceptions. The
' ScanCOM overloads return the same lists as arrays.
Imports System.Drawing
Imports Lorvivex.BarcodeReader.Interfaces
Imports GdPicture9
Partial Public Class BarcodeReader
    Implements IBarCodeReader
    ''' <summary>
    ''' Holds scan state between DoScan and ExtractData, so each scan must clear it after
    ''' extraction; one facade is shared by every call on this reader.
    ''' </summary>
    Dim facade As New BarcodeScannersFacade()
    Public Property BarcodeType As EnumBarcodeType Implements IBarCodeReader.BarcodeType
    Public Property Height As Integer = 0 Implements IBarCodeReader.Height
    Public Property Left As Integer = 0 Implements IBarCodeReader.Left
    Public Property Top As Integer = 0 Implements IBarCodeReader.Top
    Public Property Width As Integer = 0 Implements IBarCodeReader.Width
    ''' <summary>
    ''' Integer.MinValue means no expected count; RealizarScan only passes ExpectedNumber to the
    ''' facade when it differs from this value.
    ''' </summary>
    Public Property ExpectedNumber As Integer = Integer.MinValue Implements IBarCodeReader.ExpectedNumber
    Public Property ScanMode As EnumScanMode = EnumScanMode.Speed Implements IBarCodeReader.ScanMode
    ''' <summary>
    ''' Only read by RealizarScan when the requested type is oneD; for other types the list has no
    ''' effect.
    ''' </summary>
    Private Property Disabled1DBarcodeSubtype As New List(Of EnumBarcode1DFormat)
    <System.Runtime.InteropServices.ComVisible(False)>
    Public Function scan(ByVal bmp As Bitmap, ByVal type As EnumBarcodeType) As List(Of IBarcodeResponse) Implements IBarCodeReader.scan
        Dim result As New List(Of IBarcodeResponse)
        ' Checked on every call before any image work, so an unlicensed caller gets a single error
        ' response and no handle is created.
        If Not CheckLicense() Then
            Dim r As New BarcodeResponse
            r.Error = True
            r.ErrorMessage = "License not found / No Dispone de Licencia"
            r.Value = "ERROR"
            result.Add(r)
            Return result
        End If
        ' Must be set before RealizarScan, since the facade reads the type when it scans.
        facade.CodeBarType = type
        Dim ImgPointer As Integer = GDPictureInstance.GDPicture.CreateGdPictureImageFromBitmap(bmp)

        ' The handle is only valid when the library status is OK, so it is checked before
        ' scanning; on failure nothing is scanned.
        If GDPictureInstance.GDPicture.GetStat() <> GdPictureStatus.OK Then
            Dim r As New BarcodeResponse
            r.Error = True
            r.ErrorMessage = "Error en conversión del BMP"
            r.Value = "ERROR"
            result.Add(r)
            Return result
        End If
        ' Order matters: ExtractData reads the results RealizarScan left in the facade, and Clear
        ' must come after both.
        RealizarScan(type, ImgPointer)
        ExtractData(result)


        facade.Clear()
        ' This overload created the handle from the bitmap, so it releases it once the results
        ' have been copied.
        GDPictureInstance.GDPicture.ReleaseGdPictureImage(ImgPointer)
        Return result
    End Function

    <System.Runtime.InteropServices.ComVisible(False)>
    Public Function Scan(ByVal imgPointer As Integer, ByVal type As EnumBarcodeType) As List(Of IBarcodeResponse) Implements IBarCodeReader.scan
        Dim result As New List(Of IBarcodeResponse)
        If Not CheckLicense() Then
            Dim r As New BarcodeResponse
            r.Error = True
            r.ErrorMessage = "License not found / No Dispone de Licencia"
            r.Value = "ERROR"
            result.Add(r)
            Return result
        End If
        facade.CodeBarType = type
        ' The handle belongs to the caller, so unlike the bitmap and path overloads this one does
        ' not release it.
        RealizarScan(type, imgPointer)
        ExtractData(result)
        facade.Clear()
        Return result
    End Function

    <System.Runtime.InteropServices.ComVisible(False)>
    Public Function Scan(ByVal Path As String, ByVal type As EnumBarcodeType) As List(Of IBarcodeResponse) Implements IBarCodeReader.scan
        Dim result As New List(Of IBarcodeResponse)
        If Not CheckLicense() Then
            Dim r As New BarcodeResponse
            r.Error = True
            r.ErrorMessage = "License not found / No Dispone de Licencia"
            r.Value = "ERROR"
            result.Add(r)
            Return result
        End If
        ' Checked before loading so a missing file gets its own message instead of the bad image
        ' format one.
        If Not IO.File.Exists(Path) Then
            Dim r As New BarcodeResponse
            r.Error = True
            r.ErrorMessage = "File not found / No existe el archivo"
            r.Value = "ERROR"
            result.Add(r)
            Return result
        End If
        facade.CodeBarType = type
        ' The handle is owned by this method and released after extraction.
        Dim ImgPointer As Integer = GDPictureInstance.GDPicture.CreateGdPictureImageFromFile(Path)

        If GDPictureInstance.GDPicture.GetStat() <> GdPictureStatus.OK Then
            Dim r As New BarcodeResponse
            r.Error = True
            r.ErrorMessage = "Bad Image Format / Formato de imagen incorrecto"
            r.Value = "ERROR"
            result.Add(r)
            Return result
        End If
        RealizarScan(type, ImgPointer)
        ExtractData(result)


        facade.Clear()
        GDPictureInstance.GDPicture.ReleaseGdPictureImage(ImgPointer)
        Return result
    End Function

    <System.Runtime.InteropServices.ComVisible(False)>
    Public Function scan(ByVal bmp As Bitmap) As List(Of IBarcodeResponse) Implements IBarCodeReader.scan
        ' With all four coordinates zero the whole image is scanned; any non-zero coordinate sends
        ' the stored region to the region overload.
        If Isdefaultcoords() Then
            Return scan(bmp, BarcodeType)
        Else
            Return scan(bmp, BarcodeType, Left, Top, Width, Height)
        End If
    End Function

    <System.Runtime.InteropServices.ComVisible(False)>
    Public Function Scan(ByVal imgPointer As Integer) As List(Of IBarcodeResponse) Implements IBarCodeReader.scan
        If Isdefaultcoords() Then
            Return Scan(imgPointer, BarcodeType)
        Else
            Return Scan(imgPointer, BarcodeType, Left, Top, Width, Height)
        End If
    End Function

    <System.Runtime.InteropServices.ComVisible(False)>
    Public Function Scan(ByVal Path As String) As List(Of IBarcodeResponse) Implements IBarCodeReader.scan
        If Isdefaultcoords() Then
            Return Scan(Path, BarcodeType)
        Else
            Return Scan(Path, BarcodeType, Left, Top, Width, Height)
        End If
    End Function

    <System.Runtime.InteropServices.ComVisible(False)>
    Public Function scan(ByVal bmp As Bitmap, ByVal type As EnumBarcodeType, left As Integer, top As Integer, width As Integer, height As Integer) As List(Of IBarcodeResponse) Implements IBarCodeReader.scan
        ' The ROI is set on the shared GdPicture instance and these methods never reset it;
        ' ResetCoords is the only place here that calls ResetROI.
        GDPictureInstance.GDPicture.SetROI(left, top, width, height)
        Return scan(bmp, type)
    End Function

    <System.Runtime.InteropServices.ComVisible(False)>
    Public Function Scan(ByVal ImagePointer As Integer, ByVal type As EnumBarcodeType, left As Integer, top As Integer, width As Integer, height As Integer) As List(Of IBarcodeResponse) Implements IBarCodeReader.scan
        GDPictureInstance.GDPicture.SetROI(left, top, width, height)
        Return Scan(ImagePointer, type)
    End Function

    <System.Runtime.InteropServices.ComVisible(False)>
    Public Function Scan(ByVal Path As String, ByVal type As EnumBarcodeType, left As Integer, top As Integer, width As Integer, height As Integer) As List(Of IBarcodeResponse) Implements IBarCodeReader.scan
        GDPictureInstance.GDPicture.SetROI(left, top, width, height)
        Return Scan(Path, type)
    End Function

    ''' <summary>
    ''' Zeroing all four coordinates makes Isdefaultcoords true again, and ResetROI clears the
    ''' region left on the shared instance by earlier region scans.
    ''' </summary>
    Public Sub ResetCoords() Implements IBarCodeReader.ResetCoords
        Me.Left = 0
        Me.Top = 0
        Me.Width = 0
        Me.Height = 0
        GDPictureInstance.GDPicture.ResetROI()
    End Sub

    Public Sub ResetDisable1DBarcodeSubtypes() Implements IBarCodeReader.ResetDisable1DBarcodeSubtypes
        Disabled1DBarcodeSubtype.Clear()
    End Sub
    Public Sub Disable1DBarcodeSubtype(OneDSubtype As EnumBarcode1DFormat) Implements IBarCodeReader.Disable1DBarcodeSubtype
        ' Keeps the list free of duplicates so each subtype is listed once.
        If Not Disabled1DBarcodeSubtype.Contains(OneDSubtype) Then
            Disabled1DBarcodeSubtype.Add(OneDSubtype)
        End If
    End Sub

    Public Function Get1DDisabledSubtypes() As EnumBarcode1DFormat() Implements IBarCodeReader.Get1DDisabledSubtypes
        ' Returns a copy, so callers cannot change the disabled list through the array.
        Return Disabled1DBarcodeSubtype.ToArray
    End Function

    ''' <summary>
    ''' CheckLicencia is called with False here and with True in AskLicense; the scan methods only
    ''' use this one.
    ''' </summary>
    Public Function CheckLicense() As Boolean Implements IBarCodeReader.CheckLicense
        Dim lm As New LicenseManager
        Return lm.CheckLicencia(False)
    End Function
    Public Function AskLicense() As Boolean Implements IBarCodeReader.AskLicense
        Dim lm As New LicenseManager
        Return lm.CheckLicencia(True)
    End Function
#Region "Funciones Obsoletas"
    <System.Obsolete("To used only in COM integrations")>
    <ComponentModel.EditorBrowsable(ComponentModel.EditorBrowsableState.Never)>
    Public Function scanCOM(ByVal bmp As Bitmap, ByVal type As EnumBarcodeType) As IBarcodeResponse() Implements IBarCodeReader.scanCOM
        ' Arrays instead of generic lists are returned for COM callers; the scan itself is the
        ' same as the list overload.
        Return scan(bmp, type).ToArray
    End Function
    <System.Obsolete("To used only in COM integrations")>
    <ComponentModel.EditorBrowsable(ComponentModel.EditorBrowsableState.Never)>
    Public Function ScanCOM(ByVal IdGDPicture As Integer, ByVal type As EnumBarcodeType) As IBarcodeResponse() Implements IBarCodeReader.scanCOM
        Return Scan(IdGDPicture, type).ToArray
    End Function

    <System.Obsolete("To used only in COM integrations")>
    <ComponentModel.EditorBrowsable(ComponentModel.EditorBrowsableState.Never)>
    Public Function ScanCOM(ByVal Path As String, ByVal type As EnumBarcodeType) As IBarcodeResponse() Implements IBarCodeReader.scanCOM
        Return Scan(Path, type).ToArray
    End Function
    <System.Obsolete("To used only in COM integrations")>
    <ComponentModel.EditorBrowsable(ComponentModel.EditorBrowsableState.Never)>
    Public Function scanCOM(ByVal bmp As Bitmap, ByVal type As EnumBarcodeType, ByVal left As Integer, ByVal top As Integer,
                            ByVal width As Integer, ByVal height As Integer) As IBarcodeResponse() Implements IBarCodeReader.scanCOM
        Return scan(bmp, type, left, top, width, height).ToArray
    End Function

    <System.Obsolete("To used only in COM integrations")>
    <ComponentModel.EditorBrowsable(ComponentModel.EditorBrowsableState.Never)>
    Public Function ScanCOM(ByVal ImagePointer As Integer, ByVal type As EnumBarcodeType, ByVal left As Integer,
                            ByVal top As Integer, ByVal width As Integer, ByVal height As Integer) As IBarcodeResponse() Implements IBarCodeReader.scanCOM
        Return Scan(ImagePointer, type, left, top, width, height).ToArray
    End Function

    <System.Obsolete("To used only in COM integrations")>
    <ComponentModel.EditorBrowsable(ComponentModel.EditorBrowsableState.Never)>
    Public Function ScanCOM(ByVal Path As String, ByVal type As EnumBarcodeType, ByVal left As Integer,
                            ByVal top As Integer, ByVal width As Integer, ByVal height As Integer) As IBarcodeResponse() Implements IBarCodeReader.scanCOM
        Return Scan(Path, type, left, top, width, height).ToArray
    End Function
    <System.Obsolete("To used only in COM integrations")>
    Public Function scanCOM(ByVal bmp As Bitmap) As IBarcodeResponse() Implements IBarCodeReader.scanCOM
        Return scan(bmp).ToArray
    End Function
    <System.Obsolete("To used only in COM integrations")>
    Public Function ScanCOM(ByVal imgPointer As Integer) As IBarcodeResponse() Implements IBarCodeReader.scanCOM
        Return Scan(imgPointer).ToArray
    End Function
    <System.Obsolete("To used only in COM integrations")>
    Public Function ScanCOM(ByVal Path As String) As IBarcodeResponse() Implements IBarCodeReader.scanCOM
        Return Scan(Path).ToArray
    End Function
#End Region

#Region "Auxiliares"

    Private Sub ExtractData(ByVal result As List(Of IBarcodeResponse))
        ' Facade results are indexed from 1 to BarcodeCount, so the loop starts at 1; a count of
        ' zero or less adds nothing to the result.
        Dim c As Integer = facade.BarcodeCount
        If c > 0 Then
            For i As Integer = 1 To c
                Dim en As New BarcodeResponse With {.Value = facade.Value(i)}
                ' SetCoords fills the position fields of the response from result i; the remaining
                ' properties are copied one by one from the same index.
                SetCoords(i, en)
                en.SkewAngle = facade.SkewAngle(i)
                en.Rows = facade.Rows(i)
                en.Columns = facade.Columns(i)
                en.Confidence = facade.Confidence(i)
                en.HasCheckSum = facade.HasCheckSum(i)
                en.BarcodeVersion = facade.ReaderVersion(i)
                en.Barcode1DSubtype = facade.Barcode1DSubtype(i)
                result.Add(en)
            Next
        End If
    End Sub
    Private Sub RealizarScan(ByVal type As EnumBarcodeType, ByVal imgpointer As Integer)
        ' Four cases: with an expected number and no 1D filter, DoScan gets ScanMode and the
        ' count; with an expected number and a 1D filter, it gets the count and the composed
        ' format but not ScanMode; with no expected number and a 1D filter, it gets 1 in the count
        ' position plus the format; otherwise it gets only ScanMode. For example, ExpectedNumber
        ' 3, type oneD and one disabled subtype gives DoScan(imgpointer, 3, format).
        If ExpectedNumber <> Integer.MinValue Then 'Hay un numero esperado
            'Si hay un numero espereado, el scanmode es automático

            If type <> EnumBarcodeType.oneD OrElse Disabled1DBarcodeSubtype.Count = 0 Then 'Si es unidimensional hay que pasar el EnumBarcode1DFormat
                ' This branch also covers oneD scans when no subtype is disabled, so the format
                ' mask is only built when it would exclude something.
                facade.DoScan(imgpointer, ScanMode, ExpectedNumber)
            Else
                facade.DoScan(imgpointer, ExpectedNumber, ComposeEnumFormat1D())
            End If
        Else

            If type = EnumBarcodeType.oneD AndAlso Disabled1DBarcodeSubtype.Count > 0 Then 'Si es unidimensional hay que pasar el EnumBarcode1DFormat
                ' The literal 1 takes the place where the expected-number branch passes
                ' ExpectedNumber.
                facade.DoScan(imgpointer, 1, ComposeEnumFormat1D())
            Else
                facade.DoScan(imgpointer, ScanMode)
            End If
        End If

    End Sub

    Private Function Isdefaultcoords() As Boolean
        ' The chained equalities hold only when all four values are zero: Left=Top, Width=Height
        ' and Left=Width make them equal, and Height=0 fixes that shared value. For example,
        ' Width=0 and Height=5 fails Width=Height, so the stored region is used.
        Return Left = Top AndAlso Width = Height AndAlso Left = Width AndAlso Height = 0
    End Function

    ''' <summary>
    ''' Builds a flag mask by ORing together every EnumBarcode1DFormat value that is not in the
    ''' disabled list, starting from the zero default. For example, with values 1, 2 and 4 and 2
    ''' disabled, the result is 1 Or 4 = 5.
    ''' </summary>
    Private Function ComposeEnumFormat1D() As EnumBarcode1DFormat
        Dim enumvalues As Array = [Enum].GetValues(GetType(EnumBarcode1DFormat))
        Dim valorenumerado As EnumBarcode1DFormat
        Dim valordevuelto As EnumBarcode1DFormat
        For Each valorenumerado In enumvalues
            'checkear si no esta en la lista de deshabilitados
            If Not Get1DDisabledSubtypes.Contains(valorenumerado) Then
                ' A value of zero in the enum would leave the mask unchanged, so only non-zero
                ' values affect the result.
                valordevuelto = valordevuelto Or valorenumerado
            End If
        Next
        Return valordevuelto

    End Function
#End Region

End Class

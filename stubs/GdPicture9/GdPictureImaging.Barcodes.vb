' Barcode reading of the GdPicture 9 stand-in, handed on to ZXing.Net. Results are numbered from 1.
Imports System.Drawing
Imports ZXing

Namespace GdPicture9

    ''' <summary>
    ''' 1D symbologies, with the same values as the project's EnumBarcode1DFormat.
    ''' </summary>
    <Flags>
    Public Enum Barcode1DReaderType
        Barcode1DReaderNone = 0
        Barcode1DReaderIndustrial2of5 = 1
        Barcode1DReaderInverted2of5 = 2
        Barcode1DReaderInterleaved2of5 = 4
        Barcode1DReaderIata2of5 = 8
        Barcode1DReaderMatrix2of5 = 16
        Barcode1DReaderCode39 = 32
        Barcode1DReaderCodabar = 64
        Barcode1DReaderBcdMatrix = 128
        Barcode1DReaderDataLogic2of5 = 256
        Barcode1DReaderCode128 = 4096
        Barcode1DReaderEAN128 = 8192
        Barcode1DReaderCode93 = 16384
        Barcode1DReaderEAN13 = 32768
        Barcode1DReaderUPCA = 65536
        Barcode1DReaderEAN8 = 131072
        Barcode1DReaderUPCE = 262144
        Barcode1DReaderADD5 = 524288
        Barcode1DReaderADD2 = 1048576
    End Enum

    Partial Public Class GdPictureImaging

        ''' <summary>
        ''' One decoded barcode; corners in whole-image coordinates, clockwise from top left.
        ''' </summary>
        Private Class Found
            Public Value As String
            Public Corners As Point()
            Public Type As Barcode1DReaderType
            Public Skew As Single
            Public Rows As Integer = -1
            Public Columns As Integer = -1
            Public Version As Integer = -1
            Public HasChecksum As Boolean
        End Class

        ''' <summary>
        ''' Industrial, Inverted, IATA, Matrix and DataLogic 2 of 5 and BCD Matrix have no entry
        ''' here, so this stub never reads them even when they are asked for, unlike the library,
        ''' which reads those types.
        ''' </summary>
        Private Shared ReadOnly OneDFormats As New Dictionary(Of Barcode1DReaderType, BarcodeFormat) From {
            {Barcode1DReaderType.Barcode1DReaderInterleaved2of5, BarcodeFormat.ITF},
            {Barcode1DReaderType.Barcode1DReaderCode39, BarcodeFormat.CODE_39},
            {Barcode1DReaderType.Barcode1DReaderCodabar, BarcodeFormat.CODABAR},
            {Barcode1DReaderType.Barcode1DReaderCode128, BarcodeFormat.CODE_128},
            {Barcode1DReaderType.Barcode1DReaderEAN128, BarcodeFormat.CODE_128},
            {Barcode1DReaderType.Barcode1DReaderCode93, BarcodeFormat.CODE_93},
            {Barcode1DReaderType.Barcode1DReaderEAN13, BarcodeFormat.EAN_13},
            {Barcode1DReaderType.Barcode1DReaderUPCA, BarcodeFormat.UPC_A},
            {Barcode1DReaderType.Barcode1DReaderEAN8, BarcodeFormat.EAN_8},
            {Barcode1DReaderType.Barcode1DReaderUPCE, BarcodeFormat.UPC_E},
            {Barcode1DReaderType.Barcode1DReaderADD5, BarcodeFormat.UPC_EAN_EXTENSION},
            {Barcode1DReaderType.Barcode1DReaderADD2, BarcodeFormat.UPC_EAN_EXTENSION}}

        ''' <summary>
        ''' Symbologies whose check digit is part of the code.
        ''' </summary>
        Private Shared ReadOnly WithChecksum As BarcodeFormat() = {BarcodeFormat.CODE_128, BarcodeFormat.CODE_93, BarcodeFormat.EAN_13,
            BarcodeFormat.EAN_8, BarcodeFormat.UPC_A, BarcodeFormat.UPC_E}

        ''' <summary>
        ''' ECC 200 Data Matrix sizes (columns, rows) by their number of data codewords, square and
        ''' rectangular apart: some counts are in both.
        ''' </summary>
        Private Shared ReadOnly DataMatrixSizes As New Dictionary(Of Integer, Size) From {
            {3, New Size(10, 10)}, {5, New Size(12, 12)}, {8, New Size(14, 14)}, {12, New Size(16, 16)}, {18, New Size(18, 18)},
            {22, New Size(20, 20)}, {30, New Size(22, 22)}, {36, New Size(24, 24)}, {44, New Size(26, 26)}, {62, New Size(32, 32)},
            {86, New Size(36, 36)}, {114, New Size(40, 40)}, {144, New Size(44, 44)}, {174, New Size(48, 48)}, {204, New Size(52, 52)},
            {280, New Size(64, 64)}, {368, New Size(72, 72)}, {456, New Size(80, 80)}, {576, New Size(88, 88)}, {696, New Size(96, 96)},
            {816, New Size(104, 104)}, {1050, New Size(120, 120)}, {1304, New Size(132, 132)}, {1558, New Size(144, 144)}}
        Private Shared ReadOnly DataMatrixRectangularSizes As New Dictionary(Of Integer, Size) From {
            {5, New Size(18, 8)}, {10, New Size(32, 8)}, {16, New Size(26, 12)}, {22, New Size(36, 12)}, {32, New Size(36, 16)}, {49, New Size(48, 16)}}

        Private ReadOnly _oneD As New List(Of Found)
        Private ReadOnly _qr As New List(Of Found)
        Private ReadOnly _dataMatrix As New List(Of Found)
        Private ReadOnly _pdf417 As New List(Of Found)

        ''' <summary>
        ''' Decodes the image (or its region of interest) for the given formats. ScanMode 1 (quality)
        ''' tries harder; expectedItems above 0 limits the number of results. ZXing finds a Data Matrix
        ''' only at the centre of what it is handed, so a part of the area centred on each cluster of
        ''' dark pixels is decoded too, and each value is kept once.
        ''' </summary>
        Private Function Decode(id As Integer, formats As IList(Of BarcodeFormat), scanMode As Integer, expectedItems As Integer, into As List(Of Found),
                                Optional accept As Func(Of Found, Boolean) = Nothing) As GdPictureStatus
            into.Clear()
            Dim bmp = Image(id)
            If bmp Is Nothing Then Return _status
            Dim area = If(_roi.IsEmpty, New Rectangle(Point.Empty, bmp.Size), Rectangle.Intersect(_roi, New Rectangle(Point.Empty, bmp.Size)))
            If area.Width <= 0 OrElse area.Height <= 0 Then
                _status = GdPictureStatus.InvalidParameter
                Return _status
            End If
            Dim results As New List(Of Found)
            SyncLock bmp
                Using whole = bmp.Clone(area, Imaging.PixelFormat.Format32bppArgb)
                    Dim reader As New BarcodeReader()
                    reader.Options.PossibleFormats = formats
                    reader.Options.TryHarder = scanMode = 1
                    For Each r In If(reader.DecodeMultiple(whole), {})
                        results.Add(ToFound(r, area.Location))
                    Next
                    If formats.Contains(BarcodeFormat.DATA_MATRIX) Then
                        For Each window In AroundDarkClusters(whole)
                            Using part = whole.Clone(window, Imaging.PixelFormat.Format32bppArgb)
                                For Each r In If(reader.DecodeMultiple(part), {})
                                    If Not results.Any(Function(f) f.Value = r.Text) Then results.Add(ToFound(r, area.Location + CType(window.Location, Size)))
                                Next
                            End Using
                        Next
                    End If
                End Using
            End SyncLock
            For Each f In results.OrderBy(Function(x) x.Corners(0).Y).ThenBy(Function(x) x.Corners(0).X)
                If accept IsNot Nothing AndAlso Not accept(f) Then Continue For
                into.Add(f)
                If expectedItems > 0 AndAlso into.Count >= expectedItems Then Exit For
            Next
            _status = GdPictureStatus.OK
            Return _status
        End Function

        ''' <summary>
        ''' Parts of an image centred on each cluster of dark pixels (4-pixel cells, touching ones
        ''' joined), twice as wide and high as the cluster where the image allows. Clusters under 3
        ''' cells a side are left out.
        ''' </summary>
        Private Shared Function AroundDarkClusters(bmp As Bitmap) As List(Of Rectangle)
            Const cell = 4
            Dim px = Pixels(bmp)
            Dim cols = (bmp.Width + cell - 1) \ cell
            Dim rows = (bmp.Height + cell - 1) \ cell
            Dim dark(cols * rows - 1) As Boolean
            For i = 0 To px.Length - 1
                If Luma(px(i)) < 128 Then dark(((i \ bmp.Width) \ cell) * cols + (i Mod bmp.Width) \ cell) = True
            Next
            ' A cell is cleared once its cluster has taken it.
            Dim windows As New List(Of Rectangle)
            For start = 0 To dark.Length - 1
                If Not dark(start) Then Continue For
                dark(start) = False
                Dim pending As New Stack(Of Integer)({start})
                Dim left = cols, top = rows, right = 0, bottom = 0
                While pending.Count > 0
                    Dim c = pending.Pop()
                    Dim cx = c Mod cols
                    Dim cy = c \ cols
                    left = Math.Min(left, cx)
                    right = Math.Max(right, cx + 1)
                    top = Math.Min(top, cy)
                    bottom = Math.Max(bottom, cy + 1)
                    For ny = Math.Max(cy - 1, 0) To Math.Min(cy + 1, rows - 1)
                        For nx = Math.Max(cx - 1, 0) To Math.Min(cx + 1, cols - 1)
                            If dark(ny * cols + nx) Then
                                dark(ny * cols + nx) = False
                                pending.Push(ny * cols + nx)
                            End If
                        Next
                    Next
                End While
                If right - left < 3 OrElse bottom - top < 3 Then Continue For
                Dim box = Rectangle.Intersect(New Rectangle(left * cell, top * cell, (right - left) * cell, (bottom - top) * cell), New Rectangle(Point.Empty, bmp.Size))
                ' The same margin on both sides keeps the cluster at the centre.
                Dim padX = Math.Min(box.Width \ 2, Math.Min(box.Left, bmp.Width - box.Right))
                Dim padY = Math.Min(box.Height \ 2, Math.Min(box.Top, bmp.Height - box.Bottom))
                windows.Add(Rectangle.Inflate(box, padX, padY))
            Next
            Return windows
        End Function

        Private Shared Function ToFound(r As Result, offset As Point) As Found
            Dim xs = r.ResultPoints.Select(Function(p) CInt(p.X) + offset.X).ToArray()
            Dim ys = r.ResultPoints.Select(Function(p) CInt(p.Y) + offset.Y).ToArray()
            Dim f As New Found With {
                .Value = r.Text,
                .Corners = {New Point(xs.Min(), ys.Min()), New Point(xs.Max(), ys.Min()), New Point(xs.Max(), ys.Max()), New Point(xs.Min(), ys.Max())},
                .HasChecksum = WithChecksum.Contains(r.BarcodeFormat)}
            If r.ResultPoints.Length >= 2 Then
                Dim a = r.ResultPoints(0), b = r.ResultPoints(1)
                f.Skew = CSng(Math.Atan2(b.Y - a.Y, b.X - a.X) * 180 / Math.PI)
            End If
            Select Case r.BarcodeFormat
                Case BarcodeFormat.QR_CODE
                    f.Version = QRVersion(r)
                Case BarcodeFormat.DATA_MATRIX
                    Dim size As Size
                    Dim wide = xs.Max() - xs.Min() > 1.5 * (ys.Max() - ys.Min())
                    If r.RawBytes IsNot Nothing AndAlso If(wide, DataMatrixRectangularSizes, DataMatrixSizes).TryGetValue(r.RawBytes.Length, size) Then
                        f.Rows = size.Height
                        f.Columns = size.Width
                    End If
                Case Else
                    f.Type = OneDFormats.FirstOrDefault(Function(kv) kv.Value = r.BarcodeFormat).Key
                    If r.BarcodeFormat = BarcodeFormat.CODE_128 AndAlso r.ResultMetadata IsNot Nothing AndAlso
                       r.ResultMetadata.ContainsKey(ResultMetadataType.SYMBOLOGY_IDENTIFIER) AndAlso
                       CStr(r.ResultMetadata(ResultMetadataType.SYMBOLOGY_IDENTIFIER)) = "]C1" Then
                        f.Type = Barcode1DReaderType.Barcode1DReaderEAN128
                    End If
            End Select
            Return f
        End Function

        ''' <summary>
        ''' The QR version whose data capacity at the decoded error-correction level equals the
        ''' number of data codewords read.
        ''' </summary>
        Private Shared Function QRVersion(r As Result) As Integer
            If r.RawBytes Is Nothing OrElse r.ResultMetadata Is Nothing OrElse Not r.ResultMetadata.ContainsKey(ResultMetadataType.ERROR_CORRECTION_LEVEL) Then Return -1
            Dim level = CStr(r.ResultMetadata(ResultMetadataType.ERROR_CORRECTION_LEVEL))
            Dim ec = {QrCode.Internal.ErrorCorrectionLevel.L, QrCode.Internal.ErrorCorrectionLevel.M,
                      QrCode.Internal.ErrorCorrectionLevel.Q, QrCode.Internal.ErrorCorrectionLevel.H}.First(Function(l) l.ToString() = level)
            For v = 1 To 40
                Dim version = QrCode.Internal.Version.getVersionForNumber(v)
                If version.TotalCodewords - version.getECBlocksForLevel(ec).TotalECCodewords = r.RawBytes.Length Then Return v
            Next
            Return -1
        End Function

        Private Shared Function Item(list As List(Of Found), n As Integer) As Found
            Return list(n - 1)
        End Function

#Region "1D"
        ''' <summary>
        ''' With exclude True the given types are left out; with False only they are read.
        ''' </summary>
        Public Function Barcode1DReaderDoScan(id As Integer, Optional scanMode As Integer = 0, Optional types As Barcode1DReaderType = Barcode1DReaderType.Barcode1DReaderNone,
                                              Optional exclude As Boolean = True, Optional expectedItems As Integer = 0) As GdPictureStatus
            Dim allowed = Function(t As Barcode1DReaderType) ((types And t) <> 0) Xor exclude
            Dim wanted = OneDFormats.Where(Function(kv) allowed(kv.Key)).Select(Function(kv) kv.Value).Distinct().ToList()
            If wanted.Count = 0 Then
                _oneD.Clear()
                _status = GdPictureStatus.OK
                Return _status
            End If
            Return Decode(id, wanted, scanMode, expectedItems, _oneD, Function(f) allowed(f.Type))
        End Function

        Public Function Barcode1DReaderGetBarcodeCount() As Integer
            Return _oneD.Count
        End Function

        Public Sub Barcode1DReaderClear()
            _oneD.Clear()
        End Sub

        Public Function Barcode1DReaderGetBarcodeValue(n As Integer) As String
            Return Item(_oneD, n).Value
        End Function

        Public Function Barcode1DReaderGetBarcodeType(n As Integer) As Barcode1DReaderType
            Return Item(_oneD, n).Type
        End Function

        Public Function Barcode1DReaderGetBarcodeSkewAngle(n As Integer) As Single
            Return Item(_oneD, n).Skew
        End Function

        Public Function Barcode1DReaderBarcodeHasChecksum(n As Integer) As Boolean
            Return Item(_oneD, n).HasChecksum
        End Function

        Public Function Barcode1DReaderGetBarcodeX1(n As Integer) As Integer
            Return Item(_oneD, n).Corners(0).X
        End Function
        Public Function Barcode1DReaderGetBarcodeY1(n As Integer) As Integer
            Return Item(_oneD, n).Corners(0).Y
        End Function
        Public Function Barcode1DReaderGetBarcodeX2(n As Integer) As Integer
            Return Item(_oneD, n).Corners(1).X
        End Function
        Public Function Barcode1DReaderGetBarcodeY2(n As Integer) As Integer
            Return Item(_oneD, n).Corners(1).Y
        End Function
        Public Function Barcode1DReaderGetBarcodeX3(n As Integer) As Integer
            Return Item(_oneD, n).Corners(2).X
        End Function
        Public Function Barcode1DReaderGetBarcodeY3(n As Integer) As Integer
            Return Item(_oneD, n).Corners(2).Y
        End Function
        Public Function Barcode1DReaderGetBarcodeX4(n As Integer) As Integer
            Return Item(_oneD, n).Corners(3).X
        End Function
        Public Function Barcode1DReaderGetBarcodeY4(n As Integer) As Integer
            Return Item(_oneD, n).Corners(3).Y
        End Function
#End Region

#Region "QR"
        Public Function BarcodeQRReaderDoScan(id As Integer, Optional scanMode As Integer = 0, Optional expectedItems As Integer = 0) As GdPictureStatus
            Return Decode(id, {BarcodeFormat.QR_CODE}, scanMode, expectedItems, _qr)
        End Function

        Public Function BarcodeQRReaderGetBarcodeCount() As Integer
            Return _qr.Count
        End Function

        Public Sub BarcodeQRReaderClear()
            _qr.Clear()
        End Sub

        Public Function BarcodeQRReaderGetBarcodeValue(n As Integer) As String
            Return Item(_qr, n).Value
        End Function

        ''' <summary>
        ''' A decoded code passed its error correction: full confidence.
        ''' </summary>
        Public Function BarcodeQRReaderGetBarcodeConfidence(n As Integer) As Single
            Return If(n >= 1 AndAlso n <= _qr.Count, 100, 0)
        End Function

        Public Function BarcodeQRReaderGetVersion(n As Integer) As Integer
            Return Item(_qr, n).Version
        End Function

        Public Function BarcodeQRReaderGetBarcodeX1(n As Integer) As Integer
            Return Item(_qr, n).Corners(0).X
        End Function
        Public Function BarcodeQRReaderGetBarcodeY1(n As Integer) As Integer
            Return Item(_qr, n).Corners(0).Y
        End Function
        Public Function BarcodeQRReaderGetBarcodeX2(n As Integer) As Integer
            Return Item(_qr, n).Corners(1).X
        End Function
        Public Function BarcodeQRReaderGetBarcodeY2(n As Integer) As Integer
            Return Item(_qr, n).Corners(1).Y
        End Function
        Public Function BarcodeQRReaderGetBarcodeX3(n As Integer) As Integer
            Return Item(_qr, n).Corners(2).X
        End Function
        Public Function BarcodeQRReaderGetBarcodeY3(n As Integer) As Integer
            Return Item(_qr, n).Corners(2).Y
        End Function
        Public Function BarcodeQRReaderGetBarcodeX4(n As Integer) As Integer
            Return Item(_qr, n).Corners(3).X
        End Function
        Public Function BarcodeQRReaderGetBarcodeY4(n As Integer) As Integer
            Return Item(_qr, n).Corners(3).Y
        End Function
#End Region

#Region "DataMatrix"
        Public Function BarcodeDataMatrixReaderDoScan(id As Integer, Optional scanMode As Integer = 0, Optional expectedItems As Integer = 0) As GdPictureStatus
            Return Decode(id, {BarcodeFormat.DATA_MATRIX}, scanMode, expectedItems, _dataMatrix)
        End Function

        Public Function BarcodeDataMatrixReaderGetBarcodeCount() As Integer
            Return _dataMatrix.Count
        End Function

        Public Sub BarcodeDataMatrixReaderClear()
            _dataMatrix.Clear()
        End Sub

        Public Function BarcodeDataMatrixReaderGetBarcodeValue(n As Integer) As String
            Return Item(_dataMatrix, n).Value
        End Function

        Public Function BarcodeDataMatrixReaderGetBarcodeRows(n As Integer) As Integer
            Return Item(_dataMatrix, n).Rows
        End Function

        Public Function BarcodeDataMatrixReaderGetBarcodeColumns(n As Integer) As Integer
            Return Item(_dataMatrix, n).Columns
        End Function

        Public Function BarcodeDataMatrixReaderGetBarcodeX1(n As Integer) As Integer
            Return Item(_dataMatrix, n).Corners(0).X
        End Function
        Public Function BarcodeDataMatrixReaderGetBarcodeY1(n As Integer) As Integer
            Return Item(_dataMatrix, n).Corners(0).Y
        End Function
        Public Function BarcodeDataMatrixReaderGetBarcodeX2(n As Integer) As Integer
            Return Item(_dataMatrix, n).Corners(1).X
        End Function
        Public Function BarcodeDataMatrixReaderGetBarcodeY2(n As Integer) As Integer
            Return Item(_dataMatrix, n).Corners(1).Y
        End Function
        Public Function BarcodeDataMatrixReaderGetBarcodeX3(n As Integer) As Integer
            Return Item(_dataMatrix, n).Corners(2).X
        End Function
        Public Function BarcodeDataMatrixReaderGetBarcodeY3(n As Integer) As Integer
            Return Item(_dataMatrix, n).Corners(2).Y
        End Function
        Public Function BarcodeDataMatrixReaderGetBarcodeX4(n As Integer) As Integer
            Return Item(_dataMatrix, n).Corners(3).X
        End Function
        Public Function BarcodeDataMatrixReaderGetBarcodeY4(n As Integer) As Integer
            Return Item(_dataMatrix, n).Corners(3).Y
        End Function
#End Region

#Region "PDF417"
        Public Function BarcodePDF417ReaderDoScan(id As Integer, Optional scanMode As Integer = 0, Optional expectedItems As Integer = 0) As GdPictureStatus
            Return Decode(id, {BarcodeFormat.PDF_417}, scanMode, expectedItems, _pdf417)
        End Function

        Public Function BarcodePDF417ReaderGetBarcodeCount() As Integer
            Return _pdf417.Count
        End Function

        Public Sub BarcodePDF417ReaderClear()
            _pdf417.Clear()
        End Sub

        Public Function BarcodePDF417ReaderGetBarcodeValue(n As Integer) As String
            Return Item(_pdf417, n).Value
        End Function

        ''' <summary>
        ''' This stub fixes the value at 100 for any existing result and 0 otherwise, whereas the
        ''' library reports a confidence measured for each code.
        ''' </summary>
        Public Function BarcodePDF417ReaderGetBarcodeConfidence(n As Integer) As Single
            Return If(n >= 1 AndAlso n <= _pdf417.Count, 100, 0)
        End Function

        ''' <summary>
        ''' In this stub this gives -1, as does the columns getter below, because ToFound sets rows
        ''' and columns only for Data Matrix; the library reports the PDF417 symbol's real rows and
        ''' columns.
        ''' </summary>
        Public Function BarcodePDF417ReaderGetBarcodeRows(n As Integer) As Integer
            Return Item(_pdf417, n).Rows
        End Function

        Public Function BarcodePDF417ReaderGetBarcodeColumns(n As Integer) As Integer
            Return Item(_pdf417, n).Columns
        End Function

        Public Function BarcodePDF417ReaderGetBarcodeX1(n As Integer) As Integer
            Return Item(_pdf417, n).Corners(0).X
        End Function
        Public Function BarcodePDF417ReaderGetBarcodeY1(n As Integer) As Integer
            Return Item(_pdf417, n).Corners(0).Y
        End Function
        Public Function BarcodePDF417ReaderGetBarcodeX2(n As Integer) As Integer
            Return Item(_pdf417, n).Corners(1).X
        End Function
        Public Function BarcodePDF417ReaderGetBarcodeY2(n As Integer) As Integer
            Return Item(_pdf417, n).Corners(1).Y
        End Function
        Public Function BarcodePDF417ReaderGetBarcodeX3(n As Integer) As Integer
            Return Item(_pdf417, n).Corners(2).X
        End Function
        Public Function BarcodePDF417ReaderGetBarcodeY3(n As Integer) As Integer
            Return Item(_pdf417, n).Corners(2).Y
        End Function
        Public Function BarcodePDF417ReaderGetBarcodeX4(n As Integer) As Integer
            Return Item(_pdf417, n).Corners(3).X
        End Function
        Public Function BarcodePDF417ReaderGetBarcodeY4(n As Integer) As Integer
            Return Item(_pdf417, n).Corners(3).Y
        End Function
#End Region
    End Class
End Namespace

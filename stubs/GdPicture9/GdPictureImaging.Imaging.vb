' Imaging members of the GdPicture 9 stand-in: each works in place on the image of an id, with
' System.Drawing. Pixels are handled as 32 bpp ARGB arrays.
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Drawing.Imaging
Imports System.Runtime.InteropServices

Namespace GdPicture9

    ''' <summary>
    ''' Ways of reducing an image to black and white; the stand-in thresholds at mid grey for all.
    ''' </summary>
    Public Enum BitonalReduction
        Threshold = 0
        FloydSteinberg = 1
    End Enum

    ''' <summary>
    ''' The SDK's viewer control; the stand-in shows nothing.
    ''' </summary>
    Public Class GdViewer
        Public Sub Redraw()
        End Sub
    End Class

    Partial Public Class GdPictureImaging

        Public Function GetVersion() As Double
            Return 9.5
        End Function

        Public Function GetWidth(id As Integer) As Integer
            Dim bmp = Image(id)
            Return If(bmp Is Nothing, 0, bmp.Width)
        End Function

        Public Function GetHeight(id As Integer) As Integer
            Dim bmp = Image(id)
            Return If(bmp Is Nothing, 0, bmp.Height)
        End Function

        Public Function GetHorizontalResolution(id As Integer) As Single
            Dim bmp = Image(id)
            Return If(bmp Is Nothing, 0, bmp.HorizontalResolution)
        End Function

        Public Function GetVerticalResolution(id As Integer) As Single
            Dim bmp = Image(id)
            Return If(bmp Is Nothing, 0, bmp.VerticalResolution)
        End Function

        Public Function GetBitmapFromGdPictureImage(id As Integer) As Bitmap
            Dim bmp = Image(id)
            If bmp Is Nothing Then Return Nothing
            SyncLock bmp
                Return Copy(bmp)
            End SyncLock
        End Function

        Public Function CreateClonedGdPictureImage(id As Integer) As Integer
            Dim bmp = Image(id)
            If bmp Is Nothing Then Return 0
            SyncLock bmp
                Return Store(Copy(bmp))
            End SyncLock
        End Function

        ''' <summary>
        ''' 0 (status InvalidParameter) when the area is not wholly inside the image.
        ''' </summary>
        Public Function CreateClonedGdPictureImageArea(id As Integer, left As Integer, top As Integer, width As Integer, height As Integer) As Integer
            Dim bmp = Image(id)
            If bmp Is Nothing Then Return 0
            Dim area As New Rectangle(left, top, width, height)
            If width <= 0 OrElse height <= 0 OrElse Not New Rectangle(Point.Empty, bmp.Size).Contains(area) Then
                _status = GdPictureStatus.InvalidParameter
                Return 0
            End If
            SyncLock bmp
                Dim part = bmp.Clone(area, PixelFormat.Format32bppArgb)
                part.SetResolution(bmp.HorizontalResolution, bmp.VerticalResolution)
                Return Store(part)
            End SyncLock
        End Function

        ''' <summary>
        ''' Scales both sides by a percentage; the resolution follows, so 150 dpi at 200% is 300 dpi.
        ''' </summary>
        Public Function Scale(id As Integer, percent As Single, mode As InterpolationMode) As GdPictureStatus
            Dim bmp = Image(id)
            If bmp Is Nothing Then Return _status
            Dim factor = percent / 100
            Return Redraw(id, bmp, CInt(bmp.Width * factor), CInt(bmp.Height * factor), mode, bmp.HorizontalResolution * factor, bmp.VerticalResolution * factor)
        End Function

        Public Function Resize(id As Integer, width As Integer, height As Integer, mode As InterpolationMode) As GdPictureStatus
            Dim bmp = Image(id)
            If bmp Is Nothing Then Return _status
            Return Redraw(id, bmp, width, height, mode, bmp.HorizontalResolution, bmp.VerticalResolution)
        End Function

        Private Function Redraw(id As Integer, bmp As Bitmap, width As Integer, height As Integer, mode As InterpolationMode, xDpi As Single, yDpi As Single) As GdPictureStatus
            If width <= 0 OrElse height <= 0 Then
                _status = GdPictureStatus.InvalidParameter
                Return _status
            End If
            Dim result As New Bitmap(width, height, PixelFormat.Format32bppArgb)
            result.SetResolution(xDpi, yDpi)
            SyncLock bmp
                Using g = Graphics.FromImage(result)
                    g.InterpolationMode = mode
                    g.PixelOffsetMode = PixelOffsetMode.Half
                    g.DrawImage(bmp, New Rectangle(0, 0, width, height), 0, 0, bmp.Width, bmp.Height, GraphicsUnit.Pixel)
                End Using
            End SyncLock
            Replace(id, result)
            _status = GdPictureStatus.OK
            Return _status
        End Function

        Public Function Crop(id As Integer, left As Integer, top As Integer, width As Integer, height As Integer) As GdPictureStatus
            Dim part = CreateClonedGdPictureImageArea(id, left, top, width, height)
            If part = 0 Then Return _status
            Dim cropped As Bitmap
            SyncLock _images
                cropped = _images(part)
                _images.Remove(part)
            End SyncLock
            Replace(id, cropped)
            _status = GdPictureStatus.OK
            Return _status
        End Function

        ''' <summary>
        ''' Straightens text lines: the angle (within ±5°) whose rows of ink are clearly sharpest.
        ''' </summary>
        Public Function AutoDeskew(id As Integer) As GdPictureStatus
            Dim bmp = Image(id)
            If bmp Is Nothing Then Return _status
            Dim w = bmp.Width, h = bmp.Height
            Dim px = Pixels(bmp)
            Dim ink As New List(Of Point)
            For y = 0 To h - 1
                For x = 0 To w - 1
                    If Luma(px(y * w + x)) < 128 Then ink.Add(New Point(x, y))
                Next
            Next
            Dim best = 0.0, bestScore = Double.MinValue, straightScore = 0.0
            For angle = -5.0 To 5.0 Step 0.25
                Dim t = Math.Tan(angle * Math.PI / 180)
                Dim rows(h * 2) As Integer
                For Each p In ink
                    Dim r = CInt(p.Y - p.X * t) + h \ 2
                    If r >= 0 AndAlso r < rows.Length Then rows(r) += 1
                Next
                Dim score = rows.Sum(Function(c) CDbl(c) * c)
                If angle = 0 Then straightScore = score
                If score > bestScore + 0.000001 OrElse (score = bestScore AndAlso Math.Abs(angle) < Math.Abs(best)) Then
                    bestScore = score
                    best = angle
                End If
            Next
            ' A gain under 2% is noise (vertical strokes barely change the row profile): no rotation.
            If best <> 0 AndAlso bestScore > straightScore * 1.02 Then
                Dim result As New Bitmap(w, h, PixelFormat.Format32bppArgb)
                result.SetResolution(bmp.HorizontalResolution, bmp.VerticalResolution)
                Using g = Graphics.FromImage(result)
                    g.Clear(Color.White)
                    g.TranslateTransform(w / 2.0F, h / 2.0F)
                    g.RotateTransform(CSng(-best))
                    g.TranslateTransform(-w / 2.0F, -h / 2.0F)
                    g.InterpolationMode = InterpolationMode.HighQualityBilinear
                    g.DrawImage(bmp, 0, 0, w, h)
                End Using
                Replace(id, result)
            End If
            _status = GdPictureStatus.OK
            Return _status
        End Function

        ''' <summary>
        ''' Black where the luminance is under mid grey, white elsewhere.
        ''' </summary>
        Public Function FxBlackNWhite(id As Integer, reduction As BitonalReduction) As GdPictureStatus
            Return Transform(id, Function(px, w, h) px.Select(Function(c) If(Luma(c) < 128, Black, White)).ToArray())
        End Function

        ''' <summary>
        ''' Adaptive threshold: black where a pixel is darker than its 31x31 neighbourhood's mean by
        ''' more than the given percentage.
        ''' </summary>
        Public Function ConvertTo1BppAT(id As Integer, threshold As Integer) As GdPictureStatus
            ' The image stays 32 bpp ARGB in this stub and only its pixels become black or white,
            ' whereas the library turns it into a 1 bpp image.
            Return Transform(id,
                Function(px, w, h)
                    Dim sum((w + 1) * (h + 1) - 1) As Long
                    For y = 1 To h
                        Dim row As Long = 0
                        For x = 1 To w
                            row += Luma(px((y - 1) * w + x - 1))
                            sum(y * (w + 1) + x) = sum((y - 1) * (w + 1) + x) + row
                        Next
                    Next
                    Dim result(px.Length - 1) As Integer
                    For y = 0 To h - 1
                        For x = 0 To w - 1
                            Dim x0 = Math.Max(0, x - 15), x1 = Math.Min(w, x + 16), y0 = Math.Max(0, y - 15), y1 = Math.Min(h, y + 16)
                            Dim total = sum(y1 * (w + 1) + x1) - sum(y0 * (w + 1) + x1) - sum(y1 * (w + 1) + x0) + sum(y0 * (w + 1) + x0)
                            Dim count = (x1 - x0) * (y1 - y0)
                            result(y * w + x) = If(Luma(px(y * w + x)) * count * 100L < total * (100 - threshold), Black, White)
                        Next
                    Next
                    Return result
                End Function)
        End Function

        ''' <summary>
        ''' Stretches the grey levels so the darkest becomes black and the lightest white.
        ''' </summary>
        Public Function FxStretchContrast(id As Integer) As GdPictureStatus
            Return Transform(id,
                Function(px, w, h)
                    Dim lo = px.Min(Function(c) Luma(c)), hi = px.Max(Function(c) Luma(c))
                    If hi <= lo Then Return px
                    Return px.Select(Function(c) Gray(CInt((Luma(c) - lo) * 255 / (hi - lo)))).ToArray()
                End Function)
        End Function

        ''' <summary>
        ''' Each pixel takes the darkest grey of its 3x3 neighbourhood, so dark strokes thicken.
        ''' </summary>
        Public Function FxErode(id As Integer) As GdPictureStatus
            Return Transform(id,
                Function(px, w, h)
                    Dim result(px.Length - 1) As Integer
                    For y = 0 To h - 1
                        For x = 0 To w - 1
                            Dim darkest = 255
                            For dy = Math.Max(0, y - 1) To Math.Min(h - 1, y + 1)
                                For dx = Math.Max(0, x - 1) To Math.Min(w - 1, x + 1)
                                    darkest = Math.Min(darkest, Luma(px(dy * w + dx)))
                                Next
                            Next
                            result(y * w + x) = Gray(darkest)
                        Next
                    Next
                    Return result
                End Function)
        End Function

        ''' <summary>
        ''' Number of pixels of the colour (alpha ignored).
        ''' </summary>
        Public Function CountColor(id As Integer, color As Color) As Double
            Dim bmp = Image(id)
            If bmp Is Nothing Then Return 0
            Dim rgb = color.ToArgb() And &HFFFFFF
            SyncLock bmp
                Return Pixels(bmp).LongCount(Function(c) (c And &HFFFFFF) = rgb)
            End SyncLock
        End Function

        Public Function DrawRectangle(id As Integer, left As Integer, top As Integer, width As Integer, height As Integer, penWidth As Integer, color As Color, antiAlias As Boolean) As GdPictureStatus
            Dim bmp = Image(id)
            If bmp Is Nothing Then Return _status
            SyncLock bmp
                Using g = Graphics.FromImage(bmp), pen As New Pen(color, penWidth)
                    g.SmoothingMode = If(antiAlias, SmoothingMode.AntiAlias, SmoothingMode.None)
                    g.DrawRectangle(pen, left, top, width, height)
                End Using
            End SyncLock
            _status = GdPictureStatus.OK
            Return _status
        End Function

        Public Function DrawFilledRectangle(id As Integer, left As Integer, top As Integer, width As Integer, height As Integer, color As Color, antiAlias As Boolean) As GdPictureStatus
            Dim bmp = Image(id)
            If bmp Is Nothing Then Return _status
            SyncLock bmp
                Using g = Graphics.FromImage(bmp), brush As New SolidBrush(color)
                    g.SmoothingMode = If(antiAlias, SmoothingMode.AntiAlias, SmoothingMode.None)
                    g.FillRectangle(brush, left, top, width, height)
                End Using
            End SyncLock
            _status = GdPictureStatus.OK
            Return _status
        End Function

#Region "Pixels"
        Private Const Black As Integer = &HFF000000
        Private Const White As Integer = &HFFFFFFFF

        Private Shared Function Luma(argb As Integer) As Integer
            Return (((argb >> 16) And &HFF) * 299 + ((argb >> 8) And &HFF) * 587 + (argb And &HFF) * 114) \ 1000
        End Function

        Private Shared Function Gray(level As Integer) As Integer
            Return &HFF000000 Or (level << 16) Or (level << 8) Or level
        End Function

        Private Shared Function Pixels(bmp As Bitmap) As Integer()
            Dim data = bmp.LockBits(New Rectangle(Point.Empty, bmp.Size), ImageLockMode.ReadOnly, PixelFormat.Format32bppArgb)
            Try
                Dim px(bmp.Width * bmp.Height - 1) As Integer
                For y = 0 To bmp.Height - 1
                    Marshal.Copy(data.Scan0 + y * data.Stride, px, y * bmp.Width, bmp.Width)
                Next
                Return px
            Finally
                bmp.UnlockBits(data)
            End Try
        End Function

        ''' <summary>
        ''' Replaces the pixels of an image with those the function computes from them.
        ''' </summary>
        Private Function Transform(id As Integer, f As Func(Of Integer(), Integer, Integer, Integer())) As GdPictureStatus
            Dim bmp = Image(id)
            If bmp Is Nothing Then Return _status
            SyncLock bmp
                Dim px = f(Pixels(bmp), bmp.Width, bmp.Height)
                Dim data = bmp.LockBits(New Rectangle(Point.Empty, bmp.Size), ImageLockMode.WriteOnly, PixelFormat.Format32bppArgb)
                Try
                    For y = 0 To bmp.Height - 1
                        Marshal.Copy(px, y * bmp.Width, data.Scan0 + y * data.Stride, bmp.Width)
                    Next
                Finally
                    bmp.UnlockBits(data)
                End Try
            End SyncLock
            _status = GdPictureStatus.OK
            Return _status
        End Function
#End Region
    End Class
End Namespace

' Stand-in for the commercial GdPicture 9 imaging SDK, which cannot be had. Only the members the
' project calls: images are kept in memory as Bitmaps under an integer id (0 means failure), the
' imaging members work on them with System.Drawing, and barcode reading is handed on to ZXing.Net.
Imports System.Drawing
Imports System.Drawing.Imaging

Namespace GdPicture9

    Public Enum GdPictureStatus
        OK = 0
        GenericError = 1
        InvalidParameter = 2
        FileNotFound = 10
        ImageNotFound = 11
    End Enum

    ''' <summary>
    ''' The stand-in checks no key, so it accepts none; it needs none to work.
    ''' </summary>
    Public Class LicenseManager
        Public Function RegisterKEY(key As String) As Boolean
            Return False
        End Function
    End Class

    Partial Public Class GdPictureImaging
        Private Shared ReadOnly _images As New Dictionary(Of Integer, Bitmap)
        Private Shared _nextId As Integer = 0
        Private _status As GdPictureStatus = GdPictureStatus.OK
        Private _roi As Rectangle = Rectangle.Empty

        ''' <summary>
        ''' Outcome of the last call that reports one.
        ''' </summary>
        Public Function GetStat() As GdPictureStatus
            Return _status
        End Function

        Private Function Store(bmp As Bitmap) As Integer
            SyncLock _images
                _nextId += 1
                _images(_nextId) = bmp
                _status = GdPictureStatus.OK
                Return _nextId
            End SyncLock
        End Function

        ''' <summary>
        ''' The image of an id, or Nothing (status ImageNotFound).
        ''' </summary>
        Private Function Image(id As Integer) As Bitmap
            SyncLock _images
                Dim bmp As Bitmap = Nothing
                _status = If(_images.TryGetValue(id, bmp), GdPictureStatus.OK, GdPictureStatus.ImageNotFound)
                Return bmp
            End SyncLock
        End Function

        ''' <summary>
        ''' Puts a new image under an existing id, disposing the old one.
        ''' </summary>
        Private Sub Replace(id As Integer, bmp As Bitmap)
            SyncLock _images
                Dim old = _images(id)
                _images(id) = bmp
                old.Dispose()
            End SyncLock
        End Sub

        ''' <summary>
        ''' A 32 bpp copy that keeps the source's resolution (Mono leaves a new Bitmap's at 0).
        ''' </summary>
        Private Shared Function Copy(source As Image) As Bitmap
            Dim bmp As New Bitmap(source.Width, source.Height, PixelFormat.Format32bppArgb)
            If source.HorizontalResolution > 0 AndAlso source.VerticalResolution > 0 Then bmp.SetResolution(source.HorizontalResolution, source.VerticalResolution)
            Using g = Graphics.FromImage(bmp)
                g.DrawImage(source, 0, 0, source.Width, source.Height)
            End Using
            Return bmp
        End Function

        Public Function CreateGdPictureImageFromBitmap(bmp As Bitmap) As Integer
            Try
                Return Store(Copy(bmp))
            Catch ex As Exception
                _status = GdPictureStatus.InvalidParameter
                Return 0
            End Try
        End Function

        Public Function CreateGdPictureImageFromFile(path As String) As Integer
            If Not IO.File.Exists(path) Then
                _status = GdPictureStatus.FileNotFound
                Return 0
            End If
            Try
                Using source = Drawing.Image.FromFile(path)
                    Return Store(Copy(source))
                End Using
            Catch ex As Exception
                _status = GdPictureStatus.GenericError
                Return 0
            End Try
        End Function

        Public Function ReleaseGdPictureImage(id As Integer) As GdPictureStatus
            SyncLock _images
                Dim bmp As Bitmap = Nothing
                If Not _images.TryGetValue(id, bmp) Then Return GdPictureStatus.ImageNotFound
                _images.Remove(id)
                bmp.Dispose()
                Return GdPictureStatus.OK
            End SyncLock
        End Function

        ''' <summary>
        ''' Region of interest for the following scans, in image coordinates.
        ''' </summary>
        Public Sub SetROI(left As Integer, top As Integer, width As Integer, height As Integer)
            _roi = New Rectangle(left, top, width, height)
        End Sub

        Public Sub ResetROI()
            _roi = Rectangle.Empty
        End Sub
    End Class
End Namespace

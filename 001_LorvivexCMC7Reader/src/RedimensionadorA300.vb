Imports GdPicture9
Imports System.Drawing.Drawing2D

Friend Class RedimensionadorA300
    Friend Property _PicImaging As GdPictureImaging
    Friend Property _PunteroAImagen As Integer

    Friend Sub New(ByVal PicImaging As GdPictureImaging, ByVal PunteroAImagen As Integer)
        _PicImaging = PicImaging
        _PunteroAImagen = PunteroAImagen
    End Sub

    ''' <summary>
    ''' Brings the image to 300 dpi unless both resolutions are already 300. It scales by the
    ''' horizontal factor only, so 200 dpi gives 150%. A result no wider than 2060 is then resized
    ''' to exactly 2060 wide, with the height following the width-to-height ratio from before
    ''' scaling.
    ''' </summary>
    Friend Sub Redimensionar()
        Dim alto As Integer
        Dim ancho As Integer
        Dim horizRes As Integer = _PicImaging.GetHorizontalResolution(_PunteroAImagen)
        Dim vertRes As Integer = _PicImaging.GetVerticalResolution(_PunteroAImagen)

        If horizRes = 300 And vertRes = 300 Then Return

        ancho = _PicImaging.GetWidth(_PunteroAImagen)
        alto = _PicImaging.GetHeight(_PunteroAImagen)

        Dim factor As Double = 300 / horizRes
        Dim factorV As Double = 300 / vertRes

        _PicImaging.Scale(_PunteroAImagen, factor * 100, InterpolationMode.High)
        If _PicImaging.GetWidth(_PunteroAImagen) > 2060 Then Return
        _PicImaging.Resize(_PunteroAImagen, 2060, 2060 * alto / ancho, InterpolationMode.High)
    End Sub
End Class

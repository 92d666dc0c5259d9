Imports System.Math
Imports GdPicture9


Friend Class RecortadorZonaCMC7

    Friend PicImaging As GdPictureImaging
    Friend PunteroAImagen As Integer

    Friend Sub New(Imaging As GdPictureImaging, Puntero As Integer)
        PicImaging = Imaging
        PunteroAImagen = Puntero
    End Sub

    Friend Sub RecortarOriginal()
        Corte()
    End Sub

    ''' <summary>
    ''' An image that already has the proportions of a CMC7 band is left alone; any other image is
    ''' cut to its bottom 3/16 starting at x = 1, then deskewed. For a page 1600 high, the band is
    ''' 300 high and starts at y = 1300, and a width of 2060 becomes 2059 after the Integer
    ''' conversion.
    ''' </summary>
    Private Sub Corte()
        Dim altoTotal As Integer = PicImaging.GetHeight(PunteroAImagen)
        Dim anchoTotal As Integer = PicImaging.GetWidth(PunteroAImagen)
        If cumpleProporciones(anchoTotal, altoTotal) Then
            Return
        End If

        Dim anchoRegionCMC7 As Integer = anchoTotal - 0.75
        Dim margenIzq As Integer = 1
        Dim altoRegionCMC7 As Integer = 3 * altoTotal / 16
        Dim margenSup As Integer = altoTotal - altoRegionCMC7
        PicImaging.Crop(PunteroAImagen, margenIzq, margenSup, anchoRegionCMC7, altoRegionCMC7)
        PicImaging.AutoDeskew(PunteroAImagen)
    End Sub


    'Esto hay que calibrarlo por si hay que cambiar el escaner in situ...
    Private Function cumpleProporciones(anchoTotal As Integer, altoTotal As Integer) As Boolean
        ' Accepts width/height ratios within 0.4 of 11.6, so 2060 by 178 gives about 11.57 and
        ' passes; a zero height gives an infinite or NaN ratio, which fails.
        Dim delta = 0.4D
        Return Abs(anchoTotal / altoTotal - 11.6) < delta
    End Function

End Class

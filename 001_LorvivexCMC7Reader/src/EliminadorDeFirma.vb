Imports GdPicture9

''' <summary>
''' Removes the ink of a signature that crosses the CMC7 band: everything above and below the band
''' rows found by BuscadorLineasBase is painted white, in place.
''' </summary>
Friend Class EliminadorDeFirma
    Private ReadOnly _PicImaging As GdPictureImaging
    Private ReadOnly _PunteroAImagen As Integer

    Friend Sub New(ByVal PicImaging As GdPictureImaging, ByVal PunteroAImagen As Integer)
        _PicImaging = PicImaging
        _PunteroAImagen = PunteroAImagen
    End Sub

    Friend Sub Eliminar()
        Dim lineas As New BuscadorLineasBase(_PicImaging, _PunteroAImagen)
        lineas.RealizarBusqueda()
        Dim ancho = _PicImaging.GetWidth(_PunteroAImagen)
        Dim alto = _PicImaging.GetHeight(_PunteroAImagen)
        Dim margen = 2
        Dim arriba = lineas.LineaBaseAlta - margen
        Dim abajo = lineas.LineaBaseBaja + margen
        If arriba > 0 Then _PicImaging.DrawFilledRectangle(_PunteroAImagen, 0, 0, ancho, arriba, Drawing.Color.White, False)
        If abajo < alto - 1 Then _PicImaging.DrawFilledRectangle(_PunteroAImagen, 0, abajo, ancho, alto - abajo, Drawing.Color.White, False)
    End Sub
End Class

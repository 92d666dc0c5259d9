Imports GdPicture9

''' <summary>
''' Cuts the CMC7 band into character boxes, left to right. The band rows come from
''' BuscadorLineasBase; a column belongs to a character while its share of white within the band is
''' under the thresholds of FactoriaDeUmbrales. A character spans at most MaxAnchoCaracter columns,
''' so the gaps between its bars do not split it.
''' </summary>
Friend Class DelimitadorDeCaracteres
    Private ReadOnly _PicImaging As GdPictureImaging
    Private ReadOnly _PunteroAImagen As Integer

    Friend Sub New(ByVal PicImaging As GdPictureImaging, ByVal PunteroAImagen As Integer)
        _PicImaging = PicImaging
        _PunteroAImagen = PunteroAImagen
    End Sub

    Friend Function Delimitar(ByVal InicioX As Integer) As List(Of DelimitacionDeCaracter)
        Dim umbrales As New FactoriaDeUmbrales(_PicImaging)
        Dim lineas As New BuscadorLineasBase(_PicImaging, _PunteroAImagen)
        lineas.RealizarBusqueda()
        Dim alto = lineas.LineaBaseBaja - lineas.LineaBaseAlta + 1
        Dim ancho = _PicImaging.GetWidth(_PunteroAImagen)

        Dim clon = _PicImaging.CreateClonedGdPictureImage(_PunteroAImagen)
        _PicImaging.FxBlackNWhite(clon, BitonalReduction.Threshold)
        Dim blancoColumna(ancho - 1) As Single
        For x = System.Math.Max(0, InicioX) To ancho - 1
            blancoColumna(x) = PorcentajeBlanco(clon, x, lineas.LineaBaseAlta, 1, alto)
        Next

        Dim resultado As New List(Of DelimitacionDeCaracter)
        Dim x0 = System.Math.Max(0, InicioX)
        While x0 < ancho
            ' Primera columna con tinta
            While x0 < ancho AndAlso blancoColumna(x0) >= umbrales.BuscarIzqCaracter
                x0 += 1
            End While
            If x0 >= ancho Then Exit While
            ' Última columna con tinta dentro del ancho máximo de un carácter
            Dim derecha = x0
            For x = x0 + 1 To System.Math.Min(ancho - 1, x0 + InfoCaracter.MaxAnchoCaracter - 1)
                If blancoColumna(x) < umbrales.BuscarAnchoCaracter Then derecha = x
            Next
            Dim anchoCaracter = derecha - x0 + 1
            ' Filas con tinta dentro de las columnas del carácter
            Dim filas = Enumerable.Range(lineas.LineaBaseAlta, alto).
                Where(Function(y) PorcentajeBlanco(clon, x0, y, anchoCaracter, 1) < umbrales.BuscarTopCaracter).ToList()
            If filas.Count > 0 Then
                resultado.Add(New DelimitacionDeCaracter With {.Left = x0, .Top = filas.First(), .Width = anchoCaracter, .Height = filas.Last() - filas.First() + 1})
            End If
            x0 = derecha + 1
        End While
        _PicImaging.ReleaseGdPictureImage(clon)
        Return resultado
    End Function

    Private Function PorcentajeBlanco(imagen As Integer, x As Integer, y As Integer, ancho As Integer, alto As Integer) As Single
        Dim area = _PicImaging.CreateClonedGdPictureImageArea(imagen, x, y, ancho, alto)
        If area = 0 Then Return 100
        Dim blancos = _PicImaging.CountColor(area, Drawing.Color.White)
        _PicImaging.ReleaseGdPictureImage(area)
        Return CSng(blancos * 100 / (ancho * alto))
    End Function
End Class

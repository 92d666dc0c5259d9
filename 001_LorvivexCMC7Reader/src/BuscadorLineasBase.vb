''' <summary>
''' Finds, in one image, the row with the fewest white pixels and an upper and a lower row that
''' bracket a band around it. RealizarBusqueda binarizes a clone of the image.
''' BuscarLineaBaseBusqueda then measures every row of that clone into _Barrido and sets the shared
''' statistics. BuscarLineaBaseAlta and BuscarLineaBaseBaja walk up and down from that row through
''' the same list, so they can only run after the scan. The results land in LineaBase, LineaBaseAlta
''' and LineaBaseBaja, and are drawn on the image when a viewer is set.
''' </summary>
Friend Class BuscadorLineasBase

    Friend Property Previsualizador As GdPicture9.GdViewer
    Friend Property LineaBase As Integer
    Friend Property LineaBaseAlta As Integer
    Friend Property LineaBaseBaja As Integer


    Private Property _CantidadBlancoLineaBase As Integer
    ''' <summary>
    ''' Position of the darkest row inside _Barrido, not its image row: entry i holds row
    ''' bordeSuperior + i, so with a top border of 9, index 0 is row 9.
    ''' </summary>
    Private Property _IndiceEnBarridoLineaBase As Integer

    ''' <summary>
    ''' Most frequent white count over all scanned rows. On a tie the count met first from the top
    ''' wins, since GroupBy keeps first-seen order and OrderByDescending is stable.
    ''' </summary>
    Private Property _ValorBlancoMásRepetido As Integer

    Private Class ElementoBarrido
        Public Property Altura As Integer
        Public Property CantidadBlanco As Integer
    End Class

    ''' <summary>
    ''' Filled top to bottom by the scan, one entry per row from the top border to the bottom border
    ''' inclusive, then read by index in both outward searches.
    ''' </summary>
    Private Property _Barrido As New List(Of ElementoBarrido)

    Private Property _PunteroAImagen As Integer
    Private Property _PicImaging As GdPicture9.GdPictureImaging
    Private Property _ClonImage As Integer

    Public Sub New(ByVal PicImaging As GdPicture9.GdPictureImaging, ByVal PunteroAImagen As Integer)
        _PunteroAImagen = PunteroAImagen
        _PicImaging = PicImaging
    End Sub

    Public Sub RealizarBusqueda()
        _ClonImage = _PicImaging.CreateClonedGdPictureImage(_PunteroAImagen)
        ' On the bitonal clone every pixel is black or white, so a row's white count directly
        ' measures how little ink it holds.
        _PicImaging.FxBlackNWhite(_ClonImage, CType(1, GdPicture9.BitonalReduction))

        Dim alto As Integer = _PicImaging.GetHeight(_PunteroAImagen)
        Dim ancho As Integer = _PicImaging.GetWidth(_PunteroAImagen)
        Dim bordeSuperior As Integer
        Dim bordeInferior As Integer

        ' The larger MinAltoCaracter margin is used only when the image is more than twice that
        ' tall, so small images still leave rows to scan.
        bordeSuperior = 9
        bordeInferior = 9
        If alto > InfoCaracter.MinAltoCaracter * 2 Then
            bordeSuperior = InfoCaracter.MinAltoCaracter
            bordeInferior = InfoCaracter.MinAltoCaracter
        End If

        ' o.k. buscamos línea base
        LineaBase = BuscarLineaBaseBusqueda(alto, ancho, bordeSuperior, bordeInferior)

        ' o.k. buscamos linea alta línea baja
        ' o.k. buscamos linea alta

        LineaBaseAlta = BuscarLineaBaseAlta()

        LineaBaseBaja = BuscarLineaBaseBaja()

        Dim Cuenta As Integer = 0
        ' Widens the band one row each way per pass until it spans MaxAltoCaracter rows, clamped
        ' to rows 1 through alto - 1. Cuenta ends the loop when both clamps hold and the gap
        ' cannot grow. Example: Alta 40 and Baja 46, with the gap 4 short of the target, take two
        ' passes and end at 38 and 48.
        While LineaBaseBaja - LineaBaseAlta < InfoCaracter.MaxAltoCaracter And Cuenta <= InfoCaracter.MaxAltoCaracter
            Cuenta += 1
            LineaBaseBaja += 1
            LineaBaseAlta -= 1
            If LineaBaseAlta < 1 Then LineaBaseAlta = 1
            If LineaBaseBaja >= alto Then LineaBaseBaja = alto - 1
        End While

        ' si no es nothing dibujamos rectangulos 
        If Not IsNothing(Previsualizador) Then
            ' dibujamos rectángulos
            _PicImaging.DrawRectangle(_PunteroAImagen, 15, LineaBase, ancho - 30, 1, 1, Drawing.Color.Green, False)
            _PicImaging.DrawRectangle(_PunteroAImagen, 15, LineaBaseAlta, ancho - 30, 1, 1, Drawing.Color.Blue, False)
            _PicImaging.DrawRectangle(_PunteroAImagen, 15, LineaBaseBaja, ancho - 30, 1, 1, Drawing.Color.Red, False)
            Previsualizador.Redraw()
        End If


        _PicImaging.ReleaseGdPictureImage(_ClonImage)
    End Sub

    ''' <summary>
    ''' Returns the row with the fewest white pixels; the strict comparison keeps the highest row on
    ''' ties. It also sets _IndiceEnBarridoLineaBase, _CantidadBlancoLineaBase and
    ''' _ValorBlancoMásRepetido for the outward searches.
    ''' </summary>
    Private Function BuscarLineaBaseBusqueda( _
    ByVal AltoTotalImagen As Integer, ByVal LargoTotalImagen As Integer, _
    ByVal BordeSuperior As Integer, ByVal BordeInferior As Integer _
    ) As Integer

        Dim InicioDeBarrido As Integer = BordeSuperior
        Dim FinDeBarrido As Integer = AltoTotalImagen - BordeInferior
        Dim AlturaEncontrada As Integer = 1

        Dim MenorCantidadBlanco As Integer = Integer.MaxValue

        Dim AreaDeBarrido As Integer
        Dim ImagenClon As Integer
        Dim CantidadBlanco As Integer
        For AreaDeBarrido = InicioDeBarrido To FinDeBarrido
            ImagenClon = _PicImaging.CreateClonedGdPictureImageArea(_ClonImage, 15, AreaDeBarrido, LargoTotalImagen - 20, 1)
            CantidadBlanco = CInt(_PicImaging.CountColor(ImagenClon, Drawing.Color.White))

            _Barrido.Add(New ElementoBarrido With {.Altura = AreaDeBarrido, .CantidadBlanco = CantidadBlanco})
            If CantidadBlanco < MenorCantidadBlanco Then
                MenorCantidadBlanco = CantidadBlanco
                AlturaEncontrada = AreaDeBarrido
                _IndiceEnBarridoLineaBase = _Barrido.Count - 1
            End If

            _PicImaging.ReleaseGdPictureImage(ImagenClon)

        Next
        _CantidadBlancoLineaBase = MenorCantidadBlanco

        _ValorBlancoMásRepetido = _Barrido.GroupBy(Function(c) c.CantidadBlanco).OrderByDescending(Function(g) g.Count).Take(1).Select(Function(g) g.Key).First()

        Return AlturaEncontrada
    End Function

    ''' <summary>
    ''' Walks upward at most MaxAltoCaracter entries. It returns the first row where base*100/count
    ''' &lt; 75 or count reaches 98.4% of the most repeated count. Example: with base 300 and mode
    ''' 1000, a row of 450 gives 66.7 and a row of 990 gives 99.0, and either is returned. If no row
    ''' matches, the limit row is returned.
    ''' </summary>
    Private Function BuscarLineaBaseAlta() As Integer

        Dim indiceEncontrado As ElementoBarrido

        Dim InicioDeBusqueda As Integer
        InicioDeBusqueda = _IndiceEnBarridoLineaBase - InfoCaracter.MaxAltoCaracter

        If InicioDeBusqueda < 1 Then
            InicioDeBusqueda = 1
        End If

        Dim PorcentajeCantidadBlancoMínima As Double
        Dim PorcentajeCantidadBlancoMásRepetido As Double

        ' A darkest row above 90% of the typical count means no clear band, so the limit returns
        ' unscanned; base 950 with mode 1000 gives 95.
        If (_CantidadBlancoLineaBase * 100) / _ValorBlancoMásRepetido > 90 Then
            Return _Barrido(InicioDeBusqueda).Altura
        End If

        For I As Integer = _IndiceEnBarridoLineaBase - 1 To InicioDeBusqueda Step -1
            indiceEncontrado = _Barrido(I)
            PorcentajeCantidadBlancoMínima = ((_CantidadBlancoLineaBase * 100) / indiceEncontrado.CantidadBlanco)
            PorcentajeCantidadBlancoMásRepetido = (indiceEncontrado.CantidadBlanco * 100 / _ValorBlancoMásRepetido)

            If PorcentajeCantidadBlancoMínima < 75 Or PorcentajeCantidadBlancoMásRepetido >= 98.4 Then
                Return indiceEncontrado.Altura
            End If
        Next

        Return _Barrido(InicioDeBusqueda).Altura

    End Function


    ''' <summary>
    ''' Mirror of BuscarLineaBaseAlta walking downward, with the end clamped to the last entry of
    ''' _Barrido; here the background test needs the ratio strictly above 98.4.
    ''' </summary>
    Private Function BuscarLineaBaseBaja() As Integer

        Dim indiceEncontrado As ElementoBarrido

        Dim FinDeBusqueda As Integer
        FinDeBusqueda = _IndiceEnBarridoLineaBase + InfoCaracter.MaxAltoCaracter

        If FinDeBusqueda > _Barrido.Count - 1 Then
            FinDeBusqueda = _Barrido.Count - 1
        End If

        Dim PorcentajeCantidadBlancoMínima As Double
        Dim PorcentajeCantidadBlancoMásRepetido As Double

        If (_CantidadBlancoLineaBase * 100) / _ValorBlancoMásRepetido > 90 Then
            Return _Barrido(FinDeBusqueda).Altura
        End If


        For I As Integer = _IndiceEnBarridoLineaBase + 1 To FinDeBusqueda
            indiceEncontrado = _Barrido(I)
            PorcentajeCantidadBlancoMínima = ((_CantidadBlancoLineaBase * 100) / indiceEncontrado.CantidadBlanco)
            PorcentajeCantidadBlancoMásRepetido = (indiceEncontrado.CantidadBlanco * 100 / _ValorBlancoMásRepetido)

            If PorcentajeCantidadBlancoMínima < 75 Or PorcentajeCantidadBlancoMásRepetido > 98.4 Then
                Return indiceEncontrado.Altura
            End If
        Next

        Return _Barrido(FinDeBusqueda).Altura

    End Function

End Class

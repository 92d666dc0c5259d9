Imports GdPicture9
Imports Lorvivex.CMC7Reader.Interfaces
Imports System.Threading.Tasks
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.IO


''' <summary>
''' Turns an image and a list of character boxes into one CMC7 result per box by matching each
''' cropped glyph against stored Pearson patterns. The image handle belongs to the caller, and
''' ReconocerCaracteres alters that image in place.
''' </summary>
Friend Class ReconocedorDeCaracteres
    Private Property _PunteroAImagen As Integer
    Private Property _PicImaging As GdPictureImaging
    Private Property _ListaDelimitaciones As List(Of DelimitacionDeCaracter)
    Private Property _PathDePatrones As String
    Sub New(ByVal PicImaging As GdPictureImaging, ByVal PunteroAImagen As Integer, ByVal ListaDelimitaciones As List(Of DelimitacionDeCaracter), PathDePatrones As String)
        _PicImaging = PicImaging
        _PunteroAImagen = PunteroAImagen
        _ListaDelimitaciones = ListaDelimitaciones
        _PathDePatrones = PathDePatrones

    End Sub
    ''' <summary>
    ''' Rejects any enum value ordered before S3, so only the special symbols can get a custom
    ''' display string, which is stored in ConfigMostrarCaracteres under that symbol.
    ''' </summary>
    Public Sub EstablecerCadenaCMC7(ByVal CaracterCMC7 As EnumCMC7, ByVal CadenaAMostrar As String)
        If CaracterCMC7 < EnumCMC7.S3 Then
            Throw New Exception("Solo se pueden establecer cadenas personalizadas para los caracteres especiales.")
        End If
        ConfigMostrarCaracteres.ConfiguracionMostrarCaracteres(CaracterCMC7) = CadenaAMostrar
    End Sub
    'Queremos hacer un repaso genérico de los distintos tipos de caracter
    Public Function ReconocerCaracteres(Optional ByVal GuardarPatronesPearson As Boolean = False) As List(Of ICMC7Character)
        ' Contrast is stretched on the caller's image itself, not on a copy, so the stretched
        ' version is what every later step and the caller see.
        _PicImaging.FxStretchContrast(_PunteroAImagen)

        'Comparamos los patrones
        Return PasadaPearson(GuardarPatronesPearson)
    End Function

    ''' <summary>
    ''' Results come back in the same order as _ListaDelimitaciones: a working copy is eroded and
    ''' binarised, one sub-image is cropped per box, two worker threads match them, and every
    ''' sub-image and the copy are released before returning.
    ''' </summary>
    Private Function PasadaPearson(Optional ByVal guardarPatrones As Boolean = False) As List(Of ICMC7Character)

        Dim repositorio As RepositorioPatronesPearson = RepositorioPatronesPearson.Instance
        Dim CaracteresReconocidos As New List(Of ICMC7Character)
        Dim indice As Integer = 0
        Dim ImageToCropPt As Integer
        Dim comparadorPearson As New ComparadorDePatronesPearson
        Dim extractorPearson As New CalculadorDePatronesPearson


        'CargarUnInstanteLos patrones
        ImageToCropPt = _PicImaging.CreateClonedGdPictureImage(_PunteroAImagen)
        ' Erosion and binarisation run on the clone, so _PunteroAImagen keeps its grey levels;
        ' GuardarDelimitaciones repeats both steps so its saved crops match what is compared here.
        _PicImaging.FxErode(ImageToCropPt)
        _PicImaging.ConvertTo1BppAT(ImageToCropPt, 15)

        'Llamada ficticia para guardar la imagen
        If guardarPatrones Then
            Me.GuardarDelimitaciones(_ListaDelimitaciones)
        End If


        ' The repository is a shared instance, so patterns are read from _PathDePatrones only when
        ' it is still unloaded at this point.
        If Not repositorio.IsLoaded Then
            repositorio.CargarDesdeArchivo(_PathDePatrones)
        End If

        'Primera criba: miramos las dimensiones
        Dim ListaBitmaps As New List(Of Integer)
        ' A placeholder result is added for every box before the parallel loop, so workers only
        ' write into existing slots and never add to the list concurrently; an empty box list
        ' gives an empty result.
        For i As Integer = 0 To _ListaDelimitaciones.Count - 1
            ListaBitmaps.Add(_PicImaging.CreateClonedGdPictureImageArea(ImageToCropPt, _ListaDelimitaciones(i).Left, _ListaDelimitaciones(i).Top, _ListaDelimitaciones(i).Width, _ListaDelimitaciones(i).Height))
            CaracteresReconocidos.Add(New CaracterCMC7)
        Next

        Dim opciones As New ParallelOptions
        opciones.MaxDegreeOfParallelism = 2
        ' Iteration i receives box i, crop i and placeholder i; both threads share the comparer
        ' and extractor instances.
        Parallel.For(0, _ListaDelimitaciones.Count, opciones, Sub(i)
                                                                  ParallelProcessing(i, CaracteresReconocidos(i), ListaBitmaps(i), comparadorPearson, extractorPearson)
                                                              End Sub)

        _PicImaging.ReleaseGdPictureImage(ImageToCropPt)
        ListaBitmaps.ForEach(Sub(i) _PicImaging.ReleaseGdPictureImage(i))
        Return CaracteresReconocidos
    End Function

    Private Sub ParallelProcessing(Index As Integer, ByRef result As ICMC7Character, ptrImage As Integer, comparador As ComparadorDePatronesPearson, extractor As CalculadorDePatronesPearson)
        'Calculamos el patrón basado en intensidad y cogemos la TOP3. No las verificará y nos quedaremos sólo con la primera ó bien las más altas
        'Realizamos una comparación con todos los patrones de todos los caracteres, y solo guardamos los que estén por encima del 60% de similitud.
        'Máximo 3.

        Try
            ' Any exception in this block is swallowed, so the slot keeps whatever was set before
            ' the failure, possibly only its placeholder values.
            Dim delimitacion As DelimitacionDeCaracter = _ListaDelimitaciones(Index)
            ' A missing box or a zero image handle marks the slot as not detected and sets neither
            ' confidence nor delimitation.
            If IsNothing(delimitacion) Or ptrImage = 0 Then
                result.Character = EnumCMC7.NoDetectado
                Exit Sub
            End If

            ' Every crop is stretched to the fixed 33 by 39 size, so each pattern is extracted
            ' from an image of the same size whatever the box size.
            _PicImaging.Resize(ptrImage, InfoCaracter.MaxAnchoCaracter, InfoCaracter.MaxAltoCaracter, InterpolationMode.HighQualityBicubic)
            Dim patternpearson As PatronPearsonBooleano = extractor.CalcularPatron(_PicImaging.GetBitmapFromGdPictureImage(ptrImage))
            Dim Match As ResultadoComparadorPatronesPearson = comparador.CompararPatronPearson(patternpearson)
            result.Character = Match.CaracterMatch
            result.Confidence = Match.Score
            result.Delimitation = delimitacion
            ' Scores under 0.3 are discarded: a best score of 0.25 leaves NoDetectado with
            ' confidence 0, while the delimitation stays set.
            If Match.Score < 0.3 Then
                result.Character = EnumCMC7.NoDetectado
                result.Confidence = 0
            End If
        Catch
        End Try


    End Sub

    'Guarda cada delimitación como imagen en la carpeta, con un nombre derivado del hash de la imagen.
    Private Sub GuardarDelimitaciones(delimitacion As List(Of DelimitacionDeCaracter))
        Dim ptTmp As Integer = -1
        Dim pt As Integer
        Dim nombreArchivoImagenReconocida As String = String.Empty
        Dim fullpathImagenToFind As String
        Dim newBmp As Bitmap

        ' Crops are written to this fixed folder, which must exist, because Directory.GetFiles
        ' throws when it does not.
        Dim carpeta As String = "C:\DevTemp\"
        'Creamos una copia de la original, asi podemos guardar la variable sin que afecte al conjunto. 
        pt = _PicImaging.CreateClonedGdPictureImage(_PunteroAImagen)
        _PicImaging.FxErode(pt)
        _PicImaging.ConvertTo1BppAT(pt, 15)

        For Each pDelimitacion As DelimitacionDeCaracter In delimitacion
            ptTmp = _PicImaging.CreateClonedGdPictureImageArea(pt, pDelimitacion.Left, pDelimitacion.Top, pDelimitacion.Width, pDelimitacion.Height)
            _PicImaging.Resize(ptTmp, InfoCaracter.MaxAnchoCaracter, InfoCaracter.MaxAltoCaracter, InterpolationMode.HighQualityBicubic)
            newBmp = _PicImaging.GetBitmapFromGdPictureImage(ptTmp)

            'Generación del nombre de la imagen.
            Dim md5 As New Security.Cryptography.MD5CryptoServiceProvider
            Dim st As New IO.MemoryStream
            newBmp.Save(st, System.Drawing.Imaging.ImageFormat.Bmp)
            Dim bytes As Byte() = md5.ComputeHash(st.ToArray())

            'Ahora lo ponemos bonito.
            nombreArchivoImagenReconocida = bytes.Select(Function(i) i.ToString()).Aggregate(Function(i, j) i & "-" & j)
            nombreArchivoImagenReconocida &= ".bmp"

            ' The whole folder tree is searched, so a crop already saved in any subfolder is not
            ' written again.
            fullpathImagenToFind = Directory.GetFiles(carpeta, nombreArchivoImagenReconocida, SearchOption.AllDirectories).FirstOrDefault
            If IsNothing(fullpathImagenToFind) Then
                newBmp.Save(carpeta & nombreArchivoImagenReconocida)
            End If
            _PicImaging.ReleaseGdPictureImage(ptTmp)
        Next

        _PicImaging.ReleaseGdPictureImage(pt)



    End Sub
End Class

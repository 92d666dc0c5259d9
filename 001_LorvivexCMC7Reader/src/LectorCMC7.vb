Imports Lorvivex.CMC7Reader.Interfaces
Imports GdPicture9
Imports System.Drawing

Public Class LectorCMC7
    Implements Interfaces.ICMC7Reader

    Private _PathDePatrones As String
    Protected Property _PicImaging As GdPictureImaging


    ''' <summary>
    ''' Path to the file containing the patterns for Neuronal Recognition
    ''' </summary>
    Public Property PatternFilePath As String Implements ICMC7Reader.PatternFilePath
        Set(value As String)
            _PathDePatrones = value
        End Set
        Get
            Return _PathDePatrones
        End Get
    End Property

    Private Property GDPictureLicenser As New GDPictureLicenser
    Private Property Redimensionador As RedimensionadorA300
    Private Property RecZonacmc7 As RecortadorZonaCMC7
    Private Property DelimDeCaracteres As DelimitadorDeCaracteres
    Private Property Reconocedor As ReconocedorDeCaracteres
    Private Property EliminadorDeFirma As EliminadorDeFirma
    Private Property RepasoEuristico As New RepasoEuristico

    ''' <summary>
    ''' Constructor, a picture object received as parameter will be used to handle pictures to be readed
    ''' </summary>
    ''' <param name="PicImaging">An initialized GDPictureImaging object, 
    ''' GDPictureKey must be set BEFORE UI is loaded</param>
    ''' <param name="PathDePatrones">File containing patterns for CMC7 calibration</param>
    Sub New(ByVal PicImaging As GdPictureImaging, ByVal PathDePatrones As String)
        _PicImaging = PicImaging
        If Not System.IO.File.Exists(PathDePatrones) Then
            Throw New System.IO.FileNotFoundException("El Archivo especificado no existe")
        End If
        _PathDePatrones = PathDePatrones
    End Sub
    ''' <summary>
    ''' Constructor, a new picture object will be initialized and used to handle pictures to be readed
    ''' </summary>
    ''' <param name="PathDePatrones">path to file containing patterns for CMC7 recognition</param>
    Sub New(ByVal PathDePatrones As String)
        If Not System.IO.File.Exists(PathDePatrones) Then
            Throw New System.IO.FileNotFoundException("El Archivo especificado no existe")
        End If
        _PicImaging = New GdPictureImaging
        GDPictureLicenser.SetGDPictureKey()
        _PathDePatrones = PathDePatrones
    End Sub
    ''' <summary>
    '''  Constructor, a new picture object will be initialized 
    '''  You must set PatternFilePath to continue
    ''' </summary>
    Sub New()
        _PicImaging = New GdPictureImaging
        GDPictureLicenser.SetGDPictureKey()
    End Sub

    ''' <summary>
    ''' Allows to set a custom string for any special character
    ''' </summary>
    ''' <param name="CaracterCMC7">Enum value that represents a CMC7 special character</param>
    ''' <param name="CadenaAMostrar">String to set</param>
    ''' <exception cref="System.Exception">Throws any exception if CaracterCMC7 do not represents
    ''' a valid CMC7 special character</exception>
    Public Sub ConfigureSpecialCharacter(ByVal CaracterCMC7 As Interfaces.EnumCMC7, ByVal CadenaAMostrar As String) Implements ICMC7Reader.ConfigureSpecialCharacter
        If CaracterCMC7 < Interfaces.EnumCMC7.S3 Then Throw New System.Exception("Solo se pueden establecer cadenas personalizadas para los caracteres especiales.")

        If Not ConfigMostrarCaracteres.ConfiguracionMostrarCaracteres.ContainsKey(CaracterCMC7) Then
            ConfigMostrarCaracteres.ConfiguracionMostrarCaracteres.Add(CaracterCMC7, CadenaAMostrar)
        Else
            ConfigMostrarCaracteres.ConfiguracionMostrarCaracteres(CaracterCMC7) = CadenaAMostrar
        End If
    End Sub

    ''' <summary>
    ''' Reads the CMC7 from an image identified by PunteroAImagen, the Image is readed from start to end
    ''' So if theres a signature above the CMC7 code, the result can contains noise from that signature
    ''' </summary>
    ''' <param name="PunteroAImagen">Pointer to an image under Memory Management of GdPicture.NET Library</param>
    ''' <returns>An ICMC7Read</returns>
    ''' <remarks>Supposes image rotation not greater than 30°</remarks>
    Public Function ObtenerCMC7(ByVal PunteroAImagen As Integer) As Interfaces.ICMC7Read

        If Not CheckLicense() Then
            Dim rta As New LecturaCMC7
            rta.Error = True
            rta.ErrorMessage = "License not found / No Dispone de Licencia"
            Return rta
        End If

        'Evaluar punteros a imagen
        If PunteroAImagen <= 0 Then Throw New ArgumentException("Puntero a la imagen erroneo")

        'Creo el Redimensionador
        Redimensionador = New RedimensionadorA300(_PicImaging, PunteroAImagen)
        RecZonacmc7 = New RecortadorZonaCMC7(_PicImaging, PunteroAImagen)
        DelimDeCaracteres = New DelimitadorDeCaracteres(_PicImaging, PunteroAImagen)

        EliminadorDeFirma = New EliminadorDeFirma(_PicImaging, PunteroAImagen)

        'Primer Paso, Redimensión
        Redimensionador.Redimensionar()

        RecZonacmc7.RecortarOriginal()


        EliminadorDeFirma.Eliminar()

        'Segundo Paso, Delimitar Caracteres
        Dim DelimitacionesDeCaracter As List(Of DelimitacionDeCaracter)
        DelimitacionesDeCaracter = DelimDeCaracteres.Delimitar(15)

        'Comparo el Código de los caracteres

        Reconocedor = New ReconocedorDeCaracteres(_PicImaging, PunteroAImagen, DelimitacionesDeCaracter, _PathDePatrones)
        Dim Caracteres As List(Of ICMC7Character)

        Caracteres = Reconocedor.ReconocerCaracteres(False)

        'Repetir si el código es 10 y mayor de 3 caracteres
        If Caracteres.Count > 3 AndAlso Not Caracteres(0).Character = Interfaces.EnumCMC7.F10 Then
            'Si detecté firma, proceso nuevamente, pero con el offset
            Dim PosiblePrimerCaracter =
            (From c In Caracteres
            Where c.Character = Interfaces.EnumCMC7.F10
            ).FirstOrDefault

            If Not IsNothing(PosiblePrimerCaracter) Then
                'Segundo Paso, Delimitar Caracteres
                DelimitacionesDeCaracter = DelimDeCaracteres.Delimitar(PosiblePrimerCaracter.Delimitation.Left - 1)

                'Comparo el Código de los caracteres

                Reconocedor = New ReconocedorDeCaracteres(_PicImaging, PunteroAImagen, DelimitacionesDeCaracter, _PathDePatrones)

                Caracteres = Reconocedor.ReconocerCaracteres(False)
            End If
        End If


        Dim lectura As New LecturaCMC7(Caracteres)

        lectura = RepasoEuristico.Repasar(lectura)

        Return lectura


    End Function

    Private Function ReadCMC7(PunteroAImagen As Integer) As ICMC7Read Implements ICMC7Reader.ReadCMC7
        Return ObtenerCMC7(PunteroAImagen)
    End Function

    ''' <summary>
    ''' Reads the CMC7 from a Bitmap image
    ''' </summary>
    ''' <returns>An ICMC7Read</returns>
    Public Function ObtenerCMC7(ByVal bmp As System.Drawing.Bitmap) As Interfaces.ICMC7Read

        If IsNothing(bmp) Then Throw New ArgumentException("Imagen erronea")

        Dim PunteroAImagen = _PicImaging.CreateGdPictureImageFromBitmap(bmp)
        Try
            Return ObtenerCMC7(PunteroAImagen)
        Finally
            _PicImaging.ReleaseGdPictureImage(PunteroAImagen)
        End Try

    End Function

    Private Function ReadCMC7(bmp As Bitmap) As ICMC7Read Implements ICMC7Reader.ReadCMC7
        Return ObtenerCMC7(bmp)
    End Function

    ''' <summary>
    ''' Reads the CMC7 in a Partial Cheque Image, means image cropped to show only de CMC7 code
    ''' </summary>
    ''' <param name="PunteroAImagen">Pointer to an image under Memory Management of GdPicture.NET Library</param>
    ''' <returns>An ICMC7Read</returns>
    Public Function ObtenerCMC7DeImagenParcial(ByVal PunteroAImagen As Integer) As Interfaces.ICMC7Read
        If Not CheckLicense() Then
            Dim rta As New LecturaCMC7
            rta.Error = True
            rta.ErrorMessage = "License not found / No Dispone de Licencia"
            Return rta
        End If

        'Evaluar punteros a imagen
        If PunteroAImagen <= 0 Then Throw New ArgumentException("Puntero a la imagen erroneo")

        'Creo el Redimensionador
        Redimensionador = New RedimensionadorA300(_PicImaging, PunteroAImagen)
        DelimDeCaracteres = New DelimitadorDeCaracteres(_PicImaging, PunteroAImagen)
        EliminadorDeFirma = New EliminadorDeFirma(_PicImaging, PunteroAImagen)

        'Primer Paso, Redimensión
        Redimensionador.Redimensionar()


        EliminadorDeFirma.Eliminar()

        'Segundo Paso, Delimitar Caracteres
        Dim DelimitacionesDeCaracter As List(Of DelimitacionDeCaracter)
        DelimitacionesDeCaracter = DelimDeCaracteres.Delimitar(15)

        'Comparo el Código de los caracteres

        Reconocedor = New ReconocedorDeCaracteres(_PicImaging, PunteroAImagen, DelimitacionesDeCaracter, _PathDePatrones)
        Dim Caracteres As List(Of ICMC7Character)

        Caracteres = Reconocedor.ReconocerCaracteres(False)

        'Repetir si el código es 10 y mayor de 3 caracteres
        If Caracteres.Count > 3 AndAlso Not Caracteres(0).Character = Interfaces.EnumCMC7.F10 Then
            'Si detecté firma, proceso nuevamente, pero con el offset
            Dim PosiblePrimerCaracter =
            (From c In Caracteres
            Where c.Character = Interfaces.EnumCMC7.F10
            ).FirstOrDefault

            If Not IsNothing(PosiblePrimerCaracter) Then
                'Segundo Paso, Delimitar Caracteres
                DelimitacionesDeCaracter = DelimDeCaracteres.Delimitar(PosiblePrimerCaracter.Delimitation.Left - 1)

                'Comparo el Código de los caracteres

                Reconocedor = New ReconocedorDeCaracteres(_PicImaging, PunteroAImagen, DelimitacionesDeCaracter, _PathDePatrones)

                Caracteres = Reconocedor.ReconocerCaracteres(False)
            End If
        End If


        Dim lectura As New LecturaCMC7(Caracteres)


        Return lectura

    End Function

    Private Function ReadCMC7FromPartialImage(PunteroAImagen As Integer) As ICMC7Read Implements ICMC7Reader.ReadCMC7FromPartialImage
        Return ObtenerCMC7DeImagenParcial(PunteroAImagen)
    End Function

    ''' <summary>
    ''' Reads the CMC7 in a Partial Cheque Image, means image cropped to show only de CMC7 code
    ''' </summary>
    ''' <param name="bmp">Bitmap to read CMC7 from</param>
    ''' <returns>An ICMC7Read</returns>
    Public Function ObtenerCMC7DeImagenParcial(ByVal bmp As System.Drawing.Bitmap) As Interfaces.ICMC7Read

        If IsNothing(bmp) Then Throw New ArgumentException("Imagen erronea")

        Dim PunteroAImagen = _PicImaging.CreateGdPictureImageFromBitmap(bmp)
        Try
            Return ObtenerCMC7DeImagenParcial(PunteroAImagen)
        Finally
            _PicImaging.ReleaseGdPictureImage(PunteroAImagen)
        End Try

    End Function

    Private Function ReadCMC7FromPartialImage(ByVal bmp As System.Drawing.Bitmap) As Interfaces.ICMC7Read Implements ICMC7Reader.ReadCMC7FromPartialImage
        Return ObtenerCMC7DeImagenParcial(bmp)
    End Function

    Public Function CheckLicense() As Boolean Implements ICMC7Reader.CheckLicense
        Dim Gestor As New LicenseManager

        Return Gestor.CheckLicencia(False)
    End Function

    Public Function AskLicense() As Boolean Implements ICMC7Reader.AskLicense
        Dim Gestor As New LicenseManager

        Return Gestor.CheckLicencia(True)
    End Function


    Public Function ReadCMC7(ByVal Path As String) As ICMC7Read Implements ICMC7Reader.ReadCMC7
        If Not System.IO.File.Exists(Path) Then
            Dim res As New LecturaCMC7
            res.Error = True
            res.ErrorMessage = Path & " file do not exists"
            Return res
        End If
        Using bmp As New Bitmap(Path)
            Return ObtenerCMC7(bmp)
        End Using
    End Function

    Public Function ReadCMC7FromPartialImage(Path As String) As ICMC7Read Implements ICMC7Reader.ReadCMC7FromPartialImage
        If Not System.IO.File.Exists(Path) Then
            Dim res As New LecturaCMC7
            res.Error = True
            res.ErrorMessage = Path & " file do not exists"
            Return res
        End If
        Using bmp As New Bitmap(Path)
            Return ObtenerCMC7DeImagenParcial(bmp)
        End Using
    End Function
End Class

' Stand-in for DigiIdentidad, the ID-document scanning program that hosts the plug-ins, and its
' core library, which cannot be had: the document type and its enums, the plug-in interface, the
' settings helpers and the COM classes, with only the members the project uses. DigiIdentidad's
' settings are read from Ajustes.SettingsPath, a plain XML file on this machine.
Imports System.Drawing
Imports System.Drawing.Imaging
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Xml.Linq
Imports System.Xml.Serialization

Namespace Lorvivex.DigiIdentidad.Core

    Public Enum obmezaSexo
        Desconocido = 0
        Hombre = 1
        Mujer = 2
    End Enum

    ''' <summary>
    ''' Document types. 0 to 2 are the older Spanish ID cards; the second group holds the member
    ''' names of an older version of the library.
    ''' </summary>
    Public Enum obmezaTipoDocumento
        [Error] = -2
        Desconocido = -1
        DNI1976 = 0
        DNI1996 = 1
        DNI2006 = 2
        DNI2015 = 3
        PasaporteAntiguo = 4
        PasaporteBiometrico = 5
        PermisoDeResidencia = 6
        NIEAntiguo = 7
        PermisoDeConducir = 8
        DNI = 10
        DNIAntiguo = 11
        DNIElectronico = 12
        Pasaporte = 13
        PermisoResidencia = 14
        NIE = 15
        NIF = 16
        CarnetConducir = 17
        TarjetaCredito = 18
        Otros = 19
    End Enum

    Public Enum EnumFormatosImagen
        JPG
        PNG
        TIFF
        BMP
    End Enum

    ''' <summary>
    ''' JPEG compression: minima keeps the most quality.
    ''' </summary>
    Public Enum EnumCompresion
        minima
        media
        maxima
    End Enum

    ''' <summary>
    ''' The scanned document's data, as the plug-ins and SVED read it.
    ''' </summary>
    <Serializable>
    Public Class IntnDocumentoIdentidad
        Public Property NumeroDocumento As String
        Public Property TipoDeDocumento As obmezaTipoDocumento
        Public Property TipoDeDocumentoAnverso As obmezaTipoDocumento
        Public Property RutaImagenAnverso As String
        Public Property RutaImagenReverso As String
        Public Property RutaImagenFoto As String
        Public Property RutaImagenFirma As String
        Public Property MRZ As String
        Public Property NombrePropio As String
        Public Property NombrePropioBis As String
        Public Property NombreApellidoPrimero As String
        Public Property NombreApellidoPrimeroBis As String
        Public Property NombreApellidoSegundo As String
        Public Property NombreApellidoSegundoBis As String
        Public Property NombrePadres As String
        Public Property Sexo As obmezaSexo
        Public Property FechaNacimiento As String
        Public Property FechaNacimientoCaraA As String
        Public Property FechaExpedicion As String
        Public Property FechaCaducidad As String
        Public Property CodigoPais As String
        Public Property Nacion As String
        Public Property LugarNacimiento As String
        Public Property ProvinciaNacimiento As String
        Public Property Domicilio As String
        Public Property Localidad As String
        Public Property Provincia As String
    End Class

    <Serializable>
    Public Class obmezaDocumentoIdentidad
        Inherits IntnDocumentoIdentidad

        Public Function Clone() As obmezaDocumentoIdentidad
            Return DirectCast(MemberwiseClone(), obmezaDocumentoIdentidad)
        End Function

        Public Sub SerializaraXML(path As String)
            Using stream As New FileStream(path, FileMode.Create)
                Call New XmlSerializer(GetType(obmezaDocumentoIdentidad)).Serialize(stream, Me)
            End Using
        End Sub

        ''' <summary>
        ''' Writes the front and back images into the folder in the given format and points the
        ''' paths at the new files (anverso.ext, reverso.ext).
        ''' </summary>
        Public Sub GuardarImagenesComo(carpeta As String, formato As EnumFormatosImagen, compresion As EnumCompresion)
            Directory.CreateDirectory(carpeta)
            If Not String.IsNullOrEmpty(RutaImagenAnverso) Then RutaImagenAnverso = Guardar(RutaImagenAnverso, Path.Combine(carpeta, "anverso"), formato, compresion)
            If Not String.IsNullOrEmpty(RutaImagenReverso) Then RutaImagenReverso = Guardar(RutaImagenReverso, Path.Combine(carpeta, "reverso"), formato, compresion)
        End Sub

        Private Shared Function Guardar(origen As String, destinoSinExtension As String, formato As EnumFormatosImagen, compresion As EnumCompresion) As String
            Dim destino = destinoSinExtension & "." & formato.ToString().ToLower()
            Using imagen As New Bitmap(origen)
                If formato = EnumFormatosImagen.JPG Then
                    Dim codec = ImageCodecInfo.GetImageEncoders().First(Function(c) c.FormatID = ImageFormat.Jpeg.Guid)
                    Using parametros As New EncoderParameters(1)
                        parametros.Param(0) = New EncoderParameter(Encoder.Quality, {95L, 75L, 50L}(compresion))
                        imagen.Save(destino, codec, parametros)
                    End Using
                Else
                    imagen.Save(destino, {ImageFormat.Jpeg, ImageFormat.Png, ImageFormat.Tiff, ImageFormat.Bmp}(formato))
                End If
            End Using
            Return destino
        End Function
    End Class

    ''' <summary>
    ''' DigiIdentidad's settings on this machine: a plain XML file whose root holds one element per
    ''' setting and Clave elements (attributes Seccion and Nombre) for the custom keys.
    ''' </summary>
    Public NotInheritable Class Ajustes
        Public Shared ReadOnly Property SettingsPath As String =
            Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "Lorvivex", "DigiIdentidad", "DigiIdentidad.xml")

        Private Shared Function Raiz() As XElement
            If Not File.Exists(SettingsPath) Then Return New XElement("DigiIdentidad")
            Return XDocument.Load(SettingsPath).Root
        End Function

        Public Shared Function Leer(nombre As String) As String
            Dim elemento = Raiz().Element(nombre)
            Return If(elemento Is Nothing, String.Empty, elemento.Value)
        End Function

        Public Shared Function LeerClave(seccion As String, nombre As String) As String
            Dim clave = Raiz().Elements("Clave").FirstOrDefault(Function(e) CStr(e.Attribute("Seccion")) = seccion AndAlso CStr(e.Attribute("Nombre")) = nombre)
            Return If(clave Is Nothing, String.Empty, clave.Value)
        End Function
    End Class

    ''' <summary>
    ''' COM factory (ProgId Lorvivex.DigiIdentidad.Core.obmezaFactoria).
    ''' </summary>
    <ProgId("Lorvivex.DigiIdentidad.Core.obmezaFactoria")>
    Public Class obmezaFactoria
        Public Function CrearIConfig() As obmezaConfig
            Return New obmezaConfig()
        End Function
    End Class

    Public Class obmezaConfig
        ''' <summary>
        ''' The configured scanner, e.g. ScanSnap_SV600.
        ''' </summary>
        Public ReadOnly Property EscanerNombre As String
            Get
                Return Ajustes.Leer("EscanerNombre")
            End Get
        End Property
    End Class
End Namespace

Namespace Lorvivex.DigiIdentidad.Core.Configuracion
    ''' <summary>
    ''' COM access to the custom keys (ProgId Lorvivex.DigiIdentidad.Core.Configuracion.ConfiguracionCOM).
    ''' </summary>
    <ProgId("Lorvivex.DigiIdentidad.Core.Configuracion.ConfiguracionCOM")>
    Public Class ConfiguracionCOM
        Public Function LeerClavePersonalizada(seccion As String, clave As String) As String
            Return Ajustes.LeerClave(seccion, clave)
        End Function
    End Class
End Namespace

Namespace Lorvivex.DigiIdentidad.Integracion.EscanIdentidad
    ''' <summary>
    ''' The plug-in interface: the host hands each finished document to GuardarDocumento, then
    ''' calls Limpiar.
    ''' </summary>
    Public Interface IObmezaDocumentoIdentidadExternalProcessing
        Function GuardarDocumento(currentDoc As Core.obmezaDocumentoIdentidad, ByRef strMensajeError As String) As Boolean
        Sub Limpiar()
    End Interface
End Namespace

Namespace Lorvivex.DigiIdentidad.Integracion
    ''' <summary>
    ''' DigiIdentidad's folders for the plug-ins, from its settings.
    ''' </summary>
    Public Class DigiIdentidadHelper
        Public Function GetRaizIdentidad() As String
            Return Core.Ajustes.Leer("RaizIdentidad")
        End Function

        Public Function RutaCarpetasImagenesSinProcesar() As String
            Return Core.Ajustes.Leer("RutaCarpetasImagenesSinProcesar")
        End Function

        Public Function GetGuardarParaDebug() As Boolean
            Return Core.Ajustes.Leer("GuardarParaDebug").Equals("true", StringComparison.OrdinalIgnoreCase)
        End Function
    End Class
End Namespace

Namespace Lorvivex.DigiIdentidad.DigiIdentidad
    ''' <summary>
    ''' DigiIdentidad's folder options, from its settings.
    ''' </summary>
    Public Module ModOpcionesCarpetas
        Public Function RutaCarpetasExportadosCSV() As String
            Return Core.Ajustes.Leer("RutaCarpetasExportadosCSV")
        End Function

        Public Function RutaCarpetasImagenesProcesadas() As String
            Return Core.Ajustes.Leer("RutaCarpetasImagenesProcesadas")
        End Function

        Public Function RutaCarpetasDatos() As String
            Return Core.Ajustes.Leer("RutaCarpetasDatos")
        End Function

        ''' <summary>
        ''' With crear, the folder is created when missing.
        ''' </summary>
        Public Function RutaCarpetasImagenesSinProcesar(Optional crear As Boolean = False) As String
            Dim ruta = Core.Ajustes.Leer("RutaCarpetasImagenesSinProcesar")
            If crear AndAlso ruta <> "" Then Directory.CreateDirectory(ruta)
            Return ruta
        End Function
    End Module
End Namespace

Namespace Lorvivex.DigiIdentidad.Repositorio
    ''' <summary>
    ''' DigiIdentidad's image repository: each document in root\last two\first\number\ with
    ''' number1.jpg (front), number2.jpg (back) and number.xml, as EscanIdentidad stores it.
    ''' </summary>
    Public Class Repositorio
        Private ReadOnly _raiz As String

        Public Sub New(raiz As String, soloLectura As Boolean)
            _raiz = raiz
        End Sub

        Public ReadOnly Property ExtensionArchivo As String = ".jpg"
        Public Property NumeroDocumento As String
        Public Property RutaCarpetaDocumento As String
        Public Property RutaImagenAnverso As String
        Public Property RutaImagenoReverso As String

        Public Function ExisteObtenDI(numero As String) As Boolean
            If String.IsNullOrEmpty(numero) Then Return False
            Dim carpeta = Path.Combine(_raiz, Right(numero, 2), Left(numero, 1), numero)
            Dim anverso = Path.Combine(carpeta, numero & "1" & ExtensionArchivo)
            If Not File.Exists(anverso) Then Return False
            NumeroDocumento = numero
            RutaCarpetaDocumento = carpeta
            RutaImagenAnverso = anverso
            RutaImagenoReverso = Path.Combine(carpeta, numero & "2" & ExtensionArchivo)
            Return True
        End Function

        Public Function ObtenerObjetoDocumentoIdentiad(numero As String) As Core.obmezaDocumentoIdentidad
            Dim xml = Path.Combine(RutaCarpetaDocumento, numero & ".xml")
            Using stream As New FileStream(xml, FileMode.Open, FileAccess.Read)
                Return DirectCast(New XmlSerializer(GetType(Core.obmezaDocumentoIdentidad)).Deserialize(stream), Core.obmezaDocumentoIdentidad)
            End Using
        End Function
    End Class
End Namespace

Imports System.IO
Imports System.Net
Imports System.Xml.Linq
Imports FOXid.Common.Entities
Imports Lorvivex.DigiIdentidad.Core

''' <summary>
''' The SVED control's own settings: a plain XML file (SettingsPath) that the configuration panel
''' edits.
''' </summary>
Public Module basConf
    Public ReadOnly Property SettingsPath As String =
        Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "Lorvivex", "DigiIdentidad", "SVED.xml")

    Friend Function Leer(nombre As String) As String
        If Not File.Exists(SettingsPath) Then Return String.Empty
        Dim e = XDocument.Load(SettingsPath).Root.Element(nombre)
        Return If(e Is Nothing, String.Empty, e.Value)
    End Function

    Friend Sub Escribir(nombre As String, valor As String)
        Dim d = If(File.Exists(SettingsPath), XDocument.Load(SettingsPath), New XDocument(New XElement("SVED")))
        d.Root.SetElementValue(nombre, valor)
        Directory.CreateDirectory(Path.GetDirectoryName(SettingsPath))
        d.Save(SettingsPath)
    End Sub

    ''' <summary>Open the downloaded report.</summary>
    Public ReadOnly Property AbrirPDFSVED As Boolean
        Get
            Return Leer("AbrirPDFSVED") = "True"
        End Get
    End Property

    ''' <summary>Wait for Iniciar instead of verifying the documents as soon as they load.</summary>
    Public ReadOnly Property IniciarSVEDManual As Boolean
        Get
            Return Leer("IniciarSVEDManual") = "True"
        End Get
    End Property

    ''' <summary>Ask for an assisted verification of each operation.</summary>
    Public ReadOnly Property AsistidasPeticion As Boolean
        Get
            Return Leer("AsistidasPeticion") = "True"
        End Get
    End Property

    Public ReadOnly Property UrlEstadisticas As String
        Get
            Return Leer("UrlEstadisticas")
        End Get
    End Property

    ''' <summary>
    ''' The report of a document: &lt;image name&gt;.pdf in the reports folder (CarpetaInformes) or,
    ''' when that is not set, beside the image; empty when the folder does not exist.
    ''' </summary>
    Public Function GetRutaPDFInforme(rutaImagen As String) As String
        Dim carpeta = Leer("CarpetaInformes")
        If carpeta = "" Then carpeta = Path.GetDirectoryName(rutaImagen)
        If Not Directory.Exists(carpeta) Then Return String.Empty
        Return Path.Combine(carpeta, Path.GetFileNameWithoutExtension(rutaImagen) & ".pdf")
    End Function
End Module

''' <summary>
''' The SVED licence, asked of the licence agent; without one only the configuration is shown.
''' </summary>
Public Class ValidarLicenciaSVED
    Public Function ValidarLicenicaSVED() As Boolean
        Return New Lorvivex.LicenseManagementSystem.ZaldaRen.Main.Agent().InvokeFunction("HaveIRight", {"SVED", "1"}).Response
    End Function
End Class

''' <summary>
''' Opens the SVED statistics page (its address is the setting UrlEstadisticas), when licensed.
''' </summary>
Public Class EstadisticasSVED
    Public Sub NavegarURLUser(validador As ValidarLicenciaSVED)
        If Not validador.ValidarLicenicaSVED() OrElse basConf.UrlEstadisticas = "" Then Return
        Process.Start(basConf.UrlEstadisticas)
    End Sub
End Class

Public Class DescargarFileHelper
    Public Sub DownloadFile(url As String, destino As String)
        Using cliente As New WebClient()
            cliente.DownloadFile(url, destino)
        End Using
    End Sub
End Class

''' <summary>
''' A temporary copy of an image that another program keeps locked.
''' </summary>
Public Class ArchivosTemporalesUtilidades
    Public Function ObtenerRutaArchivoPagina(ruta As String) As String
        Return Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") & Path.GetExtension(ruta))
    End Function
End Class

''' <summary>
''' DigiIdentidad's document type as the SVED service names it.
''' </summary>
Public Class ParseTipoDocumentosIdentidad
    Public Function MappearTipoDocumento(tipo As obmezaTipoDocumento, tipoAnverso As obmezaTipoDocumento) As TipoDocumento
        If tipo = obmezaTipoDocumento.Desconocido OrElse tipo = obmezaTipoDocumento.Error Then tipo = tipoAnverso
        Select Case tipo
            Case obmezaTipoDocumento.DNI1976, obmezaTipoDocumento.DNI1996, obmezaTipoDocumento.DNI2006, obmezaTipoDocumento.DNI2015,
                 obmezaTipoDocumento.DNI, obmezaTipoDocumento.DNIAntiguo, obmezaTipoDocumento.DNIElectronico
                Return TipoDocumento.DNI
            Case obmezaTipoDocumento.PasaporteAntiguo, obmezaTipoDocumento.PasaporteBiometrico, obmezaTipoDocumento.Pasaporte
                Return TipoDocumento.PASAPORTE
            Case obmezaTipoDocumento.PermisoDeResidencia, obmezaTipoDocumento.PermisoResidencia
                Return TipoDocumento.PERMISO_RESIDENCIA
            Case obmezaTipoDocumento.NIEAntiguo, obmezaTipoDocumento.NIE
                Return TipoDocumento.NIE
            Case obmezaTipoDocumento.PermisoDeConducir, obmezaTipoDocumento.CarnetConducir
                Return TipoDocumento.PERMISO_CONDUCIR
            Case Else
                Return TipoDocumento.OTRO
        End Select
    End Function
End Class

''' <summary>
''' Copies the document's fields onto the operation sent for verification.
''' </summary>
Public Class ParseCamposSVED
    Public Property DocID As IntnDocumentoIdentidad
    Public Property OpDetalle As OperacionDetalle

    Public Sub MappearCampos()
        OpDetalle.NumeroDocumento = DocID.NumeroDocumento
        With OpDetalle.DatosPersonales
            .Id = DocID.NumeroDocumento
            .Nombre = DocID.NombrePropio
            .Apellido1 = DocID.NombreApellidoPrimero
            .Apellido2 = DocID.NombreApellidoSegundo
            .FechaNacimiento = DocID.FechaNacimiento
            .FechaCaducidad = DocID.FechaCaducidad
            .Nacionalidad = DocID.Nacion
            .Sexo = If(DocID.Sexo = obmezaSexo.Hombre, "M", If(DocID.Sexo = obmezaSexo.Mujer, "F", ""))
        End With
    End Sub
End Class

''' <summary>
''' The SVED control's log. Logging never fails the caller.
''' </summary>
Public Class SimpleLog
    Public Shared Property LogPath As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "Lorvivex\DigiIdentidad\Log\DigiIdentidad.Integracion.SVED.Core.log")

    Public Shared Sub Log(ByVal strMensaje As String)
        Try
            Directory.CreateDirectory(Path.GetDirectoryName(LogPath))
            File.AppendAllText(LogPath, CStr(Date.Now) & " " & strMensaje & Environment.NewLine)
        Catch ex As Exception
        End Try
    End Sub
End Class

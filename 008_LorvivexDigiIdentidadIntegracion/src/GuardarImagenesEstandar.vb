' Stores a scanned identity document under a root folder, in a subfolder built from its document
' number. GuardarImagenesEstandar has the document write its images as JPG to a temp folder. It
' then moves the front and back to <number>1.jpg and <number>2.jpg, points the document at those
' paths and serializes it to <number>.xml beside them. GenerarIni writes the document's fields
' into <number>.ini through the Win32 profile API. Both methods build the folder with
' GetPathDocumentoIdentidad and create it with CrearDirectorios, and both first rename any earlier
' file with a .z.<timestamp> suffix so it is kept rather than overwritten.
Option Compare Text

Imports System.IO
Imports System.Reflection
Imports Lorvivex.DigiIdentidad.Core

''' <summary>
''' Se refiere a los documentos de identidad que deben estar guardados bajo el directorio Identidad
''' </summary>
Public Class GuardarImagenesEstandar

    ''' <summary>
    ''' Root folder for all documents, set once by the constructor; GetPathDocumentoIdentidad
    ''' prefixes every per-document path with it.
    ''' </summary>
    Protected _directorioRaizIdentidad As String = String.Empty

    Private _helperDigiIdentidad As New DigiIdentidadHelper

    ''' <summary>
    ''' La ruta de la carpeta IDENTIDAD
    ''' </summary>
    Public Sub New(directorioRaizIdentidad As String)
        _directorioRaizIdentidad = directorioRaizIdentidad
    End Sub

#Region "API calls"

    ' === Private API delarations using String Buffer ===
    Private Declare Ansi Function GetPrivateProfileString Lib "kernel32" Alias _
        "GetPrivateProfileStringA" (
    ByVal lpApplicationName As String,
    ByVal lpKeyName As String,
    ByVal lpDefault As String,
    ByVal lpReturnedString As String,
    ByVal nSize As Integer,
    ByVal lpFileName As String) As Integer

    ''' <summary>
    ''' Writes one key=value into a section of the INI file and creates the file if it does not
    ''' exist. A Nothing value is passed as a null pointer, which the Win32 call treats as "delete
    ''' the key", so a field that is Nothing leaves no line at all.
    ''' </summary>
    Private Declare Ansi Function WritePrivateProfileString Lib "kernel32" Alias _
        "WritePrivateProfileStringA" (
    ByVal lpApplicationName As String,
    ByVal lpKeyName As String,
    <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.LPStr)> ByVal lpString As String,
    ByVal lpFileName As String) As Integer

#End Region 'API calls

    Private Class ItemCopia
        Public Sub New(strPathOrigen As String, strPathDestino As String)
            Me.PathOrigen = strPathOrigen
            Me.PathDestino = strPathDestino
        End Sub
        Public Property PathOrigen As String
        Public Property PathDestino As String
    End Class

    ''' <summary>
    ''' 0	DNI
    ''' 1	DNI Antiguo
    ''' 2	Permiso de residencia
    ''' 3	Pasaporte
    ''' 4	NIE
    ''' 5	Permiso de conducir
    ''' 6	Tarjeta de crédito
    ''' 7	Otros
    ''' 8	DNI Electrónico
    ''' </summary>
    Private Enum EscanIdentidadTipoDniEnum
        ''' <summary>
        ''' These integer codes are what GenerarIni writes as DniTipoCodigo. The text written as
        ''' DniTipo is numbered one higher, so DniElectronico = 8 gives "9-DNI Electrónico".
        ''' </summary>
        DNI = 0
        DniAntiguo = 1
        PermisoResidencia = 2
        Pasaporte = 3
        NIE = 4
        PermisoConducir = 5
        TarjetaCredito = 6
        Otros = 7
        DniElectronico = 8
    End Enum

    ''' <summary>
    ''' Devuelve el índice de la cara del documento según el nombre de la propiedad
    ''' </summary>
    ''' <param name="pInfo"></param>
    Private Function GetIndexCara(pInfo As PropertyInfo) As Integer

        ' Matches the property name in lower case, so "RutaImagenAnverso" gives 1 and
        ' "RutaImagenReverso" gives 2, the same digits used in the <number>1.jpg and <number>2.jpg
        ' file names.
        Select Case pInfo.Name.ToLower
            Case "RutaImagenAnverso".ToLower : Return 1
            Case "RutaImagenReverso".ToLower : Return 2
        End Select

        ' Any other property name ends here with an exception.
        Throw New Exception("Nombre de propiedad no esperado al determinar el índice de la cara del documento '" & pInfo.Name & "'")

    End Function

    Public Sub GuardarImagenesEstandar(mydoc As Core.obmezaDocumentoIdentidad)

        SimpleLog.Log("Iniciando 'GuardarImagenesEstandar' ...")

        SimpleLog.Log("Guardando imágenes con Core.obmezaDocumentoIdentidad.GuardarImagenesComo")
        ' The temp subfolder is named after the document number, so two documents being saved do
        ' not share a folder.
        Dim carpetaTemporal As String = Path.Combine(Path.GetTempPath, mydoc.NumeroDocumento)
        mydoc.GuardarImagenesComo(carpetaTemporal, Core.EnumFormatosImagen.JPG, Core.EnumCompresion.minima)
        SimpleLog.Log("Imágenes guardadas")
        SimpleLog.Log("Anverso=" & mydoc.RutaImagenAnverso)
        SimpleLog.Log("Reverso=" & mydoc.RutaImagenReverso)

        ' Example: number 12345678Z gives root\8Z\1\12345678Z (last two characters, first
        ' character, full number).
        Dim rutaDestino As String = GetPathDocumentoIdentidad(mydoc.NumeroDocumento)

        CrearDirectorios(rutaDestino)

        ' This is a file-name prefix inside the folder, not a folder itself; appending "1.jpg"
        ' gives ...\12345678Z\12345678Z1.jpg.
        Dim infoDestino = System.IO.Path.Combine(rutaDestino, mydoc.NumeroDocumento)

        Dim rutaDestinoAnverso As String = infoDestino & "1.jpg"
        Dim rutaDestinoReverso As String = infoDestino & "2.jpg"

        ' Renombramos si hay archivos previos
        Dim listaArchivos As New List(Of String) From {rutaDestinoAnverso, rutaDestinoReverso}
        ' File.Move throws when the target already exists, so earlier images at these exact paths
        ' are renamed first.
        Me.RenombrarImagenesPrevias(listaArchivos)

        SimpleLog.Log("Renombrando " & mydoc.RutaImagenAnverso & " => " & rutaDestinoAnverso)
        ' The front image is moved without a check; an empty or missing front path makes File.Move
        ' throw, and no XML is written.
        File.Move(mydoc.RutaImagenAnverso, rutaDestinoAnverso)

        ' The document is repointed before serializing, so the XML records the final image
        ' locations rather than the temp ones.
        mydoc.RutaImagenAnverso = rutaDestinoAnverso

        ' The back image is optional; when it has no path, no <number>2.jpg is produced.
        If Not String.IsNullOrEmpty(mydoc.RutaImagenReverso) Then
            SimpleLog.Log("Renombrando " & mydoc.RutaImagenReverso & " => " & rutaDestinoReverso)
            File.Move(mydoc.RutaImagenReverso, rutaDestinoReverso)
            mydoc.RutaImagenReverso = rutaDestinoReverso
        End If

        SimpleLog.Log("Copia de archivos terminada. Serializando ..")

        Dim rutaXML As String = System.IO.Path.Combine(rutaDestino, mydoc.NumeroDocumento & ".xml")
        mydoc.SerializaraXML(rutaXML)

        SimpleLog.Log("'GuardarImagenesEstandar' terminó correctamente")

    End Sub

    ''' <summary>
    ''' Writes the INI into the same per-document folder as the images, and is independent of
    ''' GuardarImagenesEstandar apart from that folder.
    ''' </summary>
    Public Sub GenerarIni(myDoc As Core.obmezaDocumentoIdentidad)

        SimpleLog.Log("Iniciando 'GenerarIni' ...")

        Dim rutaDocumentoIdentidad As String = GetPathDocumentoIdentidad(myDoc.NumeroDocumento)

        CrearDirectorios(rutaDocumentoIdentidad)

        Dim archivoINI As String = System.IO.Path.Combine(rutaDocumentoIdentidad, myDoc.NumeroDocumento & ".ini")

        'renombramos el ini si existe
        If File.Exists(archivoINI) Then
            ' Timestamp to one-second resolution. Two renames of the same file within one second
            ' would produce the same name, and File.Move would throw.
            Dim cadenaAuto As String = Now.ToString("yyyy-MM-dd.HH-mm-ss")
            Dim renombrado = Path.GetFileNameWithoutExtension(archivoINI) & ".z." & cadenaAuto & Path.GetExtension(archivoINI)
            Dim renombrado2 = Path.Combine(rutaDocumentoIdentidad, renombrado)
            SimpleLog.Log("Renombrando archivo ini anterior ...")
            SimpleLog.Log(archivoINI & " -> " & renombrado2)
            ' Moving the old INI aside means every key below goes into a fresh file.
            ' WritePrivateProfileString replaces only the keys it writes, so otherwise stale keys
            ' such as an old FechaCaducidad would survive.
            File.Move(archivoINI, renombrado2)
            SimpleLog.Log("Archivo ini anterior renombrado")
        End If

        Dim strSeccion As String = "Datos DI"

        SimpleLog.Log("Creando ini " & archivoINI & " ...")

        WritePrivateProfileString(strSeccion, "DNI", myDoc.NumeroDocumento, archivoINI)

        Dim tipoDocEscanIdentidad As EscanIdentidadTipoDniEnum = MapearTipoDocIdentidad(myDoc.TipoDeDocumento)

        ' VB converts the enum to its numeric text here, so DniTipoCodigo holds for example "8",
        ' not the member name.
        WritePrivateProfileString(strSeccion, "DniTipoCodigo", tipoDocEscanIdentidad, archivoINI)

        ' aunque no se configure bien las provincias si que configuramos el tipo doc
        WritePrivateProfileString(strSeccion, "DniTipo", ObtenerDescripcionTipoDocEscanIdentidad(tipoDocEscanIdentidad), archivoINI)

        WritePrivateProfileString(strSeccion, "NOMBREPROPIO", myDoc.NombrePropio, archivoINI)
        WritePrivateProfileString(strSeccion, "NOMBREPROPIO2", myDoc.NombrePropioBis, archivoINI)

        WritePrivateProfileString(strSeccion, "NombreApellidoPrimero", myDoc.NombreApellidoPrimero, archivoINI)
        WritePrivateProfileString(strSeccion, "NombreApellidoPrimero2", myDoc.NombreApellidoPrimeroBis, archivoINI)

        WritePrivateProfileString(strSeccion, "NombreApellidoSegundo", myDoc.NombreApellidoSegundo, archivoINI)
        WritePrivateProfileString(strSeccion, "NombreApellidoSegundo2", myDoc.NombreApellidoSegundoBis, archivoINI)

        ' dos posibles formatos
        ' dd/MM/yyyy y MM/dd/yyyy

        Dim fechaCaducidad As DateTime = DateTime.MinValue

        ' TryParse uses the current culture, which decides whether dd/MM or MM/dd is read. An
        ' unparsable or empty date writes no key, and a parsed one is always written as
        ' dd-MM-yyyy.
        If DateTime.TryParse(myDoc.FechaCaducidad, fechaCaducidad) Then
            WritePrivateProfileString(strSeccion, "FechaCaducidad", fechaCaducidad.ToString("dd-MM-yyyy"), archivoINI)
        End If

        Dim fechaEmision As DateTime = DateTime.MinValue

        If DateTime.TryParse(myDoc.FechaExpedicion, fechaEmision) Then
            WritePrivateProfileString(strSeccion, "FechaExpedicion", fechaEmision.ToString("dd-MM-yyyy"), archivoINI)
        End If

        WritePrivateProfileString(strSeccion, "CodigoPais", myDoc.CodigoPais, archivoINI)
        WritePrivateProfileString(strSeccion, "Nacion", myDoc.Nacion, archivoINI)


        WritePrivateProfileString(strSeccion, "LugarNacimiento", myDoc.LugarNacimiento, archivoINI)
        WritePrivateProfileString(strSeccion, "ProvinciaNacimiento", myDoc.ProvinciaNacimiento, archivoINI)

        Dim fechaNacimiento As DateTime = DateTime.MinValue

        If DateTime.TryParse(myDoc.FechaNacimiento, fechaNacimiento) Then
            ' dd/MM/yyyy y MM/dd/yyyy
            WritePrivateProfileString(strSeccion, "FechaNacimiento", fechaNacimiento.ToString("dd-MM-yyyy"), archivoINI)
        End If

        ' Reuses the same variable for the birth date read from the front side, stored as
        ' FechaNacimiento2.
        If DateTime.TryParse(myDoc.FechaNacimientoCaraA, fechaNacimiento) Then
            ' dd/MM/yyyy y MM/dd/yyyy
            WritePrivateProfileString(strSeccion, "FechaNacimiento2", fechaNacimiento.ToString("dd-MM-yyyy"), archivoINI)
        End If

        WritePrivateProfileString(strSeccion, "padres", myDoc.NombrePadres, archivoINI)

        ' Hombre maps to "V" and Mujer to "M"; any other value leaves the sexo key out.
        Select Case myDoc.Sexo
            Case Core.obmezaSexo.Hombre
                WritePrivateProfileString(strSeccion, "sexo", "V", archivoINI)
            Case Core.obmezaSexo.Mujer
                WritePrivateProfileString(strSeccion, "sexo", "M", archivoINI)
        End Select

        WritePrivateProfileString(strSeccion, "Calle", myDoc.Domicilio, archivoINI)
        WritePrivateProfileString(strSeccion, "Municipio", myDoc.Localidad, archivoINI)
        WritePrivateProfileString(strSeccion, "prov", myDoc.Provincia, archivoINI)

        SimpleLog.Log("'GenerarIni' terminó correctamente")

    End Sub


    ''' <summary>
    ''' Devuelve la estructura de carpetas bajo el identificador de la persona
    ''' para almacenar ahí ficheros e imágenes
    ''' </summary>
    ''' <param name="strNumeroDocumento">Número de documento</param>
    Public Function GetSubpathDocumentoIdentidad(strNumeroDocumento As String) As String

        ' Right and Left return the whole string when it is shorter than asked, so a one-character
        ' number "A" gives A\A\A.
        Return Path.Combine(Right(strNumeroDocumento, 2), _
                            Left(strNumeroDocumento, 1), strNumeroDocumento)

    End Function

    Public Function GetPathDocumentoIdentidad(strNumeroDocumento As String) As String

        Dim rootdir = Me._directorioRaizIdentidad
        Dim partialDir = GetSubpathDocumentoIdentidad(strNumeroDocumento)

        Return Path.Combine(rootdir, partialDir)

    End Function

    ''' <summary>
    ''' Método recursivo que crea un árbol de carpetas
    ''' </summary>
    ''' <param name="strDirectoryPath"></param>
    Public Sub CrearDirectorios(strDirectoryPath As String)

        ' Climbs the path recursively until it finds an existing ancestor, then creates each
        ' missing level on the way back down, logging each one.
        If Not Directory.Exists(strDirectoryPath) Then

            SimpleLog.Log("Creando directorio " & strDirectoryPath & " ...")

            Dim strParentPath As String = Path.GetDirectoryName(strDirectoryPath)

            If Not Directory.Exists(strParentPath) Then
                CrearDirectorios(strParentPath)
            End If

            Directory.CreateDirectory(strDirectoryPath)

            SimpleLog.Log("Directorio creado " & strDirectoryPath)

        End If


    End Sub

#Region "Renombrar imágenes previas"

    Private Sub RenombrarImagenesPrevias(listaArchivos As List(Of String))

        SimpleLog.Log("Renombrando imágenes anteriores ...")

        ' The query is lazy: both Count and the For Each run File.Exists again on every path.
        Dim archivosExistentes = From archivo In listaArchivos
                                 Where System.IO.File.Exists(archivo)
                                 Select archivo

        If archivosExistentes.Count = 0 Then
            SimpleLog.Log("No hay copias anteriores de las imágenes. Ninguna acción")
            Return
        End If

        ' A single timestamp for the whole batch, so the front and back of one earlier save get
        ' the same suffix.
        Dim cadenaAuto As String = Now.ToString("yyyy-MM-dd.HH-mm-ss")

        For Each archivoI In archivosExistentes

            Dim directorio = System.IO.Path.GetDirectoryName(archivoI)

            ' Example: 12345678Z1.jpg becomes 12345678Z1.z.<timestamp>.jpg in the same folder,
            ' keeping the original extension last.
            Dim renombrado = System.IO.Path.GetFileNameWithoutExtension(archivoI) & ".z." & cadenaAuto & System.IO.Path.GetExtension(archivoI)
            Dim renombrado2 = System.IO.Path.Combine(directorio, renombrado)

            SimpleLog.Log(archivoI & " -> " & renombrado2)
            System.IO.File.Move(archivoI, renombrado2)

        Next

        SimpleLog.Log("Imágenes anteriores renombradas con éxito")
    End Sub

#End Region 'Renombrar imágenes previas

#Region "GenerarIni"

    ''' <summary>
    ''' DNI2006 and DNI2015 both map to DniElectronico, and both passport kinds map to Pasaporte.
    ''' Desconocido, Error and every unlisted type fall to Otros; TarjetaCredito is never produced
    ''' here.
    ''' </summary>
    Private Function MapearTipoDocIdentidad(tipoDoc As obmezaTipoDocumento) As EscanIdentidadTipoDniEnum

        Select Case tipoDoc

            Case obmezaTipoDocumento.Desconocido, obmezaTipoDocumento.Error : Return EscanIdentidadTipoDniEnum.Otros
            Case obmezaTipoDocumento.DNI1976 : Return EscanIdentidadTipoDniEnum.DNI
            Case obmezaTipoDocumento.DNI2015, obmezaTipoDocumento.DNI2006 : Return EscanIdentidadTipoDniEnum.DniElectronico
            Case obmezaTipoDocumento.DNI1996 : Return EscanIdentidadTipoDniEnum.DniAntiguo
            Case obmezaTipoDocumento.PasaporteAntiguo, obmezaTipoDocumento.PasaporteBiometrico : Return EscanIdentidadTipoDniEnum.Pasaporte
            Case obmezaTipoDocumento.PermisoDeResidencia : Return EscanIdentidadTipoDniEnum.PermisoResidencia
            Case obmezaTipoDocumento.NIEAntiguo : Return EscanIdentidadTipoDniEnum.NIE
            Case obmezaTipoDocumento.PermisoDeConducir : Return EscanIdentidadTipoDniEnum.PermisoConducir

            Case Else : Return EscanIdentidadTipoDniEnum.Otros


        End Select

    End Function

    ''' <summary>
    ''' Gives the text written as DniTipo, with its number one higher than the enum code.
    ''' </summary>
    Private Function ObtenerDescripcionTipoDocEscanIdentidad(tipoDocEscanIdentidad As EscanIdentidadTipoDniEnum) As String

        Select Case tipoDocEscanIdentidad

            Case EscanIdentidadTipoDniEnum.DNI : Return "1-DNI"
            Case EscanIdentidadTipoDniEnum.DniAntiguo : Return "2-DNIAntiguo"
            Case EscanIdentidadTipoDniEnum.PermisoResidencia : Return "3-PermisoResidencia"
            Case EscanIdentidadTipoDniEnum.Pasaporte : Return "4-Pasaporte"
            Case EscanIdentidadTipoDniEnum.NIE : Return "5-NIE"
            Case EscanIdentidadTipoDniEnum.PermisoConducir : Return "6-PermisoConducir"
            Case EscanIdentidadTipoDniEnum.TarjetaCredito : Return "7-TarjetaCrédito"
            Case EscanIdentidadTipoDniEnum.Otros : Return "8-Otros"
            Case EscanIdentidadTipoDniEnum.DniElectronico : Return "9-DNI Electrónico"

        End Select

        ' Reached only for a value outside the enum's members, which writes an empty DniTipo.
        Return ""

    End Function

#End Region 'GenerarIni

End Class

' Copies a scanned identity document's front and back images into a folder for that document under
' the image root given to the constructor. Images that are not JPG are converted to JPEG first. A
' clone of the document is then serialized to XML in the data folder. GuardarImagenesEstandar
' works in phases: it clones the document and builds the folder, collects one source/destination
' pair per face while repointing the clone's image properties, archives any existing destination
' files under a timestamped name, and only then copies. GenerarIni writes the document's fields
' into an INI file in the same folder through the Windows profile-string API, archiving any
' earlier INI first.
Imports System.Runtime.InteropServices
Imports System.IO
Imports System.Reflection
Imports Lorvivex.DigiIdentidad.Core
Imports System.Drawing
Imports Lorvivex.DigiIdentidad.Integracion
Imports Lorvivex.DigiIdentidad.DigiIdentidad

Public Class GuardarEstandarEnlaceLorvivex

    ''' <summary>
    ''' Root folder under which every per-document folder is built; set only by the constructor and
    ''' read by GetPathDocumentoIdentidad.
    ''' </summary>
    Private _DirImagenes As String = ""

    ''' <summary>
    ''' One pending copy. RenombrarImagenesPrevias may rewrite PathOrigen after it archives the
    ''' destination file.
    ''' </summary>
    Private Class ItemCopia
        Public Sub New(strPathOrigen As String, strPathDestino As String)
            PathOrigen = strPathOrigen
            PathDestino = strPathDestino
        End Sub

        Public Property PathOrigen As String
        Public Property PathDestino As String
    End Class

    ' Declaraciones para poder usar la API de Windows para modificar ficheros ini
    Private Declare Function GetPrivateProfileString Lib "kernel32" Alias "GetPrivateProfileStringA" (ByVal lpApplicationName As String, _
                                        ByVal lpKeyName As String, ByVal lpDefault As String, ByVal lpReturnedString As String, _
                                        ByVal nSize As Integer, ByVal lpFileName As String) As Integer

    ''' <summary>
    ''' The ANSI variant creates the file and the section on the first write and updates keys that
    ''' already exist; its return value is ignored by GenerarIni.
    ''' </summary>
    Private Declare Function WritePrivateProfileString Lib "kernel32" Alias "WritePrivateProfileStringA" (ByVal lpApplicationName As String, _
                                        ByVal lpKeyName As String, ByVal lpString As String, ByVal lpFileName As String) As Integer

#Region "New"

    Public Sub New(dirImagenes As String)
        _DirImagenes = dirImagenes
    End Sub
#End Region

#Region "Guardar"

    Public Sub GuardarImagenesEstandar(currentDoc As obmezaDocumentoIdentidad)
        My.Application.Log.WriteEntry("Iniciando 'GuardarImagenesEstandar' ...")

        ' Image paths are rewritten on this clone, not on currentDoc, and the clone is what gets
        ' serialized, so the XML names the destination files.
        Dim doc As obmezaDocumentoIdentidad = DirectCast(currentDoc.Clone(), obmezaDocumentoIdentidad)

        Dim pathDocIdentidad As String = GetPathDocumentoIdentidad(doc.NumeroDocumento)
        CrearDirectorios(pathDocIdentidad)

        ' Nothing is copied or renamed until both faces are prepared, so a failed image conversion
        ' leaves earlier images in the folder untouched.
        Dim listaFiles As New List(Of ItemCopia)

        ' Preparamos el traslado de archivos
        ' 1. Transformar a JPG
        ' 2. Ajustar ruta destino
        ' 3. Guardamos en lista para su posterior copia
        PrepararCopiaArchivo(doc, doc.GetType().GetProperty("RutaImagenAnverso"), pathDocIdentidad, listaFiles)
        ' Each call adds at most one item: a face with an empty path or a missing file is skipped,
        ' so the list holds 0, 1 or 2 items.
        PrepararCopiaArchivo(doc, doc.GetType().GetProperty("RutaImagenReverso"), pathDocIdentidad, listaFiles)

        ' Must run before the copy loop, because File.Copy is called with overwrite False and
        ' would throw while an older image still sits at the destination.
        RenombrarImagenesPrevias(listaFiles)

        ' Todos los archivos preparados así que los copiamos
        My.Application.Log.WriteEntry("Copiando archivos ...")
        For Each it As ItemCopia In listaFiles
            My.Application.Log.WriteEntry(vbTab + it.PathOrigen + " => " + it.PathDestino)
            ' If a copy throws, the renames and copies already done stay in place and the XML
            ' below is not written.
            File.Copy(it.PathOrigen, it.PathDestino, False)
        Next
        My.Application.Log.WriteEntry("Copia de archivos terminada")

        ' Serializamos.
        Dim xmlFileName As String = Path.Combine(ModOpcionesCarpetas.RutaCarpetasDatos(), doc.NumeroDocumento + ".xml")
        doc.SerializaraXML(xmlFileName)

        My.Application.Log.WriteEntry("'GuardarImagenesEstandar' terminó correctamente")
    End Sub

#Region "Generar ini"

    ''' <summary>
    ''' Reads the document directly and changes nothing in it; the folder is derived exactly as in
    ''' GuardarImagenesEstandar.
    ''' </summary>
    Public Sub GenerarIni(currentDoc As IntnDocumentoIdentidad)

        My.Application.Log.WriteEntry("Iniciando 'GenerarIni' ...")

        Dim pathsubdoc As String = GetPathDocumentoIdentidad(currentDoc.NumeroDocumento)

        ' Definimos el nombre de archivo final (*.ini)
        CrearDirectorios(pathsubdoc)
        Dim iniPath As String = Path.Combine(pathsubdoc, currentDoc.NumeroDocumento + ".ini")

        ' Archiving gives a fresh file, e.g. 12345678A.ini becomes
        ' 12345678A.z.<yyyy-MM-dd.HH-mm-ss>.ini. Without it, keys skipped below (unparsed dates,
        ' unknown sex) would keep values from an earlier run, because the API updates existing
        ' files in place. Two runs within the same second produce the same archive name, and
        ' File.Move then throws.
        If File.Exists(iniPath) Then
            ' Renombramos ini anterior
            Dim fecha As String = Now.ToString("yyyy-MM-dd.HH-mm-ss")
            Dim newFileName As String = Path.GetFileNameWithoutExtension(iniPath) + ".z." + fecha + Path.GetExtension(iniPath)
            Dim newRuta As String = Path.Combine(pathsubdoc, newFileName)

            My.Application.Log.WriteEntry("Renombrando archivo ini anterior ...")
            My.Application.Log.WriteEntry(iniPath + " -> " + newRuta)
            File.Move(iniPath, newRuta)
            My.Application.Log.WriteEntry("Archivo ini anterior renombrado")
        End If


        ' Generar ini
        ' ******************************************************************************
        Dim app = "Datos DI"

        My.Application.Log.WriteEntry("Creando ini " + iniPath + " ...")

        WritePrivateProfileString(app, "DNI", currentDoc.NumeroDocumento, iniPath)

        Dim tipoIdentidad As EscanIdentidadTipoDniEnum = MapearTipoDocIdentidad(currentDoc.TipoDeDocumento)
        ' CStr of an enum gives its numeric value as text. DniTipo gets a description whose prefix
        ' is one higher; for example, Pasaporte writes code "3" and "4-Pasaporte".
        WritePrivateProfileString(app, "DniTipoCodigo", CStr(tipoIdentidad), iniPath)
        WritePrivateProfileString(app, "DniTipo", ObtenerDescripcionTipoDocEscanIdentidad(tipoIdentidad), iniPath)

        WritePrivateProfileString(app, "NOMBREPROPIO", currentDoc.NombrePropio, iniPath)
        WritePrivateProfileString(app, "NOMBREPROPIO2", currentDoc.NombrePropioBis, iniPath)

        ' Apellidos
        WritePrivateProfileString(app, "NombreApellidoPrimero", currentDoc.NombreApellidoPrimero, iniPath)
        WritePrivateProfileString(app, "NombreApellidoPrimero2", currentDoc.NombreApellidoPrimeroBis, iniPath)
        WritePrivateProfileString(app, "NombreApellidoSegundo", currentDoc.NombreApellidoSegundo, iniPath)
        WritePrivateProfileString(app, "NombreApellidoSegundo2", currentDoc.NombreApellidoSegundoBis, iniPath)

        ' Caducidad
        Dim fecCaducidad As Date = Date.MinValue
        ' Dates are written only when they parse under the current culture, and always as
        ' dd-MM-yyyy; an empty or unparseable value leaves the key out.
        If Date.TryParse(currentDoc.FechaCaducidad, fecCaducidad) Then
            WritePrivateProfileString(app, "FechaCaducidad", fecCaducidad.ToString("dd-MM-yyyy"), iniPath)
        End If

        Dim fecExpedicion As Date = Date.MinValue
        If Date.TryParse(currentDoc.FechaExpedicion, fecExpedicion) Then
            WritePrivateProfileString(app, "FechaExpedicion", fecExpedicion.ToString("dd-MM-yyyy"), iniPath)
        End If

        ' Pais/Nacion
        WritePrivateProfileString(app, "CodigoPais", currentDoc.CodigoPais, iniPath)
        WritePrivateProfileString(app, "Nacion", currentDoc.Nacion, iniPath)

        ' Lugar de nacimiento
        WritePrivateProfileString(app, "LugarNacimiento", currentDoc.LugarNacimiento, iniPath)
        WritePrivateProfileString(app, "ProvinciaNacimiento", currentDoc.ProvinciaNacimiento, iniPath)

        ' Fecha de nacimiento
        Dim fecNacA As Date = Date.MinValue
        If Date.TryParse(currentDoc.FechaNacimiento, fecNacA) Then
            WritePrivateProfileString(app, "FechaNacimiento", fecNacA.ToString("dd-MM-yyyy"), iniPath)
        End If

        Dim fecNacB As Date = Date.MinValue
        ' FechaNacimiento2 is taken from FechaNacimientoCaraA, using the same parse-or-skip rule.
        If Date.TryParse(currentDoc.FechaNacimientoCaraA, fecNacB) Then
            WritePrivateProfileString(app, "FechaNacimiento2", fecNacB.ToString("dd-MM-yyyy"), iniPath)
        End If

        ' Nombre de padres
        WritePrivateProfileString(app, "padres", currentDoc.NombrePadres, iniPath)

        ' Sexo
        Select Case currentDoc.Sexo
            ' Only Hombre and Mujer write the sexo key, as "V" and "M"; any other value leaves it
            ' out.
            Case obmezaSexo.Hombre
                WritePrivateProfileString(app, "sexo", "V", iniPath)
            Case obmezaSexo.Mujer
                WritePrivateProfileString(app, "sexo", "M", iniPath)
        End Select

        ' Domicilio
        WritePrivateProfileString(app, "Calle", currentDoc.Domicilio, iniPath)
        WritePrivateProfileString(app, "Municipio", currentDoc.Localidad, iniPath)
        WritePrivateProfileString(app, "prov", currentDoc.Provincia, iniPath)

        My.Application.Log.WriteEntry("'GenerarIni' terminó correctamente")
    End Sub
#End Region

#End Region

#Region "funciones auxiliares"

    Public Function GetSubpathDocumentoIdentidad(strNumeroDocumento As String) As String
        ' The first level is the last two characters, the second is the first character, and the
        ' last is the full number; for example, "12345678A" gives 8A\1\12345678A.
        Return Path.Combine(Right(strNumeroDocumento, 2), Left(strNumeroDocumento, 1), strNumeroDocumento)
    End Function

    Public Function GetPathDocumentoIdentidad(strNumeroDocumento As String) As String
        Dim rutaBase As String = _DirImagenes
        Dim rutaSub As String = GetSubpathDocumentoIdentidad(strNumeroDocumento)
        Return Path.Combine(rutaBase, rutaSub)
    End Function

    ''' <summary>
    ''' Crea la carpeta solicitada (y todas las de niveles superiores que falten)
    ''' </summary>
    Public Sub CrearDirectorios(strDirectoryPath As String)
        ' Walks up to the first existing ancestor, then creates each missing level from the top
        ' down, logging each one; an existing folder is left alone.
        If Not Directory.Exists(strDirectoryPath) Then
            My.Application.Log.WriteEntry("Creando directorio " + strDirectoryPath + " ...")

            Dim pathpadre As String = Path.GetDirectoryName(strDirectoryPath)
            If Not Directory.Exists(pathpadre) Then
                CrearDirectorios(pathpadre)
            End If

            Directory.CreateDirectory(strDirectoryPath)
            My.Application.Log.WriteEntry("Directorio creado " + strDirectoryPath)
        End If
    End Sub

    ''' <summary>
    ''' Gives the face number used in the file name: 1 for front and 2 for back, matched
    ''' case-insensitively. Any other property throws.
    ''' </summary>
    Private Function GetIndexCara(pInfo As PropertyInfo) As Integer
        Select Case pInfo.Name.ToLower()
            Case "RutaImagenAnverso".ToLower()
                Return 1
            Case "RutaImagenReverso".ToLower()
                Return 2
            Case Else
                Throw New Exception("Nombre de propiedad no esperado al determinar el índice de la cara del documento '" + pInfo.Name + "'")
        End Select
    End Function

    Private Sub PrepararCopiaArchivo(docClone As obmezaDocumentoIdentidad, pInfo As PropertyInfo, strPathBaseDoc As String, listaFiles As List(Of ItemCopia))
        ' The property must hold a String; DirectCast throws otherwise.
        Dim strPathOld = DirectCast(pInfo.GetValue(docClone, Nothing), String)

        If String.IsNullOrEmpty(strPathOld) Then Return
        If Not File.Exists(strPathOld) Then Return

        ' & turns the face index into text; for example, number 12345678A with the front face
        ' gives "12345678A1.jpg".
        Dim strNewFileName = docClone.NumeroDocumento & GetIndexCara(pInfo) & ".jpg"
        Dim tempPath As String = String.Empty
        ' JPG is detected only by a case-insensitive ".jpg" extension; such files are copied from
        ' where they are, and any other file, including ".jpeg", is re-encoded.
        If strPathOld.ToLower().EndsWith(".jpg") Then
            tempPath = strPathOld
        Else
            ' The converted image is written to the user's temp folder under its final name. Using
            ' disposes the loaded image, which releases the lock that Image.FromFile keeps on the
            ' source.
            tempPath = Path.Combine(Environ("temp"), strNewFileName)
            Using img As Image = Image.FromFile(strPathOld)
                img.Save(tempPath, Imaging.ImageFormat.Jpeg)
            End Using
        End If

        Dim destPath As String = Path.Combine(strPathBaseDoc, strNewFileName)
        ' The clone is repointed before anything is copied, so the serialized XML names where the
        ' image will end up.
        pInfo.SetValue(docClone, destPath, Nothing)
        Dim item As New ItemCopia(tempPath, destPath)
        listaFiles.Add(item)
    End Sub

    Private Sub RenombrarImagenesPrevias(listaFiles As List(Of ItemCopia))
        My.Application.Log.WriteEntry("Renombrando imágenes anteriores ...")
        ' Renombramos archivos previos
        Dim lto = From it In listaFiles
                  Where File.Exists(it.PathDestino)
                  Select it

        ' lto is a deferred query, so Count() and the loop below each re-check File.Exists against
        ' the list.
        If lto.Count() = 0 Then
            My.Application.Log.WriteEntry("No hay copias anteriores de las imágenes. Ninguna acción")
            Return
        End If

        ' A single timestamp is shared by every image archived in this call, e.g. 12345678A1.jpg
        ' becomes 12345678A1.z.<yyyy-MM-dd.HH-mm-ss>.jpg.
        Dim fecha As String = Now.ToString("yyyy-MM-dd.HH-mm-ss")
        For Each it As ItemCopia In lto
            Dim dirName As String = Path.GetDirectoryName(it.PathDestino)
            Dim oldFileName As String = Path.GetFileNameWithoutExtension(it.PathDestino) + ".z." + fecha + Path.GetExtension(it.PathDestino)
            Dim newFileName As String = Path.Combine(dirName, oldFileName)
            My.Application.Log.WriteEntry(it.PathDestino + " -> " + newFileName)
            ' The If below matters for a JPG that already lives at its destination: without it,
            ' the copy would read from a path that File.Move has just emptied, and File.Copy would
            ' fail.
            File.Move(it.PathDestino, newFileName)
            ' An image already at its destination is copied back from the renamed file.
            If it.PathOrigen = it.PathDestino Then it.PathOrigen = newFileName
        Next
        My.Application.Log.WriteEntry("Imágenes anteriores renombradas con éxito")
    End Sub

    ''' <summary>
    ''' NIE and NIF both map to NIE; values not listed here fall back to Otros.
    ''' </summary>
    Private Function MapearTipoDocIdentidad(tipoDoc As obmezaTipoDocumento) As EscanIdentidadTipoDniEnum
        Select Case tipoDoc
            Case obmezaTipoDocumento.Otros
                Return EscanIdentidadTipoDniEnum.Otros
            Case obmezaTipoDocumento.DNI
                Return EscanIdentidadTipoDniEnum.DNI
            Case obmezaTipoDocumento.DNIElectronico
                Return EscanIdentidadTipoDniEnum.DniElectronico
            Case obmezaTipoDocumento.DNIAntiguo
                Return EscanIdentidadTipoDniEnum.DniAntiguo
            Case obmezaTipoDocumento.Pasaporte
                Return EscanIdentidadTipoDniEnum.Pasaporte
            Case obmezaTipoDocumento.PermisoResidencia
                Return EscanIdentidadTipoDniEnum.PermisoResidencia
            Case obmezaTipoDocumento.NIE
                Return EscanIdentidadTipoDniEnum.NIE
            Case obmezaTipoDocumento.NIF
                Return EscanIdentidadTipoDniEnum.NIE
            Case obmezaTipoDocumento.CarnetConducir
                Return EscanIdentidadTipoDniEnum.PermisoConducir
            Case obmezaTipoDocumento.TarjetaCredito
                Return EscanIdentidadTipoDniEnum.TarjetaCredito
            Case Else
                Return EscanIdentidadTipoDniEnum.Otros
        End Select
    End Function

    ''' <summary>
    ''' These numeric values are written to the INI as DniTipoCodigo.
    ''' </summary>
    Private Enum EscanIdentidadTipoDniEnum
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
    ''' Each description's prefix is the enum value plus one; a value outside the enum yields an
    ''' empty string.
    ''' </summary>
    Private Function ObtenerDescripcionTipoDocEscanIdentidad(tipoDocEscanIdentidad As EscanIdentidadTipoDniEnum) As String
        Select Case tipoDocEscanIdentidad
            Case EscanIdentidadTipoDniEnum.DNI
                Return "1-DNI"
            Case EscanIdentidadTipoDniEnum.DniAntiguo
                Return "2-DNIAntiguo"
            Case EscanIdentidadTipoDniEnum.PermisoResidencia
                Return "3-PermisoResidencia"
            Case EscanIdentidadTipoDniEnum.Pasaporte
                Return "4-Pasaporte"
            Case EscanIdentidadTipoDniEnum.NIE
                Return "5-NIE"
            Case EscanIdentidadTipoDniEnum.PermisoConducir
                Return "6-PermisoConducir"
            Case EscanIdentidadTipoDniEnum.TarjetaCredito
                Return "7-TarjetaCrédito"
            Case EscanIdentidadTipoDniEnum.Otros
                Return "8-Otros"
            Case EscanIdentidadTipoDniEnum.DniElectronico
                Return "9-DNI Electrónico"
            Case Else
                Return ""
        End Select
    End Function
#End Region

End Class

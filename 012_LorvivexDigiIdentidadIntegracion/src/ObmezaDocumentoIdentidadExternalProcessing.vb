' Checks an on-disk configuration when an instance is built, then saves an identity document in a
' fixed order: the GuardarParaDebug step, a database insert that returns a document id, and an
' image save keyed by that id. After those steps succeed, the document's existing source image
' files are deleted. GuardarDocumento fills _listaArchivos2Borrar before saving, and Limpiar
' deletes what the list holds. Save failures are reported through the ByRef message and a False
' result rather than thrown.
Imports System.IO
Imports Lorvivex.DigiIdentidad.Core
Imports Lorvivex.DigiIdentidad.Integracion

Public Class ObmezaDocumentoIdentidadExternalProcessing
    Implements IObmezaDocumentoIdentidadExternalProcessing

    Private _conf As Configuracion = Nothing
    ''' <summary>
    ''' Stays Nothing until the first GuardarDocumento call, so calling Limpiar before then does
    ''' nothing.
    ''' </summary>
    Private _listaArchivos2Borrar As IList(Of String) = Nothing

    Public Sub New()
        SimpleLog.Log(Reflection.Assembly.GetExecutingAssembly.GetName.Name & " iniciando constructor ...")

        Try
            ' When the file is missing, a template with placeholder values is saved and
            ' construction fails, so the operator must edit the template first.
            If Not File.Exists(Configuracion.DefaultPath) Then
                Configuracion.Guardar(New Configuracion() With {.GuardarParaDebug = True, _
                                                                .ImagesPath = "directorio donde se deben almacenar las imágenes", _
                                                                .MdbPath = "ruta completa de la base de datos de imágenes"})
                Throw New ApplicationException("La integración no se ha configurado. Se ha creado un archivo plantilla en " & Configuracion.DefaultPath)
            End If

            _conf = Configuracion.Cargar()

            ' These comparisons must match the placeholder text written above exactly, or an
            ' unedited template would reach the existence checks instead.
            If _conf.ImagesPath = "directorio donde se deben almacenar las imágenes" Then
                Throw New ApplicationException("El directorio para configurar imágenes no está configurado")
            End If
            If Not Directory.Exists(_conf.ImagesPath) Then
                Throw New ApplicationException("El directorio para configurar imágenes no es correcto: " & _conf.ImagesPath)
            End If

            If _conf.MdbPath = "ruta completa de la base de datos de imágenes" Then
                Throw New ApplicationException("La ruta de la base de datos de imágenes no está configurada")
            End If
            If Not File.Exists(_conf.MdbPath) Then
                Throw New ApplicationException("La ruta de la base de datos de imágenes no es correcta: " & _conf.MdbPath)
            End If

            _conf = Configuracion.Cargar()
        Catch ex As Exception
            SimpleLog.Log(ex.ToString())
            Throw New System.Configuration.ConfigurationErrorsException(ex.Message)
        End Try

        SimpleLog.Log(Reflection.Assembly.GetExecutingAssembly.GetName.Name & " instanciado correctamente")

    End Sub

    Public Sub Limpiar() Implements IObmezaDocumentoIdentidadExternalProcessing.Limpiar
        SimpleLog.Log("Iniciando 'Limpiar' ...")
        If _listaArchivos2Borrar Is Nothing OrElse _listaArchivos2Borrar.Count = 0 Then
            Exit Sub
        End If

        For Each archivo In _listaArchivos2Borrar
            If Not String.IsNullOrEmpty(archivo) AndAlso File.Exists(archivo) Then
                SimpleLog.Log("Intentando borrar archivo '" & archivo & "'")
                ' An exception here goes back to the caller; inside GuardarDocumento it turns into
                ' a False result even though the data was already saved.
                File.Delete(archivo)
                SimpleLog.Log("Archivo borrado con éxito")
            End If
        Next
        SimpleLog.Log("'Limpiar' terminó correctamente")
    End Sub

    Private Sub InicializarArchivos2Borrar(myDoc As obmezaDocumentoIdentidad)
        SimpleLog.Log("Iniciando 'InicializarArchivos2Borrar' ...")
        _listaArchivos2Borrar = New List(Of String)

        ' Each call replaces the previous list and records only those of the four paths that exist
        ' at that moment.
        For Each archivo In {myDoc.RutaImagenFirma, myDoc.RutaImagenFoto, myDoc.RutaImagenReverso, myDoc.RutaImagenAnverso}
            If Not String.IsNullOrEmpty(archivo) AndAlso File.Exists(archivo) Then
                SimpleLog.Log(vbTab & archivo)
                _listaArchivos2Borrar.Add(archivo)
            End If
        Next

        SimpleLog.Log("'InicializarArchivos2Borrar' terminó correctamente")
    End Sub

    Function GuardarDocumento(currentDoc As obmezaDocumentoIdentidad, ByRef strMensajeError As String) As Boolean Implements IObmezaDocumentoIdentidadExternalProcessing.GuardarDocumento
        Dim myDoc As Object = currentDoc.Clone

        SimpleLog.Log("Iniciando 'GuardarDocumento' ...")

        Try
            InicializarArchivos2Borrar(myDoc)

            Dim debug As New GuardarParaDebug
            debug.Guardar(myDoc, _conf)

            Dim IdDocumento As Integer = 0

            Dim baseDatos As New Add2DB
            ' The returned id keys the image save, so this step must run before GuardarImagenes.
            IdDocumento = baseDatos.Agregar(myDoc, _conf)

            Dim imagenes As New GuardarImagenes
            imagenes.Guardar(IdDocumento, myDoc, _conf)

            ' Source files are deleted only after all steps succeed; if an earlier step throws,
            ' they stay in place.
            Limpiar()
        Catch ex As Exception
            ' Assigned only on failure, so after a success the caller's value is left unchanged.
            strMensajeError = ex.Message
            SimpleLog.Log(ex.ToString())
            Return False
        End Try

        SimpleLog.Log("'GuardarDocumento' terminó correctamente")
        Return True
    End Function

End Class

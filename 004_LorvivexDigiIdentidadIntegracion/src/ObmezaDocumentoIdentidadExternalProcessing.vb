' Saves a captured identity document through a fixed sequence of steps. It first records which of
' the document's image files exist, then passes the document to GuardarParaDebug, then to Add2DB
' with the database path found at construction, then stores the standard images in the
' processed-images folder. Last, it deletes the recorded files. Any exception stops the sequence,
' returns False and hands the message back by reference. Construction sets up the file log and
' throws if the database file is missing.
Imports System.IO
Imports System.Configuration
Imports Lorvivex.DigiIdentidad
Imports Lorvivex.DigiIdentidad.Core
Imports Lorvivex.DigiIdentidad.Integracion
Imports Lorvivex.DigiIdentidad.DigiIdentidad

Public Class ObmezaDocumentoIdentidadExternalProcessing
    Implements IObmezaDocumentoIdentidadExternalProcessing

#Region "Atributos"
    ''' <summary>
    ''' Stays Nothing until the first save, so Limpiar called before any save does nothing; each
    ''' GuardarDocumento call refills it.
    ''' </summary>
    Private _listaArchivos2Borrar As IList(Of String) = Nothing
    ''' <summary>
    ''' Set once in the constructor and given to Add2DB on every save.
    ''' </summary>
    Private fullRutaMdb As String = ""
    ''' <summary>
    ''' Used only when the NombreMDB setting is Nothing or empty.
    ''' </summary>
    Private Const cteNombreBaseDatos As String = "Empenos2016_Datos.accdb"
#End Region

#Region "Constructor"
    Public Sub New()
        ' The log goes to AppData under Lorvivex\DigiIdentidad\Log, in a file named after this
        ' assembly.
        My.Application.Log.DefaultFileLogWriter.CustomLocation = IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "Lorvivex\DigiIdentidad\Log")
        My.Application.Log.DefaultFileLogWriter.BaseFileName = IO.Path.GetFileNameWithoutExtension(System.Reflection.Assembly.GetExecutingAssembly.Location)
        My.Application.Log.DefaultFileLogWriter.AutoFlush = True
        My.Application.Log.DefaultFileLogWriter.TraceOutputOptions = TraceOptions.DateTime

        ' A setting of "X.accdb" gives RutaCarpetasExportadosCSV joined with "X.accdb"; both
        ' branches use the same folder.
        If Not String.IsNullOrEmpty(My.Settings.NombreMDB) Then
            fullRutaMdb = IO.Path.Combine(ModOpcionesCarpetas.RutaCarpetasExportadosCSV, My.Settings.NombreMDB)
        Else
            fullRutaMdb = IO.Path.Combine(ModOpcionesCarpetas.RutaCarpetasExportadosCSV, cteNombreBaseDatos)
        End If

        ' The check runs only here, so a file removed later shows up as an exception inside
        ' GuardarDocumento.
        If IO.File.Exists(fullRutaMdb) = False Then '-V1.0.1.0
            Throw New ConfigurationErrorsException("La base de datos no existe o no está disponible: " & fullRutaMdb)
        End If
    End Sub
#End Region

    Public Sub Limpiar() Implements IObmezaDocumentoIdentidadExternalProcessing.Limpiar
        My.Application.Log.WriteEntry("Iniciando 'Limpiar' ...")

        ' Empty when no image path of the last document pointed to an existing file.
        If _listaArchivos2Borrar Is Nothing OrElse _listaArchivos2Borrar.Count = 0 Then
            Exit Sub
        End If

        For Each sArchivo As String In _listaArchivos2Borrar
            ' Files gone since they were recorded are skipped; a failed Delete propagates and,
            ' under GuardarDocumento, becomes a failed save.
            If Not String.IsNullOrEmpty(sArchivo) AndAlso IO.File.Exists(sArchivo) Then
                My.Application.Log.WriteEntry("Intentando borrar archivo '" & sArchivo & "'")
                IO.File.Delete(sArchivo)
                My.Application.Log.WriteEntry("Archivo borrado con éxito")
            End If
        Next
        My.Application.Log.WriteEntry("'Limpiar' terminó correctamente")
    End Sub

    Private Sub InicializarArchivos2Borrar(currentDoc As obmezaDocumentoIdentidad)
        My.Application.Log.WriteEntry("Iniciando 'InicializarArchivos2Borrar' ...")

        ' A new list on each call keeps an earlier document's paths out of this cleanup.
        _listaArchivos2Borrar = New List(Of String)

        ' All four image paths are treated alike; only those existing at this moment are recorded.
        For Each str As String In {currentDoc.RutaImagenFirma, currentDoc.RutaImagenFoto, currentDoc.RutaImagenReverso, currentDoc.RutaImagenAnverso}
            If Not String.IsNullOrEmpty(str) AndAlso IO.File.Exists(str) Then
                _listaArchivos2Borrar.Add(str)
            End If
        Next
        My.Application.Log.WriteEntry("'InicializarArchivos2Borrar' terminó correctamente")
    End Sub

    Public Function GuardarDocumento(currentDoc As obmezaDocumentoIdentidad, ByRef strMensajeError As String) As Boolean Implements IObmezaDocumentoIdentidadExternalProcessing.GuardarDocumento
        My.Application.Log.WriteEntry("Iniciando 'GuardarDocumento' ...")
        Try
            'Inicializamos los archivos que vamos a borrar
            'Una vez trabajemos con ellos
            InicializarArchivos2Borrar(currentDoc) '-V1.0.1.0

            'Persistimos el doc (si ningún fallo)
            With New GuardarParaDebug()
                .SavePOCO(currentDoc)
            End With

            'Add2DB
            With New Add2DB(fullRutaMdb)
                .AddFromCurrentDocument(currentDoc)
            End With

            ' Runs before Limpiar, so the document's image files still exist during this step.
            With New GuardarEstandarEnlaceLorvivex(ModOpcionesCarpetas.RutaCarpetasImagenesProcesadas)

                .GuardarImagenesEstandar(currentDoc)
            End With

            ' Reached only if the three steps above raised nothing, so a failed save leaves the
            ' image files in place.
            Limpiar()

        Catch exAll As Exception
            ' Only the message reaches the caller, while the log gets the full exception text.
            strMensajeError = exAll.Message
            My.Application.Log.WriteEntry(exAll.ToString())
            My.Application.Log.DefaultFileLogWriter.Flush() '-V1.0.2.1
            Return False
        End Try
        My.Application.Log.WriteEntry("'GuardarDocumento' terminó correctamente")
        Return True
    End Function
End Class

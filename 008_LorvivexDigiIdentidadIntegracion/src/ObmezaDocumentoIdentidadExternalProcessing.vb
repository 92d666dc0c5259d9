Imports System.IO
Imports System.Reflection
Imports Lorvivex.DigiIdentidad.Core

''' <summary>
''' La librería por defecto que guardará los resultados en disco:
''' - Renombrando las imágenes para que lleven el número de documento y borrando los archivos originales que ya no necesitarán 
'''   los clientes
''' - Generando un archivo ini 
''' En Python tenemos "pass" ... aquí nos tendemos que complicar la vida y montamos una librería con un runtime ya implementado para ser
''' referenciado por EscanIdentidad y hacer sobreescrituras
''' 
''' </summary>
Public Class ObmezaDocumentoIdentidadExternalProcessing
    Implements Integracion.EscanIdentidad.IObmezaDocumentoIdentidadExternalProcessing

    ' ========================= Acciones basicas =========================

    Public Sub New()

        ' One helper per instance, shared by the debug copy, the image store and reprocessing.
        Me.HelperDigiIdentidad = New Integracion.DigiIdentidadHelper

        SimpleLog.Log(Reflection.Assembly.GetExecutingAssembly.GetName.Name & ". Saliendo del constructor")

    End Sub

    ''' <summary>
    ''' Borra archivos temporales
    ''' </summary>
    Public Sub Limpiar() Implements Integracion.EscanIdentidad.IObmezaDocumentoIdentidadExternalProcessing.Limpiar

        SimpleLog.Log("Iniciando 'Limpiar' ...")

        ' Does nothing until InicializarArchivos2Borrar has filled the list.
        If _listaArchivos2Borrar IsNot Nothing AndAlso _listaArchivos2Borrar.Count <> 0 Then

            For Each archivoI In _listaArchivos2Borrar

                ' Files already gone are skipped, so a second call deletes nothing more.
                If Not String.IsNullOrEmpty(archivoI) AndAlso File.Exists(archivoI) Then
                    SimpleLog.Log("Intentando borrar archivo '" & archivoI & "'")
                    File.Delete(archivoI)
                    SimpleLog.Log("Archivo borrado con éxito")
                End If

            Next

            SimpleLog.Log("'Limpiar' terminó correctamente")

        End If


    End Sub


    ' ========================= Acciones propias de la implementación =========================

    Private _listaArchivos2Borrar As IList(Of String) = Nothing

    ''' <summary>
    ''' Poblamos la lista _listaArchivos2Borrar que luego utilizaremos para una 
    ''' limpieza completa de archivos temporales
    ''' </summary>
    ''' <param name="myDoc"></param>
    Protected Sub InicializarArchivos2Borrar(myDoc As obmezaDocumentoIdentidad)

        SimpleLog.Log("Iniciando 'InicializarArchivos2Borrar' ...")

        ' Captures the paths as they are now. It must run before GuardarImagenesEstandar
        ' rewrites the front and back paths to their stored location, or Limpiar would delete
        ' the stored images.
        _listaArchivos2Borrar = New List(Of String)

        For Each archivoI In {myDoc.RutaImagenFirma, myDoc.RutaImagenFoto, myDoc.RutaImagenReverso, myDoc.RutaImagenAnverso}

            If Not String.IsNullOrEmpty(archivoI) AndAlso File.Exists(archivoI) Then
                _listaArchivos2Borrar.Add(archivoI)
            End If

        Next

        SimpleLog.Log("'InicializarArchivos2Borrar' terminó correctamente")

    End Sub

    Protected Property HelperDigiIdentidad As DigiIdentidadHelper

    ''' <summary>
    ''' Este método será sobreescrito en las implementaciones
    ''' </summary>
    ''' <param name="currentDoc">Documento con todas sus caras procesadas</param>
    ''' <param name="strMensajeError">Una variable por referencia por si queremos pasar información al controlador que retuvo el flujo para que tome decisiones</param>
    Public Overridable Function GuardarDocumento(currentDoc As obmezaDocumentoIdentidad, ByRef strMensajeError As String) As Boolean Implements Integracion.EscanIdentidad.IObmezaDocumentoIdentidadExternalProcessing.GuardarDocumento

        ' Every step works on cloneDoc, and the path changes they make are set on cloneDoc,
        ' not on currentDoc.
        Dim cloneDoc = currentDoc.Clone

        SimpleLog.Log("Iniciando 'GuardarDocumento' ...")

        Try

            InicializarArchivos2Borrar(cloneDoc)

            ' 20121115 Si no existe el directorio de guardado, no se va a intentar siquiera
            Dim copiaParaDebug As New GuardarParaDebug
            ' GuardarParaDebug handles its own exceptions, so a failure there does not reach
            ' the Catch below.
            copiaParaDebug.GuardarParaDebug(cloneDoc, Me.HelperDigiIdentidad)

            Dim guardarImagenes As New GuardarImagenesEstandar(Me.HelperDigiIdentidad.GetRaizIdentidad)

            guardarImagenes.GuardarImagenesEstandar(cloneDoc)
            guardarImagenes.GenerarIni(cloneDoc)

            Dim reprocesar As New ReprocesarArchivos(Me.HelperDigiIdentidad)
            reprocesar.DoWork()

            ' Runs only if every earlier step succeeded; after an exception the temporary
            ' files remain.
            Me.Limpiar()


        Catch ex As Exception

            ' Set only on failure; on success the caller's value is left unchanged.
            strMensajeError = ex.Message

            SimpleLog.Log(ex.ToString)

            Return False

        End Try

        SimpleLog.Log("'GuardarDocumento' terminó correctamente")

        Return True

    End Function

End Class

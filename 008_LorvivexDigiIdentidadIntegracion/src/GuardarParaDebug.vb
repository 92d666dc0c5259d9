' Keeps timestamped copies of a document's image files and an XML of the document in a debug
' folder, only when the helper's unprocessed-images folder exists. The GetGuardarParaDebug setting
' selects a "Debug" subfolder; otherwise, only document types whose value is outside 0..2 go to
' "DebugV3", and all others copy nothing. Paths are rewritten on the result of Clone, not on
' myDoc, so the XML points at the copies. Any exception is logged and swallowed, so the caller's
' save continues.
Imports System.IO

Public Class GuardarParaDebug

    ''' <summary>
    ''' Hace copia de las imágenes en otras carpetas para debug
    ''' </summary>
    ''' <param name="myDoc"></param>
    ''' <param name="helperDigiIdentidad"></param>
    Public Sub GuardarParaDebug(myDoc As Core.obmezaDocumentoIdentidad, helperDigiIdentidad As Integracion.DigiIdentidadHelper)

        SimpleLog.Log("Iniciando 'GuardarParaDebug' ...")

        Try

            Dim pathGuardarParaDebug = helperDigiIdentidad.RutaCarpetasImagenesSinProcesar()

            If Not Directory.Exists(pathGuardarParaDebug) Then
                Return
            End If

            Dim directoriosAdicionales As Boolean = False

            If helperDigiIdentidad.GetGuardarParaDebug Then
                ' directorios con versiones "antiguas"
                pathGuardarParaDebug = Path.Combine(pathGuardarParaDebug, "Debug")
                directoriosAdicionales = True

            Else
                ' Compares the document type as a number; values 0, 1 and 2 skip the copy unless
                ' the setting above is on.
                If myDoc.TipoDeDocumento < 0 OrElse myDoc.TipoDeDocumento > 2 Then
                    ' para ir teniendo una referencia de los documentos más modernos
                    pathGuardarParaDebug = Path.Combine(pathGuardarParaDebug, "DebugV3")
                    directoriosAdicionales = True
                End If

            End If

            If Not directoriosAdicionales Then
                SimpleLog.Log("La configuración indica que no se debe guardar en Debug. Saliendo sin ejecutar acciones")
                Return
            End If

            ' Prefix shared by every copied file and the XML, so one run's files sort together.
            Dim cadenaT = Now.ToString("yyyy-MM-dd.HH-mm-ss")

            If Not Directory.Exists(pathGuardarParaDebug) Then
                Directory.CreateDirectory(pathGuardarParaDebug)
            End If

            Dim cloneDoc = myDoc.Clone

            Dim listaProps = cloneDoc.GetType.GetProperties
            Dim listaNombresRutas = {"RutaImagenFirma", "RutaImagenFoto", "RutaImagenReverso", "RutaImagenAnverso"}

            ' Buscamos las propiedades que guardan la ruta de los archivos a copiar
            Dim propertyInfoRutas = From pInfo In listaProps
                                    Join propName In listaNombresRutas
                                    On pInfo.Name Equals propName
                                    Select pInfo


            For Each propRute In propertyInfoRutas

                Dim currentValue As String = propRute.GetValue(cloneDoc, Nothing)

                If Not String.IsNullOrEmpty(currentValue) And File.Exists(currentValue) Then

                    Dim nombreArchivoDestino = cadenaT & "." & Path.GetFileName(currentValue)

                    Dim rutaDestino As String = Path.Combine(pathGuardarParaDebug, nombreArchivoDestino)

                    ' Overwrites any file with the same name, for example from a second run within
                    ' the same second.
                    File.Copy(currentValue, rutaDestino, True)

                    ' Repoints the clone's property at the copy before serializing, so the XML
                    ' refers to the debug files.
                    propRute.SetValue(cloneDoc, rutaDestino, Nothing)

                End If

            Next


            Dim xmlArchivo As String = Path.Combine(pathGuardarParaDebug, cadenaT & "." & myDoc.NumeroDocumento & ".xml")

            cloneDoc.SerializaraXML(xmlArchivo)

        Catch ex As Exception
            ' Logs and returns, skipping the success message; nothing is rethrown to the caller.
            SimpleLog.Log(ex.ToString)
            Return
        End Try

        SimpleLog.Log("'GuardarParaDebug' terminó correctamente")

    End Sub

End Class

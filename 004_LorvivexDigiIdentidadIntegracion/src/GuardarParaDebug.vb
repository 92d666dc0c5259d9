' When the GuardarParaDebug setting is on, copies a document's signature, photo, front and back
' images into a Debug subfolder of the unprocessed-images folder. Each copy is prefixed with a
' shared timestamp. A clone of the document, with its image paths pointing at those copies, is
' then serialized beside them. Any exception is logged and swallowed, so a failed debug save never
' reaches the caller.
Imports Lorvivex.DigiIdentidad.Core
Imports Lorvivex.DigiIdentidad.DigiIdentidad
Imports System.IO
Imports System.Reflection

Public Class GuardarParaDebug

    Public Sub SavePOCO(currentDoc As obmezaDocumentoIdentidad)
        My.Application.Log.WriteEntry("Iniciando 'GuardarParaDebug' ...")

        If Not My.Settings.GuardarParaDebug Then
            My.Application.Log.WriteEntry("GuardarParaDebug está desactivado. Ninguna acción ")
            Return
        End If

        Try

            Dim fecha As String = Now.ToString("yyyy-MM-dd.HH-mm-ss")
            Dim thePath As String = ModOpcionesCarpetas.RutaCarpetasImagenesSinProcesar(True)
            ' If the base folder is missing, the method returns without creating anything and
            ' without logging success.
            If Not Directory.Exists(thePath) Then Return

            ' Creamos carpeta
            thePath = Path.Combine(thePath, "Debug")
            If Not Directory.Exists(thePath) Then
                Directory.CreateDirectory(thePath)
            End If

            ' Clonamos objeto y copiamos imágenes
            Dim idClone As obmezaDocumentoIdentidad = DirectCast(currentDoc.Clone(), obmezaDocumentoIdentidad)

            ' The Join keeps only the four named image properties, matched by exact name.
            For Each pInfo As PropertyInfo In From pI In idClone.GetType().GetProperties()
                                              Join propName In New String() {"RutaImagenFirma", "RutaImagenFoto", "RutaImagenReverso", "RutaImagenAnverso"}
                                                On pI.Name Equals propName
                                              Select pI

                Dim oldPath As String = DirectCast(pInfo.GetValue(idClone, Nothing), String)
                ' And does not short-circuit, so File.Exists also runs on an empty path; it
                ' returns False there, so such properties are still skipped.
                If Not String.IsNullOrEmpty(oldPath) And File.Exists(oldPath) Then

                    ' Copiamos fichero a carpeta debug
                    Dim newPath = Path.Combine(thePath, fecha + "." + Path.GetFileName(oldPath))
                    ' Copies without overwrite, so two images with the same file name in the same
                    ' second make this throw; the Catch below handles it.
                    File.Copy(oldPath, newPath)

                    ' Renombramos ruta
                    pInfo.SetValue(idClone, newPath, Nothing)

                End If
            Next

            ' Serializamos.
            Dim xmlFileName As String = Path.Combine(thePath, fecha + "." + currentDoc.NumeroDocumento + ".xml")
            idClone.SerializaraXML(xmlFileName)

        Catch ex As Exception
            My.Application.Log.WriteEntry(ex.ToString())
            ' Flushes so the logged exception is on disk even if the process ends soon after.
            My.Application.Log.DefaultFileLogWriter.Flush()
            Return
        End Try

        My.Application.Log.WriteEntry("'GuardarParaDebug' terminó correctamente")

    End Sub
End Class

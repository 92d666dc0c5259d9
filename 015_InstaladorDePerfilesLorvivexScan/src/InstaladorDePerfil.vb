''' <summary>
''' Prepares a fixed folder under the current user's roaming application data for profile
''' installation. It creates the folder when absent, and otherwise deletes each file directly inside
''' it while leaving subfolders. It returns the folder's full path.
''' </summary>
Class InstaladorDePerfil

#Region "Directorio Instalacion"

    Public Function CrearDirectorioDeInstalacion() As String

        Dim carpeta As String = "LorvivexPerfilesScanSnap"

        Dim directorioCompleto As String = IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), carpeta)

        If Not IO.Directory.Exists(directorioCompleto) Then
            IO.Directory.CreateDirectory(directorioCompleto)
        Else
            For Each archivo As String In IO.Directory.GetFiles(directorioCompleto)
                IO.File.Delete(archivo)
            Next
        End If

        Return directorioCompleto

    End Function

#End Region

End Class

Imports System.IO

''' <summary>
''' Log of the Scriba plug-in, beside the other DigiIdentidad plug-in logs. Logging never fails the
''' caller.
''' </summary>
Public Class SimpleLog
    Public Shared Property LogPath As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "Lorvivex\DigiIdentidad\Log\Lorvivex.DigiIdentidad.Integracion.Scriba.log")

    Public Shared Sub Log(ByVal strMensaje As String)
        Try
            Directory.CreateDirectory(Path.GetDirectoryName(LogPath))
            File.AppendAllText(LogPath, CStr(Date.Now) & " " & strMensaje & Environment.NewLine)
        Catch ex As Exception
        End Try
    End Sub
End Class

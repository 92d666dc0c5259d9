Imports System.IO

Public Class SimpleLog
    ''' <summary>
    ''' Default log under the roaming application data folder. Assigning LogPath redirects every
    ''' later Log call, since the path is read on each call.
    ''' </summary>
    Shared _logPath As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "Lorvivex\DigiIdentidad\Log\Lorvivex.DigiIdentidad.Integracion.EscanIdentidad.log")

    Public Shared Property LogPath() As String
        Get
            Return _logPath
        End Get
        Set(ByVal value As String)
            _logPath = value
        End Set
    End Property

    ''' <summary>
    ''' Walks up until it finds a folder whose parent exists, then creates back down. For C:\A\B\C
    ''' with only C:\A present, it creates B and then C. A missing root ends the walk there, and
    ''' creating it throws.
    ''' </summary>
    Private Shared Sub CreateDirectoryBubble(ByVal strDirPath As String)
        If Directory.Exists(strDirPath) = False Then
            Dim currentDir As String = strDirPath
            Dim fathers As Stack(Of String) = New Stack(Of String)
            Dim fatherAux As String

            Do
                fatherAux = Path.GetDirectoryName(currentDir)
                If fatherAux Is Nothing OrElse Directory.Exists(fatherAux) = True Then
                    Directory.CreateDirectory(currentDir)

                    If fathers.Count = 0 Then
                        Exit Do
                    Else
                        currentDir = fathers.Pop
                    End If
                Else
                    fathers.Push(currentDir)
                    currentDir = fatherAux
                End If
            Loop
        End If
    End Sub

    ''' <summary>
    ''' Any exception, such as a bad path or a locked file, is caught here, so callers never see a
    ''' logging failure.
    ''' </summary>
    Public Shared Sub Log(ByVal strMensaje As String)
        Try
            Dim strQueDirectorio As String = Path.GetDirectoryName(_logPath)

            If Directory.Exists(strQueDirectorio) = False Then
                CreateDirectoryBubble(strQueDirectorio)
            End If
            Dim objEscritor As StreamWriter = Nothing

            If Not File.Exists(_logPath) Then
                objEscritor = New StreamWriter(_logPath)
            Else
                objEscritor = File.AppendText(_logPath)
            End If

            'Write to the file: 
            Dim strLogLine As String = DateTime.Now & " " & strMensaje

            ' The line is the local time in the current culture's format, a space, then the
            ' message.
            objEscritor.WriteLine(strLogLine)
            'Close the stream: 
            objEscritor.Close()


        Catch ex As System.Exception

        End Try

    End Sub
End Class

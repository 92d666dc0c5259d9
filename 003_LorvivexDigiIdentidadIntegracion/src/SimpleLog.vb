Imports System.IO
Public Class SimpleLog
    Private Shared _logPath As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "Lorvivex\DigiIdentidad\Log\Lorvivex.DigiIdentidad.Integracion.EnlaceLorvivex.log")

    'Propiedad publica para indicar la ruta del log
    Public Shared Property LogPath() As String
        'Propiedades de lectura y escritura
        Get
            Return _logPath
        End Get
        Set(ByVal value As String)
            _logPath = value
        End Set
    End Property

    'Si existe el residuo del path, el metodo termina, en caso de que no exista se recorre hasta crear todas las carpetas
    Private Shared Sub CreateDirectoryBubble(ByVal strDirPath As String)
        If Directory.Exists(strDirPath) Then
            Return
        End If
        ' Missing folders are pushed deepest first, so popping creates each parent before its
        ' child. Example: with C:\A existing and C:\A\B\C requested, C:\A\B\C then C:\A\B are
        ' pushed, and the loop stops at C:\A.
        Dim dirHeap As Stack(Of String) = New Stack(Of String)
        Dim strResidue As String
        Dim strPreviousResidue As String
        strResidue = strDirPath
        Do
            strPreviousResidue = strResidue
            strResidue = Path.GetDirectoryName(strPreviousResidue)
            If Not Directory.Exists(strResidue) Then
                dirHeap.Push(strPreviousResidue)
            Else
                Exit Do
            End If
        Loop
        ' The topmost missing folder is also on the stack; CreateDirectory does nothing when the
        ' folder already exists.
        Directory.CreateDirectory(strPreviousResidue)
        While dirHeap.Count > 0
            strPreviousResidue = strResidue
            strResidue = dirHeap.Pop
            Directory.CreateDirectory(strResidue)
        End While
    End Sub

    'Metodo que crea el directorio del log en caso necesario para al final escribir en el mismo
    Public Shared Sub Log(ByVal strMensaje As String)
        ' Any exception is swallowed so a logging failure never reaches the caller.
        Try
            'Si no existe el directorio
            If (Not Directory.Exists(Path.GetDirectoryName(_logPath))) Then
                'Generamos la burbuja de carpetas
                CreateDirectoryBubble(Path.GetDirectoryName(_logPath))
            End If
            Dim swTextwriter As StreamWriter = Nothing
            'Si no existe el archivo
            If (Not File.Exists(_logPath)) Then
                'Creamos el archivo
                swTextwriter = New StreamWriter(_logPath)
            Else
                'En caso de que ya exista en archivo, indicamos que no lo trunque
                swTextwriter = File.AppendText(_logPath)
            End If
            ' CStr formats the date with the current culture, so the timestamp layout depends on
            ' the machine's settings.
            Dim strMensajeLog As String = CStr(Date.Now) & " " & strMensaje
            swTextwriter.WriteLine(strMensajeLog)
            swTextwriter.Close()
        Catch ex As Exception

        End Try
    End Sub
End Class

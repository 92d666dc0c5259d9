''' <summary>
''' Inter-process lock on a file. It is held while the stream is open and bytes 0 to 99 are locked.
''' LockAcquired reports whether this instance holds it.
''' </summary>
Public Class FileLock
    Implements IDisposable

    Private _filePath As String = String.Empty
    Private _fileStream As System.IO.FileStream = Nothing
    Private _lockAcquired As Boolean = False

    Public Sub New(filePath As String)
        _filePath = filePath
    End Sub

    Public Sub TryGetLock()
        _lockAcquired = False
        Try
            ' Create makes the file or truncates it. Any failure to open or lock leaves
            ' LockAcquired False.
            _fileStream = New System.IO.FileStream(_filePath, System.IO.FileMode.Create, System.IO.FileAccess.Write, System.IO.FileShare.Write)
        Catch ex As Exception
            Return
        End Try
        Try
            'En lugar de bloquear todos los byte 0 a infinito 
            'limitamos la zona bloqueada a los primeros 100 bytes
            'El resto del archivo permite otras inspecciones de lectura, etc.
            _fileStream.Lock(0, 100)
            _lockAcquired = True
        Catch ex As Exception
            ' Another holder has the lock: the stream opened for it is closed.
            _fileStream.Close()

        End Try
    End Sub

    Public Sub ReleaseLock()
        ' Without the lock held, this does nothing, so the file of another holder is never
        ' unlocked or deleted.
        If Not _lockAcquired Then
            Return
        End If

        Try
            If Not _fileStream Is Nothing Then
                ' The Unlock range must match the Lock range exactly.
                _fileStream.Unlock(0, 100)
                _fileStream.Close()
            End If
        Catch ex As Exception
        End Try

        Try
            If System.IO.File.Exists(_filePath) Then
                ' The file is deleted only after the stream is closed. Errors are ignored.
                System.IO.File.Delete(_filePath)
            End If
        Catch ex As Exception

        End Try
        _lockAcquired = False
    End Sub

    Public ReadOnly Property LockAcquired As Boolean
        Get
            Return _lockAcquired
        End Get
    End Property

    Private disposedValue As Boolean

    Protected Overridable Sub Dispose(disposing As Boolean)
        If Not Me.disposedValue Then
            If disposing Then
                ' The lock is released only through Dispose(True), at most once.
                Me.ReleaseLock()
            End If
        End If
        Me.disposedValue = True
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

End Class

' Appends timestamped lines to the file named by Path and does nothing when no path is set.
Imports System.IO

Public Class SimpleFileLogger

    Private _Path As String

    Public Property Path() As String
        Get
            Return _Path
        End Get
        Set(ByVal value As String)
            _Path = value
        End Set
    End Property

    Public Sub New(ByVal pPath As String)
        Path = pPath
    End Sub

    Public Sub LogToFile(ByVal logInformation As String)
        If String.IsNullOrEmpty(Path) Then
            Return
        Else
            ' Append mode creates a missing file, and the file is reopened on each call.
            Dim writer As New StreamWriter(Path, True)
            writer.WriteLine(DateTime.Now.ToString & " - " & logInformation)
            writer.Close()
        End If
    End Sub
End Class

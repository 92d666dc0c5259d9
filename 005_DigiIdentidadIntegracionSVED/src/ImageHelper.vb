' Lists image files from one folder. GetPicturePaths defaults to the user's Pictures folder and
' *.jpg, records the folder it read, and returns a lazy top-level enumeration; a missing folder or
' an IO, argument or security error gives an empty sequence.
Imports System.IO
Public Class ImageHelper
    Private Const c_defaultImageSearchPattern As String = "*.jpg"
    Private Const c_maxImageReturnCount As Int32 = 500

    Public Property SourceDirectoryLoaded As String

    Public Function GetPicturePaths(Optional sourceDirectory As String = "", Optional spatternfile As String = c_defaultImageSearchPattern) As IEnumerable(Of FileInfo)

        Try
            If String.IsNullOrEmpty(sourceDirectory) Then
                sourceDirectory = GetDirectoryInitial()
            End If

            Dim info = New DirectoryInfo(sourceDirectory)

            If info.Exists Then
                Me.SourceDirectoryLoaded = sourceDirectory
                ' The enumeration is lazy, so errors while reading entries surface later in the
                ' caller, outside these catches.
                Return info.EnumerateFiles(spatternfile, SearchOption.TopDirectoryOnly)
            End If

        Catch ex As IOException
        Catch ex As ArgumentException
        Catch ex As System.Security.SecurityException
        End Try

        Return Enumerable.Empty(Of FileInfo)()


    End Function

    Private Function GetDirectoryInitial() As String

        Return Environment.GetFolderPath(Environment.SpecialFolder.MyPictures)

    End Function

End Class

' Finds one identity document's folder under the configured image root and collects its image
' files. GetFolderNumDoc opens a repository on the root and looks up the number. On success it
' stores the folder and hands off to LoadFolderNumDoc, which fills ListOfInfoFile. RepoImagenes
' and DirectoryLoaded are replaced on every call, so read them right after each one.
Imports System.IO
Imports System.Windows
Public Class MainViewLoadNumDocFolderHelper
    Public DirectoryLoaded As String = ""

    Private _EnumerateListFiles As IEnumerable(Of FileInfo)
    Public ListOfInfoFile As List(Of FileInfo)
    Public Property _DirectoryLoaded As String
    Public RepoImagenes As Lorvivex.DigiIdentidad.Repositorio.Repositorio
    Public Function GetFolderNumDoc(NumDoc As String, Optional bSoloActuales As Boolean = False) As Boolean
        Dim vDownloadFolder As New MainViewPathImages
        Dim vpath = vDownloadFolder.DirectorioRaizImagenes
        ' An empty root raises error 10, which reaches the caller; a number that is not found
        ' instead shows a message box and returns False.
        If String.IsNullOrEmpty(vpath) Then
            Err.Raise(10, , "No se ha encontrado la carpeta raiz de los documentos de identidad procesados. Vaya al configurador y resuelva el problema")
        End If

        Me.RepoImagenes = New Lorvivex.DigiIdentidad.Repositorio.Repositorio(vpath, True)
        Dim bFoundNumDoc = RepoImagenes.ExisteObtenDI(NumDoc)
        If bFoundNumDoc Then
            Me.DirectoryLoaded = RepoImagenes.RutaCarpetaDocumento
            Return Me.LoadFolderNumDoc(bSoloActuales)
        Else
            MsgBox("Documento de Identidad con Número " & NumDoc & ", no encontrado", MsgBoxStyle.Information, "Documento no encontrado")
        End If
        Return False
    End Function


    Private Function LoadFolderNumDoc(Optional bSoloActuales As Boolean = False) As Boolean
        Try
            Dim imgHelper = New ImageHelper
            Dim vListPictureInfo As IEnumerable(Of FileInfo)
            ' Only the front image, added without checking that it exists, plus the back image
            ' when that file exists; otherwise every file in the folder whose name ends with the
            ' repository's extension is listed.
            If bSoloActuales Then
                Dim vinfoAn = New FileInfo(RepoImagenes.RutaImagenAnverso)
                ListOfInfoFile = New List(Of FileInfo)
                ListOfInfoFile.Add(vinfoAn)
                If IO.File.Exists(RepoImagenes.RutaImagenoReverso) Then
                    Dim vinfoRe = New FileInfo(RepoImagenes.RutaImagenoReverso)
                    ListOfInfoFile.Add(vinfoRe)
                End If

                vListPictureInfo = ListOfInfoFile
            Else
                vListPictureInfo = imgHelper.GetPicturePaths(DirectoryLoaded, "*" & RepoImagenes.ExtensionArchivo)
                If vListPictureInfo Is Nothing Then
                Else
                    ListOfInfoFile = vListPictureInfo.ToList
                End If
            End If
            ' True means at least one file was listed; any exception shows its message and gives
            ' False.
            If ListOfInfoFile.Count > 0 Then
                If bSoloActuales Then
                    Dim vListAll = imgHelper.GetPicturePaths(DirectoryLoaded, "*" & RepoImagenes.ExtensionArchivo)
                    If vListAll Is Nothing Then
                    Else
                        Dim ListAll As New List(Of FileInfo)
                        ListAll = vListAll.ToList
                    End If

                End If

                Return True
            End If

        Catch ex As Exception
            MessageBox.Show(ex.Message)

        End Try

        Return False

    End Function


End Class

' Startup window that, when ValidarLicenicaSVED returns True, reads the command line and either
' opens the statistics page or gathers identity-document repositories to show. The constructor
' runs CommandsLineHelper, then LoadDNI, which fills _ListOfDNI_Repositorio through
' MainViewLoadNumDocFolderHelper. The Loaded handler later turns each repository into a document
' object, adds it to FoxIDControl.ListDNI and opens the control. Closing asks for confirmation
' while FoxIDControl reports that it is waiting for an expert.
Imports Lorvivex.DigiIdentidad.Core.IntnDocumentoIdentidad
Imports System.IO
Imports System.Windows

Partial Public Class DigiIdentidadSVED
    Private vcomandoNavegar As Boolean = False 'Indica que se trata de una invocacion para navegar la pagina de estadisticas

    ''' <summary>
    ''' The constructor assigns the helper's own list here, so both names refer to one list object.
    ''' </summary>
    Public _ListOfDNI As List(Of String)
    ''' <summary>
    ''' Stays Nothing unless at least one document number was found; the Loaded handler treats
    ''' Nothing as having nothing to show.
    ''' </summary>
    Private _ListOfDNI_Repositorio As List(Of Lorvivex.DigiIdentidad.Repositorio.Repositorio)
    Public Sub New()
        InitializeComponent()
        If FoxIDControl.ValidadorLicencia.ValidarLicenicaSVED Then
            Dim comandos As New CommandsLineHelper
            comandos.ProcessCommandLine(vcomandoNavegar)
            ' The repository list is cleared so that Loaded does nothing, and the licence is
            ' checked again before navigating and closing.
            If vcomandoNavegar Then
                _ListOfDNI_Repositorio = Nothing
                If FoxIDControl.ValidadorLicencia.ValidarLicenicaSVED Then
                    FoxIDControl.NavegarURLUserMain()
                    Me.Close()
                    Me.Finalize()
                End If
            Else
                If comandos.NumerosDICommandLines.Count > 0 Then
                    _ListOfDNI = comandos.NumerosDICommandLines
                    ' Loads only each document's current front and back images; whether any are
                    ' found or not, the constructor then finishes without further work.
                    If LoadDNI(True) Then
                    Else
                        If comandos.InfoFilesCommandLines.Count = 0 AndAlso comandos.DirectoryCommandLines.Count = 0 Then
                            Return
                        End If
                    End If

                End If

            End If
        Else
            Return
        End If

    End Sub

    Private Sub DigiIdentidadSVED_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        ' Any exception ends the loop, so documents after the failing one are not added and the
        ' control is not opened.
        Try


            If _ListOfDNI_Repositorio Is Nothing Then
            Else
                Dim vinfoOriginal As Lorvivex.DigiIdentidad.Core.obmezaDocumentoIdentidad
                For Each repo As Lorvivex.DigiIdentidad.Repositorio.Repositorio In _ListOfDNI_Repositorio

                    ' The stored document object is fetched by number; if its front image path no
                    ' longer points to a file but the repository's does, both front and back paths
                    ' are replaced with the repository's paths.
                    vinfoOriginal = repo.ObtenerObjetoDocumentoIdentiad(repo.NumeroDocumento)
                    If File.Exists(vinfoOriginal.RutaImagenAnverso) Then
                    Else
                        If File.Exists(repo.RutaImagenAnverso) Then
                            vinfoOriginal.RutaImagenAnverso = repo.RutaImagenAnverso
                            vinfoOriginal.RutaImagenReverso = repo.RutaImagenoReverso
                        End If
                    End If
                    FoxIDControl.ListDNI.Add(vinfoOriginal)
                Next
                ' Opened once, after every document has been added.
                FoxIDControl.AbrirSinIniciar()
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error DigiIdentidadSVED_Loaded")

        End Try

    End Sub
    Private Sub DigiIdentidadSVED_Closing(sender As Object, e As ComponentModel.CancelEventArgs) Handles Me.Closing
        ' Answering No, which is the default button, cancels the close; if no expert answer is
        ' pending, the window closes without asking.
        If FoxIDControl.EsperandoExperto Then
            If MessageBox.Show("Se está esperando respuesta de experto. Está seguro que desea salir de la aplicación", "Esperando respuesta de Experto", MessageBoxButton.YesNo, MessageBoxImage.Question, MessageBoxResult.No) = MessageBoxResult.No Then
                e.Cancel = True
            End If

        End If


    End Sub
    ''' <summary>
    ''' Returns True if at least one number was found. Blank entries are skipped, and a number that
    ''' is not found does not stop the rest. One helper serves every number, but each successful
    ''' GetFolderNumDoc call makes a new RepoImagenes, so every stored repository is distinct. An
    ''' error raised for a missing image root is not caught here.
    ''' </summary>
    Private Function LoadDNI(Optional bSoloActual As Boolean = False) As Boolean
        Dim bExiste = False
        Dim vhelper As New MainViewLoadNumDocFolderHelper

        For Each NumDoc As String In _ListOfDNI
            Dim bDocExiste = False
            If String.IsNullOrEmpty(NumDoc.Trim) Then
            Else
                bDocExiste = vhelper.GetFolderNumDoc(NumDoc, bSoloActual)
                If bDocExiste Then
                    If _ListOfDNI_Repositorio Is Nothing Then
                        _ListOfDNI_Repositorio = New List(Of Lorvivex.DigiIdentidad.Repositorio.Repositorio)
                        _ListOfDNI_Repositorio.Add(vhelper.RepoImagenes)
                    Else
                        _ListOfDNI_Repositorio.Add(vhelper.RepoImagenes)
                    End If
                    bExiste = True
                Else
                    'No hay imagenes o no existe el repositorio
                End If
            End If

        Next

        Return bExiste
    End Function

End Class

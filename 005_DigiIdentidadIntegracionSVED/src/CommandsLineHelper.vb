' Sorts the process's command-line arguments into directories, document numbers and a protocol
' number for the startup window to read. ProcessCommandLine walks the arguments once and skips
' exact repeats. It asks ValidateLine whether each argument looks like a path. Path arguments
' become directory entries or, for existing files, a document number taken from the file name.
' Other arguments are handled as keywords or bare document numbers. Read the public lists after
' ProcessCommandLine returns.
Imports System.IO

Public Class CommandsLineHelper
    Public InfoFilesCommandLines As New List(Of FileInfo)
    Public FilesCommandLines As New List(Of String)
    Public InfoDirectoryCommandLines As New List(Of DirectoryInfo)
    Public DirectoryCommandLines As New List(Of String)
    Public NumerosDICommandLines As New List(Of String)
    Public NumProtocolo As String
    ''' <summary>
    ''' An argument equal to abrirwebestadistica in any letter case sets vcomandoNavegar to True and
    ''' ends the scan at once, keeping whatever was already collected; a security or not-supported
    ''' error also ends it quietly.
    ''' </summary>
    Public Sub ProcessCommandLine(ByRef vcomandoNavegar As Boolean)
        Dim commandLineArgs As String()
        Dim uniqueArgs As New List(Of String)
        Dim bAlreadyExist = False

        Dim bGrupo = False
        Try
            If Environment.GetCommandLineArgs.Length = 0 Then
                Return
            End If
                commandLineArgs = Environment.GetCommandLineArgs

                ' The program's own path comes first and is dropped by the VSHOST and
                ' assembly-name checks when it contains either text.
                For i As Integer = 0 To commandLineArgs.GetUpperBound(0)
                    bAlreadyExist = False
                    ' The match is exact and case-sensitive, so "Grupo" and "grupo" both count as
                    ' new arguments.
                    For Each vobjstring As String In uniqueArgs
                        If vobjstring = commandLineArgs(i) Then
                            bAlreadyExist = True
                            Exit For
                        End If
                    Next
                    If bAlreadyExist Then
                    Else
                        uniqueArgs.Add(commandLineArgs(i))
                    If ValidateLine(commandLineArgs(i)) Then
                        ' A path argument that is neither an existing directory nor an existing
                        ' file is dropped without notice.
                        If Directory.Exists(commandLineArgs(i)) Then
                            InfoDirectoryCommandLines.Add(New DirectoryInfo(commandLineArgs(i)))
                            DirectoryCommandLines.Add(commandLineArgs(i))
                        ElseIf File.Exists(commandLineArgs(i)) Then
                            ' Example: C:\scan\12345678C.jpg gives the name 12345678C, and the cut
                            ' below leaves 12345678.
                            Dim vObtenerNumDoc = Path.GetFileNameWithoutExtension(commandLineArgs(i))
                            vObtenerNumDoc = vObtenerNumDoc.Substring(0, vObtenerNumDoc.Length - 1) 'Restamos porque se concatena la C cuando Digitalizamos
                            NumerosDICommandLines.Add(vObtenerNumDoc)
                        End If
                    Else
                        If commandLineArgs(i).ToUpper.Contains("VSHOST") _
                        OrElse commandLineArgs(i).ToUpper.Contains("DIGIIDENTIDAD.INTEGRACION.SVED") Then
                        Else
                            Select Case commandLineArgs(i).ToLower
                                Case "abrirwebestadistica"
                                    vcomandoNavegar = True
                                    Return
                                Case Else
                            End Select
                            ' "grupo" arms bGrupo, so the next new argument is stored trimmed as
                            ' NumProtocolo instead of a document number; for example, "grupo P-17
                            ' 123" sets NumProtocolo to P-17 and adds 123.
                            If commandLineArgs(i).ToLower = "grupo" Then
                                bGrupo = True
                            ElseIf bGrupo = True Then
                                NumProtocolo = commandLineArgs(i).Trim
                                bGrupo = False
                            Else
                                NumerosDICommandLines.Add(commandLineArgs(i))
                            End If
                        End If
                    End If
                    End If


                Next
            Catch ex As NotSupportedException
                Return
            Catch ex As System.Security.SecurityException
                Return
            End Try

    End Sub
    ''' <summary>
    ''' Returns True for any text containing a double backslash, or for a drive-style ":\" path that
    ''' mentions neither VSHOST nor the assembly name; relative paths and plain words give False.
    ''' </summary>
    Public Function ValidateLine(lineArg As String) As Boolean
        Dim bvalidate = False
        If lineArg.Contains("\\") Then
            bvalidate = True
        ElseIf lineArg.Contains(":\") Then
            If lineArg.ToUpper.Contains("VSHOST") _
        OrElse lineArg.ToUpper.Contains("DIGIIDENTIDAD.INTEGRACION.SVED") Then
            Else
                bvalidate = True

            End If

        End If
        Return bvalidate
    End Function
End Class

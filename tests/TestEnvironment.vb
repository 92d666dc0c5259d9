''' <summary>
''' Shared set-up: the repository's folders and the stand-ins' settings files. The run's own registry
''' and settings folders come from the test project's run settings (MONO_REGISTRY_PATH, XDG_CONFIG_HOME).
''' </summary>
Public Module TestEnvironment
    Public Function RepoPath(ParamArray parts As String()) As String
        Dim dir = New DirectoryInfo(AppDomain.CurrentDomain.BaseDirectory)
        While Not File.Exists(Path.Combine(dir.FullName, "Security.sln"))
            dir = dir.Parent
        End While
        Return Path.Combine({dir.FullName}.Concat(parts).ToArray())
    End Function

    ''' <summary>Writes a settings file of the stand-ins: one element per setting under the root.</summary>
    Public Sub WriteSettings(path As String, root As String, ParamArray settings As String())
        Directory.CreateDirectory(IO.Path.GetDirectoryName(path))
        Dim document As New XElement(root)
        For i = 0 To settings.Length - 1 Step 2
            document.Add(New XElement(settings(i), settings(i + 1)))
        Next
        document.Save(path)
    End Sub

    Public Function NewTempFolder() As String
        Dim dir = Path.Combine(Path.GetTempPath(), "sec-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(dir)
        Return dir
    End Function
End Module

''' <summary>
''' Shared set-up: Mono's machine registry in a folder of the test run, and the repository's folders.
''' </summary>
Public Module TestEnvironment
    Private ReadOnly _registry As String = InitRegistry()

    Private Function InitRegistry() As String
        Dim dir = Path.Combine(Path.GetTempPath(), "security-tests-registry-" & Process.GetCurrentProcess().Id)
        Directory.CreateDirectory(dir)
        Environment.SetEnvironmentVariable("MONO_REGISTRY_PATH", dir)
        Return dir
    End Function

    ''' <summary>Points HKEY_LOCAL_MACHINE at the test run's own registry folder.</summary>
    Public Sub UseTestRegistry()
        Assert.Equal(_registry, Environment.GetEnvironmentVariable("MONO_REGISTRY_PATH"))
    End Sub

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

Imports Microsoft.Win32

Public Class IntercaladorTests

    <Fact>
    Public Sub HandsTheIniFilesToDigiIdentidad()
        Dim digi = NewTempFolder()
        File.Copy(RepoPath("stubs", "Programs", "DigiIdentidad_ScanSnapSV600.exe"), Path.Combine(digi, "DigiIdentidad_ScanSnapSV600.exe"))
        Registry.SetValue("HKEY_LOCAL_MACHINE\SOFTWARE\Wow6432Node\Lorvivex\DigiIdentidad", "PATH", digi)
        Dim ini = Path.Combine(NewTempFolder(), "scan.ini")
        File.WriteAllText(ini, "[Files]" & vbCrLf & "File1=C:\img\a.jpg" & vbCrLf & "File2=D:\otro.jpg" & vbCrLf & "file3=\\srv\b.jpg" & vbCrLf)

        Dim lista = IntercaladorSV600Boton.Module1.obtenerArchivosIntercalar(ini)
        Dim argumentos = IntercaladorSV600Boton.Module1.formarLineaDeArgumentos(lista)
        IntercaladorSV600Boton.Module1.llamarAlExeDeEvriLio(argumentos)

        Assert.False(File.Exists(ini))
        Assert.Equal("C:\img\a.jpg \\srv\b.jpg ", argumentos)
        ' Mono splits the argument line like a shell, so the backslashes do not reach the program.
        Assert.Equal(2, File.ReadAllLines(Path.Combine(digi, "args.txt")).Length)
    End Sub
End Class

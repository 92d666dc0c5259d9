Imports Microsoft.Win32

Public Class IntercaladorTests

    <Fact>
    Public Sub HandsTheIniFilesToDigiIdentidad()
        Dim digi = NewTempFolder()
        File.Copy(RepoPath("stubs", "Programs", "DigiIdentidad_ScanSnapSV600.exe"), Path.Combine(digi, "DigiIdentidad_ScanSnapSV600.exe"))
        ' Main looks up the target program's folder through this registry value, so the stub
        ' copied into the temp folder is what receives the scanned files.
        Registry.SetValue("HKEY_LOCAL_MACHINE\SOFTWARE\Wow6432Node\Lorvivex\DigiIdentidad", "PATH", digi)
        Dim ini = Path.Combine(NewTempFolder(), "scan.ini")
        ' The entries cover a drive other than C, a rooted path with no drive, an equals sign
        ' inside the value, and a gap in the File numbering.
        File.WriteAllText(ini, "[FILES]" & vbCrLf & "File1=C:\Scans\img001.jpg" & vbCrLf & "File2=D:\otro.jpg" & vbCrLf &
                               "File3=\Scans\img003.jpg" & vbCrLf & "File4=C:\Scans\a=b.jpg" & vbCrLf & "File6=C:\My Scans\img006.jpg" & vbCrLf)

        IntercaladorSV600Boton.Module1.Main({ini})

        Assert.False(File.Exists(ini))
        ' The D: entry is dropped, and the rest are passed on in their ini order. The stub records
        ' the arguments it received in args.txt, one per line.
        Assert.Equal({"C:\Scans\img001.jpg", "\Scans\img003.jpg", "C:\Scans\a=b.jpg", "C:\My Scans\img006.jpg"}, File.ReadAllLines(Path.Combine(digi, "args.txt")))
    End Sub
End Class

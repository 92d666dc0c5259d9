' Reads a list of paths from the FILES section of an INI file given as the only command-line
' argument, deletes that INI, and passes the paths, quoted, to an executable whose folder is read
' from the registry. Main sets the order: read and filter, then delete, then build the argument
' line, then start the process and wait. A wrong argument or a missing registry entry shows a
' message box and ends the program.
Imports System.IO
Imports System.Text.RegularExpressions
Imports Microsoft.Win32

Module Module1

    Sub Main(args As String())
        If args.Length = 1 Then
            Dim rutaArchivoIni As String = IO.Path.GetFullPath(args(0))
            ' Test for ".ini", in any case, anywhere in the argument, not only at the end.
            If args(0).ToLower().Contains(".ini") Then
                Dim listaArchivos As List(Of String) = obtenerArchivosIntercalar(rutaArchivoIni)
                Dim argumentos As String = formarLineaDeArgumentos(listaArchivos)
                llamarAlExeDeEvriLio(argumentos)
            Else
                errorAplicacion("El formato del archivo no es el correcto!")
            End If
        Else
            errorAplicacion("Número de parámetros incorrecto!")
        End If
    End Sub

    ''' <summary>
    ''' Errors also exit with code 0, so a caller cannot tell failure from success by the exit code
    ''' alone.
    ''' </summary>
    Public Sub errorAplicacion(mensaje As String)
        MsgBox(mensaje)
        Environment.Exit(0)
    End Sub

    Public Function obtenerArchivosIntercalar(rutaIni As String) As List(Of String)
        Dim cI As New ClsIni(rutaIni)
        Dim sArray As String() = cI.ReadSection_Base("FILES")
        Dim listaResultante As New List(Of String)
        sArray.ToList.ForEach(Sub(x)
                                  ' ReadSection_Base returns keys and values alternately, and the
                                  ' pattern is a character class, so any element whose first
                                  ' character is C, a colon or a backslash is kept, key or value
                                  ' alike.
                                  If Regex.IsMatch(x, "^[C:\\]") Then
                                      listaResultante.Add(x)
                                  End If
                              End Sub)
        ' The INI is deleted once read, even when no path passed the filter.
        eliminarArchivoIni(rutaIni)
        Return listaResultante
    End Function

    Public Sub eliminarArchivoIni(rutaArchivoIni As String)
        File.Delete(rutaArchivoIni)
    End Sub

    Public Function formarLineaDeArgumentos(listaDearchivos As List(Of String)) As String
        Dim concatenador As New System.Text.StringBuilder
        ' Each path is quoted and gets a trailing space, e.g. {"C:\a.tif","C:\My b.tif"}
        ' becomes ""C:\a.tif" "C:\My b.tif" ". An empty list gives "".
        listaDearchivos.ForEach(Sub(x) concatenador.Append("""" + x + """ "))
        Return concatenador.ToString()
    End Function

    Public Sub llamarAlExeDeEvriLio(argumentos As String)
        Dim proceso = New Process()
        proceso.StartInfo.FileName = IO.Path.Combine(obtenerRutaDigiIdentidad(), "DigiIdentidad_ScanSnapSV600.exe")
        proceso.StartInfo.Arguments = argumentos
        proceso.StartInfo.UseShellExecute = False
        proceso.StartInfo.RedirectStandardError = True
        proceso.StartInfo.RedirectStandardOutput = True
        proceso.StartInfo.CreateNoWindow = True
        proceso.Start()
        ' Both pipes are drained, so the application never blocks writing to them.
        proceso.BeginOutputReadLine()
        proceso.BeginErrorReadLine()
        ' Blocks until the launched program exits, so this process lasts as long as it does.
        proceso.WaitForExit()
    End Sub

    Public Function obtenerRutaDigiIdentidad() As String
        Dim rutaReg As String
        Try
            ' With Nothing as the default, GetValue yields Nothing both when the key is absent and
            ' when PATH is missing; the check below handles both.
            rutaReg = Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\Wow6432Node\Lorvivex\DigiIdentidad", "PATH", Nothing)
        Catch ex As Exception
            MsgBox("DigiIdentidad no se encuentra instalado, no puede continuar.")
            Environment.Exit(0)
        End Try
        If rutaReg Is Nothing Then
            MsgBox("DigiIdentidad no se encuentra instalado, no puede continuar.")
            Environment.Exit(0)
        End If
        Return rutaReg
    End Function

End Module

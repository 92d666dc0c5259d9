' Adds or removes the installer's entry under the ScanSnap Extension registry key in HKLM.
' EjecutarRegistro is the entry point: it first stores the bitness-dependent root in
' _regeditRootRes, which Register needs, then dispatches on operation, where "R" registers, "D"
' removes and any other value does nothing. Register writes three values under a fixed subkey, and
' DesRegister deletes that same subkey.
Imports Microsoft.Win32
Class RegistroDePerfil

#Region "Variables Constantes para el Registro"

    ''' <summary>
    ''' Full paths that include the hive, as Registry.SetValue requires, and on a 64-bit OS they
    ''' point into the Wow6432Node view.
    ''' </summary>
    Const _regeditRootResX64 As String = "HKEY_LOCAL_MACHINE\SOFTWARE\Wow6432Node\PFU\ScanSnap Extension\"
    Const _regeditRootResX32 As String = "HKEY_LOCAL_MACHINE\SOFTWARE\PFU\ScanSnap Extension\"
    Private Property _regeditRootRes As String

    ''' <summary>
    ''' These are relative to LocalMachine for OpenSubKey, unlike the hive-prefixed roots above.
    ''' </summary>
    Const _regeditRootDes As String = "SOFTWARE\Wow6432Node\PFU\ScanSnap Extension\"
    Const _regeditRootDesX32 As String = "SOFTWARE\PFU\ScanSnap Extension\"

    ' The subkey Register writes and DesRegister deletes, whatever the application's name.
    Const _nombreClave As String = "LorvivexInstaladorDePerfiles"

#End Region

#Region "Ejecucion del Registro"

    Public Sub EjecutarRegistro(ByVal appdata As String, ByVal iniPath As String, ByVal pathappname As String, ByVal operation As String)

        If (Environment.Is64BitOperatingSystem) Then
            _regeditRootRes = _regeditRootResX64
        Else
            _regeditRootRes = _regeditRootResX32
        End If

        Select Case operation

            Case "R"

                Register(appdata, iniPath, pathappname)

            Case "D"

                ' Removal always targets the fixed subkey, so appdata, iniPath and pathappname are
                ' not used here.
                DesRegister(_nombreClave)

        End Select


    End Sub

#End Region

#Region "Registro y DesRegistro"

    Private Sub Register(ByVal appname As String, ByVal iniPath As String, ByVal pathappname As String)

        Dim claveRes = _regeditRootRes & _nombreClave

        ' Registry.SetValue creates the key if needed, and the default value is the joined path,
        ' for example "C:\App" with "x.exe" gives "C:\App\x.exe".
        Registry.SetValue(claveRes, String.Empty, IO.Path.Combine(pathappname, appname))
        Registry.SetValue(claveRes, "Config", iniPath)
        Registry.SetValue(claveRes, "Path", pathappname)

    End Sub

    Private Sub DesRegister(ByVal KeyName As String)

        Dim regkey As Microsoft.Win32.RegistryKey
        If Environment.Is64BitOperatingSystem Then
            ' The key is opened writable because DeleteSubKey needs write access.
            regkey = Registry.LocalMachine.OpenSubKey(_regeditRootDes, True)
        Else
            regkey = Registry.LocalMachine.OpenSubKey(_regeditRootDesX32, True)
        End If
        Try
            ' DeleteSubKey throws when the subkey is missing. Finally still closes the handle, and
            ' the exception then reaches the caller.
            regkey.DeleteSubKey(KeyName)
        Finally
            regkey.Close()
        End Try

    End Sub

#End Region

End Class

Imports System.Windows.Forms
Imports Microsoft.Win32
Imports InstaladorDePerfilesLorvivexScanSnap
Imports Lorvivex.DigiIdentidad.Core

''' <summary>
''' Tests the profile installer form fMain against a settings file, registry keys and a running
''' monitored process. Dispose ends watches, kills the process a test started, and deletes the
''' settings file and the registry key, so no test sees another's setup.
''' </summary>
Public Class InstallerTests
    Implements IDisposable

    ''' <summary>
    ''' Profiles and their ini files are written under this folder in ApplicationData.
    ''' </summary>
    Private ReadOnly _profiles As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "LorvivexPerfilesScanSnap")
    Private _scanSnap As Process

    Public Sub Dispose() Implements IDisposable.Dispose
        EndWatches()
        If _scanSnap IsNot Nothing Then
            _scanSnap.Kill()
            _scanSnap.WaitForExit()
        End If
        File.Delete(Ajustes.SettingsPath)
        Registry.LocalMachine.DeleteSubKeyTree("Software\Lorvivex\DigiIdentidad", False)
    End Sub

    Private Sub StartScanSnapManager()
        ' Starts the program found under RepoPath. The loop re-reads the process by id until it
        ' reports the name the installer looks for, up to 10 seconds.
        _scanSnap = Process.Start(RepoPath("stubs", "Programs", "PfuSsMon"))
        Dim deadline = Date.Now.AddSeconds(10)
        While Process.GetProcessById(_scanSnap.Id).ProcessName <> "PfuSsMon" AndAlso Date.Now < deadline
            Threading.Thread.Sleep(50)
        End While
    End Sub

    Private Shared Sub DigiIdentidad(scanner As String, sinProcesar As String)
        ' The settings hold the scanner name and, under a section and key name, the folder for
        ' unprocessed scans; the installer reads both.
        Dim settings As New XElement("DigiIdentidad", New XElement("EscanerNombre", scanner),
            New XElement("Clave", New XAttribute("Seccion", "Integracion_DigiIdentidad"),
                         New XAttribute("Nombre", "RutaCarpetaSinProcesarIntegracionDigiIdentidad"), sinProcesar))
        Directory.CreateDirectory(Path.GetDirectoryName(Ajustes.SettingsPath))
        settings.Save(Ajustes.SettingsPath)
    End Sub

    <Fact>
    Public Sub StopsWhenScanSnapManagerIsNotRunning()
        ' A precondition, not a result: the branch under test runs only when no process of that
        ' name exists.
        Assert.True(Process.GetProcessesByName("PfuSsMon").Length = 0, "ScanSnap Manager (PfuSsMon) runs on this machine: this branch cannot be reached")
        Dim message As String = Nothing
        ' Matches any window other than fMain, records its type name and closes it.
        Dim closer = WhenShown(Of Form)(Sub(f)
                                            message = f.GetType().Name
                                            f.Close()
                                        End Sub, Function(f) Not TypeOf f Is fMain)
        Dim form As New fMain()
        form.Show()
        ' DoEvents runs pending messages on this thread, so the form's start-up path reaches its
        ' message box.
        Application.DoEvents()
        Assert.True(closer.Wait(10000))
        Assert.Contains("MessageBox", message)
        ' Disposed means fMain closed itself after the message.
        Assert.True(form.IsDisposed)
    End Sub

    <Fact>
    Public Sub InstallsTheProfileOfDigiIdentidadsScanner()
        StartScanSnapManager()
        Dim digi = NewTempFolder(), sinProcesar = NewTempFolder()
        ' The installer takes the install folder from this registry value; the executable path
        ' below is built from it.
        Registry.SetValue("HKEY_LOCAL_MACHINE\Software\Lorvivex\DigiIdentidad", "PATH", digi)
        DigiIdentidad("ScanSnap_SV600", sinProcesar)
        Using form As New fMain()
            form.Show()
            Dim ini = Path.Combine(_profiles, "SV600.ini")
            Assert.Equal({"SV600", "Instalado", "SV600", sinProcesar, Path.Combine(digi, "IntercaladorSV600Boton.exe"), ini},
                         {form.TextBoxNombrePerfil.Text, form.TextBoxDigiIdentidadInstalado.Text, form.TextBoxEscanerSeleccionado.Text,
                          form.TextBoxRutaCarpetaSinProcesar.Text, form.TextBoxRutaEjecutable.Text, form.TextBoxRutaArchivoConfiguracion.Text})
            Dim profile As New IntercaladorSV600Boton.ClsIni(ini)
            Assert.Equal(sinProcesar, profile.ReadEntry_Base("Scanning", "SaveFolder"))
            Assert.Equal({"0", "0"}, {profile.ReadEntry_Base("Launch", "WithoutLaunch"), profile.ReadEntry_Base("Application", "AppSetting")})
            ' On a 64-bit system the key sits under Wow6432Node.
            Dim key = If(Environment.Is64BitOperatingSystem, "HKEY_LOCAL_MACHINE\SOFTWARE\Wow6432Node\PFU\ScanSnap Extension\LorvivexInstaladorDePerfiles",
                         "HKEY_LOCAL_MACHINE\SOFTWARE\PFU\ScanSnap Extension\LorvivexInstaladorDePerfiles")
            Assert.Equal(ini, Registry.GetValue(key, "Config", Nothing))
            Assert.Equal(digi, Registry.GetValue(key, "Path", Nothing))
            ' Run with "D", the registration removes the Config value written during install.
            Call New RegistroDePerfil().EjecutarRegistro("IntercaladorSV600Boton.exe", ini, digi, "D")
            Assert.Null(Registry.GetValue(key, "Config", Nothing))
        End Using
    End Sub

    <Fact>
    Public Sub UnknownScannerIsChosenAndMissingValuesAreFilled()
        StartScanSnapManager()
        DigiIdentidad("ScanSnap_Nuevo", "")
        ' An unknown scanner name opens the chooser; index 1 selects IX500.
        Dim chooser = WhenShown(Of VentanaSeleccionEscaner)(Sub(f)
                                                                f.ComboBox1.SelectedIndex = 1
                                                                f.ButtonOK.PerformClick()
                                                            End Sub)
        Using form As New fMain()
            form.Show()
            ' The chooser was already handled while the form started.
            Assert.True(chooser.Wait(0))
            Dim fake = Path.Combine(_profiles, "fakeExe", "fExe.exe")
            ' The empty unprocessed-folder value is filled with MyPictures, and the executable
            ' path points to a file the installer creates under the profiles folder.
            Assert.Equal({"IX500", "IX500", Environment.GetFolderPath(Environment.SpecialFolder.MyPictures), fake},
                         {form.TextBoxNombrePerfil.Text, form.TextBoxEscanerSeleccionado.Text, form.TextBoxRutaCarpetaSinProcesar.Text, form.TextBoxRutaEjecutable.Text})
            Assert.True(File.Exists(fake))
            Assert.Equal(Environment.GetFolderPath(Environment.SpecialFolder.MyPictures), New IntercaladorSV600Boton.ClsIni(Path.Combine(_profiles, "IX500.ini")).ReadEntry_Base("Scanning", "SaveFolder"))
        End Using
    End Sub

    <Fact>
    Public Sub ScannerChooserCancelled()
        WhenShown(Of VentanaSeleccionEscaner)(Sub(f) f.ButtonCancelar.PerformClick())
        Using chooser As New VentanaSeleccionEscaner({"S300"})
            ' Cancel returns DialogResult.Cancel from ShowDialog.
            Assert.Equal(DialogResult.Cancel, chooser.ShowDialog())
        End Using
    End Sub
End Class

Imports Microsoft.Win32
Imports Lorvivex.Actualizar.LibreriaBase
Imports QuameTra

Public Class UpdaterTests
    Implements IDisposable

    Private Const Uninstall As String = "HKEY_LOCAL_MACHINE\SOFTWARE\Microsoft\Windows\CurrentVersion\Uninstall\"
    ''' <summary>
    ''' Uninstall keys created by Install, which Dispose removes so that products installed by one
    ''' test are not seen by the next.
    ''' </summary>
    Private ReadOnly _installed As New List(Of String)

    Public Sub Dispose() Implements IDisposable.Dispose
        ' With False, DeleteSubKeyTree does not throw for a missing key, which covers a key a test
        ' already deleted and a name added twice.
        For Each key In _installed
            Registry.LocalMachine.DeleteSubKeyTree("SOFTWARE\Microsoft\Windows\CurrentVersion\Uninstall\" & key, False)
        Next
        File.Delete(QuameTraConfig.DefaultPath)
        File.Delete(UpdatesInfo.DefaultPath)
    End Sub

    Private Sub Install(key As String, Optional version As String = "1.0")
        ' Registry.SetValue creates the key when it is missing, so one call makes the product
        ' appear installed, and a second call with another version overwrites DisplayVersion.
        Registry.SetValue(Uninstall & key, "DisplayVersion", version)
        _installed.Add(key)
    End Sub

    ''' <summary>Points the updater at a local updates XML.</summary>
    Friend Shared Function LocalUpdates(xml As String) As String
        Dim path = IO.Path.Combine(NewTempFolder(), "Updates.xml")
        File.WriteAllText(path, xml)
        ' The file URI of the XML is saved as the update source, so Program.Main and the updater
        ' classes read this local file.
        Call New QuameTraConfig With {.UpdatesUrl = New Uri(path).AbsoluteUri}.Save()
        Return path
    End Function

    Private Shared Function Offered() As String()
        ' The updates XML is empty, yet the tests expect entries, which come from what the
        ' registry shows as installed.
        Dim productos As New ProductosClass(New UpdatesInfo(LocalUpdates("<Updates/>")))
        productos.UpdateListaMostrar()
        Return productos.ListaMostrar.Select(Function(p) p.ProductID).ToArray()
    End Function

    <Fact>
    Public Sub QuameTraAutoOffersByWhatIsInstalled()
        LocalUpdates("<Updates/>")
        Install("EnlaceLorvivex_is1")
        Dim output As New StringWriter()
        Dim console = System.Console.Out
        ' Main's console output is captured, and Finally restores the real writer even if Main
        ' throws.
        System.Console.SetOut(output)
        Try
            Assert.Equal(0, Program.Main({"-auto"}))
        Finally
            System.Console.SetOut(console)
        End Try
        Assert.Contains("Disponible: lorvivex.enlace (instalado)", output.ToString())
        Assert.Contains("Disponible: lorvivex.niu (no instalado, acción Actualizar)", output.ToString())
        Assert.DoesNotContain("lorvivex.segundascopias", output.ToString())
        Assert.Contains("lorvivex.enlace está instalado => Disponible SI", File.ReadAllText(SimpleLog.LogPath))

        ' Pointing the source at a file that does not exist makes Main return 1 instead of 0.
        Call New QuameTraConfig With {.UpdatesUrl = New Uri(Path.Combine(NewTempFolder(), "no.xml")).AbsoluteUri}.Save()
        Assert.Equal(1, Program.Main({"-auto"}))
    End Sub

    <Fact>
    Public Sub OfferedProductsFollowTheirRules()
        Assert.Equal({"lorvivex.updater"}, Offered())
        Install("EscanIdentidadVisor_is1")
        ' The viewer brings the lib and config entries with it, listed after the updater.
        Assert.Equal({"lorvivex.updater", "lorvivex.lib", "lorvivex.config", "lorvivex.escanidentidad.visor"}, Offered())
        Install("NexoEscanIdentidad_is1")
        Assert.Equal("lorvivex.nexoescanidentidad", Offered().Last())
        ' DigiIdentidad 4.2 with Enlace offers the integration package, but DigiIdentidad itself
        ' stays out while NexoEscanIdentidad is installed; removing that key brings it in, and
        ' version 3.9 takes it out again.
        Install("DigiIdentidad_is1", "4.2")
        Install("EnlaceLorvivex_is1")
        Dim conDigi = Offered()
        Assert.Contains("lorvivex.digiidentidad.integracion.enlacelorvivex", conDigi)
        Assert.DoesNotContain("lorvivex.digiidentidad", conDigi)
        Registry.LocalMachine.DeleteSubKeyTree("SOFTWARE\Microsoft\Windows\CurrentVersion\Uninstall\NexoEscanIdentidad_is1")
        Assert.Contains("lorvivex.digiidentidad", Offered())
        Install("DigiIdentidad_is1", "3.9")
        Assert.DoesNotContain("lorvivex.digiidentidad", Offered())
    End Sub

    <Fact>
    Public Sub InconsistentViewerInstallIsRepaired()
        Install("NexoEscanIdentidad_is1")
        ' With Nexo installed and the viewer not, the viewer is still offered ahead of Nexo;
        ' Skip(1) drops the updater entry.
        Assert.Equal({"lorvivex.escanidentidad.visor", "lorvivex.nexoescanidentidad"}, Offered().Skip(1))
    End Sub

    <Fact>
    Public Sub NotaryListWithoutDatabaseIsEmpty()
        Call New QuameTraConfig With {.ArchivoNotarioMdb = Path.Combine(NewTempFolder(), "notario.mdb")}.Save()
        ' The .mdb path points into an empty folder, so the notary list is empty and the reason is
        ' logged.
        Assert.Empty(New MdbConnection().GetListaDniNotariosActivos(Date.Today))
        Assert.Contains("El archivo no existe o no está disponible", File.ReadAllText(SimpleLog.LogPath))
    End Sub

    <Fact>
    Public Sub FileLockFailsWhileAnotherProcessHoldsIt()
        Dim path = IO.Path.Combine(NewTempFolder(), "lock")
        ' Another process holds the same byte range (POSIX locks belong to a process).
        Dim holder = Process.Start(New ProcessStartInfo("python3", "-c ""import fcntl,sys,time; f=open(sys.argv[1],'w'); fcntl.lockf(f, fcntl.LOCK_EX, 100, 0); print('ok', flush=True); time.sleep(30)"" " & path) With {
                                       .UseShellExecute = False, .RedirectStandardOutput = True})
        ' Waiting for the ok line ensures the other process holds the lock before ours tries.
        Assert.Equal("ok", holder.StandardOutput.ReadLine())
        Using ours As New FileLock(path)
            ours.TryGetLock()
            Assert.False(ours.LockAcquired)
            ' POSIX record locks are released when their process ends, so after the kill the same
            ' TryGetLock succeeds.
            holder.Kill()
            holder.WaitForExit()
            ours.TryGetLock()
            Assert.True(ours.LockAcquired)
        End Using
        ' Disposing the FileLock deletes its file.
        Assert.False(File.Exists(path))
    End Sub
End Class

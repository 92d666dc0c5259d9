Imports System.Windows.Forms
Imports Microsoft.Win32
Imports Lorvivex.Actualizar.LibreriaBase
Imports QuameTra.Scheduler

Public Class SchedulerTests
    Implements IDisposable

    Public Sub New()
        ' Points the scheduler at the QuameTra.exe beside the test assembly before any form or
        ' task is made.
        schedulerMain.QuameTraPath = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "QuameTra.exe")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Removes the config and updates-info files, so each test starts from defaults.
        EndWatches()
        File.Delete(QuameTraConfig.DefaultPath)
        File.Delete(UpdatesInfo.DefaultPath)
    End Sub

    ''' <summary>A task whose work only counts its runs, to follow the base class's rules.</summary>
    Private Class CountingTask
        Inherits LorvivexTaskBase
        ''' <summary>
        ''' Incremented with Interlocked because forced runs happen off the test thread.
        ''' </summary>
        Public Runs As Integer
        ''' <summary>
        ''' Starts set, so runs finish at once; a test resets it to keep a run in progress.
        ''' </summary>
        Public Hold As New Threading.ManualResetEventSlim(True)
        Protected Overrides Sub DoRealWork()
            Threading.Interlocked.Increment(Runs)
            Hold.Wait()
        End Sub
        Public Overrides Function ShouldExecute() As Boolean
            Return True
        End Function
    End Class

    ''' <summary>
    ''' Pumps Windows messages while waiting, so timers and UI callbacks can run. It stops when the
    ''' condition holds or the deadline passes without failing, and the caller asserts afterwards.
    ''' </summary>
    Private Shared Sub Pump(until As Func(Of Boolean), Optional seconds As Integer = 20)
        Dim deadline = Date.Now.AddSeconds(seconds)
        While Not until() AndAlso Date.Now < deadline
            Application.DoEvents()
            Threading.Thread.Sleep(20)
        End While
    End Sub

    Private Shared Function Messages(form As Planificador) As String
        ' Joins the message list with line feeds, so one Contains can search every message shown
        ' so far.
        Return String.Join(vbLf, form.lbMensajes.Items.Cast(Of String)())
    End Function

    <Fact>
    Public Sub TaskBaseSchedulesRunsAndDropsOverlaps()
        ' With ExecuteOnFirstRun off, the first DoWork only schedules the next run one interval
        ' ahead and does no work.
        Dim task As New CountingTask With {.ExecuteOnFirstRun = False, .IntervalInMinutes = 10}
        task.DoWork(False)
        Assert.Equal(0, task.Runs)
        Assert.InRange(task.NextExecutionTime.Value, Now.AddMinutes(9.9), Now.AddMinutes(10))
        ' A call before the due time runs nothing.
        task.DoWork(False)
        Assert.Equal(0, task.Runs)
        ' Changing the interval reschedules from now, so the next run moves to about 30 minutes
        ' ahead.
        task.IntervalInMinutes = 30
        Assert.InRange(task.NextExecutionTime.Value, Now.AddMinutes(29.9), Now.AddMinutes(30))

        task.Hold.Reset()
        ' DoWork(True) forces a run in the background; Hold keeps it blocked while Pump waits for
        ' it to start.
        task.DoWork(True)
        Pump(Function() task.Runs = 1)
        ' A second forced call while the first is still blocked is dropped, so Runs stays at 1
        ' after the release.
        task.DoWork(True)
        task.Hold.Set()
        Threading.Thread.Sleep(200)
        Assert.Equal(1, task.Runs)
        ' Once the first run has ended, a forced run goes through again.
        task.DoWork(True)
        Pump(Function() task.Runs = 2)
        Assert.Equal(2, task.Runs)
    End Sub

    <Fact>
    Public Sub SelectiveTasksRunOnlyWhereTheirGuidIsListed()
        ' Sets the machine GUID to the value the selective task lists, which is written with
        ' braces in the updates file.
        Registry.SetValue("HKEY_LOCAL_MACHINE\SOFTWARE\Microsoft\Cryptography", "MachineGuid", "11111111-2222-3333-4444-555555555555")
        UpdaterTests.LocalUpdates("<Updates><Task Name=""NET4Task""/>" &
                                  "<Task Name=""ChangeInstallationGuidTask"" Selective=""true""><MachineGUID>{11111111-2222-3333-4444-555555555555}</MachineGUID></Task></Updates>")
        ' Deletes the stored updates info, so the next ShouldExecute reads the list just written.
        File.Delete(UpdatesInfo.DefaultPath)
        Assert.True(New NET4Task().ShouldExecute())
        ' NET4Task is listed without Selective, and the selective task's machine GUID matches.
        Assert.True(New ChangeInstallationGuidTask().ShouldExecute())

        Dim updates = UpdaterTests.LocalUpdates("<Updates/>")
        Dim installation = New ClsConfigUtl().InstallationGUID()
        ' The machine GUID no longer matches, but the installation GUID does, written in
        ' lowercase, and NET4Task is not listed.
        File.WriteAllText(updates, "<Updates><Task Name=""ChangeInstallationGuidTask"" Selective=""true""><MachineGUID>otro</MachineGUID>" &
                                   "<InstallationGUID>" & installation.ToLower() & "</InstallationGUID></Task></Updates>")
        File.Delete(UpdatesInfo.DefaultPath)
        Assert.True(New ChangeInstallationGuidTask().ShouldExecute())
        Assert.False(New NET4Task().ShouldExecute())
        ' With a new installation GUID, neither listed GUID matches, so the selective task stays
        ' off.
        Call New ClsConfigUtl().EstablecerInstallationGUID("{00000000-0000-0000-0000-000000000000}")
        Assert.False(New ChangeInstallationGuidTask().ShouldExecute())
    End Sub

    <Fact>
    Public Sub StartsInTheTrayAndRunsItsTasks()
        UpdaterTests.LocalUpdates("<Updates><Task Name=""NET4Task""/><Task Name=""ChangeInstallationGuidTask""/></Updates>")
        File.Delete(UpdatesInfo.DefaultPath)
        Dim guid = New ClsConfigUtl().InstallationGUID()
        Using form As New Planificador()
            form.Show()
            ' When shown, the form hides itself to the tray, so this waits up to 5 seconds for it
            ' to disappear.
            Pump(Function() Not form.Visible, 5)
            Assert.False(form.Visible)
            Assert.Equal("Planificar búsqueda de actualizaciones", form.Text)
            form.MostrarToolStripMenuItem.PerformClick()
            Assert.True(form.Visible)

            ' First tick: the listed tasks run, QuameTraTask is scheduled one interval ahead.
            Pump(Function() Messages(form).Contains("Nuevo GUID de instalación") AndAlso Messages(form).Contains(".NET Framework 4"))
            Assert.NotEqual(guid, New ClsConfigUtl().InstallationGUID())
            Dim quameTra = form.taskList.OfType(Of QuameTraTask)().Single()
            ' QuameTraTask is not run on the first tick but scheduled 120 minutes ahead.
            Assert.InRange(quameTra.NextExecutionTime.Value, Now.AddMinutes(119), Now.AddMinutes(120))
            Assert.Contains("QuameTraTask se ejecutará a las", Messages(form))

            form.BuscarActualizacionesToolStripMenuItem.PerformClick()
            ' The menu item runs QuameTra at once. The wait is up to 60 seconds, and the log
            ' records the "-auto" argument.
            Pump(Function() Messages(form).Contains("QuameTra finalizado"), 60)
            Assert.Contains("Iniciando QuameTra ...", Messages(form))
            Assert.Contains("QuameTra iniciado (-auto)", File.ReadAllText(SimpleLog.LogPath))

            ' Parar stops the timer and enables Iniciar; Iniciar restarts the timer.
            form.PararToolStripMenuItem.PerformClick()
            Assert.False(form.Timer1.Enabled)
            Assert.True(form.IniciarToolStripMenuItem.Enabled)
            form.IniciarToolStripMenuItem.PerformClick()
            Assert.True(form.Timer1.Enabled)
            ' The numeric field sets QuameTraTask's interval in minutes and reschedules it from
            ' now.
            form.NumericUpDown1.Value = 5
            Assert.InRange(quameTra.NextExecutionTime.Value, Now.AddMinutes(4.9), Now.AddMinutes(5))

            ' Close leaves the form undisposed, while Salir disposes it.
            form.Close()
            Assert.False(form.IsDisposed)
            form.SalirToolStripMenuItem.PerformClick()
            Assert.True(form.IsDisposed)
        End Using
    End Sub

    <Fact>
    Public Sub UnlistedTasksAreDisabled()
        UpdaterTests.LocalUpdates("<Updates/>")
        File.Delete(UpdatesInfo.DefaultPath)
        Dim task As New NET4Task()
        task.DoWork(False)
        Assert.False(task.Enabled)
    End Sub

    <Fact>
    Public Sub StoppedWhileAFailedRunIsShownStaysStopped()
        ' The updates URL points at a file that does not exist, so the first run fails and shows a
        ' message box.
        Call New QuameTraConfig With {.UpdatesUrl = New Uri(Path.Combine(NewTempFolder(), "no.xml")).AbsoluteUri}.Save()
        File.Delete(UpdatesInfo.DefaultPath)
        Using form As New Planificador()
            ' While a form whose type name contains "MessageBox" is shown, the handler clicks
            ' Parar and then closes that box.
            Dim shown = WhenShown(Of Form)(Sub(f)
                                               form.PararToolStripMenuItem.PerformClick()
                                               f.Close()
                                           End Sub, Function(f) f.GetType().Name.Contains("MessageBox"))
            ' Waits until the handler has run and no message box is still visible.
            Pump(Function() shown.IsCompleted AndAlso Not Application.OpenForms.OfType(Of Form)().Any(Function(f) f.Visible AndAlso f.GetType().Name.Contains("MessageBox")))
            Assert.True(shown.Wait(0))
            ' Stopping while the error box was open keeps the timer off after the box closes.
            Assert.False(form.Timer1.Enabled)
            Assert.True(form.IniciarToolStripMenuItem.Enabled)
        End Using
    End Sub

    <Fact>
    Public Sub StartsTeamViewerOnce()
        Dim folder = NewTempFolder()
        ' The scheduler looks for the client executable in the configuration's additional-files
        ' folder.
        Call New QuameTraConfig With {.CarpetaArchivosAdicionales = folder}.Save()
        ' Processes of this name already running are recorded, so only one started by this test is
        ' killed.
        Dim others = Process.GetProcessesByName("TeamViewer").Select(Function(p) p.Id).ToList()
        Dim started As Process() = {}
        Using form As New Planificador()
            ' Stopped, as its Parar does, so that no task ticks while this test pumps messages.
            form.PararToolStripMenuItem.PerformClick()
            form.IniciarTeamViewerToolStripMenuItem.PerformClick()
            ' The folder is still empty, so the client is reported as not found.
            Assert.Contains("Cliente TeamViewer no encontrado", Messages(form))
            File.Copy(RepoPath("stubs", "Programs", "TeamViewerQS_es-idcCUSTOMID.exe"), Path.Combine(folder, "TeamViewerQS_es-idcCUSTOMID.exe"))
            ' chmod makes the copied stub executable where the file system needs an execute bit.
            Process.Start("chmod", "+x " & Path.Combine(folder, "TeamViewerQS_es-idcCUSTOMID.exe")).WaitForExit()
            Try
                form.IniciarTeamViewerToolStripMenuItem.PerformClick()
                Assert.Contains("Se ha iniciado Teamviewer", Messages(form))
                Pump(Function()
                         ' Only processes that were not running before the test count as started.
                         started = Process.GetProcessesByName("TeamViewer").Where(Function(p) Not others.Contains(p.Id)).ToArray()
                         Return started.Length > 0
                     End Function, 10)
                ' A second click finds the running process and does not start another.
                form.IniciarTeamViewerToolStripMenuItem.PerformClick()
                Assert.Contains("Teamviewer ya se está ejecutando.", Messages(form))
                form.SalirToolStripMenuItem.PerformClick()
            Finally
                ' Kills only the processes this test started, even if an assertion failed.
                For Each p In started
                    p.Kill()
                Next
            End Try
        End Using
    End Sub
End Class

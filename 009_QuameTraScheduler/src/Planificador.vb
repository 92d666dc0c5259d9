' Runs as a WinForms scheduler that lives in the tray. A one-second timer walks a fixed task list
' and calls DoWork on each enabled task, and every task reports text through ShowMessage into a
' timestamped list, the tray tooltip and the log. A close by the user only hides the window to the
' tray, and the form truly closes only after _allowClose is set by the exit menu, a registered
' quit message or a missing executable at startup. The constructor builds taskList before it sets
' the interval spinner, because the spinner's change handler copies its value into the tasks. A
' global Ctrl+Win+S hotkey and a menu item both start a support client from the configured
' extra-files folder.
Option Compare Text

Imports Lorvivex.Actualizar.LibreriaBase
Imports System.Runtime.InteropServices
Imports System.IO

Public Class Planificador
    <DllImport("user32.dll",
    EntryPoint:="RegisterHotKey")>
    Private Shared Function RegisterHotKey(hWnd As IntPtr, id As Integer, fsModifiers As Integer, vk As Integer) As Boolean
    End Function

    <DllImport("user32.dll",
    EntryPoint:="UnregisterHotKey")>
    Private Shared Function UnregisterHotKey(hWnd As IntPtr, id As Integer) As Boolean
    End Function


    Const WM_HOTKEY As Integer = &H312


    <DllImport("user32.dll",
    CharSet:=CharSet.Auto)>
    Private Shared Function RegisterWindowMessage(lpString As String) As UInt32
    End Function
    ''' <summary>
    ''' Stays 0 until the constructor registers the quit message, so WndProc compares incoming
    ''' messages against 0 before then.
    ''' </summary>
    Private _idQuitMessage As UInt32 = 0


    Public Enum KeyModifier
        None = 0
        Alt = &H1
        Control = &H2
        Shift = &H4
        WinKey = &H8
    End Enum
    Public Enum HotkeysIDsEnum
        LaunchTeamViewer = 100
    End Enum


    Private _previousNumericUpDown As Decimal = 0
    ''' <summary>
    ''' FormClosing cancels a user close while this is False. Set it to True before calling Close
    ''' when the form must really end.
    ''' </summary>
    Private _allowClose As Boolean = False

    Private _cfgUtl As ClsConfigUtl
    Public taskList As New List(Of ILorvivexTask)


    Public Sub New()

        ' Llamada necesaria para el diseñador.
        InitializeComponent()

        Try
            ' When the executable is missing, the form closes before any task exists, so taskList
            ' keeps the empty list from its field initializer.
            If Not System.IO.File.Exists(QuameTraPath) Then
                _allowClose = True
                Me.Close()
                Return
            End If

            QuameTraConfig.ExtractConfToFileIfNotExist()

            _cfgUtl = New ClsConfigUtl

            ' Ticks run the tasks in this order. Each task's ShowMessage feeds messageHandler,
            ' which may be called from other threads.
            taskList = New List(Of ILorvivexTask) From {New QuameTraTask, New NET4Task, New ChangeInstallationGuidTask}
            For Each task In taskList
                AddHandler task.ShowMessage, AddressOf messageHandler
            Next

            NumericUpDown1.Minimum = 1
            NumericUpDown1.Maximum = 1439
            ' Setting Value can raise ValueChanged, which reads taskList, so taskList has to be
            ' built first.
            NumericUpDown1.Value = DefaultExecutionInterval
            Timer1.Interval = 1000

            Me.ActualizarIU()
            Me.Iniciar()

            ' Registro del mensaje con Windows, para mantener abierta solo una instancia
            _idQuitMessage = RegisterWindowMessage("QuameTra.Scheduler.Quit")
            ' Registro de HotKey
            RegisterHotKey(Me.Handle, HotkeysIDsEnum.LaunchTeamViewer, KeyModifier.Control Or KeyModifier.WinKey, Keys.S)
        Catch ex As Exception
            ' The error is logged twice, first the short text and then the full stack, and is then
            ' rethrown so that construction fails.
            SimpleLog.Log(ex.Message)
            SimpleLog.Log(ex.ToString)
            Throw
        End Try
    End Sub

    Private Sub Planificador_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        ' Eliminación de HotKey
        UnregisterHotKey(Me.Handle, HotkeysIDsEnum.LaunchTeamViewer)
        ' Disposing the icon removes it from the tray when the process exits.
        NotifyIcon1.Dispose()
    End Sub

    Private Sub Planificador_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        ' Minimizing raises Resize, which shows the tray icon and hides the form, so the app
        ' starts hidden.
        Me.WindowState = FormWindowState.Minimized
        Me.Visible = False
    End Sub

    Public Sub Iniciar()
        If NumericUpDown1.Value = 0 Then
            Timer1.Stop()
        Else
            ' The timer ticks every 1000 ms whatever the spinner holds. The spinner only sets the
            ' tasks' intervals.
            Timer1.Start()
            messageHandler(Me, "Planificador iniciado")
        End If

        Me.ActualizarIU()
    End Sub

    Public Sub Parar()
        Timer1.Stop()
        messageHandler(Me, "Planificador detenido")
        Me.ActualizarIU()
    End Sub

    Public Sub Mostrar()
        MyBase.Show()
        Me.WindowState = FormWindowState.Normal
    End Sub

    Private Sub Planificador_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        ' A close that comes from any other reason, such as Windows shutting down, is not
        ' cancelled. A cancelled user close becomes a minimize, which Resize turns into hiding.
        If e.CloseReason = CloseReason.UserClosing And _
            Not _allowClose Then
            e.Cancel = True
            Me.WindowState = FormWindowState.Minimized
            NotifyIcon1.Visible = True
        End If
    End Sub

    Private Sub Planificador_Load(sender As Object, e As EventArgs) Handles Me.Load

    End Sub

    Private Sub Planificador_Resize(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Resize

        ' The balloon text is reassigned on every resize, even though it never changes.
        NotifyIcon1.BalloonTipTitle = "Planificador de Lorvivex"
        NotifyIcon1.BalloonTipText = "Busca actualizaciones de Lorvivex y realiza tareas periódicamente"

        If FormWindowState.Minimized = Me.WindowState Then
            NotifyIcon1.Visible = True
            Me.Hide()
        End If
    End Sub

    Private Sub NotifyIcon1_MouseDoubleClick(ByVal sender As Object, ByVal e As MouseEventArgs) Handles NotifyIcon1.MouseDoubleClick
        ' A double-click on the tray icon toggles between hidden and shown.
        If Me.Visible Then
            Me.Hide()
        Else
            Mostrar()
        End If
    End Sub
    Public Delegate Sub MessageHandlerCallback(ByVal sender As Object, ByVal message As String)

    Private Sub messageHandler(ByVal sender As Object, ByVal message As String)
        ' Tasks may raise ShowMessage off the UI thread, so the tray icon, the log and the list are
        ' only touched on the UI thread.
        If Me.lbMensajes.InvokeRequired Then
            Dim d As New MessageHandlerCallback(AddressOf messageHandler)
            ' Invoke is synchronous, so a worker thread that raises ShowMessage waits until the UI
            ' thread has shown the message.
            Me.Invoke(d, New Object() {sender, message})
        Else
            ' The tooltip is cut to 63 characters: a 100-character message keeps its first 63, and
            ' a 10-character message is kept whole.
            NotifyIcon1.Text = message.Substring(0, Math.Min(63, message.Length))
            ' An example line is "14:05:09 Planificador iniciado (Planificador)", where the
            ' sender's type name shows which task spoke.
            Dim s As String = String.Format("{0} {1} ({2})", Date.Now.ToString("HH:mm:ss"), message, sender.GetType.Name)
            SimpleLog.Log(s)
            lbMensajes.SelectedIndex = lbMensajes.Items.Add(s)
            While lbMensajes.Items.Count > 100
                lbMensajes.Items.RemoveAt(0)
            End While
        End If
    End Sub
    Private Sub Timer1_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles Timer1.Tick

        ' The timer is disabled while tasks run, so no other tick starts while DoWork or the
        ' MsgBox below is still busy.
        Timer1.Enabled = False

        Try
            Dim s As String = String.Format("Planificador de Lorvivex {0}", Now.ToString("T"))
            ' With Option Compare Text this comparison ignores case. The title is only reassigned
            ' when the time text changes.
            If Me.Text <> s Then Me.Text = s

            For Each task In taskList
                If task.Enabled Then
                    ' False marks a scheduled run. The update-search menu passes True for the same
                    ' call.
                    task.DoWork(False)
                End If
            Next

        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical)
            SimpleLog.Log(ex.Message)
            SimpleLog.Log(ex.ToString)
        Finally
            ' Re-enabled in Finally so a failing task does not stop later runs, unless Parar was
            ' chosen meanwhile: its menu item, set by ActualizarIU, is then disabled.
            Timer1.Enabled = PararToolStripMenuItem.Enabled
        End Try
    End Sub
    Public Sub ActualizarIU()
        ' The Iniciar item is written only when it differs from Not Timer1.Enabled. For example,
        ' with the timer running and the item enabled, True Xor False gives True, so the item is
        ' set to False.
        If Me.IniciarToolStripMenuItem.Enabled Xor Not Timer1.Enabled Then
            Me.IniciarToolStripMenuItem.Enabled = Not Timer1.Enabled
        End If
        ' The Parar item is enabled exactly when the timer is running, and it is written only when
        ' that differs.
        If Me.PararToolStripMenuItem.Enabled Xor Timer1.Enabled Then
            Me.PararToolStripMenuItem.Enabled = Timer1.Enabled
        End If

    End Sub
    Private Sub CmdIniciar_Click(ByVal sender As Object, ByVal e As EventArgs)
        Iniciar()
    End Sub

    Protected Overrides Sub WndProc(ByRef m As System.Windows.Forms.Message)
        ' The base handler runs first, so normal form messages are never swallowed.
        MyBase.WndProc(m)
        If m.Msg = WM_HOTKEY Then
            ' For WM_HOTKEY, wParam carries the id given to RegisterHotKey.
            Dim vKey As HotkeysIDsEnum = DirectCast(m.WParam.ToInt32(), HotkeysIDsEnum)
            Dim uMods As Integer = (CInt(m.LParam) And &HFFFF)
            Dim uVirtKey As Integer = (CInt(m.LParam) >> 16) And &HFFFF

            If vKey = HotkeysIDsEnum.LaunchTeamViewer Then

                DoLaunchTeamViewer()
            End If
        ElseIf m.Msg = _idQuitMessage Then
            _allowClose = True
            Me.Close()
        End If
    End Sub

    ''' <summary>
    ''' The steps run in order: skip if a process with that name already runs, then check the
    ''' configured folder, then the file, and only then start it. Every failure is reported to the
    ''' list and the log and never escapes into WndProc or the menu handler.
    ''' </summary>
    Private Sub DoLaunchTeamViewer()
        Try
            Dim p As System.Diagnostics.Process() = System.Diagnostics.Process.GetProcessesByName("TeamViewer")
            If p.FirstOrDefault IsNot Nothing Then
                messageHandler(Me, "Teamviewer ya se está ejecutando.")
            Else
                Dim carpeta As String = _cfgUtl.CarpetaArchivosAdicionales
                If Not System.IO.Directory.Exists(carpeta) Then
                    messageHandler(Me, "El directorio de archivos adicionales no existe o no es accesible")
                    messageHandler(Me, Space(4) + carpeta)
                Else

                    Dim TV_path As String = System.IO.Path.Combine(carpeta, "TeamViewerQS_es-idcCUSTOMID.exe")
                    If Not System.IO.File.Exists(TV_path) Then
                        messageHandler(Me, "Cliente TeamViewer no encontrado: " + TV_path)
                    Else
                        Dim startInfo As New System.Diagnostics.ProcessStartInfo() With {.FileName = TV_path,
                                                                                          .Arguments = String.Empty,
                                                                                          .WindowStyle = ProcessWindowStyle.Normal
                                                                                         }
                        System.Diagnostics.Process.Start(startInfo)
                        messageHandler(Me, "Se ha iniciado Teamviewer. Es posible que tarde unos segundos en mostrarse")
                    End If

                End If
            End If
        Catch ex As Exception
            messageHandler(Me, ex.Message)
            SimpleLog.Log(ex.Message)
            SimpleLog.Log(ex.ToString)
        End Try
    End Sub

    Private Sub PararToolStripMenuItem_Click(ByVal sender As Object, ByVal e As EventArgs) Handles PararToolStripMenuItem.Click
        Parar()
    End Sub


    Private Sub IniciarToolStripMenuItem_Click(ByVal sender As Object, ByVal e As EventArgs) Handles IniciarToolStripMenuItem.Click
        Iniciar()
    End Sub

    Private Sub SalirToolStripMenuItem_Click(ByVal sender As Object, ByVal e As EventArgs) Handles SalirToolStripMenuItem.Click
        _allowClose = True
        Me.Close()
    End Sub

    Private Sub MostrarToolStripMenuItem_Click(ByVal sender As Object, ByVal e As EventArgs) Handles MostrarToolStripMenuItem.Click
        Mostrar()
    End Sub

    Private Sub CmdParar_Click(ByVal sender As Object, ByVal e As EventArgs)
        Parar()
    End Sub

    Private Sub BuscarActualizacionesToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles BuscarActualizacionesToolStripMenuItem.Click

        ' Exact type match, so subclasses of QuameTraTask are skipped. Passes True where the timer
        ' passes False.
        For Each task In taskList.Where(Function(f) f.GetType Is GetType(QuameTraTask))
            task.DoWork(True)
        Next

    End Sub

    Private Sub IniciarTeamViewerToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles IniciarTeamViewerToolStripMenuItem.Click
        DoLaunchTeamViewer()
    End Sub

    Private Sub NumericUpDown1_ValueChanged(sender As Object, e As EventArgs) Handles NumericUpDown1.ValueChanged
        For Each task In taskList
            ' Only tasks that already have a NextExecutionTime receive the new interval. For
            ' example, with the spinner at 30, a scheduled task set to 60 becomes 30, while a task
            ' with no next time keeps 60.
            If task.NextExecutionTime.HasValue And task.IntervalInMinutes <> NumericUpDown1.Value Then
                task.IntervalInMinutes = NumericUpDown1.Value
            End If
        Next
    End Sub
End Class

Option Compare Text

Imports Lorvivex.Actualizar.LibreriaBase
Imports System.IO

''' <summary>
''' Clase que implementa la logica de negocio, que consiste en decidir si se debe 
''' ejecutar o no, y de ser afirmativo ejecutarla
''' </summary>
''' <remarks>
''' Cuando se llama al método DoWork de una tarea cuyo tiempo está cumplido,
''' se creará un thread que se ejecutará en paralelo al proceso principal.
'''
''' La decisión de ejecutar DoRealWork se basa en el estado de este thread
''' y en el momento establecido en NextExecutionTime.
'''
''' Cada vez que una de estas clases culmina su tarea, debe actualizar su 
''' NextExecutionTime.
''' </remarks>
Public MustInherit Class LorvivexTaskBase
    Implements ILorvivexTask
    ''' <summary>
    ''' Holds the thread of the last DoRealWork run. DoWork starts a new one only when this is
    ''' Nothing or no longer alive, so one task never runs its work twice at once.
    ''' </summary>
    Protected _th As System.Threading.Thread = Nothing
    Public Event ShowMessage(ByVal sender As Object, ByVal message As String) Implements ILorvivexTask.ShowMessage

#Region "Variables miembro"
    ''' <summary>
    ''' Trigger que indica que se debe ejecutar inmediatamente la primera vez
    ''' </summary>
    Protected _executeOnFirstRun As Boolean = True
    ''' <summary>
    ''' Habiltilada
    ''' </summary>
    Protected _enabled As Boolean = True

    ''' <summary>
    ''' intervalo en minutos
    ''' </summary>
    Protected _intervalInMinutes As Double = schedulerMain.DefaultExecutionInterval


    ''' <summary>
    ''' proximo momento en que se debe procesar
    ''' </summary>
    Protected _nextExecutionTime As Date? = Nothing

    ''' <summary>
    ''' Conjunto de instrucciones a ejecutar por la tarea
    ''' </summary>
    Protected MustOverride Sub DoRealWork()
#End Region


    ''' <summary>
    ''' Trigger que indica que se debe ejecutar inmediatamente la primera vez
    ''' </summary>
    Public Property ExecuteOnFirstRun() As Boolean Implements ILorvivexTask.ExecuteOnFirstRun
        Get
            Return _executeOnFirstRun
        End Get
        Set(ByVal value As Boolean)
            _executeOnFirstRun = value
        End Set
    End Property

    ''' <summary>
    ''' Indica si la tarea está habilitada
    ''' </summary>
    Public Property Enabled() As Boolean Implements ILorvivexTask.Enabled
        Get
            Return _enabled
        End Get
        Set(ByVal value As Boolean)
            _enabled = value
            If _enabled = True Then
                ' Enabling always pushes the next run a full interval ahead of now. Disabling
                ' leaves NextExecutionTime as it was.
                NextExecutionTime = Now.AddMinutes(_intervalInMinutes)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Tiempo en minutos que debe pasar entre una ejecución y la próxima
    ''' </summary>
    Public Property IntervalInMinutes() As Double Implements ILorvivexTask.IntervalInMinutes
        Get
            Return _intervalInMinutes
        End Get
        Set(ByVal valor As Double)
            ' Changing the interval on an enabled task reschedules from now, not from the previous
            ' run.
            _intervalInMinutes = valor
            If _enabled = True Then
                'si está habilitada, establece el nuevo momento de ejecución
                NextExecutionTime = Now.AddMinutes(valor)
            Else
                'si no está habilitada, se limita a fijar el intervalo
            End If
        End Set
    End Property

    ''' <summary>
    ''' Fecha hora en que debe ejecutarse la tarea la proxima vez
    ''' </summary>
    Public Property NextExecutionTime() As Date? Implements ILorvivexTask.NextExecutionTime
        Get
            Return _nextExecutionTime
        End Get
        Set(ByVal value As Date?)
            ' Assigning Nothing raises no ShowMessage. Day and month name, in the current culture,
            ' are added only when the run falls on another day.
            _nextExecutionTime = value
            If _nextExecutionTime.HasValue Then
                Dim message As String = Me.GetType().Name & " se ejecutará a las " & _nextExecutionTime.Value.ToString("HH:mm:ss")
                If _nextExecutionTime.HasValue Then
                    If Not _nextExecutionTime.Value.Date = Date.Today Then
                        message &= " del " & _nextExecutionTime.Value.ToString("d MMMM")
                    End If
                End If
                RaiseEvent ShowMessage(Me, message)
            End If
        End Set
    End Property

    ''' <summary>
    ''' In VB a derived class cannot raise a base class event directly, so it goes through this
    ''' method.
    ''' </summary>
    Protected Sub RaiseShowMessageEvent(ByVal sender As Object, ByVal message As String)
        RaiseEvent ShowMessage(sender, message)
    End Sub

    ''' <summary>
    ''' Verifica si debe ejecutar la tarea.
    ''' Carga el XML y, si la tarea no es selectiva, debe ejecutarse.
    ''' Si es selectiva, debe ejecutarse solo si el GUID de máquina o el
    ''' installationGuid del servidor actual figuran en el XML. Si no, no ejecutar.
    ''' </summary>
    Public Overridable Function ShouldExecute() As Boolean Implements ILorvivexTask.ShouldExecute
        Dim pathXml As String = UpdatesInfo.DefaultPath
        'Verificar si conviene releer 
        'Obtiene la fecha del xml de configuracion local
        Dim fi As New System.IO.FileInfo(pathXml)
        ' For a missing file LastWriteTime is a date far in the past, so the check below always
        ' downloads it.
        Dim fechaUpdatesInfo As Date = fi.LastWriteTime
        'si la fecha del XML de configuración local es inferior a ahora - intervalo de recarga, recarga el XMl de config
        If fechaUpdatesInfo < Now.AddMinutes(-_intervalInMinutes) Then
            Dim config As New QuameTraConfig
            UpdatesInfo.DownloadXml(pathXml, config.ConnectivityCheck.FtpMiliSecondsTimeOut)
        End If
        'Construir la instancia de UpdatesInfo a partir del XML de config
        Dim ui As New UpdatesInfo(pathXml)

        Dim infoTarea As TaskInfo = Nothing
        'obtener el TaskInfo que corresponde con el tipo 
        For Each ti As TaskInfo In ui.TasksInfo
            ' Option Compare Text makes this comparison ignore case, as well as the GUID
            ' comparisons below.
            If ti.Name = Me.GetType().Name Then
                infoTarea = ti
                Exit For
            End If
        Next
        ' A task missing from the XML returns False, and DoWork then disables it.
        If infoTarea Is Nothing Then
            Return False
        End If
        'segun el XML si la tarea no es selectiva, debe ejecutarse para esta PC 
        If infoTarea.Selective = False Then
            Return True
        End If
        'si es selectiva, revisa si debe ejecutarse para esta PC
        'verificando que el GUID de lorvivex actualizar se encuentre entre los GUID de maquina
        Dim machineGuid As String = LimpiarGuid(LibreriaBaseMain.GetMachineGUID())
        For Each guid As String In infoTarea.MachineGUIDs
            If LimpiarGuid(guid) = machineGuid Then
                Return True
            End If
        Next

        'si es selectiva, revisa si debe ejecutarse para esta PC
        'verificando que el GUID de instalacion se encuentre entre los GUID de instalacion de update info
        Dim installationGuid As String = LimpiarGuid((New ClsConfigUtl).InstallationGUID())
        For Each guid As String In infoTarea.InstallationGUIDs
            If LimpiarGuid(guid) = installationGuid Then
                Return True
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' Verifica si procede ejecutar la tarea en tiempo de corrida
    ''' y en función del orden recibido, la ejecuta.
    ''' La tarea DoRealWork será llamada en un thread diferente a la principal
    ''' </summary>
    Public Overridable Sub DoWork(ByVal forceExecution As Boolean) Implements ILorvivexTask.DoWork
        'si no se ha estableciod el NextExecutionTime es porque es la inicialización
        If forceExecution = False Then
            ' The first call without ExecuteOnFirstRun only schedules a run one interval ahead and
            ' does no work.
            If (Not NextExecutionTime.HasValue) And Not (ExecuteOnFirstRun) Then
                NextExecutionTime = Now.AddMinutes(IntervalInMinutes)
                Exit Sub
            End If
            'si no estoy forzando la ejecucion
            If Not (NextExecutionTime Is Nothing) Then 'o si no es el momento del proximo ciclo
                ' Forced calls skip this time check but still stop below if the previous thread is
                ' alive.
                If Not (Now >= _nextExecutionTime) Then
                    Exit Sub
                End If
            End If
        End If

        'en este punto, o se deben forzar o bien es el momento de ejecutar
        'si ya se ha iniciado el thread de ejecucion de la tarea (viene de una ejecución previa)
        If Not (_th Is Nothing) Then
            'si el thread aún está vivo, es que aún no ha terminado la ejecución. No hay más que hacer
            If _th.IsAlive() Then
                ' A call arriving while the work still runs is dropped, not queued.
                Exit Sub
            Else 'si terminó la ejecución, debe ser eliminado (en realidad se debe sustituir por uno nuevo)
                _th = Nothing
            End If
        End If
        ' ShouldExecute runs on the caller's thread, so a slow download of the XML delays the
        ' caller.
        If Not ShouldExecute() Then
            Me.Enabled = False
            Exit Sub
        End If

        ' Nothing here moves NextExecutionTime. DoRealWork must set it, or every call after the
        ' thread ends finds the time still due and runs the work again.
        _th = New System.Threading.Thread(AddressOf DoRealWork)
        _th.Start()
    End Sub

    ''' <summary>
    ''' strGuid must not be Nothing. Dashes are removed and spaces trimmed before the braces are
    ''' stripped, so " {ab-cd} " becomes "ABCD".
    ''' </summary>
    Private Function LimpiarGuid(ByVal strGuid As String) As String
        Dim resultado As String = strGuid.Replace("-", "").Trim().ToUpper()
        If resultado.StartsWith("{") Then
            resultado = resultado.Substring(1, resultado.Length - 1)
        End If
        If resultado.EndsWith("}") Then
            resultado = resultado.Substring(0, resultado.Length - 1)
        End If
        Return resultado
    End Function

End Class

Imports System.Diagnostics
Imports System.Linq

''' <summary>
''' Tarea que inicia QuameTra, o espera a que termine si ya está en ejecución,
''' y fija el próximo momento de ejecución
''' </summary>
Public Class QuameTraTask
    Inherits LorvivexTaskBase
    Private Const cteProcessname As String = "QuameTra"
    Public Sub New()
        MyBase.New()
        ' The first DoWork only schedules a run one interval ahead.
        MyBase._executeOnFirstRun = False
    End Sub

    ''' <summary>
    ''' Always True, so this task skips the XML download and GUID checks and is never disabled by
    ''' DoWork.
    ''' </summary>
    Public Overrides Function ShouldExecute() As Boolean
        Return True
    End Function

    ''' <summary>
    ''' Duerme el thread de la tarea mientras se está ejecutando QuameTra
    ''' </summary>
    Protected Overrides Sub DoRealWork()
        'si no existe la aplicación, la crea
        'un thread no permite iniciar una nueva operacion hasta que esta culmine
        Dim P As Process
        ' The name has no extension. An already running copy is waited for instead of starting a
        ' second one.
        Dim processes = Process.GetProcessesByName(cteProcessname)
        P = processes.FirstOrDefault()

        If P Is Nothing Then
            Dim processStartInfo As New ProcessStartInfo()
            processStartInfo.FileName = schedulerMain.QuameTraPath
            processStartInfo.Arguments = "-auto"
            RaiseShowMessageEvent(Me, "Iniciando QuameTra ...")
            P = Process.Start(processStartInfo)
            P.WaitForExit()
            P.Close()
            RaiseShowMessageEvent(Me, "QuameTra finalizado")
        Else
            RaiseShowMessageEvent(Me, "QuameTra en ejecución. Esperando a que termine ... ")

            P.WaitForExit()
            P.Close()
        End If
        ' Counted from when the updater exits. With an interval of 60 and a run from 10:00 to
        ' 10:20, the next run is at 11:20.
        NextExecutionTime = Now.AddMinutes(IntervalInMinutes)
    End Sub
End Class

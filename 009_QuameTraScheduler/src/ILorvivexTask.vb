''' <summary>
''' Describes a schedulable task: interval, enabled flag, next run time, a due check, forced or
''' normal work, and messages.
''' </summary>
Public Interface ILorvivexTask

    Event ShowMessage(sender As Object, message As String)
    Property NextExecutionTime As Date?
    Function ShouldExecute() As Boolean
    Sub DoWork(forceExecution As Boolean)
    Property ExecuteOnFirstRun As Boolean
    Property Enabled As Boolean
    Property IntervalInMinutes As Double

End Interface

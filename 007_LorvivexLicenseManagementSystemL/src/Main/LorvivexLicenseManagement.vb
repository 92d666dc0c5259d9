' Provides small diagnostic helpers: a Stopwatch-based timer and a logging module. StartChrono
' must run before StopChrono or ElapsedTime return a meaningful count. Log sends messages to
' System.Diagnostics.Trace listeners or, in DEBUG builds, to the console. Its two LogWCFRequest
' overloads read the remote endpoint property of the current WCF operation context.
Imports System.ServiceModel.Channels
Imports System.ServiceModel

Namespace Main

    Public Class Chronometer
        Private ReadOnly _Chronos As New Stopwatch

        Public Sub StartChrono()
            ' Resetting first makes each measurement start from zero instead of adding to earlier
            ' runs.
            _Chronos.Reset()
            _Chronos.Start()
        End Sub

        Public Function StopChrono() As Long
            _Chronos.Stop()
            ' These are raw Stopwatch ticks, whose length depends on Stopwatch.Frequency, not
            ' TimeSpan ticks.
            Return _Chronos.ElapsedTicks
        End Function

        Public Function ElapsedTime() As Long
            ' Reads the running count without stopping the watch, so it can take lap readings.
            Return _Chronos.ElapsedTicks
        End Function

    End Class

    Public Module Log
        Public Sub LogInformation(ByVal msg As String)
            Trace.TraceInformation(msg)
        End Sub

        Public Sub LogError(ByVal msg As String)
            Trace.TraceError(msg)
        End Sub

        ''' <summary>
        ''' ConditionalAttribute removes the call sites in non-DEBUG builds, and the #If block
        ''' empties the body too.
        ''' </summary>
        <System.Diagnostics.ConditionalAttribute("DEBUG")> _
        Public Sub LogDebugToConsole(ByVal msg As String)
#If DEBUG Then
            ''Detta kan bara ha använts med "Start Without Debugging i IDEt" eftersom redirectar inte standard ut.
            Console.WriteLine(msg)
#End If
        End Sub

        Public Sub LogWCFRequest(ByVal operationContext As OperationContext)
            Dim endpointProperty As RemoteEndpointMessageProperty
            Dim stack As New System.Diagnostics.StackTrace()
            ' Frame 1 is the method that called LogWCFRequest, so its name identifies the WCF
            ' operation.
            Dim stackfr As System.Diagnostics.StackFrame = stack.GetFrame(1)
            Dim WCFMETHODNAME As String = stackfr.GetMethod.Name

            Dim messageProperties As MessageProperties = operationContext.IncomingMessageProperties
            ' CType throws InvalidCastException if the stored property is of another type.
            endpointProperty = CType(messageProperties(RemoteEndpointMessageProperty.Name)  _
                , RemoteEndpointMessageProperty)

        End Sub

        ''' <summary>
        ''' Checka att exe.configsektionerna för denana funktion är såhär:
        ''' <system.serviceModel>
        '''   <diagnostics>
        '''     <messageLogging logEntireMessage="true" maxMessagesToLog="3000" />
        '''   </diagnostics>
        '''</system.serviceModel>
        ''' </summary>
        ''' <param name="operationContext"></param>
        ''' <remarks></remarks>
        Public Sub LogWCFRequest(ByVal operationContext As OperationContext, ByVal WCFMethodName As String)
            Dim endpointProperty As RemoteEndpointMessageProperty

            Dim messageProperties As MessageProperties = operationContext.IncomingMessageProperties
            endpointProperty = CType(messageProperties(RemoteEndpointMessageProperty.Name)  _
                , RemoteEndpointMessageProperty)
        End Sub

    End Module
End Namespace

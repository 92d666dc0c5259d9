Namespace Interfaces
    ''' <summary>
    ''' The licence agent as products call it: a function name and its parameters.
    ''' </summary>
    Public Interface IAgent
        Function InvokeFunction(FunctionName As String, ByRef params() As String) As IResponse
        Function ImplementedFunctions() As String()
    End Interface
End Namespace

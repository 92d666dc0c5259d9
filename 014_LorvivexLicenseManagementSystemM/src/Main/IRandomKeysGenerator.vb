Namespace Main
    ''' <summary>
    ''' Makes random key strings. The overload sets the length of each group and the number of
    ''' groups.
    ''' </summary>
    Public Interface IRandomKeysGenerator
        Property AllowLowerCase As Boolean
        Function Generate() As String
        Function Generate(ByVal groupLength As Integer, ByVal numberOfGroups As Integer) As String
    End Interface
End Namespace

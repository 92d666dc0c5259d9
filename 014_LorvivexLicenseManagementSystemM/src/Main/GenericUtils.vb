Namespace Main

    ''' <summary>
    ''' Class that implements different Generic methos.
    ''' </summary>
    ''' <remarks></remarks>
    Public Module GenericUtils

        ''' <summary>
        ''' Generic method that determines if a value type might contain a null value.
        ''' </summary>
        ''' <typeparam name="T">Type that doesn't suport nulls.</typeparam>
        ''' <param name="type">Structure to determine if contains a null value.</param>
        ''' <remarks>This method is overloaded to admit any kind of value type.</remarks>
        Public Function IsNullable(Of T)(ByVal type As T)
            Return False
        End Function

        ''' <summary>
        ''' Generic method that determines if a value type might contain a null value.
        ''' </summary>
        ''' <typeparam name="T">Type that suports nulls.</typeparam>
        ''' <param name="type">Structure to determine if contains a null value.</param>
        ''' <remarks>This method is overloaded to admit any kind of value type.</remarks>
        Public Function IsNullable(Of T As Structure)(ByVal type As Nullable(Of T))
            Return True
        End Function

        ''' <summary>
        ''' Generic method that determines if a type implements a generic interface.
        ''' </summary>
        ''' <typeparam name="T">Type that implement the interface.</typeparam>
        ''' <typeparam name="Y">Any constructed form of the generic interface, e.g. IEnumerable(Of Object).</typeparam>
        ''' <remarks></remarks>
        Public Function InterfaceImplementsInterface(Of T, Y)() As Boolean
            Dim interfaces As Type() = GetType(T).GetInterfaces()
            Return interfaces.Any(Function(interfaceType As Type) interfaceType.IsGenericType AndAlso GetType(Y).IsGenericType AndAlso interfaceType.GetGenericTypeDefinition() = GetType(Y).GetGenericTypeDefinition())
        End Function

    End Module


End Namespace

Imports System.Runtime.Serialization

Public Class Binder
    Inherits SerializationBinder

    ''' <summary>
    ''' Resolves only by the type name and ignores the assembly name, so repository data written by
    ''' another assembly maps onto these local types.
    ''' </summary>
    Public Overrides Function BindToType(assemblyName As String, typeName As String) As Type
        If typeName.EndsWith("RepositorioPatronesPearson") Then
            Return GetType(RepositorioPatronesPearson)
        ElseIf typeName.Contains("PatronPearson`1") Then
            Return GetType(PatronPearson(Of Boolean)())
        ElseIf typeName.Contains("PatronPearsonBooleano") Then
            Return GetType(PatronPearsonBooleano)
        Else
            ' Returning Nothing leaves resolution to the formatter's default.
            Return Nothing
        End If
    End Function
End Class

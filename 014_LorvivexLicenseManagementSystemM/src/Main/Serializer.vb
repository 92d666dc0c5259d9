Imports System.IO
Imports System.Runtime.Serialization.Formatters.Binary

Namespace Main
    ''' <summary>
    ''' Binary serialization of the agent's data files (distributor and client).
    ''' </summary>
    Public Class Serializer
        Public Sub BinarySerialize(fileName As String, obj As Object)
            ' FileMode.Create replaces any existing file, so each call writes the whole object
            ' afresh.
            Using fs As New FileStream(fileName, FileMode.Create)
                Dim bf As New BinaryFormatter()
                bf.Serialize(fs, obj)
            End Using
        End Sub

        Public Function BinaryDeserialize(Of T)(fileName As String) As T
            Using fs As New FileStream(fileName, FileMode.Open, FileAccess.Read)
                Dim bf As New BinaryFormatter()
                ' A missing file throws when it is opened. A stored object of a type other than T
                ' makes DirectCast throw InvalidCastException.
                Return DirectCast(bf.Deserialize(fs), T)
            End Using
        End Function
    End Class
End Namespace

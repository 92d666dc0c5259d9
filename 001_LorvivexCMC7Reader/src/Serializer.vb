Imports System.IO
Imports System.Runtime.Serialization.Formatters.Binary
Imports System.Xml.Serialization

''' <summary>
''' Every helper here uses BinaryFormatter, and Serialize and DeSerialize simply forward to the
''' file-based binary methods.
''' </summary>
Friend Class Serializer
    Public Sub Serialize(Of T)(fileName As String, obj As T)
        BinarySerialize(fileName, obj)
    End Sub

    Public Function DeSerialize(Of T)(fileName As String) As T
        Return BinaryDeserialize(Of T)(fileName)
    End Function

#Region "Binary"
    Public Sub BinarySerialize(fileName As String, obj As Object)
        ' FileMode.Create overwrites any existing file of that name.
        Using fs As New FileStream(fileName, FileMode.Create)
            Dim bf As New BinaryFormatter()
            bf.Serialize(fs, obj)
        End Using
    End Sub
    ''' <summary>
    ''' The returned stream is left positioned after the written data. ToArray ignores the position,
    ''' but reading the stream back through BinaryDeserializeFromStream needs Position reset to 0
    ''' first.
    ''' </summary>
    Public Function BinarySerializeToStream(obj As Object) As MemoryStream
        Dim ms As New MemoryStream
        Dim bf As New BinaryFormatter
        bf.Serialize(ms, obj)
        Return ms
    End Function
    Public Function BinarySerializeToByteArray(obj As Object) As Byte()
        Return BinarySerializeToStream(obj).ToArray()
    End Function
    Public Function BinaryDeserialize(Of T)(fileName As String) As T
        Using fs As New FileStream(fileName, FileMode.Open, FileAccess.Read)
            Dim bf As New BinaryFormatter()
            ' DirectCast throws InvalidCastException when the stored object is not a T.
            Return DirectCast(bf.Deserialize(fs), T)
        End Using
    End Function
    Public Function BinaryDeserializeFromByteArray(Of T)(data As Byte()) As T
        Dim bf As New BinaryFormatter()
        Return DirectCast(bf.Deserialize(New MemoryStream(data)), T)
    End Function
    ''' <summary>
    ''' Reads from the stream's current position and leaves the stream open, so disposing it is up
    ''' to the caller.
    ''' </summary>
    Public Function BinaryDeserializeFromStream(Of T)(fs As Stream) As T
        Dim bf As New BinaryFormatter()
        Return CType(bf.Deserialize(fs), T)
    End Function

#End Region
End Class

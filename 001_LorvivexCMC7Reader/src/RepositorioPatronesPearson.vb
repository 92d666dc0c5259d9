Imports System.Threading
Imports System.Runtime.Serialization.Formatters.Binary
Imports System.IO

''' <summary>
''' Lazy singleton holding the reference patterns: one array of sample patterns per character slot.
''' ComparadorDePatronesPearson takes the slot index as the character and skips empty slots.
''' </summary>
<Serializable()> Friend Class RepositorioPatronesPearson
    Private Vector As PatronPearson(Of Boolean)()()

    Friend ReadOnly Property Length As Integer
        Get
            Return Vector.Length
        End Get
    End Property
    Friend ReadOnly Property GetVector As PatronPearson(Of Boolean)()()
        Get
            Return Vector
        End Get
    End Property

    Friend ReadOnly Property IsLoaded As Boolean
        Get
            If IsNothing(Vector) OrElse Vector.Length = 0 Then
                Return False
            End If
            Return True

        End Get
    End Property
    Private Sub New()

    End Sub

    Friend Sub SetDimension(Dimension As Integer)
        ' ReDim takes an upper bound and discards the current contents: SetDimension(13) leaves 14
        ' empty slots, 0 to 13.
        ReDim Vector(Dimension)
    End Sub

    ''' <summary>
    ''' ExecutionAndPublication makes concurrent first accesses build a single instance.
    ''' </summary>
    Private Shared ReadOnly _instance As Lazy(Of RepositorioPatronesPearson) =
    New Lazy(Of RepositorioPatronesPearson)(AddressOf Constructor, LazyThreadSafetyMode.ExecutionAndPublication)

    Public Shared ReadOnly Property Instance() As RepositorioPatronesPearson
        Get
            Return _instance.Value
        End Get
    End Property


    Public Sub Redimensionar(Dimension As Integer)
        ' ReDim Preserve keeps existing slots up to the new upper bound; a smaller bound drops the
        ' rest.
        ReDim Preserve Vector(Dimension)
    End Sub

    Friend Sub EstablecerElemento(Posicion As Integer, Elemento As PatronPearson(Of Boolean)())
        Vector(Posicion) = Elemento
    End Sub

    Friend Function GetElemento(Posicion As Integer) As PatronPearson(Of Boolean)()
        Return Vector(Posicion)
    End Function

    ''' <summary>
    ''' Tries Serializer first; on any failure it reopens the file with BinaryFormatter and Binder
    ''' so type names map to local types. Only the Vector of the loaded copy is taken, so Instance
    ''' stays the same object.
    ''' </summary>
    Public Sub CargarDesdeArchivo(Path As String)
        Try
            Dim s As New Serializer
            Dim repositorioTerminado As RepositorioPatronesPearson = s.BinaryDeserialize(Of Object)(Path)
            Vector = repositorioTerminado.GetVector


        Catch ex As Exception
            Try
                Using fs = New FileStream(Path, FileMode.Open, FileAccess.Read)
                    Dim formatter = New BinaryFormatter
                    formatter.Binder = New Binder
                    Dim repositorio As RepositorioPatronesPearson = formatter.Deserialize(fs)
                    Vector = repositorio.GetVector
                End Using
            Catch except As Exception
                ' The wrapped exception is the fallback's; the first attempt's error is not kept.
                Throw New Exception("Ocurrió un problema al Deserializar", except)
            End Try
        End Try
    End Sub
    Private Shared Function Constructor() As RepositorioPatronesPearson
        Return New RepositorioPatronesPearson
    End Function

End Class

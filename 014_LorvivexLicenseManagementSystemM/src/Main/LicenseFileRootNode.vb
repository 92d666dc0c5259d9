Namespace Main
''' <summary>
''' Header data for a licence file. There is no constructor, so CreationFileDate reads as
''' Date.MinValue and the Id properties as 0 until set. Unlike DataDistributor, nothing here stamps
''' the current time.
''' </summary>
Public Class LicenseFileRootNode

    ''' <summary>
    ''' IdClient and ClientName are independent fields, so nothing here keeps the name in step with
    ''' the id when one of them changes.
    ''' </summary>
    Private _IdClient As Integer
    Private _ClientName As String
    ''' <summary>
    ''' UniqueIdComputer and ComputerName are separate strings that stay Nothing until set. This
    ''' class stores whatever it is given and neither reads the machine nor derives one value from
    ''' the other.
    ''' </summary>
    Private _UniqueIdComputer As String
    Private _ComputerName As String
    ''' <summary>
    ''' Plain Integers, so IdAlgorithm and IdAgentVersion read 0 when unset, and nothing here limits
    ''' them to any range.
    ''' </summary>
    Private _IdAlgorithm As Integer
    Private _IdAgentVersion As Integer
    Private _CreationFileDate As DateTime

    Public Property IdClient As Integer
        Get
            Return Me._IdClient
        End Get
        Set(value As Integer)
            Me._IdClient = value
        End Set
    End Property

    Public Property ClientName As String
        Get
            Return Me._ClientName
        End Get
        Set(value As String)
            Me._ClientName = value
        End Set
    End Property

    Public Property UniqueIdComputer As String
        Get
            Return Me._UniqueIdComputer
        End Get
        Set(value As String)
            Me._UniqueIdComputer = value
        End Set
    End Property

    Public Property ComputerName As String
        Get
            Return Me._ComputerName
        End Get
        Set(value As String)
            Me._ComputerName = value
        End Set
    End Property

    Public Property IdAlgorithm As Integer
        Get
            Return Me._IdAlgorithm
        End Get
        Set(value As Integer)
            Me._IdAlgorithm = value
        End Set
    End Property

    Public Property IdAgentVersion As Integer
        Get
            Return Me._IdAgentVersion
        End Get
        Set(value As Integer)
            Me._IdAgentVersion = value
        End Set
    End Property

    ''' <summary>
    ''' The setter stores the DateTime exactly as passed, Kind included, with no conversion to UTC
    ''' or local time.
    ''' </summary>
    Public Property CreationFileDate As Date
        Get
            Return Me._CreationFileDate
        End Get
        Set(value As Date)
            Me._CreationFileDate = value
        End Set
    End Property

End Class
End Namespace

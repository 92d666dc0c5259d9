Namespace Main
''' <summary>
''' Plain data holder for one licence entry. The nullable members (IdDistributor, UpdateDateLimit,
''' CaducityDate, IdCounterKeyAlgorithm) may be absent. The other members fall back to their type
''' defaults until set.
''' </summary>
Public Class LicenseFileDataNode
    Implements ILicenseFileDataNode

    ''' <summary>
    ''' A plain Integer, so IdLicense reads 0 until set and an entry whose key was never assigned
    ''' cannot be told apart from one whose key really is 0.
    ''' </summary>
    Private _IdLicense As Integer
    Private _IdVersion As Integer
    Private _CompleteVersion As String
    Private _ProgramName As String
    ''' <summary>
    ''' The class keeps no link between IdDistributor and DistributorName, so either can be set
    ''' without the other and nothing checks that the name matches the id.
    ''' </summary>
    Private _IdDistributor As Integer?
    Private _DistributorName As String
    ''' <summary>
    ''' UpdateDateLimit and CaducityDate are stored independently, and nothing here checks their
    ''' order against each other or against RequestDate.
    ''' </summary>
    Private _UpdateDateLimit As DateTime?
    Private _CaducityDate As DateTime?
    Private _IdRequest As Integer
    Private _RequestDate As DateTime
    ''' <summary>
    ''' CounterKey and IdCounterKeyAlgorithm are set separately, so a key can be present with no
    ''' algorithm id (HasValue False) or the reverse, and this class does not reject either
    ''' combination.
    ''' </summary>
    Private _CounterKey As String
    Private _IdCounterKeyAlgorithm As Integer?
    Private _IdLicenseType As Integer
    Private _LicenseTypeName As String
    Private _IdProductMode As Integer
    Private _ProductMode As String
    ''' <summary>
    ''' Holds a reference, so a caller who keeps the object it passed to the setter, or the one the
    ''' getter returned, sees and causes changes to this entry's additional data.
    ''' </summary>
    Private _AdditionalData As LicenseFileDataNodeAdditionalData

    ''' <summary>
    ''' AdditionalData is created here, so it is never Nothing unless a caller assigns Nothing
    ''' through the setter.
    ''' </summary>
    Sub New()
        ' This goes through the AdditionalData property, whose setter only stores the value in
        ' _AdditionalData, so it has the same effect as assigning the field directly.
        Me.AdditionalData = New LicenseFileDataNodeAdditionalData

    End Sub

    ''' <summary>
    ''' Each property in this class is a pass-through: the getter returns its backing field and the
    ''' setter stores the value with no validation. Each one also implements the matching
    ''' ILicenseFileDataNode member, so code that holds the interface reads and writes the same
    ''' fields.
    ''' </summary>
    Public Property IdLicense As Integer Implements ILicenseFileDataNode.IdLicense
        Get
            Return Me._IdLicense
        End Get
        Set(value As Integer)
            Me._IdLicense = value
        End Set
    End Property

    Public Property IdVersion As Integer Implements ILicenseFileDataNode.IdVersion
        Get
            Return Me._IdVersion
        End Get
        Set(value As Integer)
            Me._IdVersion = value
        End Set
    End Property

    ''' <summary>
    ''' CompleteVersion is the only input to MayorVersion, MinorVersion and DetailVersion. They
    ''' split it again on every call and cache nothing, so changing this property changes their next
    ''' results.
    ''' </summary>
    Public Property CompleteVersion As String Implements ILicenseFileDataNode.CompleteVersion
        Get
            Return Me._CompleteVersion
        End Get
        Set(value As String)
            Me._CompleteVersion = value
        End Set
    End Property

    Public Property ProgramName As String Implements ILicenseFileDataNode.ProgramName
        Get
            Return Me._ProgramName
        End Get
        Set(value As String)
            Me._ProgramName = value
        End Set
    End Property

    Public Property IdDistributor As Integer? Implements ILicenseFileDataNode.IdDistributor
        Get
            Return Me._IdDistributor
        End Get
        Set(value As Integer?)
            Me._IdDistributor = value
        End Set
    End Property

    Public Property DistributorName As String Implements ILicenseFileDataNode.DistributorName
        Get
            Return Me._DistributorName
        End Get
        Set(value As String)
            Me._DistributorName = value
        End Set
    End Property

    Public Property UpdateDateLimit As DateTime? Implements ILicenseFileDataNode.UpdateDateLimit
        Get
            Return Me._UpdateDateLimit
        End Get
        Set(value As DateTime?)
            Me._UpdateDateLimit = value
        End Set
    End Property

    Public Property CaducityDate As DateTime? Implements ILicenseFileDataNode.CaducityDate
        Get
            Return Me._CaducityDate
        End Get
        Set(value As DateTime?)
            Me._CaducityDate = value
        End Set
    End Property

    Public Property IdRequest As Integer Implements ILicenseFileDataNode.IdRequest
        Get
            Return Me._IdRequest
        End Get
        Set(value As Integer)
            Me._IdRequest = value
        End Set
    End Property

    ''' <summary>
    ''' Not nullable, so an unset request date reads as Date.MinValue.
    ''' </summary>
    Public Property RequestDate As Date Implements ILicenseFileDataNode.RequestDate
        Get
            Return Me._RequestDate
        End Get
        Set(value As Date)
            Me._RequestDate = value
        End Set
    End Property

    Public Property CounterKey As String Implements ILicenseFileDataNode.CounterKey
        Get
            Return Me._CounterKey
        End Get
        Set(value As String)
            Me._CounterKey = value
        End Set
    End Property

    Public Property IdCounterKeyAlgorithm As Integer? Implements ILicenseFileDataNode.IdCounterKeyAlgorithm
        Get
            Return Me._IdCounterKeyAlgorithm
        End Get
        Set(value As Integer?)
            Me._IdCounterKeyAlgorithm = value
        End Set
    End Property

    Public Property IdLicenseType As Integer Implements ILicenseFileDataNode.IdLicenseType
        Get
            Return Me._IdLicenseType
        End Get
        Set(value As Integer)
            Me._IdLicenseType = value
        End Set
    End Property

    Public Property LicenseTypeName As String Implements ILicenseFileDataNode.LicenseTypeName
        Get
            Return Me._LicenseTypeName
        End Get
        Set(value As String)
            Me._LicenseTypeName = value
        End Set
    End Property


    Public Property IdProductMode As Integer Implements ILicenseFileDataNode.IdProductMode
        Get
            Return Me._IdProductMode
        End Get
        Set(value As Integer)
            Me._IdProductMode = value
        End Set
    End Property

    Public Property ProductMode As String Implements ILicenseFileDataNode.ProductMode
        Get
            Return Me._ProductMode
        End Get
        Set(value As String)
            Me._ProductMode = value
        End Set
    End Property

    ''' <summary>
    ''' The setter accepts Nothing. After that, readers of AdditionalData get Nothing instead of the
    ''' instance the constructor created.
    ''' </summary>
    Public Property AdditionalData As LicenseFileDataNodeAdditionalData Implements ILicenseFileDataNode.AdditionalData
        Get
            Return Me._AdditionalData
        End Get
        Set(value As LicenseFileDataNodeAdditionalData)
            Me._AdditionalData = value
        End Set
    End Property

    ''' <summary>
    ''' CompleteVersion must look like "major.minor.detail". For example "3.2.15" gives 3 here, 2
    ''' from MinorVersion and 15 from DetailVersion.
    ''' </summary>
    Public Function MayorVersion() As Integer
        ' Index 0 is the text before the first dot. A string with no dot, such as "7", is all part
        ' 0, so this returns 7 while MinorVersion throws IndexOutOfRangeException.
        Return CInt(Me.CompleteVersion.Split(".")(0))
    End Function

    ''' <summary>
    ''' Needs at least three dot-separated parts: "3.2" throws IndexOutOfRangeException here but
    ''' still works for MayorVersion and MinorVersion.
    ''' </summary>
    Public Function DetailVersion() As Integer
        Return CInt(Me.CompleteVersion.Split(".")(2))
    End Function

    ''' <summary>
    ''' A Nothing CompleteVersion throws NullReferenceException in all three functions. A part that
    ''' is not a number makes CInt throw InvalidCastException.
    ''' </summary>
    Public Function MinorVersion() As Integer
        ' Needs at least two parts. "3" throws IndexOutOfRangeException here, while MayorVersion
        ' still returns 3.
        Return CInt(Me.CompleteVersion.Split(".")(1))
    End Function

End Class


End Namespace

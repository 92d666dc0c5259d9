' Filters a single in-memory collection of display-list rows into per-category lists for the UI,
' and defines two supporting types. The module keeps one shared collection, which a caller must
' assign through InternalLists before any list function runs. Each list function passes a type
' code to ExtractType, which checks that the collection is set and selects the matching rows; the
' function then sorts the result and copies it into a new List. DisplayRequest is a plain data
' object whose setters store the value and then raise PropertyChanged, so bound UI stays current.
' FormManager resolves the client-data form from the AgentIoC container and returns it as a
' Windows Forms form.
Imports Lorvivex.LicenseManagementSystem.ServiceProxy.Lorvivex.LicenseManagementSystem.ServiceLayerContract.Contracts
Imports Lorvivex.LicenseManagementSystem.ZaldaRen.Interfaces
Imports System.Runtime.InteropServices
Imports Microsoft.Practices.Unity

Namespace Forms
''' <summary>
''' This Module is useful to filter the display list collection obtained from the DB
''' </summary>
<Runtime.InteropServices.ComVisible(False)>
Friend Module DisplayListsCollection

#Region " Private Fields "
    ''' <summary>
    ''' A module-level field, so one collection is shared by every caller in the process. It stays
    ''' Nothing until InternalLists is assigned, and every list function throws until then.
    ''' </summary>
    Private _InternalLists As IEnumerable(Of POCODisplaylistsview)
    ''' <summary>
    ''' Represents the type of List displayed in an the UI
    ''' </summary>
    Private Const ProductType As String = "PRO"
    Private Const LicenseType As String = "LT"
    Private Const VersionType As String = "VER"
    Private Const ReasonType As String = "REA"
    Private Const ProgramModeType As String = "MOD"
    ''' <summary>
    ''' ExtractType compares codes by whole-string equality, so this code and VersionType select
    ''' separate rows even though both start with the same letter.
    ''' </summary>
    Private Const VersionExtendedType As String = "VV"
#End Region

#Region " Public Methods "
    ''' <summary>
    ''' A list with all POCODisplaylistsview products elements from YOU DB. Must be initialized before use this module
    ''' </summary>
    Public Property InternalLists() As IEnumerable(Of POCODisplaylistsview)
        Get
            Return _InternalLists
        End Get
        Set(ByVal [value] As IEnumerable(Of POCODisplaylistsview))
            ' Stores the reference as given, so changes to a mutable source collection show up on
            ' the next list call. Assigning Nothing returns the module to its uninitialized state,
            ' and list calls throw again.
            _InternalLists = value
        End Set
    End Property

    ''' <summary>
    ''' This list contains a list poco.
    ''' </summary>
    Public Function Products() As IEnumerable(Of POCODisplaylistsview)
        ' Worked example: rows (PRO, "Zeta"), (LT, "Alpha") and (PRO, "Beta") give [Beta, Zeta].
        ' ToList runs the query now, so the caller gets a snapshot that later changes to
        ' InternalLists won't alter. Order By is a stable sort, so rows with equal Display keep
        ' their source order.
        Return (From elto In ExtractType(ProductType) Order By elto.Display).ToList
    End Function

    ''' <summary>
    ''' This list contains a list poco.
    ''' </summary>
    Public Function LicenseTypes() As IEnumerable(Of POCODisplaylistsview)
        Return (From elto In ExtractType(LicenseType) Order By elto.Display).ToList
    End Function

    ''' <summary>
    ''' This list contains a list poco.
    ''' </summary>
    Public Function VersionTypes() As IEnumerable(Of POCODisplaylistsview)
        ' Unlike the other list functions, versions are ordered by AdditionalData rather than
        ' Display, so their displayed text may not come out alphabetically.
        Return (From elto In ExtractType(VersionType) Order By elto.AdditionalData).ToList
    End Function

    ''' <summary>
    ''' This list contains a list poco.
    ''' </summary>
    Public Function ReasonTypes() As IEnumerable(Of POCODisplaylistsview)
        Return (From elto In ExtractType(ReasonType) Order By elto.Display).ToList
    End Function

    ''' <summary>
    ''' This list contains a list poco.
    ''' </summary>
    Public Function ProgramModeTypes() As IEnumerable(Of POCODisplaylistsview)
        Return (From elto In ExtractType(ProgramModeType) Order By elto.Display).ToList
    End Function

    ''' <summary>
    ''' This list contains a list poco.
    ''' </summary>
    Public Function VersionExtendedTypes() As IEnumerable(Of POCODisplaylistsview)
        Return (From elto In ExtractType(VersionExtendedType) Order By elto.Display).ToList
    End Function

#End Region

#Region " Private Methods "

    ''' <summary>
    ''' Returns a deferred query, not a list. The null check runs at call time because this is an
    ''' ordinary function, but the filtering runs only when the result is enumerated, which each
    ''' public function does at once with ToList.
    ''' </summary>
    Private Function ExtractType(ByVal typeOfList As String) As IEnumerable(Of POCODisplaylistsview)

        If IsNothing(InternalLists) Then
            Throw New InvalidOperationException("The internal list can't be null. Initialize it first")
        Else
            ' VB string equality treats a Nothing DisplayListType as an empty string, so those
            ' rows simply fail to match, while a Nothing element in the collection throws when its
            ' DisplayListType is read. When nothing matches, the result is an empty sequence
            ' rather than an error.
            Return (From elto In InternalLists Where elto.DisplayListType = typeOfList)
        End If
    End Function

#End Region

End Module


'##################################################################################

#Region " DisplayRequest "
''' <summary>
''' A DTO used to represent the information that it's required to request a license
''' </summary>
''' <remarks>There shouldn't be anny logic in the implementations.</remarks>
<Runtime.InteropServices.ComVisible(False)>
Public Class DisplayRequest
        Implements IDisplayRequest

#Region " Events "
            ''' <summary>
            ''' Raised through OnPropertyChanged by every property setter. If no handler is
            ''' attached, the setters just store the value.
            ''' </summary>
            Public Event PropertyChanged(sender As Object, e As System.ComponentModel.PropertyChangedEventArgs) Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
#End Region

#Region " Private Fields "
            Private _idProduct As Integer
    Private _productName As String
    Private _idVersion As Integer
    Private _versionName As String
    Private _idInstalledVersion As Integer
    Private _installedVersionName As String
    Private _idRequestType As Integer
    Private _requestTypeName As String
    Private _idReason As Integer
    Private _reasonName As String
    Private _key As String
    Private _distributorCode As String
    Private _DistributorPass As String
    Private _distributor As Boolean
    Private _IdProductMode As Integer
    Private _ProductModeName As String
    ''' <summary>
    ''' Nullable, so it can hold Nothing, unlike the other Integer ids, which start at 0.
    ''' </summary>
    Private _IdDistributor As Integer?
#End Region

#Region " Properties "

    Public Property IdProduct As Integer Implements IDisplayRequest.IdProduct
        Get
            Return _idProduct
        End Get
        Set(value As Integer)
            _idProduct = value
            ' Raised after the field is updated, so handlers that read IdProduct see the new
            ' value. It fires on every assignment, even when the value has not changed. Every
            ' setter below follows the same store-then-notify pattern and passes its own property
            ' name.
            OnPropertyChanged("IdProduct")
        End Set
    End Property
    Public Property ProductName As String Implements IDisplayRequest.ProductName
        Get
            Return _productName
        End Get
        Set(value As String)
            _productName = value
            OnPropertyChanged("ProductName")
        End Set
    End Property
    Public Property IdVersion As Integer Implements IDisplayRequest.IdVersion
        Get
            Return _idVersion
        End Get
        Set(value As Integer)
            _idVersion = value
            OnPropertyChanged("IdVersion")
        End Set
    End Property
    Public Property VersionName As String Implements IDisplayRequest.VersionName
        Get
            Return _versionName
        End Get
        Set(value As String)
            _versionName = value
            OnPropertyChanged("VersionName")
        End Set
    End Property
    Public Property IdInstalledVersion As Integer Implements IDisplayRequest.IdInstalledVersion
        Get
            Return _idInstalledVersion
        End Get
        Set(value As Integer)
            _idInstalledVersion = value
            OnPropertyChanged("IdInstalledVersion")
        End Set
    End Property
    Public Property InstalledVersionName As String Implements IDisplayRequest.InstalledVersionName
        Get
            Return _installedVersionName
        End Get
        Set(value As String)
            _installedVersionName = value
            OnPropertyChanged("InstalledVersionName")
        End Set
    End Property
    Public Property IdRequestType As Integer Implements IDisplayRequest.IdRequestType
        Get
            Return _idRequestType
        End Get
        Set(value As Integer)
            _idRequestType = value
            OnPropertyChanged("IdRequestType")
        End Set
    End Property
    Public Property RequestTypeName As String Implements IDisplayRequest.RequestTypeName
        Get
            Return _requestTypeName
        End Get
        Set(value As String)
            _requestTypeName = value
            OnPropertyChanged("RequestTypeName")
        End Set
    End Property
    Public Property IdReason As Integer Implements IDisplayRequest.IdReason
        Get
            Return _idReason
        End Get
        Set(value As Integer)
            _idReason = value
            OnPropertyChanged("IdReason")
        End Set
    End Property
    Public Property ReasonName As String Implements IDisplayRequest.ReasonName
        Get
            Return _reasonName
        End Get
        Set(value As String)
            _reasonName = value
            OnPropertyChanged("ReasonName")
        End Set
    End Property

    Public Property Key As String Implements IDisplayRequest.Key
        Get
            Return _key
        End Get
        Set(value As String)
            _key = value
            OnPropertyChanged("Key")
        End Set
    End Property

    Public Property DistributorCode As String Implements IDisplayRequest.DistributorCode
        Get
            Return _distributorCode
        End Get
        Set(value As String)
            _distributorCode = value
            OnPropertyChanged("DistributorCode")
        End Set
    End Property

    Public Property DistributorPass As String Implements IDisplayRequest.DistributorPass
        Get
            Return _DistributorPass
        End Get
        Set(value As String)
            _DistributorPass = value
            OnPropertyChanged("DistributorPass")
        End Set
    End Property

    Public Property Distributor As Boolean Implements IDisplayRequest.Distributor
        Get
            Return _distributor
        End Get
        Set(value As Boolean)
            _distributor = value
            OnPropertyChanged("Distributor")
        End Set
    End Property

    Public Property IdProductMode As Integer Implements IDisplayRequest.IdProductMode
        Get
            Return _IdProductMode
        End Get
        Set(value As Integer)
            _IdProductMode = value
            OnPropertyChanged("IdProductMode")
        End Set
    End Property

    Public Property ProductModeName As String Implements IDisplayRequest.ProductModeName
        Get
            Return _ProductModeName
        End Get
        Set(value As String)
            _ProductModeName = value
            OnPropertyChanged("ProductModeName")
        End Set
    End Property

    Public Property IdDistributor As Integer? Implements IDisplayRequest.IdDistributor
        Get
            Return _IdDistributor
        End Get
        Set(value As Integer?)
            _IdDistributor = value
            OnPropertyChanged("IdDistributor")
        End Set
    End Property

#End Region

#Region " Private Methods "
    ''' <summary>
    ''' Copies the compiler-generated PropertyChangedEvent backing field into a local before testing
    ''' it, so a handler detached between the test and the call cannot leave a null delegate to
    ''' invoke. The name string must match the property name exactly for data binding to refresh the
    ''' right value.
    ''' </summary>
    Protected Sub OnPropertyChanged(name As String)
        Dim handler = PropertyChangedEvent
        If handler IsNot Nothing Then
            handler(Me, New System.ComponentModel.PropertyChangedEventArgs(name))
        End If
    End Sub
#End Region


End Class
#End Region

'##################################################################################

#Region "FormManager"
''' <summary>
''' This class manages forms stuff such as building them or modfying them.
''' </summary>
<Runtime.InteropServices.ComVisible(False)>
Public Class FormManager
    Implements IFormManager

    ''' <summary>
    ''' Returns a preconfigured Form to gather more information about the client.
    ''' </summary>
    Public Function GetUntrustedClientDataForm() As System.Windows.Forms.Form Implements IFormManager.GetUntrustedClientDataForm
        ' Each call asks the container for the form. Whether that gives a new instance or a shared
        ' one depends on how IfrmUntrustedClientData is registered.
        Dim lform As IfrmUntrustedClientData = AgentIoC.Container.Resolve(Of IfrmUntrustedClientData)()
        ' CType throws InvalidCastException if the resolved object is not a Windows Forms Form.
        Return CType(lform, System.Windows.Forms.Form)
    End Function

End Class
#End Region
End Namespace

' Declares service-side operations: downloading the license file and display lists, and reading
' client, computer and distributor records. It also covers sending request lists, making an
' automatic request for an untrusted client, logging a client in, and starting a compatibility
' process keyed by version and mode ids.
Imports Lorvivex.LicenseManagementSystem.ServiceProxy.Lorvivex.LicenseManagementSystem.ServiceLayerContract.Contracts
Imports Lorvivex.LicenseManagementSystem.ServiceProxy.Lorvivex.LicenseManagementSystem.ServiceLayerContract.Main
<System.Runtime.InteropServices.ComVisible(False)>
Public Interface IWebServicesController


    Function TryDownloadLicenseFile() As Boolean
    ''' <summary>
    ''' Returns display-list view records, unlike TryDownloadLicenseFile, which reports only a
    ''' Boolean.
    ''' </summary>
    Function TryDownloadDisplayLists() As IEnumerable(Of POCODisplaylistsview)
    Function GetClientData(ByVal Cif As String, ByVal UserName As String, Passwd As String) As POCOClients
    Function GetComputersByClientCif(ByVal Cif As String) As IEnumerable(Of POCOComputers)
    Function GetDistributor(Distributor As POCODistributors) As POCODistributors
    Function SendRequestList(POCOComputers As POCOComputers, UntrustedClient As POCOUntrustedclients, ListOfRequest As List(Of POCORequests)) As List(Of POCOResponseToRequest)
    Function MakeAnAutomaticRequest(ByVal RequestData As RequestFromAgentInformation, UClient As POCOUntrustedclients) As POCOResponseToRequest
    Function LoginClient(ByVal ClientName As String, ByVal ClientPassword As String) As Boolean
    Function StartCompatibilityProcess(ByVal VersionId As Integer, ByVal ModeId As Integer, ByVal ExtraData As String) As String


End Interface

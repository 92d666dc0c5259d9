' Stand-in for the licence server and its service proxy, which cannot be had: the data contracts
' the agent uses, the service factory and a service that always refuses (no licence file, no login,
' no grant, empty lists).
Imports Lorvivex.LicenseManagementSystem.ServiceProxy.Lorvivex.LicenseManagementSystem.ServiceLayerContract.Contracts
Imports Lorvivex.LicenseManagementSystem.ServiceProxy.Lorvivex.LicenseManagementSystem.ServiceLayerContract.Main

Namespace Lorvivex.LicenseManagementSystem.ServiceProxy

    Public Interface IMasterLicensesWebservice
        Function GetLicenseFile(computer As POCOComputers, version As POCOVersions) As Byte()
        Function GetDisplayLists() As POCODisplaylistsview()
        Function RecoveryClientData(client As POCOClients, user As POCOUsers) As POCOClients
        Function GetComputersByClientCIF(client As POCOClients) As POCOComputers()
        Function MakeRequests(computer As POCOComputers, client As POCOUntrustedclients, requests As POCORequests()) As POCOResponseToRequest()
        Function LoginDistributor(distributor As POCODistributors) As POCODistributors
        Function MainRequestAgent(request As RequestFromAgentInformation, client As POCOUntrustedclients) As POCOResponseToRequest
        Function LoginClient(client As POCOClients) As Boolean
        Function BackwardcompatibilityProcess(computer As POCOComputers, deprecatedIds As String(), versionId As Integer, modeId As Integer, agentId As Integer, extraData As String) As String
    End Interface

    Public Interface IServiceFactory
        Function CreateMasterLicensesWebservice() As IMasterLicensesWebservice
        Sub CloseAndDispose(service As IMasterLicensesWebservice)
    End Interface

    Public Class ServiceFactory
        Implements IServiceFactory

        Public Function CreateMasterLicensesWebservice() As IMasterLicensesWebservice Implements IServiceFactory.CreateMasterLicensesWebservice
            Return New RefusingMasterLicensesWebservice()
        End Function

        Public Sub CloseAndDispose(service As IMasterLicensesWebservice) Implements IServiceFactory.CloseAndDispose
        End Sub
    End Class

    ''' <summary>
    ''' The licence server as this machine sees it: every request is refused.
    ''' </summary>
    Public Class RefusingMasterLicensesWebservice
        Implements IMasterLicensesWebservice

        Public Function GetLicenseFile(computer As POCOComputers, version As POCOVersions) As Byte() Implements IMasterLicensesWebservice.GetLicenseFile
            Return Nothing
        End Function

        Public Function GetDisplayLists() As POCODisplaylistsview() Implements IMasterLicensesWebservice.GetDisplayLists
            Return {}
        End Function

        Public Function RecoveryClientData(client As POCOClients, user As POCOUsers) As POCOClients Implements IMasterLicensesWebservice.RecoveryClientData
            Return Nothing
        End Function

        Public Function GetComputersByClientCIF(client As POCOClients) As POCOComputers() Implements IMasterLicensesWebservice.GetComputersByClientCIF
            Return {}
        End Function

        Public Function MakeRequests(computer As POCOComputers, client As POCOUntrustedclients, requests As POCORequests()) As POCOResponseToRequest() Implements IMasterLicensesWebservice.MakeRequests
            Return requests.Select(Function(r) New POCOResponseToRequest With {.Granted = False, .Message = "Refused"}).ToArray()
        End Function

        Public Function LoginDistributor(distributor As POCODistributors) As POCODistributors Implements IMasterLicensesWebservice.LoginDistributor
            Return Nothing
        End Function

        Public Function MainRequestAgent(request As RequestFromAgentInformation, client As POCOUntrustedclients) As POCOResponseToRequest Implements IMasterLicensesWebservice.MainRequestAgent
            Return New POCOResponseToRequest With {.Granted = False, .Message = "Refused"}
        End Function

        Public Function LoginClient(client As POCOClients) As Boolean Implements IMasterLicensesWebservice.LoginClient
            Return False
        End Function

        Public Function BackwardcompatibilityProcess(computer As POCOComputers, deprecatedIds As String(), versionId As Integer, modeId As Integer, agentId As Integer, extraData As String) As String Implements IMasterLicensesWebservice.BackwardcompatibilityProcess
            Return Nothing
        End Function
    End Class
End Namespace

Namespace Lorvivex.LicenseManagementSystem.ServiceProxy.Lorvivex.LicenseManagementSystem.ServiceLayerContract.Contracts
    Public Class POCOVersions
        Public Property Id As Integer
    End Class

    Public Class POCOComputers
        Public Property IdUnique As String
        Public Property LastContact As Date?
        Public Property Name As String
        Public Property UserName As String
        Public Property IdClient As Integer
    End Class

    Public Class POCOClients
        Public Property CIF As String
        Public Property UserName As String
        Public Property Password As String
    End Class

    Public Class POCOUsers
        Public Property UserName As String
        Public Property Password As String
    End Class

    Public Class POCODistributors
        Public Property UserName As String
        Public Property Password As String
    End Class

    Public Class POCOUntrustedclients
        Public Property CIF As String
        Public Property Name As String
        Public Property Address As String
        Public Property City As String
        Public Property Phone As String
        Public Property Mail As String
    End Class

    Public Class POCORequests
        Public Property IdComputer As Integer
        Public Property IdVersion As Integer
        Public Property IdAgent As Integer
        Public Property IdRequestReason As Integer
        Public Property IdLicenseType As Integer
        Public Property RequestDate As Date
        Public Property Granted As Boolean
        Public Property AutomatedAttend As Boolean
        Public Property AttendedDate As Date?
        Public Property IdAttendedBy As Integer?
        Public Property IdDistributor As Integer?
        Public Property IdMode As Integer
        Public Property AuthorizedKey As String
    End Class

    Public Class POCODisplaylistsview
        Public Property Display As String
        Public Property AdditionalData As String
        Public Property DisplayListType As String
    End Class

    Public Class RequestFromAgentInformation
        Public Property AuthKey As String
        Public Property ClientUsername As String
        Public Property DistributorUsername As String
        Public Property ComputerName As String
        Public Property ComputerUserName As String
        Public Property IHaveAnAuthKey As Boolean
        Public Property IdAgent As Integer
        Public Property IdLicenseType As Integer
        Public Property IdMode As Integer
        Public Property IdUniqueComputer As String
        Public Property IdVersion As Integer
        Public Property ImAClient As Boolean
        Public Property ImADistributor As Boolean
        Public Property TheLicenseIsForADistributor As Boolean
    End Class
End Namespace

Namespace Lorvivex.LicenseManagementSystem.ServiceProxy.Lorvivex.LicenseManagementSystem.ServiceLayerContract.Main
    Public Class POCOResponseToRequest
        Public Property Granted As Boolean
        Public Property Message As String
    End Class
End Namespace

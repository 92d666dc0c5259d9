' Wraps each call to the master licenses web service so that callers do not manage proxies
' themselves. Every method asks the stored service factory for a new proxy, makes one remote call
' and, in most methods, passes the proxy to the factory's CloseAndDispose before returning the
' service's answer. The only instance state is the factory reference, so calls do not depend on
' each other's order. Identifiers of this agent and computer are read from AgentConfig.Instance.
' TryDownloadLicenseFile hands the downloaded bytes to TrySaveLicenseFile, which writes them to
' each configured destination.
Imports Lorvivex.LicenseManagementSystem.ServiceProxy
Imports Lorvivex.LicenseManagementSystem.ServiceProxy.Lorvivex.LicenseManagementSystem.ServiceLayerContract.Contracts
Imports Lorvivex.LicenseManagementSystem.ZaldaRen.Main
Imports Lorvivex.LicenseManagementSystem.ServiceProxy.Lorvivex.LicenseManagementSystem.ServiceLayerContract.Main
Imports Lorvivex.LicenseManagementSystem.Log
Imports Microsoft.Practices.Unity


Namespace Controllers

    ''' <summary>
    ''' Acts as wrapper to simplify invocations to diverse web services and closing proxy.
    ''' </summary>
    <Runtime.InteropServices.ComVisible(False)>
    Public Class WebServicesController : Implements IWebServicesController

#Region "Attributes"

        ''' <summary>
        ''' Reference to a service factory object, required to create the proxies.
        ''' </summary>
        Private ReadOnly _ServiceFactory As IServiceFactory

#End Region

#Region "Constructor"

        ''' <summary>
        ''' Constructor used by the IoC container.
        ''' </summary>
        Public Sub New()
            ' Resolves the factory from AgentIoC.Container, so that container must already be able
            ' to supply IServiceFactory when this constructor runs; any resolution failure escapes
            ' the constructor.
            Me._ServiceFactory = AgentIoC.Container.Resolve(Of IServiceFactory)()
        End Sub

        ''' <summary>
        ''' Takes the factory from the caller instead of the container; the given reference is
        ''' stored as is and used for every later call.
        ''' </summary>
        Public Sub New(ByVal ServiceFactory As IServiceFactory)
            Me._ServiceFactory = ServiceFactory
        End Sub


#End Region

#Region "Methods"

        ''' <summary>
        ''' Downloads the license file and saves it.
        ''' </summary>
        Public Function TryDownloadLicenseFile() As Boolean Implements IWebServicesController.TryDownloadLicenseFile
            ' Any exception is turned into False, whether it comes from creating the proxy,
            ' parsing the agent id, the remote call or saving. True means bytes arrived and saving
            ' was attempted, not that a file was written, because TrySaveLicenseFile swallows its
            ' own errors.
            Try
                Dim ServiceMasterLicenses As IMasterLicensesWebservice = Me._ServiceFactory.CreateMasterLicensesWebservice
                Dim Version As POCOVersions
                Dim Computer As POCOComputers
                Version = New POCOVersions
                Computer = New POCOComputers
                Dim LicenseFileCreateService As Misc.ILicenseFile = CType(Misc.Main.MiscIoC.Container, IUnityContainer).Resolve(Of Misc.ILicenseFile)()
                Dim l As Byte() = Nothing
                ' IDAgent is parsed as an integer, so a config value of "12" becomes version id
                ' 12, while a non-numeric value throws here and the method returns False.
                Version.Id = Integer.Parse(AgentConfig.Instance.IDAgent)
                Computer.IdUnique = AgentConfig.Instance.IdUniqueComputer
                l = ServiceMasterLicenses.GetLicenseFile(Computer, Version)
                ' A Nothing answer ends the method with False before anything is saved, and this
                ' path returns before reaching CloseAndDispose.
                If (IsNothing(l)) Then
                    Return False
                End If
                ' The bytes are saved while the proxy is still open; it is closed only after every
                ' destination has been tried.
                Me.TrySaveLicenseFile(l)
                Me._ServiceFactory.CloseAndDispose(ServiceMasterLicenses)
            Catch ex As Exception
                Return False
            End Try
            Return True
        End Function

        ''' <summary>
        ''' Saves the license file.
        ''' </summary>
        Public Sub TrySaveLicenseFile(ByVal bytearray() As Byte)
            ' Each path receives the whole array, and FileMode.Create replaces any existing file.
            ' An error on one path is dropped and the loop moves on: with three paths where the
            ' second cannot be opened, the first and third are still written. A Nothing array
            ' fails inside the Try for every path, so nothing is written and no error reaches the
            ' caller.
            For Each DestinationPath As String In AgentConfig.Instance.LicenseFileDestinationPathList
                Try
                    Dim CurrentFile As New IO.FileStream(DestinationPath, IO.FileMode.Create, IO.FileAccess.Write)
                    CurrentFile.Write(bytearray, 0, bytearray.Length)
                    CurrentFile.Close()
                Catch Ex As Exception
                End Try
            Next
        End Sub

        ''' <summary>
        ''' Downloads the list of display lists.
        ''' </summary>
        Public Function TryDownloadDisplayLists() As IEnumerable(Of ServiceProxy.Lorvivex.LicenseManagementSystem.ServiceLayerContract.Contracts.POCODisplaylistsview) Implements IWebServicesController.TryDownloadDisplayLists
            ' Unlike TryDownloadLicenseFile, nothing is caught here, so a failing remote call
            ' propagates to the caller and the proxy is not closed on that path.
            Dim webservicemasterlicensesconection1 As ServiceProxy.IMasterLicensesWebservice = Me._ServiceFactory.CreateMasterLicensesWebservice
            Dim lReturn As IEnumerable(Of ServiceProxy.Lorvivex.LicenseManagementSystem.ServiceLayerContract.Contracts.POCODisplaylistsview)
            lReturn = webservicemasterlicensesconection1.GetDisplayLists()
            Me._ServiceFactory.CloseAndDispose(webservicemasterlicensesconection1)
            Return lReturn
        End Function

        ''' <summary>
        ''' The credentials are sent twice: inside the client object together with the CIF, and
        ''' again as a separate users object built from the same user name and password.
        ''' </summary>
        Public Function GetClientData(ByVal Cif As String, ByVal UserName As String, ByVal Passwd As String) As ServiceProxy.Lorvivex.LicenseManagementSystem.ServiceLayerContract.Contracts.POCOClients Implements IWebServicesController.GetClientData
            Dim WebServiceMaster As ServiceProxy.IMasterLicensesWebservice = Me._ServiceFactory.CreateMasterLicensesWebservice()
            Dim CCif As New ServiceProxy.Lorvivex.LicenseManagementSystem.ServiceLayerContract.Contracts.POCOClients
            CCif.CIF = Cif
            CCif.UserName = UserName
            CCif.Password = Passwd

            Dim result = WebServiceMaster.RecoveryClientData(CCif, New POCOUsers With {.UserName = UserName, .Password = Passwd})
            Me._ServiceFactory.CloseAndDispose(WebServiceMaster)
            Return result

        End Function

        ''' <summary>
        ''' Only the CIF is filled in on the client object; the service's list of computers for that
        ''' CIF is returned unchanged.
        ''' </summary>
        Public Function GetComputersByClientCif(ByVal Cif As String) As IEnumerable(Of ServiceProxy.Lorvivex.LicenseManagementSystem.ServiceLayerContract.Contracts.POCOComputers) Implements IWebServicesController.GetComputersByClientCif
            Dim WebServiceMaster As ServiceProxy.IMasterLicensesWebservice = Me._ServiceFactory.CreateMasterLicensesWebservice()
            Dim CCif As New ServiceProxy.Lorvivex.LicenseManagementSystem.ServiceLayerContract.Contracts.POCOClients
            CCif.CIF = Cif

            Dim result = WebServiceMaster.GetComputersByClientCIF(CCif)
            Me._ServiceFactory.CloseAndDispose(WebServiceMaster)
            Return result
        End Function

        ''' <summary>
        ''' The request list is copied to an array for the proxy call, and the returned responses
        ''' are copied into a new List for the caller.
        ''' </summary>
        Public Function SendRequestList(Computer As ServiceProxy.Lorvivex.LicenseManagementSystem.ServiceLayerContract.Contracts.POCOComputers, UClient As ServiceProxy.Lorvivex.LicenseManagementSystem.ServiceLayerContract.Contracts.POCOUntrustedclients, ListOfRequest As List(Of ServiceProxy.Lorvivex.LicenseManagementSystem.ServiceLayerContract.Contracts.POCORequests)) As List(Of ServiceProxy.Lorvivex.LicenseManagementSystem.ServiceLayerContract.Main.POCOResponseToRequest) Implements IWebServicesController.SendRequestList
            Dim WebServiceMaster As ServiceProxy.IMasterLicensesWebservice = Me._ServiceFactory.CreateMasterLicensesWebservice()
            Return WebServiceMaster.MakeRequests(Computer, UClient, ListOfRequest.ToArray()).ToList()
        End Function

        ''' <summary>
        ''' The distributor object returned by LoginDistributor is passed back to the caller
        ''' unchanged.
        ''' </summary>
        Public Function GetDistributor(Distributor As ServiceProxy.Lorvivex.LicenseManagementSystem.ServiceLayerContract.Contracts.POCODistributors) As ServiceProxy.Lorvivex.LicenseManagementSystem.ServiceLayerContract.Contracts.POCODistributors Implements IWebServicesController.GetDistributor
            Dim WebServiceMaster As ServiceProxy.IMasterLicensesWebservice = Me._ServiceFactory.CreateMasterLicensesWebservice()
            Dim POCODistrib As ServiceProxy.Lorvivex.LicenseManagementSystem.ServiceLayerContract.Contracts.POCODistributors
            POCODistrib = WebServiceMaster.LoginDistributor(Distributor)
            Me._ServiceFactory.CloseAndDispose(WebServiceMaster)
            Return POCODistrib
        End Function

        Public Function MakeAnAutomaticRequest(RequestData As ServiceProxy.Lorvivex.LicenseManagementSystem.ServiceLayerContract.Contracts.RequestFromAgentInformation, UClient As ServiceProxy.Lorvivex.LicenseManagementSystem.ServiceLayerContract.Contracts.POCOUntrustedclients) As ServiceProxy.Lorvivex.LicenseManagementSystem.ServiceLayerContract.Main.POCOResponseToRequest Implements IWebServicesController.MakeAnAutomaticRequest
            Dim WebServiceMaster As ServiceProxy.IMasterLicensesWebservice = Me._ServiceFactory.CreateMasterLicensesWebservice()
            Dim resultRequest As ServiceProxy.Lorvivex.LicenseManagementSystem.ServiceLayerContract.Main.POCOResponseToRequest
            resultRequest = WebServiceMaster.MainRequestAgent(RequestData, UClient)
            Me._ServiceFactory.CloseAndDispose(WebServiceMaster)
            Return resultRequest
        End Function

        ''' <summary>
        ''' The Boolean comes straight from the service's LoginClient; exceptions are not caught
        ''' here.
        ''' </summary>
        Public Function LoginClient(ClientUserName As String, ClientPassword As String) As Boolean Implements IWebServicesController.LoginClient
            Dim client As New POCOClients With {.UserName = ClientUserName, .Password = ClientPassword}
            Dim lReturn As Boolean
            Dim WebServiceMaster As ServiceProxy.IMasterLicensesWebservice = Me._ServiceFactory.CreateMasterLicensesWebservice()
            lReturn = WebServiceMaster.LoginClient(client)
            Me._ServiceFactory.CloseAndDispose(WebServiceMaster)
            Return lReturn
        End Function

        ''' <summary>
        ''' Sends this computer's identity with the list produced by
        ''' DeprecatedIDUniqueCalculator.CalcularClaves, so the service receives the current id
        ''' together with the keys from that calculator, and returns the service's string reply.
        ''' </summary>
        Public Function StartCompatibilityProcess(ByVal VersionId As Integer, ByVal ModeId As Integer, ByVal ExtraData As String) As String Implements IWebServicesController.StartCompatibilityProcess
            Dim webservicemasterlicensesconection1 As ServiceProxy.IMasterLicensesWebservice = Me._ServiceFactory.CreateMasterLicensesWebservice
            Dim dic As New Misc.DeprecatedIDUniqueCalculator
            Dim IDDeprecadosList As List(Of String) = dic.CalcularClaves()
            ' LastContact is stamped with the local time of this call, and the name and user come
            ' from the running environment.
            Dim PocoComputer As New POCOComputers With {.IdUnique = AgentConfig.Instance.IdUniqueComputer, .LastContact = DateTime.Now, .Name = Environment.MachineName, .UserName = Environment.UserName}
            ' CType converts the configured agent id string to Integer; a non-numeric value throws
            ' here, uncaught, before the remote call is made.
            Dim Response = webservicemasterlicensesconection1.BackwardcompatibilityProcess(PocoComputer, IDDeprecadosList.ToArray(), VersionId, ModeId, CType(AgentConfig.Instance.IDAgent, Integer), ExtraData)

            Me._ServiceFactory.CloseAndDispose(webservicemasterlicensesconection1)
            Return Response
        End Function

#End Region

    End Class

End Namespace

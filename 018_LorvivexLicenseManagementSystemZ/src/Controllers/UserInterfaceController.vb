Imports System.Runtime.InteropServices
Imports Microsoft.Practices.Unity
Imports Lorvivex.LicenseManagementSystem.ServiceProxy.Lorvivex.LicenseManagementSystem.ServiceLayerContract.Contracts
Imports Lorvivex.LicenseManagementSystem.ServiceProxy.Lorvivex.LicenseManagementSystem.ServiceLayerContract.Interfaces
Imports Lorvivex.LicenseManagementSystem.ServiceProxy.Lorvivex.LicenseManagementSystem.ServiceLayerContract.Main

Namespace Controllers
	<ComVisible(False)>
	Public Class UserInterfaceController
		Implements IUserInterfaceController

		''' <summary>
		''' Set once by a constructor: either injected, or resolved from the AgentIoC container by
		''' the parameterless one.
		''' </summary>
		Private ReadOnly _FormManager As IFormManager

		Public Sub New(ByVal FormManager As IFormManager)
			_FormManager = FormManager
		End Sub
		Public Sub New()

			_FormManager = AgentIoC.Container.Resolve(Of IFormManager)()
		End Sub

		''' <summary>
		''' Turns each display request into a new POCORequests that is not granted, not automated
		''' and not attended. All of them go out in one call, together with a computer record built
		''' from the agent configuration and the given client id.
		''' </summary>
		Public Function SendRequestList(ByVal list As System.Collections.Generic.List(Of IDisplayRequest), UntrustedClient As ServiceProxy.Lorvivex.LicenseManagementSystem.ServiceLayerContract.Contracts.POCOUntrustedclients, ClientId As Integer) As System.Collections.Generic.List(Of ServiceProxy.Lorvivex.LicenseManagementSystem.ServiceLayerContract.Main.POCOResponseToRequest) Implements IUserInterfaceController.SendRequestList
			Dim servicesController As IWebServicesController = AgentIoC.Container.Resolve(Of IWebServicesController)()
			Dim ListToSendFromFrom As New List(Of POCORequests)

			For Each item In list
				Dim POCORequest As New POCORequests()
				' Every request carries -1 here; the computer goes along separately as the
				' POCOComputers argument of the final call.
				POCORequest.IdComputer = -1
				POCORequest.IdVersion = item.IdVersion
				' IDAgent is a string that is parsed on each iteration. A non-numeric value throws
				' FormatException and aborts the whole batch before anything is sent.
				POCORequest.IdAgent = Integer.Parse(Main.AgentConfig.Instance.IDAgent)
				POCORequest.IdRequestReason = item.IdReason
				POCORequest.IdLicenseType = item.IdRequestType
				POCORequest.RequestDate = Date.Today
				POCORequest.Granted = False
				POCORequest.AutomatedAttend = False
				Dim Nada As Date? = Nothing
				POCORequest.AttendedDate = Nada
				Dim intnada As Integer? = Nothing
				POCORequest.IdAttendedBy = intnada
				POCORequest.IdDistributor = item.IdDistributor
				POCORequest.IdMode = item.IdProductMode
				POCORequest.AuthorizedKey = item.Key
				ListToSendFromFrom.Add(POCORequest)
			Next
			Return servicesController.SendRequestList(New POCOComputers() With {.IdUnique = Main.AgentConfig.Instance.IdUniqueComputer, .Name = My.Computer.Name, .IdClient = ClientId}, UntrustedClient, ListToSendFromFrom)
		End Function

		''' <summary>
		''' Wraps the credentials in a POCODistributors object, hands it to GetDistributor, and
		''' returns whatever that call yields.
		''' </summary>
		Public Function GetDistributorByUserNameAndPassword(UserName As String, password As String) As POCODistributors Implements IUserInterfaceController.GetDistributorByUserNameAndPassword
			Dim servicesController As IWebServicesController = AgentIoC.Container.Resolve(Of IWebServicesController)()
			Dim col As New POCODistributors With {.UserName = UserName, .Password = password}

			Return servicesController.GetDistributor(col)

		End Function
	End Class
End Namespace

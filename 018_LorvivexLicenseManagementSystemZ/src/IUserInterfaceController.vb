' Declares user-interface operations: sending a list of display requests along with an
' untrusted-client record and a client id, getting back a list of response records, and finding a
' distributor by user name and password.
Imports Lorvivex.LicenseManagementSystem.ServiceProxy.Lorvivex.LicenseManagementSystem.ServiceLayerContract.Main
Imports Lorvivex.LicenseManagementSystem.ServiceProxy.Lorvivex.LicenseManagementSystem.ServiceLayerContract.Contracts
<System.Runtime.InteropServices.ComVisible(False)>
Public Interface IUserInterfaceController

    Function SendRequestList(list As List(Of IDisplayRequest), UntrustedClient As ServiceProxy.Lorvivex.LicenseManagementSystem.ServiceLayerContract.Contracts.POCOUntrustedclients, ClientId As Integer) As List(Of POCOResponseToRequest)
    Function GetDistributorByUserNameAndPassword(ByVal UserName As String, ByVal password As String) As POCODistributors
End Interface

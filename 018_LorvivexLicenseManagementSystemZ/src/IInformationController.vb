' Declares one call returning server-environment details as an IServerInformationResponse.
Imports Lorvivex.LicenseManagementSystem.ZaldaRen.Interfaces

<System.Runtime.InteropServices.ComVisible(False)>
Public Interface IInformationController

    Function ServerInformation() As IServerInformationResponse
End Interface

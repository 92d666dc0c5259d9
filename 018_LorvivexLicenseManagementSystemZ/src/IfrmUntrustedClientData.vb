' Exposes the untrusted-client record currently held by the form, as the service proxy's
' POCOUntrustedclients type.
Imports System.Windows.Forms
Imports Lorvivex.LicenseManagementSystem.ServiceProxy.Lorvivex.LicenseManagementSystem.ServiceLayerContract.Main
Imports Lorvivex.LicenseManagementSystem.ServiceProxy.Lorvivex.LicenseManagementSystem.ServiceLayerContract.Contracts

<System.Runtime.InteropServices.ComVisible(False)>
Public Interface IfrmUntrustedClientData
    Property CurrentItem() As POCOUntrustedclients
End Interface

Imports Microsoft.Practices.Unity
Imports Lorvivex.LicenseManagementSystem.ServiceProxy
Imports Lorvivex.LicenseManagementSystem.ZaldaRen.Interfaces
Imports Lorvivex.LicenseManagementSystem.ZaldaRen.Main

''' <summary>
''' The agent's shared container, filled before the first Agent resolves from it.
''' </summary>
Public NotInheritable Class AgentIoC
    ''' <summary>
    ''' Unity builds the container once, through this shared initializer, the first time AgentIoC is
    ''' touched. XMLController then resolves IFormManager and IWebServicesController from it on each
    ''' call.
    ''' </summary>
    Public Shared ReadOnly Property Container As IUnityContainer = CreateContainer()

    Private Shared Function CreateContainer() As IUnityContainer
        Dim c As New UnityContainer()
        ' None of these registrations gives a lifetime manager, so Unity's default transient
        ' lifetime applies and every Resolve creates a new instance of the mapped class.
        c.RegisterType(Of IImplementedFunctions, ImplementedFunctions)()
        c.RegisterType(Of IXMLController, Controllers.XMLController)()
        c.RegisterType(Of IInformationController, Controllers.InformationController)()
        c.RegisterType(Of IWebServicesController, Controllers.WebServicesController)()
        c.RegisterType(Of IUserInterfaceController, Controllers.UserInterfaceController)()
        c.RegisterType(Of IFormManager, Forms.FormManager)()
        c.RegisterType(Of IfrmUntrustedClientData, frmUntrustedClientData)()
        c.RegisterType(Of IResponse, Response)()
        c.RegisterType(Of IServiceFactory, ServiceFactory)()
        Return c
    End Function
End Class

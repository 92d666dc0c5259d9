Imports Lorvivex.LicenseManagementSystem.ZaldaRen.Interfaces
Imports System.Runtime.InteropServices
Imports Lorvivex.LicenseManagementSystem.Log
Imports Microsoft.Practices.Unity

''' <summary>
''' This class contains every public function, in other words, is a dll component
''' </summary>
<ComVisible(False)>
Public Class ImplementedFunctions
    Implements IImplementedFunctions

#Region " Constructors "
    Sub New()
        MyBase.New()
    End Sub
#End Region

#Region " Methods "
    ''' <summary>
    ''' Sends a request to be able to run a program.
    ''' </summary>
    ''' <param name="ProductName">Name of the product</param>
    ''' <param name="VersionId">Id of version. ver primary table. elements</param>
    ''' <param name="MayorVersion">Version of the program to run</param>
    ''' <param name="ModeId">1-Demo Mode, 2-Full Mode</param>
    Public Function CanIRun(ProductName As String, VersionId As Integer, MayorVersion As Integer, ModeId As Integer) As IResponse Implements IImplementedFunctions.CanIRun
        ' Each call resolves a new controller from the container. The lifetime registered for
        ' IXMLController therefore decides whether any state is shared between calls.
        LogModule.LogToFile("ImplementedFunctions -> CanIRun")
        ' Using unity to resolve constructor injection
        Dim xmlController As IXMLController = AgentIoC.Container.Resolve(Of IXMLController)()
        Dim response As IResponse = xmlController.CanRunProgram(ProductName, VersionId, MayorVersion, ModeId)
        Return response
    End Function

    ''' <summary>
    ''' Takes the same first four arguments as CanIRun, plus a user name and password. This layer
    ''' passes the credentials straight to the controller and checks neither.
    ''' </summary>
    Function CanIRunWithoutUI(ProductName As String, VersionId As Integer, MayorVersion As Integer, ModeId As Integer, UserName As String, Password As String) As IResponse Implements IImplementedFunctions.CanIRunWithoutUI
        LogModule.LogToFile("ImplementedFunctions -> CanIRunWithoutUI")
        ' Using unity to resolve constructor injection
        Dim xmlController As IXMLController = AgentIoC.Container.Resolve(Of IXMLController)()
        Dim response As IResponse = xmlController.CanIRunWithoutUI(ProductName, VersionId, MayorVersion, ModeId, UserName, Password)
        Return response
    End Function

    ''' <summary>
    ''' ExtraData is passed through unchanged; this layer sets no rule for its content.
    ''' </summary>
    Function CanIRunBackwardCompatibility(ProductName As String, VersionId As Integer, MayorVersion As Integer, ModeId As Integer, ExtraData As String) As IResponse Implements IImplementedFunctions.CanIRunBackwardCompatibility
        LogModule.LogToFile("ImplementedFunctions -> CanIRunBackwardCompatibility")
        ' Using unity to resolve constructor injection
        Dim xmlController As IXMLController = AgentIoC.Container.Resolve(Of IXMLController)()
        Dim response As IResponse = xmlController.CanIRunBackwardCompatibility(ProductName, VersionId, MayorVersion, ModeId, ExtraData)
        Return response
    End Function

    ''' <summary>
    ''' Sends a request to be able to update a program and have the rights to run it.
    ''' </summary>
    ''' <param name="ProductName">Name of the product</param>
    ''' <param name="MayorVersion">Version of the program to run</param>
    ''' <param name="ModeId">New version, bugs in that version</param>
    Public Function CanIUpdate(ProductName As String, MayorVersion As Integer, ModeId As Integer) As IResponse Implements IImplementedFunctions.CanIUpdate
        ' Unlike CanIRun there is no version id here. The second and third arguments are the major
        ' version and the mode, which Agent.InvokeFunction reads from params(1) and params(2).
        LogModule.LogToFile("ImplementedFunctions -> CanIUpdate")
        ' Using unity to resolve constructor injection
        Dim xmlController As IXMLController = AgentIoC.Container.Resolve(Of IXMLController)()
        Dim response As IResponse = xmlController.CanUpdateProgram(ProductName, MayorVersion, ModeId)
        Return response
    End Function

    ''' <summary>
    ''' Returns the id of the computer.
    ''' </summary>
    Public Function GiveMeMyIdComputer() As IResponse Implements IImplementedFunctions.GiveMeMyIdComputer
        LogModule.LogToFile("ImplementedFunctions -> GiveMeMyIdComputer")
        ' Using unity to resolve constructor injection
        Dim xmlController As IXMLController = AgentIoC.Container.Resolve(Of IXMLController)()
        Dim response As IResponse = xmlController.GiveMeMyIdComputer
        Return response
    End Function

    ''' <summary>
    ''' Ask if a customer has the rights to run a program with that version.
    ''' </summary>
    ''' <param name="ProductName">Name of the product</param>
    ''' <param name="MayorVersion">Version of the program to run</param>
    Public Function HaveIRight(ProductName As String, MayorVersion As Integer) As IResponse Implements IImplementedFunctions.HaveIRight
        LogModule.LogToFile("ImplementedFunctions -> HaveIRight")
        ' Using unity to resolve constructor injection
        Dim xmlController As IXMLController = AgentIoC.Container.Resolve(Of IXMLController)()
        Dim response As IResponse = xmlController.HaveIRight(ProductName, MayorVersion)
        Return response
    End Function

    Public Function GetServerInformation() As IResponse Implements IImplementedFunctions.GetServerInformation
        LogModule.LogToFile("ImplementedFunctions -> GetServerInformation")
        ' Server information comes from a different controller as a different result type. It is
        ' wrapped into an IResponse so that callers get the same return type as from every other
        ' function.
        Dim lInformationController As IInformationController = AgentIoC.Container.Resolve(Of IInformationController)()
        Dim lServerInformationResponse As IServerInformationResponse = lInformationController.ServerInformation()
        Dim lResponse As IResponse = Main.ResponseStore.CreateIResponseFromServerInformation(lServerInformationResponse)
        Return lResponse
    End Function
#End Region

End Class

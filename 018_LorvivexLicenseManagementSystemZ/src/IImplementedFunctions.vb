Imports Lorvivex.LicenseManagementSystem.ZaldaRen.Interfaces

''' <summary>
''' ComVisible(False) keeps this interface out of COM type export, so only .NET callers can use it
''' even when the assembly is exposed to COM.
''' </summary>
<System.Runtime.InteropServices.ComVisible(False)>
Public Interface IImplementedFunctions

    ''' <summary>
    ''' Every member returns the general IResponse, so callers read each result through one common
    ''' response type.
    ''' </summary>
    Function CanIRun(ProductName As String, VersionId As Integer, MayorVersion As Integer, ModeId As Integer) As IResponse
    Function CanIRunBackwardCompatibility(ProductName As String, VersionId As Integer, MayorVersion As Integer, ModeId As Integer, ExtraData As String) As IResponse
    ''' <summary>
    ''' Takes the same arguments as CanIRun, plus a user name and password passed in as plain
    ''' strings.
    ''' </summary>
    Function CanIRunWithoutUI(ProductName As String, VersionId As Integer, MayorVersion As Integer, ModeId As Integer, UserName As String, Password As String) As IResponse
    ''' <summary>
    ''' Unlike the CanIRun variants, this takes no VersionId, only the major version and the mode.
    ''' </summary>
    Function CanIUpdate(ProductName As String, MayorVersion As Integer, ModeId As Integer) As IResponse
    Function GiveMeMyIdComputer() As IResponse
    Function HaveIRight(ProductName As String, MayorVersion As Integer) As IResponse
    ''' <summary>
    ''' Returns the general IResponse, not the typed IServerInformationResponse from
    ''' IInformationController.
    ''' </summary>
    Function GetServerInformation() As IResponse
End Interface

' Declares local license checks that each return an IResponse. They cover whether a product
' version and mode may run or update, whether a right exists for a major version, the computer id,
' and backward-compatible or UI-less run checks. TryLoadLicenseFile is the exception: it returns
' the loaded ILicenseFile object itself.
Imports Lorvivex.LicenseManagementSystem.Misc

<System.Runtime.InteropServices.ComVisible(False)>
Public Interface IXMLController

    Function CanRunProgram(ByVal ProductName As String, ByVal versionId As Integer, ByVal MayorVersion As Integer, ByVal IdProductMode As Integer) As Lorvivex.LicenseManagementSystem.ZaldaRen.Interfaces.IResponse
    Function CanUpdateProgram(ByVal ProductName As String, ByVal MayorVersion As Integer, ByVal IdProductMode As Integer) As Lorvivex.LicenseManagementSystem.ZaldaRen.Interfaces.IResponse
    Function HaveIRight(ByVal ProductName As String, ByVal MayorVersion As Integer) As Lorvivex.LicenseManagementSystem.ZaldaRen.Interfaces.IResponse
    Function GiveMeMyIdComputer() As Lorvivex.LicenseManagementSystem.ZaldaRen.Interfaces.IResponse
    Function TryLoadLicenseFile() As ILicenseFile
    Function CanIRunBackwardCompatibility(ProductName As String, VersionId As Integer, MayorVersion As Integer, ModeId As Integer, ExtraData As String) As Interfaces.IResponse
    Function CanIRunWithoutUI(ProductName As String, VersionId As Integer, MayorVersion As Integer, ModeId As Integer, UserName As String, Password As String) As Interfaces.IResponse
End Interface

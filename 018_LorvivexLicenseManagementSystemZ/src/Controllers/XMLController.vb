Imports System.Windows.Forms
Imports Microsoft.Practices.Unity
Imports Lorvivex.LicenseManagementSystem.Misc
Imports Lorvivex.LicenseManagementSystem.ZaldaRen.Interfaces
Imports Lorvivex.LicenseManagementSystem.ZaldaRen.Main
Imports Lorvivex.LicenseManagementSystem.ServiceProxy.Lorvivex.LicenseManagementSystem.ServiceLayerContract.Contracts

Namespace Controllers
    ''' <summary>
    ''' The agent's licence logic over the licence file that the licence server issues. Without a
    ''' licence, CanRunProgram asks the licence server for one.
    ''' </summary>
    <Runtime.InteropServices.ComVisible(False)>
    Public Class XMLController
        Implements IXMLController

        ''' <summary>
        ''' Loads the first licence file found in the configured paths; Nothing when none loads.
        ''' </summary>
        Public Function TryLoadLicenseFile() As ILicenseFile Implements IXMLController.TryLoadLicenseFile
            ' Paths are tried in their configured order and the first one that loads wins, so a
            ' loadable file on an earlier path hides any file on a later one.
            For Each path In AgentConfig.Instance.LicenseFileDestinationPathList
                ' The licence file object comes from the Misc library's container rather than
                ' AgentIoC; the cast to IUnityContainer is what makes the generic Resolve
                ' available.
                Dim file As ILicenseFile = CType(Misc.Main.MiscIoC.Container, IUnityContainer).Resolve(Of ILicenseFile)()
                If file.Load(path) Then Return file
            Next
            ' Nothing tells CheckLicense that no path loaded. CheckLicense then works out whether
            ' a file was present but unreadable or missing altogether.
            Return Nothing
        End Function

        ''' <summary>
        ''' MayorVersion is only written to the log; the answer comes from CheckLicense for the
        ''' product name alone.
        ''' </summary>
        Public Function HaveIRight(ProductName As String, MayorVersion As Integer) As IResponse Implements IXMLController.HaveIRight
            LogModule.LogToFile("XMLController -> HaveIRight " & ProductName & " " & MayorVersion)
            Return CheckLicense(ProductName)
        End Function

        ''' <summary>
        ''' Gives the same answer as HaveIRight for the same product name.
        ''' </summary>
        Public Function CanUpdateProgram(ProductName As String, MayorVersion As Integer, IdProductMode As Integer) As IResponse Implements IXMLController.CanUpdateProgram
            LogModule.LogToFile("XMLController -> CanUpdateProgram " & ProductName & " " & MayorVersion)
            Return CheckLicense(ProductName)
        End Function

        ''' <summary>
        ''' Always granted: it returns the configured computer id and reads no licence file.
        ''' </summary>
        Public Function GiveMeMyIdComputer() As IResponse Implements IXMLController.GiveMeMyIdComputer
            Return ResponseStore.CreateIResponse(EnumResponseCode.OperationGranted, AgentConfig.Instance.IdUniqueComputer)
        End Function

        ''' <summary>
        ''' Without a licence, asks for one: the client data, the distributor (cached, or asked with
        ''' frmDistributor), then an automatic request to the server; a grant downloads the licence
        ''' file and the check is made again.
        ''' </summary>
        Public Function CanRunProgram(ProductName As String, versionId As Integer, MayorVersion As Integer, IdProductMode As Integer) As IResponse Implements IXMLController.CanRunProgram
            LogModule.LogToFile("XMLController -> CanRunProgram " & ProductName & " " & MayorVersion)
            Dim check = HaveIRight(ProductName, MayorVersion)
            ' A licence that already checks out returns here, with no forms shown and no server
            ' traffic.
            If check.Response Then Return check

            Dim clientForm As Form = AgentIoC.Container.Resolve(Of IFormManager)().GetUntrustedClientDataForm()
            ' Cancelling the client form returns CancelledByUser with the product name, and
            ' nothing is sent to the server.
            If clientForm.ShowDialog() <> DialogResult.OK Then Return ResponseStore.CreateIResponse(EnumResponseCode.CancelledByUser, ProductName)
            ' The cast requires the form from IFormManager to implement IfrmUntrustedClientData;
            ' frmUntrustedClientData sets CurrentItem just before it closes with OK.
            Dim client As POCOUntrustedclients = CType(clientForm, IfrmUntrustedClientData).CurrentItem

            Dim request = NewRequest(versionId, IdProductMode)
            Dim distributor = AgentConfig.Instance.GetDistributorData()
            ' Stored distributor data marks the request as coming from that distributor and skips
            ' frmDistributor; without it, the user chooses in frmDistributor, and cancelling there
            ' also gives CancelledByUser.
            If distributor IsNot Nothing Then
                request.ImADistributor = True
                request.DistributorUsername = distributor.UserName
            Else
                Dim distributorForm As New frmDistributor()
                If distributorForm.ShowDialog() <> DialogResult.OK Then Return ResponseStore.CreateIResponse(EnumResponseCode.CancelledByUser, ProductName)
                request.ImAClient = distributorForm.ItsALicenseForAClient
                request.ClientUsername = distributorForm.ClientUserName
                ' A non-empty client user name is saved with its password before the request is
                ' sent, so it stays saved even when the request then fails.
                If Not String.IsNullOrEmpty(distributorForm.ClientUserName) Then
                    AgentConfig.Instance.SaveClientData(distributorForm.ClientUserName, distributorForm.ClientPassword)
                End If
            End If
            Return RequestLicense(ProductName, MayorVersion, request, client)
        End Function

        ''' <summary>
        ''' As CanRunProgram, but the client logs in with its user name and password instead of
        ''' filling forms.
        ''' </summary>
        Public Function CanIRunWithoutUI(ProductName As String, VersionId As Integer, MayorVersion As Integer, ModeId As Integer, UserName As String, Password As String) As IResponse Implements IXMLController.CanIRunWithoutUI
            LogModule.LogToFile("XMLController -> CanIRunWithoutUI " & ProductName & " " & MayorVersion)
            Dim check = HaveIRight(ProductName, MayorVersion)
            If check.Response Then Return check
            ' A refused login returns Unauthorized carrying the user name; an exception during
            ' login goes through ServerFailure instead.
            Try
                If Not WebServices().LoginClient(UserName, Password) Then Return ResponseStore.CreateIResponse(EnumResponseCode.Unauthorized, UserName)
            Catch ex As Exception
                Return ServerFailure(ex)
            End Try
            Dim request = NewRequest(VersionId, ModeId)
            request.ImAClient = True
            request.ClientUsername = UserName
            ' No client data is sent here, because the login stands in for the client form.
            Return RequestLicense(ProductName, MayorVersion, request, Nothing)
        End Function

        Public Function CanIRunBackwardCompatibility(ProductName As String, VersionId As Integer, MayorVersion As Integer, ModeId As Integer, ExtraData As String) As IResponse Implements IXMLController.CanIRunBackwardCompatibility
            LogModule.LogToFile("XMLController -> CanIRunBackwardCompatibility " & ProductName & " " & MayorVersion)
            Dim check = HaveIRight(ProductName, MayorVersion)
            If check.Response Then Return check
            Try
                Dim answer = WebServices().StartCompatibilityProcess(VersionId, ModeId, ExtraData)
                ' An empty answer returns the earlier failed check unchanged and downloads
                ' nothing.
                If String.IsNullOrEmpty(answer) Then Return check
                ' This download's result is not tested; the HaveIRight call after the Try decides
                ' the outcome.
                WebServices().TryDownloadLicenseFile()
            Catch ex As Exception
                Return ServerFailure(ex)
            End Try
            Return HaveIRight(ProductName, MayorVersion)
        End Function

        Private Function RequestLicense(ProductName As String, MayorVersion As Integer, request As RequestFromAgentInformation, client As POCOUntrustedclients) As IResponse
            ' The request is logged before the call, so it is recorded even when the call throws.
            LogModule.logRequest(request)
            Try
                Dim answer = WebServices().MakeAnAutomaticRequest(request, client)
                ' A missing answer and a refusal both give YouHaveNotRights; the message is the
                ' server's own text, or "Request refused" when there was no answer.
                If answer Is Nothing OrElse Not answer.Granted Then
                    Return ResponseStore.CreateIResponse(EnumResponseCode.YouHaveNotRights, ProductName, "Request refused", If(answer Is Nothing, "Request refused", answer.Message))
                End If
                ' A grant whose licence file cannot be downloaded gives WebOperationFail.
                If Not WebServices().TryDownloadLicenseFile() Then Return ResponseStore.CreateIResponse(EnumResponseCode.WebOperationFail, ProductName)
            Catch ex As Exception
                Return ServerFailure(ex)
            End Try
            ' The answer comes from checking the downloaded file again, so the grant alone never
            ' makes this return a granted response.
            Return HaveIRight(ProductName, MayorVersion)
        End Function

        Private Shared Function NewRequest(versionId As Integer, modeId As Integer) As RequestFromAgentInformation
            ' Integer.Parse throws on an IDAgent that is not integer text. Callers build the
            ' request outside their Try blocks, so that exception reaches the agent's caller.
            Return New RequestFromAgentInformation With {
                .IdAgent = Integer.Parse(AgentConfig.Instance.IDAgent),
                .IdVersion = versionId,
                .IdMode = modeId,
                .IdUniqueComputer = AgentConfig.Instance.IdUniqueComputer,
                .ComputerName = AgentConfig.Instance.ComputerName,
                .ComputerUserName = AgentConfig.Instance.ComputerCurrentUserName}
        End Function

        ''' <summary>
        ''' Because AgentIoC registers this type as transient, each call gets a new controller, so
        ''' MakeAnAutomaticRequest and TryDownloadLicenseFile run on different instances.
        ''' </summary>
        Private Shared Function WebServices() As IWebServicesController
            Return AgentIoC.Container.Resolve(Of IWebServicesController)()
        End Function

        Private Shared Function ServerFailure(ex As Exception) As IResponse
            ' A TimeoutException maps to WebserviceTimeOut and any other exception to
            ' WebOperationFail; both carry the exception message where other responses carry the
            ' product name.
            If TypeOf ex Is TimeoutException Then Return ResponseStore.CreateIResponse(EnumResponseCode.WebserviceTimeOut, ex.Message)
            Return ResponseStore.CreateIResponse(EnumResponseCode.WebOperationFail, ex.Message)
        End Function

        ''' <summary>
        ''' The licence file must be there, be readable and be for this computer.
        ''' </summary>
        Private Function CheckLicense(ProductName As String) As IResponse
            Dim file = TryLoadLicenseFile()
            If file Is Nothing Then
                ' If no file loads but some configured path exists, the code is Serialize (a file
                ' is there but does not load); with no file on any path, it is
                ' LicenseFileNotFound.
                Dim code = If(AgentConfig.Instance.LicenseFileDestinationPathList.Any(AddressOf IO.File.Exists), EnumResponseCode.Serialize, EnumResponseCode.LicenseFileNotFound)
                Return ResponseStore.CreateIResponse(code, ProductName)
            End If
            ' A licence file issued for another computer id is refused before anything else in it
            ' is looked at.
            If file.RootNode.UniqueIdComputer <> AgentConfig.Instance.IdUniqueComputer Then
                Return ResponseStore.CreateIResponse(EnumResponseCode.ThisFileIsNotForMe, ProductName)
            End If
            ' No entry is granted: the agent has no means to check the server's CounterKey of an entry.
            Return ResponseStore.CreateIResponse(EnumResponseCode.YouHaveNotRights, ProductName)
        End Function
    End Class
End Namespace

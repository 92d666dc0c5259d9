' Builds the IResponse results that the license agent returns. A table, filled once when the
' module is first used, maps each EnumResponseCode to a private handler. Each handler resolves an
' IResponse from AgentIoC.Container, fills in the code, the success flag, the reason, the message
' and empty license fields, and in most cases logs the message together with the additional data.
' CreateIResponse looks up and runs the handler for a code, and its longer overloads then
' overwrite Reason and Message on the result. Granted responses and server-information responses
' skip the table and are built directly. The granted one converts its license type and product
' mode strings through the two Transform functions at the end.
Imports Lorvivex.LicenseManagementSystem.LogSystem.Main
Imports Lorvivex.LicenseManagementSystem.ZaldaRen.Interfaces
Imports Microsoft.Practices.Unity
Imports Lorvivex.LicenseManagementSystem.Misc

Namespace Main


''' <summary>
''' Fabric of IResponse. Store the way that IResponse with each EnumResponseCode must be created (will be filled with data)
''' </summary>
<System.Runtime.InteropServices.ComVisible(False)> _
Public Module ResponseStore

#Region "Delegates"

    ''' <summary>
    ''' Shared signature of every table handler; the code is passed in so a handler can stamp it
    ''' onto the response it builds.
    ''' </summary>
    Private Delegate Function IResponseCreator(ByVal Code As EnumResponseCode, ByVal AdditionalData As String) As IResponse

#End Region

#Region "Dictionaries"

    ''' <summary>
    ''' Written only in the constructor below and read afterwards; a code that has no entry here
    ''' makes CreateIResponse throw KeyNotFoundException, and Dictionary.Add rejects a second
    ''' registration of the same code with ArgumentException.
    ''' </summary>
    Private ReadOnly _Dicc As New Dictionary(Of EnumResponseCode, IResponseCreator)

    ''' <summary>
    ''' A Sub New in a Module is its shared constructor, so it runs once, before any member of the
    ''' module is first used, and the table is complete before any lookup.
    ''' </summary>
    Sub New()

        _Dicc.Add(EnumResponseCode.IOFail, AddressOf CreateIResponseForIOFail)
        _Dicc.Add(EnumResponseCode.UnauthorizedAccess, AddressOf CreateIResponseForUnauthorizedAccess)
        _Dicc.Add(EnumResponseCode.WebserviceTimeOut, AddressOf CreateIResponseForWebserviceTimeOut)
        ' SecurityFail is served by the handler whose message reports that no agent with the given
        ' Id is registered in the database.
        _Dicc.Add(EnumResponseCode.SecurityFail, AddressOf CreateIResponseForAgentNotFound)
        _Dicc.Add(EnumResponseCode.Serialize, AddressOf CreateIResponseForProblemSerializingLicenseFile)
        _Dicc.Add(EnumResponseCode.ThisFileIsNotForMe, AddressOf CreateIResponseForThisFileIsNotForMe)
        _Dicc.Add(EnumResponseCode.OperationGranted, AddressOf CreateIResponseForOperationGranted)
        _Dicc.Add(EnumResponseCode.Unauthorized, AddressOf CreateIResponseForUnauthorized)
        _Dicc.Add(EnumResponseCode.CancelledByUser, AddressOf CreateIResponseForCancelledByUser)
        _Dicc.Add(EnumResponseCode.WebOperationFail, AddressOf CreateIResponseForWebOperations)
        _Dicc.Add(EnumResponseCode.NotImplPoperation, AddressOf CreateIresponseForNotImplementedFunction)
        _Dicc.Add(EnumResponseCode.PreactivatedRejected, AddressOf CreateIresponseForPreactivatedKeyRejected)
        _Dicc.Add(EnumResponseCode.LicenseFileNotFound, AddressOf CreateIResponseForLicenseFileNotFound)
        _Dicc.Add(EnumResponseCode.YouHaveNotRights, AddressOf CreateIResponseForYouHaveNotRights)
    End Sub

#End Region

#Region "Create IResponse"

    ''' <summary>
    ''' Create an IResponse called when any operation fails in ZaldaRen class, real operations are implemented in classes (to avoid the use of any external references in ZaldaRen)
    ''' </summary>
    Public Function CreateIResponse(ByVal Code As EnumResponseCode, ByVal AdditionalData As String) As IResponse

        ' Looks up the handler for Code and invokes it; codes with no entry, such as
        ' EnumResponseCode.Server, which only CreateIResponseFromServerInformation produces, throw
        ' KeyNotFoundException instead of returning a response.
        Return _Dicc(Code).Invoke(Code, AdditionalData)

    End Function

    ''' <summary>
    ''' Create an IResponse called when any operation fails in ZaldaRen class, real operations are implemented in classes (to avoid the use of any external references in ZaldaRen)
    ''' </summary>
    Public Function CreateIResponse(ByVal Code As EnumResponseCode, ByVal AdditionalData As String, ByVal Reason As String) As IResponse

        Dim tmp As IResponse

        ' The handler runs first and logs its own default message, so the log keeps that text even
        ' though Reason replaces it on the returned object.
        tmp = CreateIResponse(Code, AdditionalData)

        ' One caller text serves as both Reason and Message, replacing the handler's multi-line
        ' message entirely.
        tmp.Reason = Reason
        tmp.Message = Reason

        Return tmp

    End Function



    ''' <summary>
    ''' Create an IResponse called when any operation fails in ZaldaRen class, real operations are implemented in classes (to avoid the use of any external references in ZaldaRen)
    ''' </summary>
    Public Function CreateIResponse(ByVal Code As EnumResponseCode, ByVal AdditionalData As String, ByVal Reason As String, ByVal message As String) As IResponse

        Dim tmp As IResponse

        tmp = CreateIResponse(Code, AdditionalData)

        ' Unlike the three-argument overload, this one keeps the short reason and the longer user
        ' message separate.
        tmp.Reason = Reason
        tmp.Message = message

        Return tmp

    End Function

    ''' <summary>
    ''' Create an IResponse to inform that is all ok, and no attention is required
    ''' </summary>
    Public Function CreateIResponseGranted(ByVal CheckInfo As LicenseCheckExecuteVersionInfo) As IResponse

        Dim tmp As IResponse
        Dim msg As System.Text.StringBuilder

        ' Built directly rather than through the table, so the license details from CheckInfo can
        ' be copied onto the response.
        tmp = AgentIoC.Container.Resolve(Of IResponse)()

        tmp.Code = EnumResponseCode.OperationGranted
        tmp.Response = True
        tmp.Reason = "Operation Granted"
        tmp.AdditionalData = String.Empty
        ' ExpireDate is copied as given without parsing, while the two string fields go through
        ' the Transform functions, which return None for unknown text.
        tmp.ExpireDate = CheckInfo.ExpireDate
        tmp.LicenseType = TransformStringToLicenseTypeEnum(CheckInfo.LicenseType)
        tmp.ProductMode = TransformStringToProductMode(CheckInfo.ProductMode)

        msg = New System.Text.StringBuilder("Operation Granted " & System.Environment.NewLine)

        tmp.Message = msg.ToString

        ' Each entry is expected as key#value; splitting on '#' and NUL with empty parts removed
        ' turns "Seats#5" into AddDataValue("Seats", "5"), and "Seats##5" gives the same pair; an
        ' entry with fewer than two non-empty parts makes tmpval(1) throw
        ' IndexOutOfRangeException, and parts after the second are ignored.
        For Each resp In CheckInfo.AdditionalData

            Dim tmpval As String() = resp.Split({"#"c, ChrW(0)}, StringSplitOptions.RemoveEmptyEntries)

            tmp.AddDataValue(tmpval(0), tmpval(1))

        Next

        Return tmp

    End Function

    ''' <summary>
    ''' Create an IResponse 
    ''' </summary>
    Public Function CreateIResponseFromServerInformation(ByVal info As IServerInformationResponse) As IResponse

        Dim tmp As IResponse

        tmp = AgentIoC.Container.Resolve(Of IResponse)()

        tmp.Code = EnumResponseCode.Server
        ' Success is the inverse of AttentionRequired, so a server that needs attention yields
        ' Response False; Reason, Message and the license fields are not set here and keep
        ' whatever the resolved instance holds.
        tmp.Response = Not info.AttentionRequired

        ' Boolean.ToString stores each flag as the text "True" or "False" under a fixed key, so
        ' readers of these values must compare strings.
        tmp.AddDataValue("AttentionRequired", info.AttentionRequired.ToString)
        tmp.AddDataValue("RunningInAServerOS", info.RunningInAServerOS.ToString)
        tmp.AddDataValue("RunningInRDP", info.RunningInRDP.ToString)
        tmp.AddDataValue("RunningInIIS", info.RunningInIIS.ToString)
        tmp.AddDataValue("RunningInTerminalServer", info.RunningInTerminalServer.ToString)
        tmp.AddDataValue("RunningInCitrix", info.RunningInCitrix.ToString)
        tmp.AddDataValue("RunningInApache", info.RunningInApache.ToString)

        ' OtherData is passed through unchanged under its own key.
        tmp.AddDataValue("OtherData", info.OtherData)

        Return tmp

    End Function

    ''' <summary>
    ''' This handler ignores Code and always stamps NotImplPoperation, and it does not log;
    ''' AdditionalData carries the operation name, so "Renew" yields Reason "Operation Renew Not
    ''' Implemented" and Message "The Operation Renew Not Implemented" followed by a newline.
    ''' </summary>
    Private Function CreateIresponseForNotImplementedFunction(ByVal Code As EnumResponseCode, ByVal AdditionalData As String) As IResponse

        Dim tmp As IResponse
        Dim msg As System.Text.StringBuilder

        tmp = AgentIoC.Container.Resolve(Of IResponse)()

        tmp.Code = EnumResponseCode.NotImplPoperation
        tmp.Response = False
        tmp.Reason = "Operation " & AdditionalData & " Not Implemented"
        tmp.AdditionalData = AdditionalData
        tmp.ExpireDate = String.Empty
        tmp.LicenseType = EnumlicenseType.None
        tmp.ProductMode = EnumProductMode.None

        msg = New System.Text.StringBuilder("The Operation " & AdditionalData & " Not Implemented" & System.Environment.NewLine)

        tmp.Message = msg.ToString

        Return tmp

    End Function

    ''' <summary>
    ''' Create an IResponse ... 
    ''' </summary>
    Private Function CreateIResponseForOperationGranted(ByVal Code As EnumResponseCode, ByVal AdditionalData As String) As IResponse

        ' The only table handler that returns Response True; it carries no expiry, license type or
        ' product mode, unlike CreateIResponseGranted, which fills them from check info.
        Dim tmp As IResponse
        Dim msg As System.Text.StringBuilder

        tmp = AgentIoC.Container.Resolve(Of IResponse)()

        tmp.Code = Code
        tmp.Response = True
        tmp.Reason = "Operation Granted"
        tmp.AdditionalData = AdditionalData
        tmp.ExpireDate = String.Empty
        tmp.LicenseType = EnumlicenseType.None
        tmp.ProductMode = EnumProductMode.None

        msg = New System.Text.StringBuilder("Operation Granted " & System.Environment.NewLine)

        tmp.Message = msg.ToString

        Log.LogError(tmp.Message & " " & AdditionalData)

        Return tmp

    End Function

    ''' <summary>
    ''' Create an IResponse ... 
    ''' </summary>
    Private Function CreateIResponseForWebOperations(ByVal Code As EnumResponseCode, ByVal AdditionalData As String) As IResponse

        Dim tmp As IResponse
        Dim msg As System.Text.StringBuilder

        tmp = AgentIoC.Container.Resolve(Of IResponse)()

        tmp.Code = Code
        ' Reason advises a restart, while Message only says the operation was delayed; callers
        ' showing text to users get different wording depending on which field they read.
        tmp.Response = False
        tmp.Reason = "Web operations. Restart recomended"
        tmp.AdditionalData = AdditionalData
        tmp.ExpireDate = String.Empty
        tmp.LicenseType = EnumlicenseType.None
        tmp.ProductMode = EnumProductMode.None

        msg = New System.Text.StringBuilder("Operation delayed " & System.Environment.NewLine)

        tmp.Message = msg.ToString

        Log.LogError(tmp.Message & " " & AdditionalData)

        Return tmp

    End Function
    ''' <summary>
    ''' create an iresponse ...
    ''' </summary>
    Private Function CreateIResponseForIOFail(ByVal Code As EnumResponseCode, ByVal AdditionalData As String) As IResponse

        ' Pattern shared by the failure handlers: Response False, AdditionalData copied,
        ' ExpireDate emptied, license type and product mode set to None, and a message ending in a
        ' newline, so the log entry places a space and AdditionalData after that newline.
        Dim tmp As IResponse
        Dim msg As System.Text.StringBuilder

        tmp = AgentIoC.Container.Resolve(Of IResponse)()

        tmp.Code = Code
        tmp.Response = False
        tmp.Reason = "IO Failed"
        tmp.AdditionalData = AdditionalData
        tmp.ExpireDate = String.Empty
        tmp.LicenseType = EnumlicenseType.None
        tmp.ProductMode = EnumProductMode.None

        ' The three appended lines give the user the cause and two things to check: the license
        ' file folder in the agent configuration and free disk space.
        msg = New System.Text.StringBuilder("IO.IOException, The file from the Webservice could not be saved to disk. " & System.Environment.NewLine)
        msg.Append("Check license file folder in the Agent Configuration" & System.Environment.NewLine)
        msg.Append("Maybe the drive is full" & System.Environment.NewLine)

        tmp.Message = msg.ToString

        Log.LogError(tmp.Message & " " & AdditionalData)

        Return tmp

    End Function

    ''' <summary>
    ''' create an iresponse ...
    ''' </summary>
    Private Function CreateIResponseForUnauthorizedAccess(ByVal Code As EnumResponseCode, ByVal AdditionalData As String) As IResponse

        Dim tmp As IResponse
        Dim msg As System.Text.StringBuilder

        tmp = AgentIoC.Container.Resolve(Of IResponse)()

        tmp.Code = Code
        tmp.Response = False
        ' Shares Reason "IO Failed" with the IOFail handler, so only Code and Message tell a
        ' permissions failure apart from a disk failure.
        tmp.Reason = "IO Failed"
        tmp.AdditionalData = AdditionalData
        tmp.ExpireDate = String.Empty
        tmp.LicenseType = EnumlicenseType.None
        tmp.ProductMode = EnumProductMode.None

        msg = New System.Text.StringBuilder("SystemException UnauthorizedAccessException, The file from the Webservice could not be saved to disk. " & System.Environment.NewLine)
        msg.Append("Check license file folder in the Agent Configuration" & System.Environment.NewLine)
        msg.Append("You haven't rights enought to write there" & System.Environment.NewLine)

        tmp.Message = msg.ToString

        Log.LogError(tmp.Message & " " & AdditionalData)

        Return tmp

    End Function

    ''' <summary>
    ''' create an iresponse ...
    ''' </summary>
    Private Function CreateIResponseForWebserviceTimeOut(ByVal Code As EnumResponseCode, ByVal AdditionalData As String) As IResponse

        Dim tmp As IResponse
        Dim msg As System.Text.StringBuilder

        tmp = AgentIoC.Container.Resolve(Of IResponse)()

        tmp.Code = Code
        tmp.Response = False
        ' A timeout is reported with Reason "Webservice Failed"; the message asks the user to
        ' retry later rather than to change any configuration.
        tmp.Reason = "Webservice Failed"
        tmp.AdditionalData = AdditionalData
        tmp.ExpireDate = String.Empty
        tmp.LicenseType = EnumlicenseType.None
        tmp.ProductMode = EnumProductMode.None

        msg = New System.Text.StringBuilder("Webservice Timeout, The file from the Webservice could not be retrieved. " & System.Environment.NewLine)
        msg.Append("Try again in a few minutes" & System.Environment.NewLine)

        tmp.Message = msg.ToString

        Log.LogError(tmp.Message & " " & AdditionalData)

        Return tmp

    End Function

    ''' <summary>
    ''' create an iresponse ...
    ''' </summary>
    Private Function CreateIResponseForAgentNotFound(ByVal Code As EnumResponseCode, ByVal AdditionalData As String) As IResponse

        Dim tmp As IResponse
        Dim msg As System.Text.StringBuilder

        ' Registered for SecurityFail, so the response carries that code while its Message speaks
        ' of an unregistered agent Id.
        tmp = AgentIoC.Container.Resolve(Of IResponse)()

        tmp.Code = Code
        tmp.Response = False
        tmp.Reason = "Security Failed"
        tmp.AdditionalData = AdditionalData
        tmp.ExpireDate = String.Empty
        tmp.LicenseType = EnumlicenseType.None
        tmp.ProductMode = EnumProductMode.None

        msg = New System.Text.StringBuilder("There's not any agent registeres in the database with such Id. " & System.Environment.NewLine)

        tmp.Message = msg.ToString

        Log.LogError(tmp.Message & " " & AdditionalData)

        Return tmp

    End Function

    Private Function CreateIResponseForProblemSerializingLicenseFile(ByVal Code As EnumResponseCode, ByVal AdditionalData As String) As IResponse

        Dim tmp As IResponse
        Dim msg As System.Text.StringBuilder

        tmp = AgentIoC.Container.Resolve(Of IResponse)()

        tmp.Code = Code
        tmp.Response = False
        ' Covers failures in both directions, serializing and deserializing, without saying which
        ' one happened; AdditionalData is the only detail kept.
        tmp.Reason = "Serializing Failed"
        tmp.AdditionalData = AdditionalData
        tmp.ExpireDate = String.Empty
        tmp.LicenseType = EnumlicenseType.None
        tmp.ProductMode = EnumProductMode.None

        msg = New System.Text.StringBuilder("There was a problem serializing/deserializing " & System.Environment.NewLine)

        tmp.Message = msg.ToString

        Log.LogError(tmp.Message & " " & AdditionalData)

        Return tmp

    End Function
    ''' <summary>
    ''' create an iresponse ...
    ''' </summary>
    Private Function CreateIResponseForThisFileIsNotForMe(ByVal Code As EnumResponseCode, ByVal AdditionalData As String) As IResponse

        Dim tmp As IResponse
        Dim msg As System.Text.StringBuilder

        tmp = AgentIoC.Container.Resolve(Of IResponse)()

        tmp.Code = Code
        tmp.Response = False
        tmp.Reason = "License File Failed"
        tmp.AdditionalData = AdditionalData
        tmp.ExpireDate = String.Empty
        tmp.LicenseType = EnumlicenseType.None
        tmp.ProductMode = EnumProductMode.None

        ' Used for ThisFileIsNotForMe: the license file exists but belongs to another machine, as
        ' distinct from LicenseFileNotFound.
        msg = New System.Text.StringBuilder("The license file is not for this machine " & System.Environment.NewLine)

        tmp.Message = msg.ToString

        Log.LogError(tmp.Message & " " & AdditionalData)

        Return tmp

    End Function

    Private Function CreateIResponseForUnauthorized(ByVal Code As EnumResponseCode, ByVal AdditionalData As String) As IResponse

        Dim tmp As IResponse
        Dim msg As System.Text.StringBuilder

        tmp = AgentIoC.Container.Resolve(Of IResponse)()

        tmp.Code = Code
        tmp.Response = False
        ' Reason and Message carry the same text here, so the three-argument CreateIResponse
        ' overload changes nothing visible unless the caller supplies different wording.
        tmp.Reason = "Operation Unauthorized"
        tmp.AdditionalData = AdditionalData
        tmp.ExpireDate = String.Empty
        tmp.LicenseType = EnumlicenseType.None
        tmp.ProductMode = EnumProductMode.None

        msg = New System.Text.StringBuilder("Operation Unauthorized " & System.Environment.NewLine)

        tmp.Message = msg.ToString

        Log.LogError(tmp.Message & " " & AdditionalData)

        Return tmp

    End Function

    Private Function CreateIResponseForCancelledByUser(ByVal Code As EnumResponseCode, ByVal AdditionalData As String) As IResponse

        Dim tmp As IResponse
        Dim msg As System.Text.StringBuilder

        tmp = AgentIoC.Container.Resolve(Of IResponse)()

        tmp.Code = Code
        tmp.Response = False
        ' Cancellation by the user is still reported with Response False and logged through
        ' Log.LogError like the other failures.
        tmp.Reason = "Operation Cancelled by User"
        tmp.AdditionalData = AdditionalData
        tmp.ExpireDate = String.Empty
        tmp.LicenseType = EnumlicenseType.None
        tmp.ProductMode = EnumProductMode.None

        msg = New System.Text.StringBuilder("Operation Cancelled " & System.Environment.NewLine)

        tmp.Message = msg.ToString

        Log.LogError(tmp.Message & " " & AdditionalData)

        Return tmp

    End Function
    Private Function CreateIresponseForPreactivatedKeyRejected(ByVal Code As EnumResponseCode, ByVal AdditionalData As String) As IResponse

        Dim tmp As IResponse
        Dim msg As System.Text.StringBuilder

        tmp = AgentIoC.Container.Resolve(Of IResponse)()

        tmp.Code = Code
        tmp.Response = False
        ' Reason and Message differ only in that the Message adds "by server" and a trailing
        ' newline.
        tmp.Reason = "The preactivated key was rejected"
        tmp.AdditionalData = AdditionalData
        tmp.ExpireDate = String.Empty
        tmp.LicenseType = EnumlicenseType.None
        tmp.ProductMode = EnumProductMode.None

        msg = New System.Text.StringBuilder("The preactivated key was rejected by server" & System.Environment.NewLine)

        tmp.Message = msg.ToString

        Log.LogError(tmp.Message & " " & AdditionalData)

        Return tmp

    End Function

    Private Function CreateIResponseForLicenseFileNotFound(ByVal Code As EnumResponseCode, ByVal AdditionalData As String) As IResponse

        Dim tmp As IResponse
        Dim msg As System.Text.StringBuilder

        tmp = AgentIoC.Container.Resolve(Of IResponse)()

        tmp.Code = Code
        tmp.Response = False
        ' Used when no license file exists on this machine; a file that exists but lacks the
        ' license is reported by the YouHaveNotRights handler below.
        tmp.Reason = "License File Not Found"
        tmp.AdditionalData = AdditionalData
        tmp.ExpireDate = String.Empty
        tmp.LicenseType = EnumlicenseType.None
        tmp.ProductMode = EnumProductMode.None

        msg = New System.Text.StringBuilder("License File Not Found in this machine" & System.Environment.NewLine)

        tmp.Message = msg.ToString

        Log.LogError(tmp.Message & " " & AdditionalData)

        Return tmp

    End Function
    Private Function CreateIResponseForYouHaveNotRights(ByVal Code As EnumResponseCode, ByVal AdditionalData As String) As IResponse

        Dim tmp As IResponse
        Dim msg As System.Text.StringBuilder

        tmp = AgentIoC.Container.Resolve(Of IResponse)()

        tmp.Code = Code
        tmp.Response = False
        ' Registered for YouHaveNotRights; Reason and Message both say that the license is missing
        ' from the license file.
        tmp.Reason = "License Not Found in LicenseFile"
        tmp.AdditionalData = AdditionalData
        tmp.ExpireDate = String.Empty
        tmp.LicenseType = EnumlicenseType.None
        tmp.ProductMode = EnumProductMode.None

        msg = New System.Text.StringBuilder("License Not Found in LicenseFile" & System.Environment.NewLine)

        tmp.Message = msg.ToString

        Log.LogError(tmp.Message & " " & AdditionalData)

        Return tmp

    End Function
 
#End Region

#Region "Transform string to Enum"

    ''' <summary>
    ''' Matches the whole string against six fixed labels, for example "Final Distribuidor" gives
    ''' Final_Distributor; any other text, including an empty string or Nothing, falls to Case Else
    ''' and gives None.
    ''' </summary>
    Public Function TransformStringToLicenseTypeEnum(ByVal LicenseType As String) As EnumlicenseType

        Select Case LicenseType
            Case "Demo Cliente"
                Return EnumlicenseType.Demo_Final_Customer
            Case "Final Cliente"
                Return EnumlicenseType.Final_Customer
            Case "Demo Distribuidor"
                Return EnumlicenseType.Demo_Distributor
            Case "Final Distribuidor"
                Return EnumlicenseType.Final_Distributor
            Case "Demo Integrador"
                Return EnumlicenseType.Demo_Integrator
            Case "Final Integrador"
                Return EnumlicenseType.Final_Integrator
            Case Else
                Return EnumlicenseType.None
        End Select

    End Function

    ''' <summary>
    ''' Exact-text mapping of five product mode labels, for example "Full" gives
    ''' EnumProductMode.FULL; unknown text, empty or Nothing gives None.
    ''' </summary>
    Public Function TransformStringToProductMode(ByVal ProductMode As String) As EnumProductMode

        Select Case ProductMode
            Case "Lite"
                Return EnumProductMode.Lite
            Case "Standard"
                Return EnumProductMode.Standard
            Case "Pro"
                Return EnumProductMode.Pro
            Case "Full"
                Return EnumProductMode.FULL
            Case "Ultimate"
                Return EnumProductMode.Ultimate
            Case Else
                Return EnumProductMode.None
        End Select

    End Function

#End Region

End Module
End Namespace

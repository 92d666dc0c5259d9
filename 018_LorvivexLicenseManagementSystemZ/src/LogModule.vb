Imports Lorvivex.LicenseManagementSystem.LogSystem
Imports Lorvivex.LicenseManagementSystem.ZaldaRen.Main

Module LogModule
	''' <summary>
	''' Created lazily by the first line that is written and reused afterwards, so LogFilePath is
	''' read only once.
	''' </summary>
	Dim _logger As SimpleFileLogger
	Public Sub LogToFile(Information As String)
		' Lines are silently dropped while logging is off; AgentConfig turns it on at startup only
		' when a log path was found.
		If Not AgentConfig.Instance.IsLogActive Then
			Return
		End If

		If IsNothing(_logger) Then
			_logger = New SimpleFileLogger(AgentConfig.Instance.LogFilePath)
		End If
		_logger.LogToFile(Information)

	End Sub

	''' <summary>
	''' Writes one line per field. Null strings appear as "nothing", and the auth key is masked, so
	''' only whether it is present gets recorded.
	''' </summary>
	Public Sub logRequest(request As ServiceProxy.Lorvivex.LicenseManagementSystem.ServiceLayerContract.Contracts.RequestFromAgentInformation)
		If IsNothing(request) Then
			LogToFile("-----------> The request is nothing<-----------")
			Return
		End If
		LogToFile("-----------> REQUEST DATA <-----------")
		LogToFile("----------->AuthKey:" & If(IsNothing(request.AuthKey), "nothing", "********"))
		LogToFile("----------->ClientUsername:" & coalesceString(request.ClientUsername))
		LogToFile("----------->DistributorUsername:" & coalesceString(request.DistributorUsername))
		LogToFile("----------->ComputerName:" & coalesceString(request.ComputerName))
		LogToFile("----------->ComputerUserName:" & coalesceString(request.ComputerUserName))

		LogToFile("----------->IHaveAnAuthKey:" & BoolToString(request.IHaveAnAuthKey))
		LogToFile("----------->IdAgent:" & request.IdAgent.ToString)
		LogToFile("----------->IdLicenseType:" & request.IdLicenseType.ToString)
		LogToFile("----------->IdMode:" & request.IdMode.ToString)
		LogToFile("----------->IdUniqueComputer:" & coalesceString(request.IdUniqueComputer))
		LogToFile("----------->IdVersion:" & request.IdVersion)
		LogToFile("----------->ImAClient:" & BoolToString(request.ImAClient))
		LogToFile("----------->ImADistributor:" & BoolToString(request.ImADistributor))
		LogToFile("----------->TheLicenseIsForADistributor:" & BoolToString(request.TheLicenseIsForADistributor))
	End Sub

	''' <summary>
	''' Substitutes the literal "nothing" for a null string; an empty string passes through
	''' unchanged.
	''' </summary>
	Private Function coalesceString(data As String) As String
		If Not IsNothing(data) Then
			Return data
		End If
		Return "nothing"
	End Function

	Private Function BoolToString(data As Boolean) As String
		If data = False Then
			Return "False"
		End If
		Return "True"
	End Function
End Module

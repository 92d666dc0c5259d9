Imports System.Runtime.InteropServices
Imports Microsoft.Practices.Unity
Imports Lorvivex.LicenseManagementSystem.Misc.Main

Namespace Main
	''' <summary>
	''' Singleton, reached through the Shared Instance field, that holds candidate file paths, log
	''' settings and machine identity. Each file kind has three candidate paths, tried in order:
	''' all-users profile, common application data, then APPDATA.
	''' </summary>
	<ComVisible(False)>
	Public NotInheritable Class AgentConfig
		Private ReadOnly _RelativeServicesConfigurationFolder As String = "\ServicesConfig"
		Private ReadOnly _LicenseFileName As String = "obmezaLicenseFile.bin"
		Private ReadOnly _DistributorFileName As String = "Distributor.bin"
		Private ReadOnly _ClientFileName As String = "Client.bin"
		Private ReadOnly _Serializer As New Serializer

		''' <summary>
		''' The getters expose the live lists, so a caller that edits one changes the lookup order
		''' for every later call.
		''' </summary>
		Public Property ServicesConfigurationPathList As New List(Of String)
		Public Property LicenseFileDestinationPathList As New List(Of String)
		Public Property DistributorFilePathList As New List(Of String)
		Public Property ClientFilePathList As New List(Of String)

		Public Property IDAgent As String
		Public Property IdUniqueComputer As String
		Public Property ComputerCurrentUserName As String
		Public Property ComputerName As String
		Public Property InternetApplicationPath As String = "http://agent-portal.example"
		Private ReadOnly _LogToFilePathList As New List(Of String)
		Private ReadOnly _ActivaleLogFileName As String = "LogMe.log"
		Public Property IsLogActive As Boolean
		Public Property LogFilePath As String

		''' <summary>
		''' Built on first access to AgentConfig. Because its constructor reads files and resolves
		''' from a container, an exception there surfaces as a type initialization failure.
		''' </summary>
		Public Shared ReadOnly Instance As New AgentConfig
		''' <summary>
		''' The log path list has to be filled before GetLogFilePath runs, because IsLogActive
		''' depends on what that call returns.
		''' </summary>
		Private Sub New()
			' If an environment variable is unset, concatenating Nothing gives an empty prefix, so
			' the path starts with "\Lorvivex" and nothing throws.
			ServicesConfigurationPathList.Add(Environment.GetEnvironmentVariable("ALLUSERSPROFILE") & "\Lorvivex\Licenses\" & _RelativeServicesConfigurationFolder)
			ServicesConfigurationPathList.Add(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) & "\Lorvivex\Licenses\" & _RelativeServicesConfigurationFolder)
			ServicesConfigurationPathList.Add(Environment.GetEnvironmentVariable("APPDATA") & "\Lorvivex\Licenses\" & _RelativeServicesConfigurationFolder)

			LicenseFileDestinationPathList.Add(Environment.GetEnvironmentVariable("ALLUSERSPROFILE") & "\Lorvivex\Licenses\" & _LicenseFileName)
			LicenseFileDestinationPathList.Add(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) & "\Lorvivex\Licenses\" & _LicenseFileName)
			LicenseFileDestinationPathList.Add(Environment.GetEnvironmentVariable("APPDATA") & "\Lorvivex\Licenses\" & _LicenseFileName)

			DistributorFilePathList.Add(Environment.GetEnvironmentVariable("ALLUSERSPROFILE") & "\Lorvivex\Licenses\" & _DistributorFileName)
			DistributorFilePathList.Add(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) & "\Lorvivex\Licenses\" & _DistributorFileName)
			DistributorFilePathList.Add(Environment.GetEnvironmentVariable("APPDATA") & "\Lorvivex\Licenses\" & _DistributorFileName)

			ClientFilePathList.Add(Environment.GetEnvironmentVariable("ALLUSERSPROFILE") & "\Lorvivex\Licenses\" & _ClientFileName)
			ClientFilePathList.Add(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) & "\Lorvivex\Licenses\" & _ClientFileName)
			ClientFilePathList.Add(Environment.GetEnvironmentVariable("APPDATA") & "\Lorvivex\Licenses\" & _ClientFileName)

			_LogToFilePathList.Add(Environment.GetEnvironmentVariable("ALLUSERSPROFILE") & "\Lorvivex\Licenses\" & _ActivaleLogFileName)
			_LogToFilePathList.Add(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) & "\Lorvivex\Licenses\" & _ActivaleLogFileName)
			_LogToFilePathList.Add(Environment.GetEnvironmentVariable("APPDATA") & "\Lorvivex\Licenses\" & _ActivaleLogFileName)
			LogFilePath = GetLogFilePath()
			IsLogActive = Not String.IsNullOrEmpty(LogFilePath)
			IDAgent = "12"
			' Resolves through the Misc container during construction, so that container must be
			' configured before Instance is first touched.
			IdUniqueComputer = CalcUniqueComputer()
			ComputerName = Environment.MachineName
			ComputerCurrentUserName = Environment.UserName
		End Sub

		Private Function CalcUniqueComputer() As String
			Dim extractor As Misc.ISysInfoExtractor = Misc.Main.MiscIoC.Container.Resolve(Of Misc.ISysInfoExtractor)()
			Return extractor.IdUniqueComputer()
		End Function
		''' <summary>
		''' Returns the first readable, unexpired distributor record in path order, or Nothing when
		''' none qualifies.
		''' </summary>
		Public Function GetDistributorData() As Misc.DataDistributor


			For Each s In DistributorFilePathList
				Dim distributor = TryGetDistributorDataFromPath(s)
				If Not IsNothing(distributor) Then Return distributor
			Next
			Return Nothing
		End Function

		''' <summary>
		''' A missing, corrupt or unreadable file yields Nothing, and its exception is swallowed so
		''' the caller moves on to the next path.
		''' </summary>
		Private Function TryGetDistributorDataFromPath(fullpath As String) As Misc.DataDistributor
			If Not IO.File.Exists(fullpath) Then Return Nothing
			Try
				Dim resp As Misc.DataDistributor = _Serializer.BinaryDeserialize(Of Misc.DataDistributor)(fullpath)
				If resp.CreationDate.HasValue Then
					' A record expires two days after creation. One created at 10:00 on day 1 is
					' deleted and skipped once it is later than 10:00 on day 3.
					If resp.CreationDate.Value.AddDays(2) < DateTime.Now Then
						IO.File.Delete(fullpath)
						Return Nothing
					End If
				Else
					' An undated record is stamped now and written back, which starts its two-day
					' window. If that write throws, the catch returns Nothing.
					resp.CreationDate = DateTime.Now
					_Serializer.BinarySerialize(fullpath, resp)
				End If
				Return resp
			Catch ex As Exception
				Return Nothing
			End Try

		End Function

		''' <summary>
		''' Same first-hit search as GetDistributorData, but CreationDate is never checked, so
		''' client records do not expire.
		''' </summary>
		Public Function GetClientData() As DataClient
			For Each s In ClientFilePathList
				Dim client = TryGetClientDataFromPath(s)
				If Not IsNothing(client) Then Return client
			Next
			Return Nothing
		End Function

		Private Function TryGetClientDataFromPath(fullpath As String) As DataClient
			If Not IO.File.Exists(fullpath) Then Return Nothing
			Try
				Dim resp As DataClient = _Serializer.BinaryDeserialize(Of DataClient)(fullpath)
				Return resp
			Catch ex As Exception
				Return Nothing
			End Try
		End Function

		''' <summary>
		''' Rewrites the record at every candidate path. A failure at one path is ignored so the
		''' remaining paths are still tried, and only the case where all of them failed is logged.
		''' </summary>
		Public Sub SaveClientData(Name As String, Pass As String)
			Dim Client = New DataClient With {.UserName = Name, .Password = Pass, .CreationDate = DateTime.Now}
			Dim savedInAtLeastOnePlace As Boolean = False
			For Each s In ClientFilePathList
				Try
					If IO.File.Exists(s) Then IO.File.Delete(s)
					_Serializer.BinarySerialize(s, Client)
					LogToFile("SaveClientData-> Datos del usuario guardados en disco en " & s)
					savedInAtLeastOnePlace = True
				Catch ex As Exception
				End Try
			Next
			If Not savedInAtLeastOnePlace Then
				LogToFile("SaveClientData-> Datos del usuario NO pudieron ser guardados en disco ")
			End If
		End Sub

		''' <summary>
		''' Creates APPDATA\Lorvivex if needed, then tries the all-users source and falls back to
		''' common application data. Both attempts do nothing once APPDATA\Lorvivex\Licenses exists.
		''' Returns True only when a copy ran.
		''' </summary>
		Public Function CopyConfigurationFolder() As Boolean
			Dim targetDirectory As String = Environment.GetEnvironmentVariable("APPDATA") & "\Lorvivex\"
			If Not IO.Directory.Exists(targetDirectory) Then
				IO.Directory.CreateDirectory(targetDirectory)
			End If
			If TryCopyConfiguractionFolderNotXP() Then Return True
			Return TryCopyConfiguractionFoldertXP()
		End Function

		Private Function TryCopyConfiguractionFolderNotXP() As Boolean
			Dim targetDirectory As String = Environment.GetEnvironmentVariable("APPDATA") & "\Lorvivex\"
			Dim sourceDirectory As String = Environment.GetEnvironmentVariable("ALLUSERSPROFILE") & "\Lorvivex\Licenses"
			Try
				If Not IO.Directory.Exists(Environment.GetEnvironmentVariable("APPDATA") & "\Lorvivex\Licenses") Then
					' CopyDirectory copies the source's contents, so files under the all-users
					' Licenses folder land directly in APPDATA\Lorvivex.
					My.Computer.FileSystem.CopyDirectory(sourceDirectory, targetDirectory)
					Return True
				End If
			Catch ex As Exception
				Return False
			End Try
			Return False
		End Function

		Private Function TryCopyConfiguractionFoldertXP() As Boolean
			Dim targetDirectory As String = Environment.GetEnvironmentVariable("APPDATA") & "\Lorvivex\"
			Dim sourceDirectory As String = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) & "\Lorvivex\"
			Try
				If Not IO.Directory.Exists(Environment.GetEnvironmentVariable("APPDATA") & "\Lorvivex\Licenses") Then
					' Here the whole Lorvivex folder is the source, so its Licenses subfolder is
					' recreated under APPDATA\Lorvivex.
					My.Computer.FileSystem.CopyDirectory(sourceDirectory, targetDirectory)
					Return True
				End If
			Catch ex As Exception
				Return False
			End Try
			Return False
		End Function

		''' <summary>
		''' Returns the first line of the first marker file that exists, otherwise String.Empty. An
		''' empty marker file gives Nothing, which still leaves logging off.
		''' </summary>
		Private Function GetLogFilePath() As String
			For Each s In _LogToFilePathList
				If IO.File.Exists(s) Then
					Dim firstLine As String = IO.File.ReadAllLines(s).FirstOrDefault
					Return firstLine
				End If
			Next
			Return String.Empty
		End Function



	End Class


End Namespace

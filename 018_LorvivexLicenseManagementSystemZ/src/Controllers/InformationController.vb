Imports Lorvivex.LicenseManagementSystem.Misc.Main

Namespace Controllers
	Public Class InformationController
		Implements IInformationController

		''' <summary>
		''' Builds the response from a fresh ServerInformation probe, copying six environment checks
		''' into the matching properties. Nothing is cached, so every call runs every check again.
		''' </summary>
		Public Function ServerInformation() As Interfaces.IServerInformationResponse Implements IInformationController.ServerInformation
			Dim Response As Interfaces.IServerInformationResponse = New Main.ServerInformationResponse
			Dim si As Misc.Main.ServerInformation = New Misc.Main.ServerInformation
			Response.RunningInApache = si.RunningInApache()
			Response.RunningInAServerOS = si.RunningInAServerOS()
			Response.RunningInCitrix = si.RunningInCitrix()
			Response.RunningInIIS = si.RunningInIIS()
			Response.RunningInRDP = si.RunningInRDP()
			Response.RunningInTerminalServer = si.RunningInTerminalServer()

			Return Response
		End Function


	End Class
End Namespace

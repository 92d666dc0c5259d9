Imports System.Runtime.InteropServices
Imports Lorvivex.LicenseManagementSystem.ZaldaRen.Main

Namespace Controllers
	<ComVisible(False)>
	Public Class InitController
		''' <summary>
		''' Delegates to the shared AgentConfig singleton and discards the Boolean that says whether
		''' a copy ran.
		''' </summary>
		Public Sub CopyConfigurationFolder()
			AgentConfig.Instance.CopyConfigurationFolder()
		End Sub
	End Class
End Namespace

' Holds server-environment flags and free-text OtherData, and derives from them whether attention
' is required. Every flag and OtherData is a plain settable property, so a producer fills them in
' first and callers then read AttentionRequired.
Namespace Main
Public Class ServerInformationResponse
    Implements Lorvivex.LicenseManagementSystem.ZaldaRen.Interfaces.IServerInformationResponse


    Public ReadOnly Property AttentionRequired As Boolean Implements Interfaces.IServerInformationResponse.AttentionRequired
        Get
            ' Returns False only when every environment flag is False and OtherData is Nothing or
            ' empty. For example, all flags False with OtherData "" gives False, while
            ' RunningInRDP True alone, or any non-empty OtherData, gives True.
            If Not RunningInApache AndAlso
                Not RunningInApache AndAlso
                Not RunningInAServerOS AndAlso
                Not RunningInCitrix AndAlso
                Not RunningInIIS AndAlso
                Not RunningInRDP AndAlso
                Not RunningInTerminalServer AndAlso String.IsNullOrEmpty(OtherData) Then Return False

            Return True

        End Get

    End Property

    Public Property RunningInApache As Boolean Implements Interfaces.IServerInformationResponse.RunningInApache
    Public Property RunningInAServerOS As Boolean Implements Interfaces.IServerInformationResponse.RunningInAServerOS
    Public Property RunningInCitrix As Boolean Implements Interfaces.IServerInformationResponse.RunningInCitrix
    Public Property RunningInIIS As Boolean Implements Interfaces.IServerInformationResponse.RunningInIIS
    Public Property RunningInRDP As Boolean Implements Interfaces.IServerInformationResponse.RunningInRDP
    Public Property RunningInTerminalServer As Boolean Implements Interfaces.IServerInformationResponse.RunningInTerminalServer
    Public Property OtherData As String Implements Interfaces.IServerInformationResponse.OtherData
End Class
End Namespace

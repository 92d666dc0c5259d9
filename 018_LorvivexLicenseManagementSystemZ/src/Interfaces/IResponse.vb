Namespace Interfaces
    ''' <summary>
    ''' The agent's answer: granted or not, why, and the licence data.
    ''' </summary>
    Public Interface IResponse
        ''' <summary>
        ''' Response is the field XMLController tests to decide whether a check can be returned at
        ''' once; Code records which case produced the answer, such as CancelledByUser or
        ''' ThisFileIsNotForMe.
        ''' </summary>
        Property Response As Boolean
        Property Code As EnumResponseCode
        Property Reason As String
        Property Message As String
        Property AdditionalData As String
        Property ExpireDate As String
        Property LicenseType As EnumlicenseType
        Property ProductMode As EnumProductMode
        Property Data As String()
        Property Value As String()
        ReadOnly Property DataValuesCount As Integer
        Sub AddDataValue(ByVal NewKey As String, ByVal NewValue As String)
    End Interface

    Public Interface IServerInformationResponse
        ''' <summary>
        ''' AttentionRequired is the only member here without a setter, so callers cannot set it and
        ''' implementations must supply its value themselves.
        ''' </summary>
        ReadOnly Property AttentionRequired As Boolean
        Property RunningInApache As Boolean
        Property RunningInAServerOS As Boolean
        Property RunningInCitrix As Boolean
        Property RunningInIIS As Boolean
        Property RunningInRDP As Boolean
        Property RunningInTerminalServer As Boolean
        Property OtherData As String
    End Interface
End Namespace

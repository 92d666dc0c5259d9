Namespace Main
    ''' <summary>
    ''' What a granted licence check hands to ResponseStore.CreateIResponseGranted. AdditionalData
    ''' holds "Key#Value" entries.
    ''' </summary>
    Public Class LicenseCheckExecuteVersionInfo
        Public Property ExpireDate As String
        Public Property LicenseType As String
        Public Property ProductMode As String
        Public Property AdditionalData As New List(Of String)
    End Class
End Namespace

''' <summary>
''' Holds the details of one update; text properties start empty, the install date starts as Nothing
''' and the priority starts at zero.
''' </summary>
Public Class UpdateInfo

    Public Property Product As String = String.Empty
    Public Property Branch As String = String.Empty
    Public Property Version As String = String.Empty
    Public Property SetupUrl As String = String.Empty
    Public Property Hash As String = String.Empty
    Public Property InstallOnDate As Date? = Nothing
    Public Property Priority As Integer = 0

End Class

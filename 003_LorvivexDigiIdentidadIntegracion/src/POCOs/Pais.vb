' All four string properties start as String.Empty, so they read as Nothing only if assigned it.
Namespace POCOs
    Public Class Pais
        Public Property Codigo As String = String.Empty
        Public Property Territorio As String = String.Empty
        Public Property Siglas As String = String.Empty
        Public Property Iso3166_Alfa3 As String = String.Empty
    End Class
End Namespace

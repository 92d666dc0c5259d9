' Alternative name for a municipality, keyed by province and municipality codes.
Namespace POCOs
    Public Class SinonimoMunicipio
        Public Property CodigoProvincia As String
        Public Property CodigoMunicipio As String
        Public Property NombreAlternativo As String
    End Class
End Namespace

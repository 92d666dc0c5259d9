' Alternative name for a place identified by province, municipality and barrio codes.
Namespace POCOs
    Public Class SinonimoLocalidad
        Public Property CodigoProvincia As String
        Public Property CodigoMunicipio As String
        Public Property CodigoBarrio As String
        Public Property NombreAlternativo As String
    End Class
End Namespace

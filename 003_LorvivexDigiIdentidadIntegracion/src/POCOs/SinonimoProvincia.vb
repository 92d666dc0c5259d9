' Province alias stored as public fields, as in SinonimoPais, rather than properties.
Namespace POCOs
    Public Class SinonimoProvincia
        Public CodigoProvincia As String
        Public NombreAlternativo As String
    End Class
End Namespace

' Country alias held in public fields, so property-only reflection such as GetProperties does not
' see them.
Namespace POCOs
    Public Class SinonimoPais
        Public CodigoPais As String
        Public NombreAlternativo As String
    End Class
End Namespace

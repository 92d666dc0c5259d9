' Pairs a province code with its name, both as strings.
Namespace POCOs
    Public Class Provincia
        Public Property CodigoProvincia As String
        Public Property NombreProvincia As String
    End Class
End Namespace

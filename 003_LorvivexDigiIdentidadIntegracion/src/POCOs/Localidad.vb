' Names a locality and keys it by province, municipality and locality string codes.
Namespace POCOs
    Public Class Localidad
        Public Property CodigoProvincia As String
        Public Property CodigoMunicipio As String
        Public Property CodigoLocalidad As String
        Public Property NombreLocalidad As String
    End Class
End Namespace

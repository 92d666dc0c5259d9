' Municipality keyed by province and municipality codes with two names. Only the province key's
' FieldInfo adds bracket arguments.
Namespace POCOs
    Public Class Municipio
        <FieldInfo("Provincia INE", False, "[", "]")>
        Public Property CodigoProvincia As String
        <FieldInfo("Municipio", False)>
        Public Property CodigoMunicipio As String
        Public Property DenominacionCatastro As String
        Public Property Denominacion As String
    End Class
End Namespace

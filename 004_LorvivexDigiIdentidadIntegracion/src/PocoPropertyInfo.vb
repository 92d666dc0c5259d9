' Pairs a reflected property with its FieldInfoAttribute; both start as Nothing.
Imports System.Reflection

Public Class PocoPropertyInfo
    Public Propiedad As PropertyInfo = Nothing
    Public Attributos As FieldInfoAttribute = Nothing
End Class

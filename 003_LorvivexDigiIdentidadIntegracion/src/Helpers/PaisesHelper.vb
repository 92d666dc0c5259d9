' Looks up countries by name or by ISO 3166 alpha-3 code. The constructor builds one dictionary
' keyed by upper-cased name, filling it first with each country's Territorio and then with synonym
' names pointing to the country whose Codigo equals the synonym's CodigoPais. On a duplicate key
' the first entry is kept, so official names take precedence over synonyms.
Option Compare Text

Namespace Helpers
Public Class PaisesHelper

    Private _dicBusqueda As Dictionary(Of String, POCOs.Pais) = Nothing
    Private listaPaises As IList(Of POCOs.Pais) = Nothing

    Public Sub New(ByVal dbServices As DbServices)
        _dicBusqueda = New Dictionary(Of String, POCOs.Pais)

        Dim sinonimos As IList(Of POCOs.SinonimoPais)
        '1.- Obtenemos todos los Paises
        listaPaises = dbServices.GetPaisAll
        For Each Pais As POCOs.Pais In listaPaises
            ' Keys are upper-cased because the dictionary uses its default case-sensitive
            ' comparer, and FindPaisFromName upper-cases its input the same way.
            If Not _dicBusqueda.ContainsKey(Pais.Territorio.ToUpper) Then _dicBusqueda.Add(Pais.Territorio.ToUpper, Pais)
        Next
        '2.- Obtenemos los sinónimos
        sinonimos = dbServices.GetSinonimosPaises()
        Dim sinonimosNoRepetidos = From s As POCOs.SinonimoPais In sinonimos _
                                Where Not _dicBusqueda.ContainsKey(s.NombreAlternativo)

        For Each _sin As POCOs.SinonimoPais In sinonimosNoRepetidos
            Dim Nombre As String = _sin.NombreAlternativo
            Dim Codigo As String = _sin.CodigoPais

            ' The query above tests the name without ToUpper, so this upper-cased test is what
            ' stops duplicates. Single throws unless exactly one country has the code.
            If Not _dicBusqueda.ContainsKey(Nombre.ToUpper) Then
                Dim pais = listaPaises.Where(Function(p) p.Codigo = Codigo).Single()

                _dicBusqueda.Add(_sin.NombreAlternativo.ToUpper, pais)
            End If
        Next
    End Sub


    Public Function FindPaisFromName(ByVal strNombrePais As String) As POCOs.Pais
        If String.IsNullOrEmpty(strNombrePais) Then Return Nothing

        If Not _dicBusqueda.ContainsKey(strNombrePais.ToUpper) Then Return Nothing

        Dim paisObtenido = _dicBusqueda.Item(strNombrePais.ToUpper)
        Return paisObtenido
    End Function

    Public Function FindPaisFromIsoAlfa3(ByVal strIsoAlfa3 As String) As POCOs.Pais
        Dim PaisObtenido As POCOs.Pais

        If String.IsNullOrEmpty(strIsoAlfa3) Then Return Nothing

        ' Compares trimmed, lower-cased codes and returns the first match or Nothing.
        PaisObtenido = (From p In Me.listaPaises _
                        Where p.Iso3166_Alfa3.ToLower _
                            = strIsoAlfa3.Trim.ToLower _
                        ).FirstOrDefault()

        Return PaisObtenido
    End Function

End Class
End Namespace

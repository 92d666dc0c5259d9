' Resolves a province name to its Provincia record using all provinces and their synonyms, both
' loaded once from DbServices in the constructor. The official NombreProvincia is tried first.
' Failing that, the first synonym whose NombreAlternativo matches supplies a CodigoProvincia, and
' the province with that code is returned. Option Compare Text makes the name comparisons
' case-insensitive text comparisons.
Option Compare Text

Namespace Helpers
Public Class ProvinciasHelper

    Private _listaProvincias As IList(Of POCOs.Provincia) = Nothing
    Private _listaSinonimos As IList(Of POCOs.SinonimoProvincia) = Nothing

    Public Sub New(ByVal dbServices As DbServices)

        '1.- Obtenemos todas las Provincias
        _listaProvincias = dbServices.GetProvinciasAll

        '2.- Obtenemos los sinónimos
        _listaSinonimos = dbServices.GetSinonimosProvincias()
    End Sub

    ''' <summary>
    ''' Returns Nothing when neither the name nor any synonym matches, or when a synonym's code has
    ''' no province in the list. Unlike the municipality and locality helpers, no province code
    ''' narrows the search.
    ''' </summary>
    Public Function FindProvinciaFromName(ByVal strNombreProvincia As String) As POCOs.Provincia
        Dim provinciasObtenidas As IEnumerable(Of POCOs.Provincia)
        Dim provincia As POCOs.Provincia

        provinciasObtenidas = From p As POCOs.Provincia In _listaProvincias _
                                    Where p.NombreProvincia = strNombreProvincia
        provincia = provinciasObtenidas.FirstOrDefault
        If provincia IsNot Nothing Then Return provincia

        '3.- Ver si esta en la tabla de sinónimos
        Dim sinonimo As IEnumerable(Of POCOs.SinonimoProvincia)
        Dim sinonimoEncontrado As POCOs.SinonimoProvincia
        sinonimo = From s As POCOs.SinonimoProvincia In _listaSinonimos _
                            Where s.NombreAlternativo = strNombreProvincia
        sinonimoEncontrado = sinonimo.FirstOrDefault

        '4.- Si hay sinónimo, hay que buscarlo por el nombre oficial
        If sinonimoEncontrado IsNot Nothing Then
            Dim provinciaObtenidaSegunSinonimo As IEnumerable(Of POCOs.Provincia)
            Dim provinciaSegunSinonimo As POCOs.Provincia
            provinciaObtenidaSegunSinonimo = From p As POCOs.Provincia In _listaProvincias _
                                             Where p.CodigoProvincia = sinonimoEncontrado.CodigoProvincia
            provinciaSegunSinonimo = provinciaObtenidaSegunSinonimo.FirstOrDefault

            provincia = provinciaSegunSinonimo
        End If

        Return provincia
    End Function

End Class
End Namespace

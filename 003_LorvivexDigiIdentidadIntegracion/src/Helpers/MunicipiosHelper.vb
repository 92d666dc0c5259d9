' Resolves municipalities within a province either by name or by codes, against lists of
' municipalities and their synonyms that the constructor loads once from DbServices for one
' province. A name lookup tries the official names first, then the synonym table, whose entry
' supplies the province and municipality codes of the official record. Option Compare Text makes
' each string = in these queries a case-insensitive text comparison.
Option Compare Text

Namespace Helpers
Public Class MunicipiosHelper


    Private _listaMunicipios As IList(Of POCOs.Municipio) = Nothing
    Private _listaSinonimos As IList(Of POCOs.SinonimoMunicipio) = Nothing

    Public Sub New(ByVal dbServices As DbServices, ByVal provincia As POCOs.Provincia)

        '1.- Obtenemos todos los Municipios de la provincia
        _listaMunicipios = dbServices.GetMunicipiosDeProvincia(provincia.CodigoProvincia)

        '2.- Obtenemos los sinónimos
        _listaSinonimos = dbServices.GetSinonimosMunicipiosDeProvincia(provincia.CodigoProvincia)
    End Sub

    ''' <summary>
    ''' A name matches if it equals either Denominacion or DenominacionCatastro, and the first such
    ''' record wins. Example: a synonym row with NombreAlternativo "X" and codes "01"/"002" makes
    ''' FindMunicipioFromName("01", "x") return the municipality with those codes. Returns Nothing
    ''' when neither step finds a record.
    ''' </summary>
    Public Function FindMunicipioFromName(ByVal strCodigoProvincia As String, _
                                      ByVal strNombreMunicipio As String) As POCOs.Municipio
        Dim municipiosObtenidos As IEnumerable(Of POCOs.Municipio)
        Dim municipio As POCOs.Municipio

        municipiosObtenidos = From m As POCOs.Municipio In _listaMunicipios _
                                    Where m.CodigoProvincia = strCodigoProvincia _
                                    And (m.Denominacion = strNombreMunicipio _
                                    Or m.DenominacionCatastro = strNombreMunicipio)
        municipio = municipiosObtenidos.FirstOrDefault
        If municipio IsNot Nothing Then Return municipio

        '3.- Ver si esta en la tabla de sinónimos
        Dim sinonimo As IEnumerable(Of POCOs.SinonimoMunicipio)
        Dim sinonimoEncontrado As POCOs.SinonimoMunicipio
        sinonimo = From s As POCOs.SinonimoMunicipio In _listaSinonimos _
                            Where s.CodigoProvincia = strCodigoProvincia _
                            And s.NombreAlternativo = strNombreMunicipio
        ' The synonym search is also restricted to strCodigoProvincia, so a synonym filed under
        ' another province is ignored.
        sinonimoEncontrado = sinonimo.FirstOrDefault

        '4.- Si hay sinónimo, hay que buscarlo por el nombre oficial
        If sinonimoEncontrado IsNot Nothing Then
            Dim municipioObtenidoSegunSinonimo As IEnumerable(Of POCOs.Municipio)
            Dim municipioSegunSinonimo As POCOs.Municipio
            municipioObtenidoSegunSinonimo = From m As POCOs.Municipio In _listaMunicipios _
                                             Where m.CodigoProvincia = sinonimoEncontrado.CodigoProvincia _
                                             And m.CodigoMunicipio = sinonimoEncontrado.CodigoMunicipio
            municipioSegunSinonimo = municipioObtenidoSegunSinonimo.FirstOrDefault

            municipio = municipioSegunSinonimo
        End If

        Return municipio
    End Function

    ''' <summary>
    ''' Exact match on both codes, first hit or Nothing, with no synonym fallback.
    ''' </summary>
    Public Function FindMunicipioFromCodigos(ByVal strCodigoProvincia As String, _
                                      ByVal strCodigoMunicipio As String) As POCOs.Municipio
        Dim municipiosObtenidos As IEnumerable(Of POCOs.Municipio)
        Dim municipio As POCOs.Municipio

        municipiosObtenidos = From m As POCOs.Municipio In _listaMunicipios _
                                    Where m.CodigoProvincia = strCodigoProvincia _
                                    And m.CodigoMunicipio = strCodigoMunicipio
        municipio = municipiosObtenidos.FirstOrDefault

        Return municipio
    End Function


End Class
End Namespace

' Resolves a locality name within one province to its Localidad record, first by official name and
' then through a synonym table that points to the official codes. The constructor loads both lists
' once from DbServices using the given province's code, and lookups then run in memory against
' them. Option Compare Text makes the = comparisons in these queries case-insensitive text
' comparisons.
Option Compare Text

Namespace Helpers
Public Class LocalidadesHelper

    Private _listaLocalidades As IList(Of POCOs.Localidad) = Nothing
    Private _listaSinonimos As IList(Of POCOs.SinonimoLocalidad) = Nothing

    Public Sub New(ByVal dbServices As DbServices, ByVal provincia As POCOs.Provincia)

        '1.- Obtenemos todas las Localidades de la provincia
        _listaLocalidades = dbServices.GetLocalidadesDeProvincia(provincia.CodigoProvincia)

        '2.- Obtenemos los sinónimos de las localidades de la provincia
        _listaSinonimos = dbServices.GetSinonimosLocalidadDeProvincia(provincia.CodigoProvincia)
    End Sub

    ''' <summary>
    ''' Returns the first locality matching province code and name, else the locality a matching
    ''' synonym points to, else Nothing. A province code other than the one loaded in the
    ''' constructor finds nothing.
    ''' </summary>
    Public Function FindLocalidad(ByVal strCodigoProvincia As String, _
    ByVal strNombreLocalidad As String) As POCOs.Localidad
        Dim LocalidadObtenida As IEnumerable(Of POCOs.Localidad)
        Dim Localidad As POCOs.Localidad

        LocalidadObtenida = From l As POCOs.Localidad In _listaLocalidades _
                                Where l.CodigoProvincia = strCodigoProvincia _
                                And l.NombreLocalidad = strNombreLocalidad
        Localidad = LocalidadObtenida.FirstOrDefault
        If Localidad IsNot Nothing Then Return Localidad

        '3.- Ver si esta en la tabla de sinónimos
        Dim sinonimo As IEnumerable(Of POCOs.SinonimoLocalidad)
        Dim sinonimoEncontrado As POCOs.SinonimoLocalidad

        sinonimo = From s As POCOs.SinonimoLocalidad In _listaSinonimos _
                            Where s.CodigoProvincia = strCodigoProvincia _
                            And s.NombreAlternativo = strNombreLocalidad
        sinonimoEncontrado = sinonimo.FirstOrDefault

        '4.- Si hay sinónimo, hay que buscarlo por el nombre oficial
        If sinonimoEncontrado IsNot Nothing Then
            ' The synonym's CodigoBarrio is compared with the locality's CodigoLocalidad,
            ' alongside the province and municipality codes.
            Localidad = _listaLocalidades _
                        .Where(Function(p) p.CodigoProvincia = sinonimoEncontrado.CodigoProvincia _
                            And p.CodigoMunicipio = sinonimoEncontrado.CodigoMunicipio _
                            And p.CodigoLocalidad = sinonimoEncontrado.CodigoBarrio _
                               ).FirstOrDefault
        End If

        Return Localidad
    End Function
End Class
End Namespace

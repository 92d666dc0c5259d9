' Holds one client's record as plain settable properties with no logic: identity and document
' data, birth and parent details, a domestic address split into street parts and municipality,
' province, barrio and country codes, and a separate DirExt_ address group. Unset strings read as
' Nothing and unset non-nullable numbers read as zero, so callers must check them before use.
Namespace POCOs
    Public Class Cliente
        ''' <summary>
        ''' Only IdCliente and Bloque_portal carry FieldInfo. Here the second argument is True,
        ''' while Bloque_portal passes False plus bracket strings.
        ''' </summary>
        <FieldInfo("IdCliente", True)>
        Public Property IdCliente As Int32
        Public Property DNI As String
        Public Property NombrePropio As String
        Public Property ApellidoPrimero As String
        Public Property ApellidoSegundo As String
        Public Property Nombre As String
        Public Property CodDNI As Int32
        Public Property Estado As String
        Public Property Incapacida As String
        ''' <summary>
        ''' Nullable, so a missing birth date stays Nothing rather than the Date default of 1
        ''' January 0001.
        ''' </summary>
        Public Property FechaNacimiento As Nullable(Of Date)
        Public Property CodigoPaisNacimiento As String
        Public Property LugarNacimiento As String
        Public Property ProvinciaNacimiento As String
        Public Property NombrePadre As String
        Public Property NombreMadre As String
        Public Property Mayor As String
        Public Property Calle As String
        Public Property ViaPublicaNombre As String
        Public Property ViaPublicaNumero As String
        Public Property Duplicado As String

        <FieldInfo("Bloque/Portal", False, "[", "]")>
        Public Property Bloque_portal As String
        Public Property Escalera As String
        Public Property Piso As String
        Public Property Puerta As String
        Public Property RestoNoCodificado As String
        Public Property PuntoKilométrico As String

        Public Property Cod_Muni As String
        Public Property Municipio As String
        Public Property Codigo As Nullable(Of Int32)
        Public Property Prov As String
        Public Property Cod_Prov As String
        Public Property CodigoPais As String
        Public Property Cod_Barrio As String
        Public Property Barrio As String

        Public Property Sexo As String
        Public Property Notas As String
        Public Property CodigoPaisResidencia As String
        ''' <summary>
        ''' This is a nullable Int16 and Codigo above is a nullable Int32, so an unset value is
        ''' Nothing, not zero.
        ''' </summary>
        Public Property CodTipoDireccion As Nullable(Of Int16)

        Public Property CodigoCalle As String
        Public Property Dir_No_Residente As String
        Public Property ApellidoSoltera As String
        Public Property MotivoAusenciaDocumentoIdentidad As String
        Public Property DirExt_EstadoProvincia As String
        Public Property DirExt_Poblacion As String
        Public Property DirExt_ViaPublicaNombre As String
        Public Property DirExt_ViaPublicaNumero As String
        Public Property DirExt_DistritoPostal As String

        ''' <summary>
        ''' Byte limits values to 0–255, and an unset value reads as 0.
        ''' </summary>
        Public Property NiuProfesion As Byte

    End Class
End Namespace

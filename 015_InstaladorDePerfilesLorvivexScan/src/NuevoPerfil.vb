''' <summary>
''' Holds one profile's name, install path and INI file path, plus a new EstadoDigiIdentidad per
''' instance.
''' </summary>
Class NuevoPerfil

#Region "Propiedades"

    Property Nombre As String
    Property PathDeInstalacion As String
    Property EstadoDigiIdentidad As New EstadoDigiIdentidad
    Property PathArchivoIni As String

#End Region

End Class

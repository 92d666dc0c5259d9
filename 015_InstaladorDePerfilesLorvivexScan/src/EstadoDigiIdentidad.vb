''' <summary>
''' Holds a profile's scanner state: install flag, selected scanner, unprocessed folder, executable
''' and installation paths.
''' </summary>
Friend Class EstadoDigiIdentidad

    Public Property EstaInstaladoDigiIdentidad As Boolean
    Public Property EscanerSelecionado As String
    Public Property CarpetaSinProcesar As String
    Public Property RutaEjecutableDigiIdentidad As String
    Public Property RutaInstalacionDigiIdentidad As String

End Class

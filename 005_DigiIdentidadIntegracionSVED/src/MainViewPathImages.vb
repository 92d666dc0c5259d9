''' <summary>
''' Holds the image root folder: the getter reads it from basConf until a non-empty value is cached,
''' and the setter writes both the configuration entry and the cache.
''' </summary>
Public Class MainViewPathImages
    Private _DirectorioRaizImagenes As String
    Public Property DirectorioRaizImagenes As String
        Get
            If String.IsNullOrEmpty(_DirectorioRaizImagenes) Then
                _DirectorioRaizImagenes = basConf.RutaImagenesProcesadasLorvivexConfig
            End If
            Return _DirectorioRaizImagenes
        End Get
        Set(value As String)
            basConf.ConfEN.Carpetas.DocUni.Identidad = value
            _DirectorioRaizImagenes = value
        End Set
    End Property

End Class

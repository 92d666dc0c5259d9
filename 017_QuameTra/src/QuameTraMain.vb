' Describes the updater application itself as a product for the shared update library, returning
' fixed identity values without reading any installed state.
Imports Lorvivex.Actualizar.LibreriaBase
Public Class QuameTraMain
    Inherits LibreriaBaseMain

    Public Sub New()
    End Sub

    Public Overrides ReadOnly Property Branch As String
        Get
            Return String.Empty
        End Get
    End Property

    ''' <summary>
    ''' Returns the same empty path for every updInfo, so the server directory never depends on its
    ''' argument.
    ''' </summary>
    Default Public Overrides ReadOnly Property PathDirectorioServidor(ByVal updInfo As UpdateInfo) As String
        Get
            Return ""
        End Get
    End Property

    Public Overrides ReadOnly Property ProductID As String
        Get
            ' This identifier appears in the ProductosClass log lines for the updater entry.
            Return "lorvivex.updater"
        End Get
    End Property

    ''' <summary>
    ''' The updater is marked as required and not download-only.
    ''' </summary>
    Public Overrides ReadOnly Property Requerido As Boolean
        Get
            Return True
        End Get
    End Property

    Public Overrides ReadOnly Property SoloDescargar As Boolean
        Get
            Return False
        End Get
    End Property

    Public Overrides ReadOnly Property UninstallKey As String
        Get
            Return "QuameTra_is1"
        End Get
    End Property

    Public Overrides ReadOnly Property ProductFriendlyName As String
        Get
            Return "Actualizaciones Lorvivex"
        End Get
    End Property

End Class

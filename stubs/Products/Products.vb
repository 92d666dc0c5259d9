' Stand-ins for the updater descriptors that the other Lorvivex products ship, which cannot be had:
' each is a plain LibreriaBaseMain with its own product id and uninstall key, installed when that key
' is in the registry.
Imports Lorvivex.Actualizar.LibreriaBase

Namespace Lorvivex.Enlace.Actualizar
    Public Class EnlaceMain
        Inherits LibreriaBaseMain
        Public Overrides ReadOnly Property ProductID As String = "lorvivex.enlace"
        Public Overrides ReadOnly Property UninstallKey As String = "EnlaceLorvivex_is1"
    End Class
End Namespace

Namespace Lorvivex.NIU.Actualizar
    Public Class NiuMain
        Inherits LibreriaBaseMain
        Public Sub New(enlace As Enlace.Actualizar.EnlaceMain)
        End Sub
        Public Overrides ReadOnly Property ProductID As String = "lorvivex.niu"
        Public Overrides ReadOnly Property UninstallKey As String = "LorvivexNIU_is1"
    End Class
End Namespace

Namespace Lorvivex.LorvivexLib.Actualizar
    Public Class LorvivexLibMain
        Inherits LibreriaBaseMain
        Public Sub New(enlace As Enlace.Actualizar.EnlaceMain)
        End Sub
        Public Overrides ReadOnly Property ProductID As String = "lorvivex.lib"
        Public Overrides ReadOnly Property UninstallKey As String = "LorvivexLib_is1"
    End Class
End Namespace

Namespace Lorvivex.LorvivexConfig.Actualizar
    Public Class LorvivexConfigMain
        Inherits LibreriaBaseMain
        Public Sub New(enlace As Enlace.Actualizar.EnlaceMain)
        End Sub
        Public Overrides ReadOnly Property ProductID As String = "lorvivex.config"
        Public Overrides ReadOnly Property UninstallKey As String = "LorvivexConfig_is1"
    End Class
End Namespace

Namespace Lorvivex.Enlace.gestion.Addins
    Public Class EnlaceGestionAddinsMain
        Inherits LibreriaBaseMain
        Public Sub New(enlace As Actualizar.EnlaceMain)
        End Sub
        Public Overrides ReadOnly Property ProductID As String = "lorvivex.enlace.addins"
        Public Overrides ReadOnly Property UninstallKey As String = "EnlaceGestionAddins_is1"
    End Class
End Namespace

Namespace Lorvivex.Integracion.DigiIdentidad.EnlaceLorvivex
    Public Class IntegracionMain
        Inherits LibreriaBaseMain
        Public Sub New(enlace As Enlace.Actualizar.EnlaceMain)
        End Sub
        Public Overrides ReadOnly Property ProductID As String = "lorvivex.digiidentidad.integracion.enlacelorvivex"
        Public Overrides ReadOnly Property UninstallKey As String = "DigiIdentidadIntegracionEnlaceLorvivex_is1"
        ''' <summary>Whether DigiIdentidad itself is installed.</summary>
        Public ReadOnly Property DigiIdentidadHelper As New DigiIdentidadInstalado
    End Class

    Public Class DigiIdentidadInstalado
        Public ReadOnly Property Instalado As Boolean
            Get
                Return New Global.Lorvivex.DigiIdentidad.DigiIdentidadMain(Nothing).EstaInstalado()
            End Get
        End Property
    End Class
End Namespace

Namespace Lorvivex.Integracion.DigiIdentidad.EscanIdentidad
    Public Class IntegracionMain
        Inherits LibreriaBaseMain
        Public Overrides ReadOnly Property ProductID As String = "lorvivex.digiidentidad.integracion.escanidentidad"
        Public Overrides ReadOnly Property UninstallKey As String = "DigiIdentidadIntegracionEscanIdentidad_is1"
    End Class
End Namespace

Namespace Lorvivex.SegundasCopias
    Public Class SegundasCopiasMain
        Inherits LibreriaBaseMain
        Public Overrides ReadOnly Property ProductID As String = "lorvivex.segundascopias"
        Public Overrides ReadOnly Property UninstallKey As String = "SegundasCopias_is1"
    End Class
End Namespace

Namespace Lorvivex.DigigenV4Lexnet
    Public Class DigigenV4LexnetMain
        Inherits LibreriaBaseMain
        Public Overrides ReadOnly Property ProductID As String = "lorvivex.digigenv4lexnet"
        Public Overrides ReadOnly Property UninstallKey As String = "DigigenV4Lexnet_is1"
    End Class
End Namespace

Namespace Lorvivex.EscanIdentidad.Visor
    Public Class EscanIdentidadVisorMain
        Inherits LibreriaBaseMain
        Public Overrides ReadOnly Property ProductID As String = "lorvivex.escanidentidad.visor"
        Public Overrides ReadOnly Property UninstallKey As String = "EscanIdentidadVisor_is1"
    End Class
End Namespace

Namespace Lorvivex.NexoEscanIdentidad
    Public Class NexoEscanIdentidadMain
        Inherits LibreriaBaseMain
        Public Overrides ReadOnly Property ProductID As String = "lorvivex.nexoescanidentidad"
        Public Overrides ReadOnly Property UninstallKey As String = "NexoEscanIdentidad_is1"
    End Class
End Namespace

Namespace Lorvivex.NexoDocumentosUnidos
    Public Class NexoDocumentosUnidosMain
        Inherits LibreriaBaseMain
        Public Overrides ReadOnly Property ProductID As String = "lorvivex.nexodocumentosunidos"
        Public Overrides ReadOnly Property UninstallKey As String = "NexoDocumentosUnidos_is1"
    End Class
End Namespace

Namespace Lorvivex.DigiIdentidad
    Public Class DigiIdentidadMain
        Inherits LibreriaBaseMain

        Public Sub New(updates As IHashUpdateInfo)
        End Sub

        Public Overrides ReadOnly Property ProductID As String = "lorvivex.digiidentidad"
        Public Overrides ReadOnly Property UninstallKey As String = "DigiIdentidad_is1"

        ''' <summary>The major version of the installed DigiIdentidad (DisplayVersion), "0" when absent.</summary>
        Public ReadOnly Property InstalledBranch As String
            Get
                Using key = UninstallEntry()
                    Dim version = If(key Is Nothing, Nothing, CStr(key.GetValue("DisplayVersion")))
                    Return If(String.IsNullOrEmpty(version), "0", version.Split("."c)(0))
                End Using
            End Get
        End Property
    End Class
End Namespace

Imports Microsoft.Win32

''' <summary>
''' What the updater needs of a product: its id, whether it is installed, whether it is offered and
''' what to do when it is not installed.
''' </summary>
Public Interface IActualizarLibLorvivex
    ReadOnly Property ProductID As String
    Function EstaInstalado() As Boolean
    Property MostrarDisponible As Boolean
    Property AccionSiNoInstalado As AccionSiNoInstaladoEnum
End Interface

Public Enum AccionSiNoInstaladoEnum
    Actualizar
    NoActualizar
End Enum

''' <summary>
''' A product the updater knows. It is installed when its uninstall key is in the registry.
''' </summary>
Public MustInherit Class LibreriaBaseMain
    Implements IActualizarLibLorvivex

    Private Const UninstallRoot As String = "SOFTWARE\Microsoft\Windows\CurrentVersion\Uninstall\"
    Private Const UninstallRoot32 As String = "SOFTWARE\Wow6432Node\Microsoft\Windows\CurrentVersion\Uninstall\"

    Public MustOverride ReadOnly Property ProductID As String Implements IActualizarLibLorvivex.ProductID
    Public MustOverride ReadOnly Property UninstallKey As String

    Public Overridable ReadOnly Property Branch As String
        Get
            Return String.Empty
        End Get
    End Property

    ''' <summary>
    ''' Folder of the product on the update server for an update.
    ''' </summary>
    Default Public Overridable ReadOnly Property PathDirectorioServidor(ByVal updInfo As UpdateInfo) As String
        Get
            Return ProductID
        End Get
    End Property

    Public Overridable ReadOnly Property Requerido As Boolean
        Get
            Return False
        End Get
    End Property

    Public Overridable ReadOnly Property SoloDescargar As Boolean
        Get
            Return False
        End Get
    End Property

    Public Overridable ReadOnly Property ProductFriendlyName As String
        Get
            Return ProductID
        End Get
    End Property

    Public Property AccionSiNoInstalado As AccionSiNoInstaladoEnum = AccionSiNoInstaladoEnum.NoActualizar Implements IActualizarLibLorvivex.AccionSiNoInstalado
    Public Property MostrarDisponible As Boolean Implements IActualizarLibLorvivex.MostrarDisponible
    Public Property ActualizaComponente As Boolean

    Public Overridable Function EstaInstalado() As Boolean Implements IActualizarLibLorvivex.EstaInstalado
        Using key = UninstallEntry()
            Return key IsNot Nothing
        End Using
    End Function

    ''' <summary>
    ''' The product's uninstall key (64 or 32-bit view), or Nothing. The caller disposes it.
    ''' </summary>
    Protected Function UninstallEntry() As RegistryKey
        For Each root In {UninstallRoot, UninstallRoot32}
            Dim key = Registry.LocalMachine.OpenSubKey(root & UninstallKey, False)
            If key IsNot Nothing Then Return key
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' This machine's GUID, as Windows keeps it (HKLM\SOFTWARE\Microsoft\Cryptography MachineGuid).
    ''' </summary>
    Public Shared Function GetMachineGUID() As String
        Return CStr(Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\Microsoft\Cryptography", "MachineGuid", String.Empty))
    End Function
End Class

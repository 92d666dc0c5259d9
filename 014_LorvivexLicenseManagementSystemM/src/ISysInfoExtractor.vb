''' <summary>
''' Datos del equipo que se pueden extraer con SysInfoExtractor.GetSysInfo.
''' </summary>
Public Enum SysInfoEnum
    HDSerialNumber
    MBSerialNumber
    BIOSSerialNumber
    BIOSManufacturer
    PhysicalMACs
    InstallationDate
    NetBIOSName
    IdUniqueComputer
    NetInformation
    WorkgroupAndDomain
    SystemOperationInfo
    BrowserInfo
    RAMInfo
    HDInfo
    BIOSDate
    OfficeInfo
    DeleteUserFile
    DeleteDistributorFile
End Enum

''' <summary>
''' Extracción de los datos del equipo con los que se identifica ante el servidor de licencias.
''' </summary>
Public Interface ISysInfoExtractor
    Function GetPhysicalMACs() As String
    Function GetInstallationDate() As String
    Function NetBIOSName() As String
    Function IdUniqueComputer() As String
    Function IdUniqueComputer(otherInstallationDate As String) As String
    Function CreationParametersForIdUniqueComputer() As Dictionary(Of String, String)
    Function NetInformation() As String
    Function WorkgroupAndDomain() As String
    Function SystemOperationInfo() As String
    Function BrowserInfo() As String
    Function RAMInfo() As String
    Function HDInfo() As String
    Function BIOSDate() As String
    Function OfficeInfo() As String
    Function DeleteDistributorFile() As String
    Function DeleteUserFile() As String
End Interface

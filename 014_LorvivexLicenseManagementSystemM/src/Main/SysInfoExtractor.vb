Imports Microsoft.Win32
Imports System.Management
Imports Microsoft.VisualBasic.Devices
Imports System.IO
Imports System.Text
Imports Microsoft.Practices.Unity

Namespace Main
    ''' <summary>
    ''' Collects hardware, OS and environment details, mostly through WMI queries, the registry and
    ''' Microsoft.VisualBasic.Devices.ComputerInfo. It then folds selected values into a SHA-512
    ''' machine identifier whose MAC part is persisted encrypted on disk, so that it stays stable
    ''' over time.
    ''' </summary>
    Public Class SysInfoExtractor
        Implements ISysInfoExtractor
        '
        ' Constantes 
        Private Const Unknown As String = "Desconocido"
        ''' <summary>
        ''' Used as the WMI property name when reading serial numbers from Win32_DiskDrive,
        ''' Win32_BaseBoard and Win32_BIOS.
        ''' </summary>
        Private Const SerialNumber As String = "SerialNumber"
        ''' <summary>
        ''' Used as the WMI property name for the BIOS vendor.
        ''' </summary>
        Private Const Manufacturer As String = "Manufacturer"
        ''' <summary>
        ''' File name joined onto each of the candidate folders in MacPersistencePathList.
        ''' </summary>
        Private Const MacPersistenceFileName As String = "mpf.bin"

        ''' <summary>
        ''' Filled once in the constructor and read only by GetSysInfo. Each SysInfoEnum value may
        ''' be added only once, because a second Add for the same key throws.
        ''' </summary>
        Private _Dicc As Dictionary(Of SysInfoEnum, GetInfoDelegate) = New Dictionary(Of SysInfoEnum, GetInfoDelegate)() 'Almacena el tipo de extracción con su delegado correspondiente
        ''' <summary>
        ''' Shared by SystemOperationInfo and RAMInformation for the OS name, OS version and
        ''' physical memory size.
        ''' </summary>
        Private _Computerinfo As ComputerInfo = New ComputerInfo
        'Rutas de los archivos donde se persiste cifrada la ultima direccion MAC detectada
        Private Property MacPersistencePathList As List(Of String) = New List(Of String)()
        ''' <summary>
        ''' Every method registered in _Dicc has this parameterless, String-returning shape.
        ''' </summary>
        Private Delegate Function GetInfoDelegate() As String 'Delegado para el tipo de función destino los datos

        ''' <summary>
        ''' Maps every supported SysInfoEnum value to its extractor method and builds the ordered
        ''' list of MAC persistence paths. The order of that list matters: reads use the first path
        ''' that exists, and writes use the first path that can be written.
        ''' </summary>
        Public Sub New()
            _Dicc.Add(SysInfoEnum.HDSerialNumber, AddressOf Me.HDSerialNumber)
            _Dicc.Add(SysInfoEnum.MBSerialNumber, AddressOf Me.MBSerialNumber)
            _Dicc.Add(SysInfoEnum.BIOSSerialNumber, AddressOf Me.BIOSSerialNumber)
            _Dicc.Add(SysInfoEnum.BIOSManufacturer, AddressOf Me.BIOSManufacturer)
            _Dicc.Add(SysInfoEnum.PhysicalMACs, AddressOf Me.GetPhysicalMACs)
            _Dicc.Add(SysInfoEnum.InstallationDate, AddressOf Me.GetInstallationDate)
            _Dicc.Add(SysInfoEnum.NetBIOSName, AddressOf Me.NetBIOSName)
            _Dicc.Add(SysInfoEnum.IdUniqueComputer, AddressOf Me.IdUniqueComputer)
            _Dicc.Add(SysInfoEnum.NetInformation, AddressOf Me.NetInformation)
            _Dicc.Add(SysInfoEnum.WorkgroupAndDomain, AddressOf Me.WorkgroupAndDomain)
            _Dicc.Add(SysInfoEnum.SystemOperationInfo, AddressOf Me.SystemOperationInfo)
            _Dicc.Add(SysInfoEnum.BrowserInfo, AddressOf Me.BrowserInfo)
            _Dicc.Add(SysInfoEnum.RAMInfo, AddressOf Me.RAMInformation)
            _Dicc.Add(SysInfoEnum.HDInfo, AddressOf Me.HDInfo)
            _Dicc.Add(SysInfoEnum.BIOSDate, AddressOf Me.BIOSDate)
            _Dicc.Add(SysInfoEnum.OfficeInfo, AddressOf Me.OfficeInfo)
            _Dicc.Add(SysInfoEnum.DeleteUserFile, AddressOf Me.DeleteUserFile)
            _Dicc.Add(SysInfoEnum.DeleteDistributorFile, AddressOf Me.DeleteDistributorFile)

            ' If ALLUSERSPROFILE or APPDATA is unset, the variable concatenates as an empty string
            ' and the path becomes rooted at the current drive. The first two entries may resolve
            ' to the same folder.
            Me.MacPersistencePathList.Add(Environment.GetEnvironmentVariable("ALLUSERSPROFILE") + "\Lorvivex\Licenses\" + MacPersistenceFileName)
            Me.MacPersistencePathList.Add(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) + "\Lorvivex\Licenses\" + MacPersistenceFileName)
            Me.MacPersistencePathList.Add(Environment.GetEnvironmentVariable("APPDATA") & "\Lorvivex\Licenses\" & MacPersistenceFileName)

        End Sub

#Region "Get Numero de serie disco Duro"

        ''' <summary>
        ''' Dispatches through _Dicc. An unregistered enum value raises KeyNotFoundException, and
        ''' that or any other exception from the extractor is swallowed, so the caller gets an empty
        ''' string instead of an error.
        ''' </summary>
        Public Function GetSysInfo(ByVal SysInfoEnumeration As SysInfoEnum) As String
            Dim Resultado As String = String.Empty
            Try
                Resultado = _Dicc.Item(SysInfoEnumeration).Invoke
            Catch Ex As Exception

            End Try
            Return Resultado
        End Function

        ''' <summary>
        ''' Returns the serial of the first disk WMI reports whose PNPDeviceID does not start with
        ''' PCISTOR or USBSTOR. A USB disk listed first is therefore skipped in favour of the next
        ''' one. A disk with a null PNPDeviceID or serial throws, and the method returns Unknown.
        ''' </summary>
        Public Function HDSerialNumber() As String
            Try
                Dim searcher As ManagementObjectSearcher = New ManagementObjectSearcher("root\CIMV2", "SELECT * FROM Win32_DiskDrive")
                For Each disk As ManagementObject In searcher.Get()
                    Dim pnpDeviceId As String = CStr(disk("PNPDeviceID"))
                    ' And does not short-circuit, so both StartsWith calls run for every disk.
                    If Not pnpDeviceId.StartsWith("PCISTOR") And Not pnpDeviceId.StartsWith("USBSTOR") Then
                        Return disk(SerialNumber).ToString().Trim()
                    End If
                Next
                Return Unknown
            Catch ex As Exception
                Return Unknown
            End Try
        End Function

#End Region

#Region "Get Numero de Serie de la MotherBoard del EquipoActual"

        ''' <summary>
        ''' Only the first Win32_BaseBoard instance is read. ElementAtOrDefault returns Nothing for
        ''' an empty result, which maps to Unknown, and a null serial property throws into the
        ''' Catch.
        ''' </summary>
        Public Function MBSerialNumber() As String
            Try
                Dim searcher As ManagementObjectSearcher = New ManagementObjectSearcher("root\CIMV2", "SELECT * FROM Win32_BaseBoard")
                Dim board As ManagementObject = CType(searcher.Get().Cast(Of Object)().ElementAtOrDefault(0), ManagementObject)
                If IsNothing(board) Then
                    Return Unknown
                End If
                Return board(SerialNumber).ToString().Trim()
            Catch ex As Exception
                Return Unknown
            End Try
        End Function

#End Region

#Region "Obtiene El Número de serie de la BIOS "

        ''' <summary>
        ''' Reads only the first Win32_BIOS instance, with the same empty and null handling as
        ''' MBSerialNumber.
        ''' </summary>
        Public Function BIOSSerialNumber() As String
            Try
                Dim searcher As ManagementObjectSearcher = New ManagementObjectSearcher("root\CIMV2", "SELECT * FROM Win32_BIOS")
                Dim bios As ManagementObject = CType(searcher.Get().Cast(Of Object)().ElementAtOrDefault(0), ManagementObject)
                If IsNothing(bios) Then
                    Return Unknown
                End If
                Return bios(SerialNumber).ToString().Trim()
            Catch ex As Exception
                Return Unknown
            End Try
        End Function

#End Region

#Region "Obtiene El Fabricante de la BIOS "

        ''' <summary>
        ''' Same single-instance pattern as BIOSSerialNumber, but reads the Manufacturer property.
        ''' </summary>
        Public Function BIOSManufacturer() As String
            Try
                Dim searcher As ManagementObjectSearcher = New ManagementObjectSearcher("root\CIMV2", "SELECT * FROM Win32_BIOS")
                Dim bios As ManagementObject = CType(searcher.Get().Cast(Of Object)().ElementAtOrDefault(0), ManagementObject)
                If IsNothing(bios) Then
                    Return Unknown
                End If
                Return bios(Manufacturer).ToString().Trim()
            Catch ex As Exception
                Return Unknown
            End Try
        End Function

#End Region

#Region "Obtiene Las Mac físicas "

        ''' <summary>
        ''' Concatenates the MAC of each PCI adapter in WMI order with no separator, so two adapters
        ''' give one long string such as "00:11:22:33:44:5566:77:88:99:AA:BB". The result is empty
        ''' when no adapter qualifies. On failure it returns a fixed error text, and that text can
        ''' be persisted and fed into the machine ID.
        ''' </summary>
        Public Function GetPhysicalMACs() As String Implements ISysInfoExtractor.GetPhysicalMACs

            Try
                Dim MacsList As String = String.Empty 'Cadena Temporal a concatenar con  el listado de mac
                Dim searcher As ManagementObjectSearcher = New ManagementObjectSearcher("root\CIMV2", "select * from win32_networkadapter WHERE MACAddress IS NOT NULL AND PNPDeviceID IS NOT NULL")
                Dim adapters As ManagementObjectCollection = searcher.Get()
                For Each adapter As ManagementBaseObject In adapters
                    If IsThisCardPhisical(adapter) Then
                        MacsList = MacsList & adapter("MACAddress")
                    End If
                Next

                Return MacsList

            Catch ex As Exception

                Return "Error Retrieving info"
            End Try
        End Function

        ''' <summary>
        ''' An adapter counts as physical only when its PNPDeviceID contains "PCI\". The WMI query
        ''' has already excluded adapters with a null PNPDeviceID, so ToString is safe here.
        ''' </summary>
        Private Function IsThisCardPhisical(Card As ManagementBaseObject) As Boolean
            If Card("PNPDeviceID").ToString().Contains("PCI\") Then
                Return True
            Else
                Return False
            End If
        End Function

#End Region

#Region "Obtiene Fecha de Instalación del Sistema"
        ''' <summary>
        ''' Returns the raw WMI InstallDate string, not a parsed date. If several instances come
        ''' back, the last one wins.
        ''' </summary>
        Public Function GetInstallationDate() As String Implements ISysInfoExtractor.GetInstallationDate
            Dim InstalDate As String = String.Empty 'Almacena la fecha de instalación
            Try
                Dim searcher As ManagementObjectSearcher = New ManagementObjectSearcher("root\CIMV2", "SELECT * FROM Win32_OperatingSystem")
                For Each operatingSystem As ManagementObject In searcher.Get()
                    InstalDate = operatingSystem("InstallDate").ToString()
                Next
                Return InstalDate
            Catch ex As Exception

                Return "Error Retrieving info GetInstallationDate"
            End Try
        End Function
#End Region

#Region "Obtiene El Nombre del Equipo"
        Public Function NetBIOSName() As String Implements ISysInfoExtractor.NetBIOSName
            Return Environment.MachineName
        End Function
#End Region

#Region "Obtiene/Genera El ID del Equipo"
        ''' <summary>
        ''' Hashes a fixed-order concatenation of seven values, so reordering them or changing any
        ''' one value yields a different 128-character ID. Values that fell back to Unknown still
        ''' count as text. The MAC comes through the persistence file, not a fresh query.
        ''' IHashCalculator must already be registered in MiscIoC.Container.
        ''' </summary>
        Public Function IdUniqueComputer() As String Implements ISysInfoExtractor.IdUniqueComputer
            Dim hdSerial As String = HDSerialNumber()
            Dim mbSerial As String = MBSerialNumber()
            Dim biosSerial As String = BIOSSerialNumber()
            Dim biosMaker As String = BIOSManufacturer()
            Dim physicalMacs As String = GetPhisicalMacWithPersistence()
            Dim installationDate As String = GetInstallationDate()
            Dim machineName As String = Environment.MachineName

            Dim concatedString As String = hdSerial & mbSerial & biosSerial & biosMaker & physicalMacs & installationDate & machineName
            Return MiscIoC.Container.Resolve(Of IHashCalculator)().CalculateStringHashSHA512(concatedString)

        End Function

        ''' <summary>
        ''' Identical to the parameterless overload except that the caller supplies the installation
        ''' date. The result matches the parameterless overload only when the caller passes exactly
        ''' the string GetInstallationDate would return.
        ''' </summary>
        Public Function IdUniqueComputer(otherInstallationDate As String) As String Implements ISysInfoExtractor.IdUniqueComputer
            Dim hdSerial As String = HDSerialNumber()
            Dim mbSerial As String = MBSerialNumber()
            Dim biosSerial As String = BIOSSerialNumber()
            Dim biosMaker As String = BIOSManufacturer()
            Dim physicalMacs As String = GetPhisicalMacWithPersistence()
            Dim installationDate As String = otherInstallationDate
            Dim machineName As String = Environment.MachineName

            Dim concatedString As String = hdSerial & mbSerial & biosSerial & biosMaker & physicalMacs & installationDate & machineName

            Return MiscIoC.Container.Resolve(Of IHashCalculator)().CalculateStringHashSHA512(concatedString)

        End Function

        ''' <summary>
        ''' Returns the same seven inputs that IdUniqueComputer concatenates, keyed by name.
        ''' Building this dictionary still calls GetPhisicalMacWithPersistence, so it may create or
        ''' rewrite the persistence file.
        ''' </summary>
        Public Function CreationParametersForIdUniqueComputer() As Dictionary(Of String, String) Implements ISysInfoExtractor.CreationParametersForIdUniqueComputer
            Return New Dictionary(Of String, String) From {
            {"HDSerial", HDSerialNumber()},
            {"MBSerial", MBSerialNumber()},
            {"BIOSSerial", BIOSSerialNumber()},
            {"BIOSVendor", BIOSManufacturer()},
            {"PhysicalMAC", GetPhisicalMacWithPersistence()},
            {"InstallationDate", GetInstallationDate()},
            {"NetBiosName", Environment.MachineName}}
        End Function
#End Region

#Region "MT"
        ''' <summary>
        ''' The first call stores the current MAC list. Later calls return the stored value, so
        ''' adding or replacing an adapter does not change the machine ID. Exceptions raised while
        ''' reading or decrypting the file are not caught here and reach IdUniqueComputer's caller.
        ''' </summary>
        Private Function GetPhisicalMacWithPersistence() As String

            If (ExistFileForMacPersistence()) Then
                Return ReadFileOfMacPersistence()
            End If

            Dim actualMac As String = GetPhysicalMACs()
            CreateFileOfMacPersistence(actualMac)
            Return actualMac
        End Function

        ''' <summary>
        ''' Scans the paths in the same order as GetPathOfMacFilePersistence, so both methods settle
        ''' on the same file.
        ''' </summary>
        Private Function ExistFileForMacPersistence() As Boolean
            For Each path As String In Me.MacPersistencePathList
                If (File.Exists(path)) Then
                    Return True
                End If
            Next
            Return False
        End Function

        ''' <summary>
        ''' Returns Nothing when no file exists. In that case ReadAllBytes in
        ''' ReadFileOfMacPersistence throws, for example if the file is deleted between the
        ''' existence check and the read.
        ''' </summary>
        Private Function GetPathOfMacFilePersistence() As String
            For Each path As String In Me.MacPersistencePathList
                If (File.Exists(path)) Then
                    Return path
                End If
            Next
            Return Nothing
        End Function

        ''' <summary>
        ''' Decrypts the file with the same key and IV that CreateFileOfMacPersistence uses; both
        ''' must stay identical or every stored file becomes unreadable. The plaintext is a
        ''' 128-character SHA-512 hex digest followed by the MAC text. If the digest does not match
        ''' the MAC text, the current MACs are re-queried and the file is overwritten.
        ''' </summary>
        Private Function ReadFileOfMacPersistence() As String

            Dim encriptedData() As Byte = System.IO.File.ReadAllBytes(GetPathOfMacFilePersistence)
            Dim hash As HashCalculator = New HashCalculator

            Dim utf8 As UTF8Encoding = New UTF8Encoding()
            Dim iv() As Byte = {8, 7, 6, 5, 4, 3, 2, 1}
            ' The 32-character lower-case MD5 hex is cut to 24 characters, which gives 24 ASCII
            ' bytes as the TripleDes key.
            Dim byteOfKey() As Byte = utf8.GetBytes(hash.getMD5Hash("<MAC_PERSISTENCE_PASSPHRASE>").Substring(0, 24))
            Dim des As TripleDes = New TripleDes(byteOfKey, iv)
            Dim decriptedData() As Byte = des.Decrypt(encriptedData)

            Dim decriptedString As String = utf8.GetString(decriptedData)
            ' 128 is the length of CalculateStringHashSHA512's output. Decrypted text shorter than
            ' that makes Substring throw.
            Dim hashCode As String = decriptedString.Substring(0, 128)
            Dim macToken As String = decriptedString.Substring(128)

            Dim calculatedHash As String = hash.CalculateStringHashSHA512(macToken)
            ' The comparison is case-sensitive, which works because both sides come from the same
            ' upper-case hex formatter.
            If (Not hashCode = calculatedHash) Then
                Dim actualMac As String = GetPhysicalMACs()
                CreateFileOfMacPersistence(actualMac)
                Return actualMac
            End If

            Return macToken

        End Function

        ''' <summary>
        ''' Builds the plaintext as the SHA-512 hex of the MAC list followed by the list itself,
        ''' encrypts it and tries the candidate paths. ReadFileOfMacPersistence relies on this exact
        ''' layout.
        ''' </summary>
        Private Sub CreateFileOfMacPersistence(actualMac As String)
            Dim hashCalculator As HashCalculator = New HashCalculator
            Dim tokenMac As String = hashCalculator.CalculateStringHashSHA512(actualMac) + actualMac

            Dim utf8 As UTF8Encoding = New UTF8Encoding()
            Dim iv() As Byte = {8, 7, 6, 5, 4, 3, 2, 1}
            Dim byteOfKey() As Byte = utf8.GetBytes(hashCalculator.getMD5Hash("<MAC_PERSISTENCE_PASSPHRASE>").Substring(0, 24))
            Dim des As TripleDes = New TripleDes(byteOfKey, iv)

            ' Despite its name, this array holds the plaintext bytes, and decriptedData below
            ' holds the ciphertext.
            Dim encriptedData() As Byte = utf8.GetBytes(tokenMac)
            Dim decriptedData() As Byte = des.Encrypt(encriptedData)

            ' The Boolean result is ignored. If every path fails, nothing is persisted and the
            ' next call re-queries the adapters.
            TrySaveDataToFile(decriptedData)
        End Sub

        ''' <summary>
        ''' Stops at the first path that writes successfully and leaves the others untouched. A
        ''' missing folder makes WriteAllBytes throw, which moves on to the next path, because no
        ''' directories are created here.
        ''' </summary>
        Private Function TrySaveDataToFile(encriptedData As Byte()) As Boolean
            For Each path As String In Me.MacPersistencePathList
                Try
                    System.IO.File.WriteAllBytes(path, encriptedData)
                    Return True
                Catch ex As Exception

                End Try
            Next

            Return False
        End Function

#End Region

#Region "Obtiene Información de Red"

        ''' <summary>
        ''' Runs "ipconfig /all" without a console window and returns its standard output. On any
        ''' failure it returns "Error al procesar", and Finally still disposes the process.
        ''' </summary>
        Public Function NetInformation() As String Implements ISysInfoExtractor.NetInformation
            Dim salida As String
            Dim ipconfigProcess As New Process() 'Proceso a lanzar

            ipconfigProcess.StartInfo.UseShellExecute = False 'Solicitamos redirigir la salida a una propiedad


            ipconfigProcess.StartInfo.RedirectStandardOutput = True 'Solicitamos redireccionar el estandar output que es la salida a pantalla por defecto
            Try 'lanzamos el proceso y capturamos las excepciones que hay en la documentación de msdn 
                ipconfigProcess.StartInfo.FileName = "ipconfig" 'El archivo destino es definido en este punto 
                ipconfigProcess.StartInfo.Arguments = "/all"

                ipconfigProcess.StartInfo.CreateNoWindow = True 'Hacemos que no aparezca la consola en ejecución
                ipconfigProcess.Start() 'Lanzamos el proceso 
                'Aquí leemos toda la secuencia de carácteres  que quedo en el pipe paralos procesos hijos
                'Allí se analizaron mensajes como el Address IP  
                salida = Replace(ipconfigProcess.StandardOutput.ReadToEnd, vbCr & vbCr, vbCr) 'Bug in microsoft KB830473 SOLUTION 
                ' Waiting only after ReadToEnd matters: waiting first could block forever if
                ' ipconfig fills the redirected output pipe.
                ipconfigProcess.WaitForExit() 'Proceso detenido hasta que devuelva datos
            Catch
                Return "Error al procesar"
            Finally
                ipconfigProcess.Dispose()
            End Try

            Return salida
        End Function

#End Region

#Region "Obtiene El Workgroup y el Dominio a que puede estar ligado el Equipo"

        ''' <summary>
        ''' Returns "workgroup/domain", each part queried separately so that one failure does not
        ''' hide the other. Null, blank or failed values become Unknown, so a null Workgroup on a
        ''' domain member gives "Desconocido/EXAMPLE".
        ''' </summary>
        Public Function WorkgroupAndDomain() As String Implements ISysInfoExtractor.WorkgroupAndDomain
            Dim workgroup As String = String.Empty
            Dim domain As String = String.Empty

            Try

                'Extrae el workgroup de la clase ComputerSystem en la variable workgroup
                Dim searcher As ManagementObjectSearcher = New ManagementObjectSearcher("root\CIMV2", "SELECT * FROM Win32_ComputerSystem")
                For Each computer As ManagementObject In searcher.Get()
                    Dim workgroupValue As Object = computer("Workgroup")
                    ' If several instances come back, the last one wins.
                    If IsNothing(workgroupValue) Then
                        workgroup = Unknown
                    Else
                        workgroup = workgroupValue.ToString()
                    End If
                Next
                If String.IsNullOrWhiteSpace(workgroup) Then
                    workgroup = Unknown
                End If

            Catch ex As Exception
                workgroup = Unknown
            End Try

            Try

                'Extrae el Dominio de la clase ComputerSystem en la variable domain
                Dim searcher As ManagementObjectSearcher = New ManagementObjectSearcher("root\CIMV2", "SELECT * FROM Win32_ComputerSystem")
                For Each computer As ManagementObject In searcher.Get()
                    Dim domainValue As Object = computer("Domain")
                    If IsNothing(domainValue) Then
                        domain = Unknown
                    Else
                        domain = domainValue.ToString()
                    End If
                Next
                If String.IsNullOrWhiteSpace(domain) Then
                    domain = Unknown
                End If

            Catch ex As Exception
                domain = Unknown
            End Try

            Return workgroup & "/" & domain

        End Function

#End Region

#Region "Obtiene Información del SO"

        ''' <summary>
        ''' Returns "name/version/architecture". Only the WMI architecture lookup is guarded; an
        ''' exception from ComputerInfo escapes to the caller, and GetSysInfo swallows it into an
        ''' empty string.
        ''' </summary>
        Public Function SystemOperationInfo() As String Implements ISysInfoExtractor.SystemOperationInfo

            Dim os As String = String.Empty
            Dim osVersion As String = String.Empty
            Dim osArchitecture As String = String.Empty

            os = _Computerinfo.OSFullName

            osVersion = _Computerinfo.OSVersion

            Try

                'Extrae la arquitectura, es decir si es de 64 o 32 bits
                Dim searcher As ManagementObjectSearcher = New ManagementObjectSearcher("root\CIMV2", "SELECT * FROM Win32_OperatingSystem")
                For Each operatingSystem As ManagementObject In searcher.Get()
                    ' If several instances come back, the last one wins. A null property becomes
                    ' an empty string through CStr.
                    osArchitecture = CStr(operatingSystem("OSArchitecture"))
                Next

            Catch ex As Exception
                osArchitecture = Unknown
            End Try

            Return os & "/" & osVersion & "/" & osArchitecture

        End Function

#End Region

#Region "Obtiene Información del Navegador Predeterminado"

        ''' <summary>
        ''' Returns the default HTTP open command and the Internet Explorer version joined by "/". A
        ''' missing registry key makes key Nothing, and the resulting exception turns that half into
        ''' Unknown.
        ''' </summary>
        Public Function BrowserInfo() As String Implements ISysInfoExtractor.BrowserInfo
            Dim browsercommand As String = String.Empty
            Dim browserVersion As String = String.Empty

            Try

                'Obtiene la instrucción de ejecución del navegador predeterminado en el sistema
                Dim browserKey As String = "SOFTWARE\Classes\http\shell\open\command"
                Using key = Registry.LocalMachine.OpenSubKey(browserKey, False)
                    browsercommand = CStr(key.GetValue(""))
                End Using

            Catch
                browsercommand = Unknown
            End Try

            Try

                'Obtiene la versión del navegador Internet Explorer 
                Dim explorerKey As String = "SOFTWARE\Microsoft\Internet Explorer"
                Using key = Registry.LocalMachine.OpenSubKey(explorerKey, False)
                    browserVersion = key.GetValue("Version").ToString()
                End Using

            Catch ex As Exception
                browserVersion = Unknown
            End Try

            Return browsercommand & "/" & browserVersion

        End Function

#End Region

#Region "Obtiene Información de la RAM"

        ''' <summary>
        ''' Divides total bytes by 2^30 and rounds to one decimal, so 8455716864 bytes is 7.875,
        ''' which gives "7.9GB". The decimal separator follows the current culture.
        ''' </summary>
        Public Function RAMInformation() As String Implements ISysInfoExtractor.RAMInfo
            Dim ramMemory As String

            Try

                'Obtiene la memoria física total en GB
                ramMemory = Math.Round(_Computerinfo.TotalPhysicalMemory / 1073741824, 1, MidpointRounding.AwayFromZero) & "GB"

            Catch
                ramMemory = Unknown
            End Try

            Return ramMemory
        End Function

#End Region

#Region "Obtiene Información del Disco"

        ''' <summary>
        ''' Emits one line per logical disk of DriveType 3 (local disk) or 4 (network drive),
        ''' formatted as "C: de tipo &lt;description&gt; &lt;free&gt;/&lt;size&gt;". Any exception
        ''' discards the lines already collected and returns Unknown.
        ''' </summary>
        Public Function HDInfo() As String Implements ISysInfoExtractor.HDInfo
            Dim disk As String = String.Empty
            Dim tipe As String = String.Empty
            Dim free As String = String.Empty
            Dim size As String = String.Empty
            Dim HDInfoList As String = String.Empty
            Try

                'Itera cada disco físico y extrae la suficiente información
                Dim searcher As ManagementObjectSearcher = New ManagementObjectSearcher("root\CIMV2", "SELECT * FROM Win32_LogicalDisk")
                For Each logicalDisk As ManagementObject In searcher.Get()
                    Dim driveType As String = CStr(logicalDisk("DriveType"))
                    ' driveType is a String compared with integers, so VB converts it to a number.
                    ' An empty string from a null DriveType throws here.
                    If driveType = 3 Or driveType = 4 Then
                        disk = CStr(logicalDisk("Caption"))
                        tipe = CStr(logicalDisk("Description"))
                        free = CStr(logicalDisk("FreeSpace"))
                        size = CStr(logicalDisk("Size"))
                        Dim sizeBytes, freeBytes As ULong
                        ' A null FreeSpace or Size, for example on a disconnected network drive,
                        ' fails TryParse, and that field stays empty in the line.
                        If ULong.TryParse(free, freeBytes) Then
                            free = Math.Round(freeBytes / 1073741824, 1, MidpointRounding.AwayFromZero) & "GB"
                        End If
                        If ULong.TryParse(size, sizeBytes) Then
                            size = Math.Round(sizeBytes / 1073741824, 1, MidpointRounding.AwayFromZero) & "GB"
                        End If
                        HDInfoList = HDInfoList & disk & " de tipo " & tipe & " " & free & "/" & size & Environment.NewLine
                    End If
                Next

            Catch ex As Exception
                Return Unknown
            End Try

            Return HDInfoList
        End Function


#End Region

#Region "Obtiene la fecha de Release del Bios"

        ''' <summary>
        ''' Returns the raw WMI ReleaseDate string of the last Win32_BIOS instance, or an empty
        ''' string when there is none.
        ''' </summary>
        Public Function BIOSDate() As String Implements ISysInfoExtractor.BIOSDate
            Dim releaseDate As String = String.Empty

            Try
                Dim searcher As ManagementObjectSearcher = New ManagementObjectSearcher("root\CIMV2", "SELECT * FROM Win32_BIOS")
                For Each bios As ManagementObject In searcher.Get()
                    releaseDate = CStr(bios("ReleaseDate"))
                Next
            Catch ex As Exception
                Return Unknown
            End Try

            Return releaseDate
        End Function


#End Region

#Region "Obtener Información de Office"

        ''' <summary>
        ''' Asks the IoC-resolved extractor for the Word, Access and Excel versions using the
        ''' registry method. An exception for any one of them replaces the whole result with
        ''' Unknown.
        ''' </summary>
        Public Function OfficeInfo() As String Implements ISysInfoExtractor.OfficeInfo
            Try
                Dim extractor As IOfficeInfoExtractor = MiscIoC.Container.Resolve(Of IOfficeInfoExtractor)()
                Return "Word:" + extractor.GetMarketingComponentVersion(OfficeInfoExtractor.OfficeComponent.Word, OfficeInfoExtractor.MethodOfExtraction.Register) + " Access:" + extractor.GetMarketingComponentVersion(OfficeInfoExtractor.OfficeComponent.Access, OfficeInfoExtractor.MethodOfExtraction.Register) + " Excel:" + extractor.GetMarketingComponentVersion(OfficeInfoExtractor.OfficeComponent.Excel, OfficeInfoExtractor.MethodOfExtraction.Register)
            Catch ex As Exception
                Return Unknown
            End Try
        End Function

#End Region

#Region "Métodos No Usados"
        'OJO: Los métodos que están aquí no se usan con la finalidad de ofuscar el código, el fin de estos métodos es retornar string.Empty

        Private Function DeleteDistributorFile() As String Implements ISysInfoExtractor.DeleteDistributorFile
            Return String.Empty
        End Function

        Private Function DeleteUserFile() As String Implements ISysInfoExtractor.DeleteUserFile
            Return String.Empty
        End Function

#End Region


    End Class
End Namespace

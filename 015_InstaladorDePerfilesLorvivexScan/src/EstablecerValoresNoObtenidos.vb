' Fills in whatever a NuevoPerfil arrived without, and the constructor does this at once by
' running check. An empty unprocessed folder becomes the user's Pictures folder. A missing scanner
' is chosen from the connected USB devices found through WMI, or through a selection dialog. A
' missing executable path gets a hidden placeholder file. Callers should read exitProgram right
' after construction, and can then call EstablecerRutaSinProcesar and sv600Operacion to write
' settings into the profile's INI file through ClsIni.
Imports System.IO
Imports System.Management

Friend Class EstablecerValoresNoObtenidos

    ''' <summary>
    ''' The initial New NuevoPerfil is replaced by the constructor argument straight away.
    ''' </summary>
    Private Property perfilARellenar As New NuevoPerfil
    ''' <summary>
    ''' Set only in the dialog branch. It stays False when the scanner was already set or exactly
    ''' one was detected.
    ''' </summary>
    Friend exitProgram As Boolean

    Public Sub New(ByVal pRellenar As NuevoPerfil)
        perfilARellenar = pRellenar
        check()
    End Sub

    Private Sub check()
        ' The folder is replaced when it is empty or Nothing, but the scanner and executable
        ' checks below test only for Nothing, so an empty string there is kept.
        If String.IsNullOrEmpty(perfilARellenar.EstadoDigiIdentidad.CarpetaSinProcesar) Then
            AsignarCarpeta()
        End If
        If perfilARellenar.EstadoDigiIdentidad.EscanerSelecionado Is Nothing Then
            AsignarEscaner()
        End If
        If perfilARellenar.EstadoDigiIdentidad.RutaEjecutableDigiIdentidad Is Nothing Then
            CrearYobtenerRutaEjecutableFake()
        End If
    End Sub

    Private Sub AsignarCarpeta()
        perfilARellenar.EstadoDigiIdentidad.CarpetaSinProcesar = Environment.GetFolderPath(Environment.SpecialFolder.MyPictures)
    End Sub

    Private Sub AsignarEscaner()
        Dim escaneresInstalados() As String = ObtenerEscaneresInstalados().ToArray
        Select Case escaneresInstalados.Length
            ' Exactly one detected scanner is used without asking and also becomes the profile
            ' name. Two identical connected scanners give Length 2, so the dialog is shown.
            Case 1
                perfilARellenar.Nombre = escaneresInstalados(0)
                perfilARellenar.EstadoDigiIdentidad.EscanerSelecionado = escaneresInstalados(0)
            Case 0, Is > 1
                Dim ventana As VentanaSeleccionEscaner
                If (escaneresInstalados.Length > 0) Then
                    ventana = New VentanaSeleccionEscaner(escaneresInstalados)
                Else
                    ' With nothing detected, the dialog offers every EnumeradoDeEscaneres name.
                    ventana = New VentanaSeleccionEscaner([Enum].GetNames(GetType(EnumeradoDeEscaneres)))
                End If
                If (ventana.ShowDialog() = DialogResult.OK) Then
                    perfilARellenar.Nombre = ventana.EscanerSeleccionado
                    perfilARellenar.EstadoDigiIdentidad.EscanerSelecionado = ventana.EscanerSeleccionado
                    exitProgram = False
                Else
                    exitProgram = True
                End If
        End Select
    End Sub

    Private Function ObtenerEscaneresInstalados() As List(Of String)
        Dim escanerEncontrado As List(Of String) = New List(Of String)
        Try
            Dim buscador As New ManagementObjectSearcher("root\CIMV2", "SELECT * FROM Win32_USBControllerDevice")
            Dim escaneresComoString As String() = [Enum].GetNames(GetType(EnumeradoDeEscaneres))
            Dim hardwareId As String
            For Each item As ManagementObject In buscador.Get()
                hardwareId = item("Dependent")
                ' Dependent holds an object path of the form Class.DeviceID="..."; removing the
                ' quotes and taking the text after "=" yields the device ID for the second query.
                hardwareId = hardwareId.Replace("""", String.Empty).Split("=")(1)
                Dim deviceSearch As New ManagementObjectSearcher("root\CIMV2", "Select * From Win32_PnPEntity Where DeviceID = '" & hardwareId.Replace("'", "\'") & "'")
                Dim nombreDispositivo As String
                Dim modelo As EnumeradoDeEscaneres
                For Each device As ManagementObject In deviceSearch.Get
                    ' "ScanSnap SV600" becomes "SV600", which Enum.TryParse then matches
                    ' case-sensitively against the enum member names.
                    nombreDispositivo = CStr(device("Name")).Replace("ScanSnap ", String.Empty).ToUpper
                    If ([Enum].TryParse(nombreDispositivo, modelo)) Then
                        escanerEncontrado.Add(modelo.ToString)
                    End If
                Next
            Next
        Catch ex As Exception
            ' Any WMI failure returns the scanners collected so far, so the list may be partial.
            Return escanerEncontrado
        End Try
        Return escanerEncontrado
    End Function

    Private Sub CrearYobtenerRutaEjecutableFake()
        Dim RutaInstalacionDigiIdentidad As String = Path.Combine(perfilARellenar.PathDeInstalacion, "fakeExe")
        Dim pathEjecutable As String = Path.Combine(RutaInstalacionDigiIdentidad, "fExe.exe")
        ' CreateDirectory does nothing when the folder exists, and OpenOrCreate keeps an existing
        ' file, so repeated runs reuse the same empty placeholder.
        Directory.CreateDirectory(RutaInstalacionDigiIdentidad)
        File.SetAttributes(RutaInstalacionDigiIdentidad, FileAttributes.Hidden)
        Dim fs As FileStream = New FileStream(pathEjecutable, FileMode.OpenOrCreate)
        fs.Close()
        perfilARellenar.EstadoDigiIdentidad.RutaInstalacionDigiIdentidad = RutaInstalacionDigiIdentidad
        perfilARellenar.EstadoDigiIdentidad.RutaEjecutableDigiIdentidad = pathEjecutable
    End Sub

    Public Sub EstablecerRutaSinProcesar()
        ' establece la carpeta sin procesar para el sv600
        Dim iniConfiguracion As New ClsIni(perfilARellenar.PathArchivoIni)
        ' Writes the unprocessed folder as SaveFolder under [Scanning], so it must run after check
        ' has filled that folder.
        iniConfiguracion.WriteEntry_Base("Scanning", "SaveFolder", perfilARellenar.EstadoDigiIdentidad.CarpetaSinProcesar)
    End Sub

    Public Sub sv600Operacion()
        Dim iniConfiguracion As New ClsIni(perfilARellenar.PathArchivoIni)
        ' Sets both [Launch] WithoutLaunch and [Application] AppSetting to "0".
        iniConfiguracion.WriteEntry_Base("Launch", "WithoutLaunch", "0")
        iniConfiguracion.WriteEntry_Base("Application", "AppSetting", "0")
    End Sub
End Class

Imports System.IO
Imports System.Xml.Serialization

''' <summary>
''' The updater's configuration, a plain XML file written with its defaults the first time.
''' </summary>
Public Class QuameTraConfig
    Public Shared ReadOnly Property Folder As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "Lorvivex", "QuameTra")
    Public Shared ReadOnly Property DefaultPath As String = Path.Combine(Folder, "QuameTra.config.xml")

    Public Class ConnectivityCheckConfig
        Public Property FtpMiliSecondsTimeOut As Integer = 30000
    End Class

    ''' <summary>Address of the updates XML; empty until configured.</summary>
    Public Property UpdatesUrl As String = String.Empty
    Public Property ConnectivityCheck As New ConnectivityCheckConfig
    Public Property InstallationGUID As String = String.Empty
    Public Property CarpetaArchivosAdicionales As String = Path.Combine(Folder, "ArchivosAdicionales")
    Public Property ArchivoNotarioMdb As String = String.Empty
    Public Property ArchivoMdw As String = String.Empty

    Public Shared Sub ExtractConfToFileIfNotExist()
        If Not File.Exists(DefaultPath) Then Call New QuameTraConfig().Save()
    End Sub

    Public Shared Function LoadOrDefault() As QuameTraConfig
        If Not File.Exists(DefaultPath) Then Return New QuameTraConfig()
        Using stream As New FileStream(DefaultPath, FileMode.Open, FileAccess.Read)
            Return DirectCast(New XmlSerializer(GetType(QuameTraConfig)).Deserialize(stream), QuameTraConfig)
        End Using
    End Function

    ''' <summary>
    ''' Written to a temporary file that then replaces the configuration, so that the updater and
    ''' the scheduler never read a half-written file.
    ''' </summary>
    Public Sub Save()
        Directory.CreateDirectory(Folder)
        Dim temporal = DefaultPath & "." & Guid.NewGuid().ToString("N")
        Using stream As New FileStream(temporal, FileMode.Create)
            Call New XmlSerializer(GetType(QuameTraConfig)).Serialize(stream, Me)
        End Using
        If File.Exists(DefaultPath) Then File.Replace(temporal, DefaultPath, Nothing) Else File.Move(temporal, DefaultPath)
    End Sub
End Class

''' <summary>
''' This installation's settings, over the updater's configuration.
''' </summary>
Public Class ClsConfigUtl
    ''' <summary>
    ''' The installation's GUID, made and kept the first time it is asked for.
    ''' </summary>
    Public Function InstallationGUID() As String
        Dim config = QuameTraConfig.LoadOrDefault()
        If String.IsNullOrEmpty(config.InstallationGUID) Then
            config.InstallationGUID = Guid.NewGuid().ToString("B").ToUpper()
            config.Save()
        End If
        Return config.InstallationGUID
    End Function

    Public Sub EstablecerInstallationGUID(guid As String)
        Dim config = QuameTraConfig.LoadOrDefault()
        config.InstallationGUID = guid
        config.Save()
    End Sub

    Public ReadOnly Property CarpetaArchivosAdicionales As String
        Get
            Return QuameTraConfig.LoadOrDefault().CarpetaArchivosAdicionales
        End Get
    End Property

    Public ReadOnly Property ArchivoNotarioMdb As String
        Get
            Return QuameTraConfig.LoadOrDefault().ArchivoNotarioMdb
        End Get
    End Property

    Public ReadOnly Property ArchivoMdw As String
        Get
            Return QuameTraConfig.LoadOrDefault().ArchivoMdw
        End Get
    End Property
End Class

''' <summary>
''' The updater's log, beside its configuration. Logging never fails the caller.
''' </summary>
Public Class SimpleLog
    Public Shared Property LogPath As String = Path.Combine(QuameTraConfig.Folder, "QuameTra.log")

    Public Shared Sub Log(ByVal strMensaje As String)
        Try
            Directory.CreateDirectory(Path.GetDirectoryName(LogPath))
            File.AppendAllText(LogPath, CStr(Date.Now) & " " & strMensaje & Environment.NewLine)
        Catch ex As Exception
        End Try
    End Sub
End Class

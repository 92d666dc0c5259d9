' Stand-in for Windows Script's COM class Scripting.FileSystemObject, for DeprecatedIDUniqueCalculator.
' Under Mono, CreateObject("Scripting.FileSystemObject") creates this class by its ProgId. Only the
' members the project calls: Drives, and each drive's DriveType, Path, TotalSize and SerialNumber.
Imports System.IO
Imports System.Runtime.InteropServices

<ProgId("Scripting.FileSystemObject")>
Public Class FileSystemObject

    ''' <summary>
    ''' This machine's fixed drives (DriveType 2, as Windows Script numbers them).
    ''' </summary>
    Public ReadOnly Property Drives As List(Of Drive)
        Get
            Return DriveInfo.GetDrives().
                Where(Function(d) d.DriveType = IO.DriveType.Fixed AndAlso d.IsReady).
                Select(Function(d) New Drive(d)).ToList()
        End Get
    End Property
End Class

Public Class Drive
    Private ReadOnly _info As DriveInfo

    Friend Sub New(info As DriveInfo)
        _info = info
    End Sub

    Public ReadOnly Property DriveType As Integer = 2

    Public ReadOnly Property Path As String
        Get
            Return _info.Name.TrimEnd("\"c)
        End Get
    End Property

    Public ReadOnly Property TotalSize As Long
        Get
            Return _info.TotalSize
        End Get
    End Property

    ''' <summary>
    ''' The volume serial: the first 32 bits of the file system's UUID where the system lists one
    ''' (/dev/disk/by-uuid), else 0.
    ''' </summary>
    Public ReadOnly Property SerialNumber As Integer
        Get
            Dim device = MountedDevice(_info.Name)
            Dim byUuid = "/dev/disk/by-uuid"
            If device Is Nothing OrElse Not Directory.Exists(byUuid) Then Return 0
            For Each link In Directory.GetFiles(byUuid)
                Dim buffer(4095) As Byte
                Dim length = readlink(link, buffer, buffer.Length)
                If length <= 0 Then Continue For
                Dim target = IO.Path.GetFullPath(IO.Path.Combine(byUuid, Text.Encoding.UTF8.GetString(buffer, 0, length)))
                If target = device Then
                    Dim hex = IO.Path.GetFileName(link).Replace("-", "").PadRight(8, "0"c).Substring(0, 8)
                    Return BitConverter.ToInt32(BitConverter.GetBytes(Convert.ToUInt32(hex, 16)), 0)
                End If
            Next
            Return 0
        End Get
    End Property

    <DllImport("libc", SetLastError:=True)>
    Private Shared Function readlink(path As String, buffer As Byte(), size As Integer) As Integer
    End Function

    Private Shared Function MountedDevice(mountPoint As String) As String
        If Not File.Exists("/proc/mounts") Then Return Nothing
        For Each line In File.ReadAllLines("/proc/mounts")
            Dim parts = line.Split(" "c)
            If parts.Length > 1 AndAlso parts(1) = mountPoint.TrimEnd("/"c).PadRight(1, "/"c) Then Return parts(0)
        Next
        Return Nothing
    End Function
End Class

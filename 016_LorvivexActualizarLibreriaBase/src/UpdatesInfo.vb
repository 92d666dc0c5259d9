Imports System.IO
Imports System.Net
Imports System.Xml.Linq

''' <summary>
''' The update information that the product descriptors are built with.
''' </summary>
Public Interface IHashUpdateInfo
End Interface

''' <summary>
''' A task of the scheduler as the updates XML describes it. A selective task runs only on the
''' machines or installations whose GUID is listed.
''' </summary>
Public Class TaskInfo
    Public Property Name As String = String.Empty
    Public Property Selective As Boolean
    Public Property MachineGUIDs As New List(Of String)
    Public Property InstallationGUIDs As New List(Of String)
End Class

''' <summary>
''' The updates XML, of which the scheduler's tasks are read:
''' &lt;Updates&gt;
'''   &lt;Task Name="" Selective="true"&gt;&lt;MachineGUID&gt;…&lt;/MachineGUID&gt;&lt;InstallationGUID&gt;…&lt;/InstallationGUID&gt;&lt;/Task&gt;
''' &lt;/Updates&gt;
''' </summary>
Public Class UpdatesInfo
    Implements IHashUpdateInfo

    Public Shared ReadOnly Property DefaultPath As String = Path.Combine(QuameTraConfig.Folder, "Updates.xml")

    Public Property TasksInfo As New List(Of TaskInfo)

    Public Sub New(path As String)
        Dim root = XDocument.Load(path).Root
        For Each t In root.Elements("Task")
            TasksInfo.Add(New TaskInfo With {
                .Name = CStr(t.Attribute("Name")), .Selective = If(CType(t.Attribute("Selective"), Boolean?), False),
                .MachineGUIDs = t.Elements("MachineGUID").Select(Function(e) e.Value).ToList(),
                .InstallationGUIDs = t.Elements("InstallationGUID").Select(Function(e) e.Value).ToList()})
        Next
    End Sub

    ''' <summary>
    ''' Downloads the updates XML from the address in the updater's configuration (any address
    ''' WebRequest reads: http, ftp or file) into path. Throws when it cannot be had.
    ''' </summary>
    Public Shared Sub DownloadXml(path As String, timeoutMs As Integer)
        Dim address = QuameTraConfig.LoadOrDefault().UpdatesUrl
        If String.IsNullOrEmpty(address) Then Throw New WebException("La dirección de las actualizaciones no está configurada")
        SimpleLog.Log("Descargando " & address & " ...")
        Dim request = WebRequest.Create(address)
        request.Timeout = timeoutMs
        Using response = request.GetResponse(), source = response.GetResponseStream(), memory As New MemoryStream()
            source.CopyTo(memory)
            ' Only a well-formed XML replaces the previous copy.
            memory.Position = 0
            XDocument.Load(memory)
            Directory.CreateDirectory(IO.Path.GetDirectoryName(path))
            File.WriteAllBytes(path, memory.ToArray())
        End Using
        SimpleLog.Log("Descargado en " & path)
    End Sub
End Class

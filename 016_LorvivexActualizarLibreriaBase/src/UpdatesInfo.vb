Imports System.IO
Imports System.Net
Imports System.Xml.Linq

''' <summary>
''' Lookup of the offered update of a product by its id.
''' </summary>
Public Interface IHashUpdateInfo
    Default ReadOnly Property Item(productID As String) As UpdateInfo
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
''' The updates XML:
''' &lt;Updates&gt;
'''   &lt;Update Product="" Branch="" Version="" SetupUrl="" Hash="" InstallOnDate="yyyy-MM-dd" Priority="0"/&gt;
'''   &lt;Task Name="" Selective="true"&gt;&lt;MachineGUID&gt;…&lt;/MachineGUID&gt;&lt;InstallationGUID&gt;…&lt;/InstallationGUID&gt;&lt;/Task&gt;
''' &lt;/Updates&gt;
''' </summary>
Public Class UpdatesInfo
    Implements IHashUpdateInfo

    Public Shared ReadOnly Property DefaultPath As String = Path.Combine(QuameTraConfig.Folder, "Updates.xml")

    Public Property Updates As New List(Of UpdateInfo)
    Public Property TasksInfo As New List(Of TaskInfo)

    Public Sub New(path As String)
        Dim root = XDocument.Load(path).Root
        For Each u In root.Elements("Update")
            Dim fecha As Date
            Updates.Add(New UpdateInfo With {
                .Product = CStr(u.Attribute("Product")), .Branch = If(CStr(u.Attribute("Branch")), ""),
                .Version = If(CStr(u.Attribute("Version")), ""), .SetupUrl = If(CStr(u.Attribute("SetupUrl")), ""),
                .Hash = If(CStr(u.Attribute("Hash")), ""), .Priority = If(CType(u.Attribute("Priority"), Integer?), 0),
                .InstallOnDate = If(Date.TryParse(CStr(u.Attribute("InstallOnDate")), Globalization.CultureInfo.InvariantCulture, Globalization.DateTimeStyles.None, fecha), fecha, CType(Nothing, Date?))})
        Next
        For Each t In root.Elements("Task")
            TasksInfo.Add(New TaskInfo With {
                .Name = CStr(t.Attribute("Name")), .Selective = If(CType(t.Attribute("Selective"), Boolean?), False),
                .MachineGUIDs = t.Elements("MachineGUID").Select(Function(e) e.Value).ToList(),
                .InstallationGUIDs = t.Elements("InstallationGUID").Select(Function(e) e.Value).ToList()})
        Next
    End Sub

    ''' <summary>
    ''' The update offered for a product, or Nothing.
    ''' </summary>
    Default Public ReadOnly Property Item(productID As String) As UpdateInfo Implements IHashUpdateInfo.Item
        Get
            Return Updates.FirstOrDefault(Function(u) String.Equals(u.Product, productID, StringComparison.OrdinalIgnoreCase))
        End Get
    End Property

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

Imports System.IO
Imports System.Xml.Serialization
Imports Lorvivex.LicenseManagementSystem.Misc.Main

''' <summary>
''' The licence file (obmezaLicenseFile.bin) as the agent reads it: one root node and its entries.
''' </summary>
Public Interface ILicenseFile
    ReadOnly Property RootNode As LicenseFileRootNode
    ''' <summary>
    ''' Loads the file; False when it is missing or not a licence file.
    ''' </summary>
    Function Load(path As String) As Boolean
End Interface

''' <summary>
''' The licence file as an XML document: &lt;LicenseFile&gt;&lt;RootNode&gt;...&lt;/RootNode&gt;&lt;/LicenseFile&gt;
''' </summary>
<XmlRoot("LicenseFile")>
Public Class LicenseFile
    Implements ILicenseFile

    Public Property RootNode As LicenseFileRootNode Implements ILicenseFile.RootNode

    Public Function Load(path As String) As Boolean Implements ILicenseFile.Load
        If Not File.Exists(path) Then Return False
        Try
            Using stream As New FileStream(path, FileMode.Open, FileAccess.Read)
                Dim read = DirectCast(New XmlSerializer(GetType(LicenseFile)).Deserialize(stream), LicenseFile)
                If read.RootNode Is Nothing Then Return False
                RootNode = read.RootNode
                Return True
            End Using
        Catch ex As InvalidOperationException
            Return False
        End Try
    End Function
End Class

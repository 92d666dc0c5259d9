Imports System.IO
Imports System.Xml.Serialization

''' <summary>
''' Settings of the Scriba plug-in: a plain XML file at DefaultPath.
''' </summary>
Public Class Configuracion
    Public Property GuardarParaDebug As Boolean
    ''' <summary>Folder where the document images are stored.</summary>
    Public Property ImagesPath As String
    ''' <summary>Full path of the image database (.mdb).</summary>
    Public Property MdbPath As String

    Public Shared ReadOnly Property DefaultPath As String =
        Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "Lorvivex", "DigiIdentidad", "Lorvivex.DigiIdentidad.Integracion.Scriba.xml")

    Public Shared Sub Guardar(conf As Configuracion)
        Directory.CreateDirectory(Path.GetDirectoryName(DefaultPath))
        Using stream As New FileStream(DefaultPath, FileMode.Create)
            Call New XmlSerializer(GetType(Configuracion)).Serialize(stream, conf)
        End Using
    End Sub

    Public Shared Function Cargar() As Configuracion
        Using stream As New FileStream(DefaultPath, FileMode.Open, FileAccess.Read)
            Return DirectCast(New XmlSerializer(GetType(Configuracion)).Deserialize(stream), Configuracion)
        End Using
    End Function
End Class

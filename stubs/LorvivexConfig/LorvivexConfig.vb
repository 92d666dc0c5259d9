' Stand-in for LorvivexConfig, the configuration library of the notary software (Enlace Lorvivex),
' which cannot be had. It reads the folders and files the project uses from Ajustes.SettingsPath, a
' plain XML file on this machine whose root holds one element per setting.
Imports System.IO
Imports System.Xml.Linq

Namespace ILorvivexConfig_3_0_1

    Public NotInheritable Class Ajustes
        Public Shared ReadOnly Property SettingsPath As String =
            Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "Lorvivex", "EnlaceLorvivex.xml")

        Public Shared Function Leer(nombre As String) As String
            If Not File.Exists(SettingsPath) Then Return String.Empty
            Dim elemento = XDocument.Load(SettingsPath).Root.Element(nombre)
            Return If(elemento Is Nothing, String.Empty, elemento.Value)
        End Function

        Public Shared Sub Escribir(nombre As String, valor As String)
            Dim documento = If(File.Exists(SettingsPath), XDocument.Load(SettingsPath), New XDocument(New XElement("EnlaceLorvivex")))
            documento.Root.SetElementValue(nombre, valor)
            Directory.CreateDirectory(Path.GetDirectoryName(SettingsPath))
            documento.Save(SettingsPath)
        End Sub
    End Class

    Public Class ClsFactory
        Public Function NewClsEnlaceLorvivex() As IEnlaceLorvivex
            Return New EnlaceLorvivex()
        End Function
    End Class

    Public Interface IEnlaceLorvivex
        ReadOnly Property Carpetas As ICarpetas
        ReadOnly Property Archivos As IArchivos
    End Interface

    Public Interface ICarpetas
        ReadOnly Property DocUni As IDocUni
        ReadOnly Property RaizServidor As String
    End Interface

    Public Interface IDocUni
        ReadOnly Property Identidad As String
    End Interface

    Public Interface IArchivos
        ReadOnly Property NotarioMdb As String
        ReadOnly Property Mdw As String
    End Interface

    Friend Class EnlaceLorvivex
        Implements IEnlaceLorvivex, ICarpetas, IDocUni, IArchivos

        Public ReadOnly Property Carpetas As ICarpetas Implements IEnlaceLorvivex.Carpetas
            Get
                Return Me
            End Get
        End Property

        Public ReadOnly Property Archivos As IArchivos Implements IEnlaceLorvivex.Archivos
            Get
                Return Me
            End Get
        End Property

        Public ReadOnly Property DocUni As IDocUni Implements ICarpetas.DocUni
            Get
                Return Me
            End Get
        End Property

        Public ReadOnly Property RaizServidor As String Implements ICarpetas.RaizServidor
            Get
                Return Ajustes.Leer("RaizServidor")
            End Get
        End Property

        Public ReadOnly Property Identidad As String Implements IDocUni.Identidad
            Get
                Return Ajustes.Leer("Identidad")
            End Get
        End Property

        Public ReadOnly Property NotarioMdb As String Implements IArchivos.NotarioMdb
            Get
                Return Ajustes.Leer("NotarioMdb")
            End Get
        End Property

        Public ReadOnly Property Mdw As String Implements IArchivos.Mdw
            Get
                Return Ajustes.Leer("Mdw")
            End Get
        End Property
    End Class
End Namespace

Namespace LorvivexConfig_3_0_3
    ''' <summary>
    ''' The identity-document folders of the notary software, from the same settings file; the
    ''' folder can be changed and is written back.
    ''' </summary>
    Public Class Identidad
        Public ReadOnly Property Carpetas As New CarpetasIdentidad
    End Class

    Public Class CarpetasIdentidad
        Public ReadOnly Property DocUni As New DocUniIdentidad
    End Class

    Public Class DocUniIdentidad
        Public Property Identidad As String
            Get
                Return ILorvivexConfig_3_0_1.Ajustes.Leer("Identidad")
            End Get
            Set(value As String)
                ILorvivexConfig_3_0_1.Ajustes.Escribir("Identidad", value)
            End Set
        End Property
    End Class
End Namespace

Imports System.Data.OleDb
Imports System.IO
Imports Lorvivex.DigiIdentidad.Core

''' <summary>
''' When the settings ask for it, copies the document's images and its XML into ImagesPath\Debug,
''' under a common time prefix.
''' </summary>
Public Class GuardarParaDebug
    ''' <summary>
    ''' Does nothing unless GuardarParaDebug is set. The prefix is precise to the second, so two
    ''' documents saved within the same second share it, and files with the same name overwrite each
    ''' other.
    ''' </summary>
    Public Sub Guardar(doc As obmezaDocumentoIdentidad, conf As Configuracion)
        If Not conf.GuardarParaDebug Then Return
        SimpleLog.Log("Iniciando 'GuardarParaDebug' ...")
        Dim carpeta = Path.Combine(conf.ImagesPath, "Debug")
        Directory.CreateDirectory(carpeta)
        Dim prefijo = Now.ToString("yyyy-MM-dd.HH-mm-ss") & "."
        ' Works on a clone so that pointing the image paths at the Debug copies leaves the
        ' caller's document unchanged. The XML written below then refers to the copied images.
        Dim copia = doc.Clone()
        If File.Exists(copia.RutaImagenAnverso) Then
            copia.RutaImagenAnverso = Copiar(copia.RutaImagenAnverso, Path.Combine(carpeta, prefijo & Path.GetFileName(copia.RutaImagenAnverso)))
        End If
        If File.Exists(copia.RutaImagenReverso) Then
            copia.RutaImagenReverso = Copiar(copia.RutaImagenReverso, Path.Combine(carpeta, prefijo & Path.GetFileName(copia.RutaImagenReverso)))
        End If
        ' The XML is named after the document number with the same prefix, so it sits next to its
        ' images in the folder listing.
        copia.SerializaraXML(Path.Combine(carpeta, prefijo & doc.NumeroDocumento & ".xml"))
    End Sub

    Private Shared Function Copiar(origen As String, destino As String) As String
        ' Overwrites any existing file and returns the destination, so the caller can store the
        ' new path in a single expression.
        File.Copy(origen, destino, True)
        Return destino
    End Function
End Class

''' <summary>
''' Inserts the document into the Documentos table of the image database (described in
''' Add2DB.sql) and returns its new id.
''' </summary>
Public Class Add2DB
    Public Function Agregar(doc As obmezaDocumentoIdentidad, conf As Configuracion) As Integer
        SimpleLog.Log("Iniciando 'Add2DB' en " & conf.MdbPath & " ...")
        ' Opens the .mdb at MdbPath through the Jet 4.0 OLE DB provider. The connection stays open
        ' for both commands below.
        Using conexion As New OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & conf.MdbPath)
            conexion.Open()
            Using comando As New OleDbCommand("INSERT INTO Documentos (NumeroDocumento, TipoDocumento, Nombre, Apellido1, Apellido2, FechaAlta) VALUES (?, ?, ?, ?, ?, ?)", conexion)
                ' OLE DB binds "?" markers by position, not by name, so the order of these Add
                ' calls must match the column list in the INSERT.
                comando.Parameters.AddWithValue("NumeroDocumento", doc.NumeroDocumento)
                comando.Parameters.AddWithValue("TipoDocumento", doc.TipoDeDocumento.ToString())
                ' Missing names are stored as empty strings rather than as DBNull.
                comando.Parameters.AddWithValue("Nombre", If(doc.NombrePropio, ""))
                comando.Parameters.AddWithValue("Apellido1", If(doc.NombreApellidoPrimero, ""))
                comando.Parameters.AddWithValue("Apellido2", If(doc.NombreApellidoSegundo, ""))
                comando.Parameters.Add("FechaAlta", OleDbType.Date).Value = Now
                comando.ExecuteNonQuery()
            End Using
            ' @@IDENTITY is read on the same open connection right after the INSERT, which gives
            ' the id that insert generated.
            Using identidad As New OleDbCommand("SELECT @@IDENTITY", conexion)
                Return CInt(identidad.ExecuteScalar())
            End Using
        End Using
    End Function
End Class

''' <summary>
''' Stores the front and back images in ImagesPath as &lt;id&gt;_anverso and &lt;id&gt;_reverso.
''' </summary>
Public Class GuardarImagenes
    Public Sub Guardar(id As Integer, doc As obmezaDocumentoIdentidad, conf As Configuracion)
        ' Each side is paired with its suffix. A side with no path is skipped, so a document with
        ' only a front image stores one file.
        For Each cara In {Tuple.Create("anverso", doc.RutaImagenAnverso), Tuple.Create("reverso", doc.RutaImagenReverso)}
            If String.IsNullOrEmpty(cara.Item2) Then Continue For
            ' For example, id 42 and a front image a.jpg give ImagesPath\42_anverso.jpg. The
            ' source extension is kept, and an existing file is overwritten.
            Dim destino = Path.Combine(conf.ImagesPath, id & "_" & cara.Item1 & Path.GetExtension(cara.Item2))
            SimpleLog.Log(cara.Item2 & " => " & destino)
            File.Copy(cara.Item2, destino, True)
        Next
    End Sub
End Class

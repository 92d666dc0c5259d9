Imports System.Drawing
Imports Lorvivex.DigiIdentidad.Core
Imports Lorvivex.DigiIdentidad.Integracion.EscanIdentidad
Imports IntercaladorSV600Boton

Public Class PluginTests
    Implements IDisposable

    ''' <summary>
    ''' xUnit makes a new instance for each test, so each test gets its own root and raw-image
    ''' folders.
    ''' </summary>
    Private ReadOnly _root As String = NewTempFolder()
    Private ReadOnly _raw As String = NewTempFolder()

    ''' <summary>
    ''' Each test starts with the debug-copy setting off; a test turns it on only when it needs it.
    ''' </summary>
    Public Sub New()
        DigiIdentidadSettings(False)
    End Sub

    ''' <summary>
    ''' Deletes every settings file the tests write, so no configuration carries over to the next
    ''' test.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        File.Delete(Ajustes.SettingsPath)
        File.Delete(ILorvivexConfig_3_0_1.Ajustes.SettingsPath)
        File.Delete(Lorvivex.DigiIdentidad.Integracion.Scriba.Configuracion.DefaultPath)
    End Sub

    Private Sub DigiIdentidadSettings(debug As Boolean)
        ' Writes name and value pairs into the settings file. The document root, CSV and data
        ' folders all point at the root, and unprocessed images point at the raw folder.
        WriteSettings(Ajustes.SettingsPath, "DigiIdentidad", "RaizIdentidad", _root, "RutaCarpetasImagenesSinProcesar", _raw, "GuardarParaDebug", debug.ToString(),
                      "RutaCarpetasExportadosCSV", _root, "RutaCarpetasDatos", _root)
    End Sub

    ''' <summary>A scanned document whose front and back images exist.</summary>
    Private Shared Function Documento(Optional tipo As obmezaTipoDocumento = obmezaTipoDocumento.DNI2015) As obmezaDocumentoIdentidad
        ' Each document gets its own temp folder holding two blank 40×30 PNG files, one for the
        ' front and one for the back.
        Dim scans = NewTempFolder()
        Dim doc As New obmezaDocumentoIdentidad With {
            .NumeroDocumento = "12345678Z", .TipoDeDocumento = tipo, .NombrePropio = "ANA", .NombreApellidoPrimero = "GARCIA",
            .NombreApellidoSegundo = "LOPEZ", .Sexo = obmezaSexo.Mujer, .FechaNacimiento = "2000-03-01", .Domicilio = "C/ MAYOR 1"}
        For Each cara In {"anverso", "reverso"}
            Dim path = IO.Path.Combine(scans, cara & ".png")
            Using bmp As New Bitmap(40, 30)
                bmp.Save(path, Imaging.ImageFormat.Png)
            End Using
            If cara = "anverso" Then doc.RutaImagenAnverso = path Else doc.RutaImagenReverso = path
        Next
        Return doc
    End Function

    ''' <summary>Creates the plug-in as DigiIdentidad does, by its assembly and class name.</summary>
    Private Shared Function CreatePlugin(assembly As String) As IObmezaDocumentoIdentidadExternalProcessing
        Try
            ' CreateInstance is given the assembly name and a type name made of that assembly name
            ' plus ".ObmezaDocumentoIdentidadExternalProcessing". It returns a handle that Unwrap
            ' turns into the plug-in object.
            Return DirectCast(Activator.CreateInstance(assembly, assembly & ".ObmezaDocumentoIdentidadExternalProcessing").Unwrap(), IObmezaDocumentoIdentidadExternalProcessing)
        Catch ex As Reflection.TargetInvocationException
            ' Constructor failures arrive wrapped in TargetInvocationException. Rethrowing the
            ' inner exception lets the tests assert on ConfigurationErrorsException directly.
            Throw ex.InnerException
        End Try
    End Function

    <Fact>
    Public Sub EscanIdentidadStoresTheDocumentAndCleansUp()
        Dim doc = Documento()
        Dim plugin = CreatePlugin("Lorvivex.DigiIdentidad.Integracion.EscanIdentidad")
        Dim msg As String = Nothing
        ' The plug-in's message is shown if the store fails.
        Assert.True(plugin.GuardarDocumento(doc, msg), msg)
        plugin.Limpiar()

        ' The storage folder is the last two characters of the number ("8Z"), then "1", then the
        ' full number.
        Dim folder = Path.Combine(_root, "8Z", "1", "12345678Z")
        ' The front is stored as number + "1.jpg" and the back as number + "2.jpg".
        Assert.True(File.Exists(Path.Combine(folder, "12345678Z1.jpg")))
        Assert.True(File.Exists(Path.Combine(folder, "12345678Z2.jpg")))
        Assert.Contains("12345678Z1.jpg", File.ReadAllText(Path.Combine(folder, "12345678Z.xml")))
        Dim ini As New ClsIni(Path.Combine(folder, "12345678Z.ini"))
        ' The first four key and value pairs of the "Datos DI" section, in order. A DNI2015
        ' document gets type code 8 and the electronic DNI label.
        Assert.Equal({"DNI", "12345678Z", "DniTipoCodigo", "8", "DniTipo", "9-DNI Electrónico", "NOMBREPROPIO", "ANA"}, ini.ReadSection_Base("Datos DI").Take(8))
        ' Mujer is stored as "M", and the birth date "2000-03-01" is rewritten day first as
        ' "01-03-2000".
        Assert.Equal("M", ini.ReadEntry_Base("Datos DI", "sexo"))
        Assert.Equal("01-03-2000", ini.ReadEntry_Base("Datos DI", "FechaNacimiento"))
        ' Only one given name is set, so no second given-name entry is written.
        Assert.False(ini.ExisteEntrada_Base("Datos DI", "NOMBREPROPIO2"))
        ' After storing and Limpiar, the source scans are gone.
        Assert.False(File.Exists(doc.RutaImagenAnverso))
        Assert.False(File.Exists(doc.RutaImagenReverso))
        ' A document of the newer types is kept for reference even without the debug setting.
        Assert.Equal(2, Directory.GetFiles(Path.Combine(_raw, "DebugV3"), "*.png").Length)
    End Sub

    <Fact>
    Public Sub EarlierCopiesAreRenamedAndMissingFrontFails()
        Dim plugin = CreatePlugin("Lorvivex.DigiIdentidad.Integracion.EscanIdentidad")
        Assert.True(plugin.GuardarDocumento(Documento(obmezaTipoDocumento.PasaporteBiometrico), Nothing))
        ' Waits more than a second between the two saves, so the renamed earlier copies get names
        ' distinct from each other.
        Threading.Thread.Sleep(1100)
        Dim segundo = Documento(obmezaTipoDocumento.PasaporteBiometrico)
        Assert.True(plugin.GuardarDocumento(segundo, Nothing))
        Dim folder = Path.Combine(_root, "8Z", "1", "12345678Z")
        ' The second save renames the first save's front image and ini to names containing ".z.",
        ' leaving exactly one of each.
        Assert.Single(Directory.GetFiles(folder, "12345678Z1.z.*.jpg"))
        Assert.Single(Directory.GetFiles(folder, "12345678Z.z.*.ini"))
        ' The ini now describes the passport type.
        Assert.Equal("4-Pasaporte", New ClsIni(Path.Combine(folder, "12345678Z.ini")).ReadEntry_Base("Datos DI", "DniTipo"))

        Dim sinAnverso = Documento()
        sinAnverso.RutaImagenAnverso = Nothing
        Dim msg As String = Nothing
        ' A document with no front image is refused, and the reason comes back in msg.
        Assert.False(plugin.GuardarDocumento(sinAnverso, msg))
        Assert.False(String.IsNullOrEmpty(msg))
    End Sub

    <Fact>
    Public Sub DebugCopiesFollowTheSettingAndTheDocumentType()
        Dim helper As New Lorvivex.DigiIdentidad.Integracion.DigiIdentidadHelper()
        ' DNI1976 is an older type, so with the debug setting off nothing is copied to DebugV3.
        Call New GuardarParaDebug().GuardarParaDebug(Documento(obmezaTipoDocumento.DNI1976), helper)
        Assert.False(Directory.Exists(Path.Combine(_raw, "DebugV3")))
        DigiIdentidadSettings(True)
        Call New GuardarParaDebug().GuardarParaDebug(Documento(obmezaTipoDocumento.DNI1976), helper)
        ' With the setting on, the copies go to "Debug": both images and one xml whose name ends
        ' with the document number.
        Assert.Equal(2, Directory.GetFiles(Path.Combine(_raw, "Debug"), "*.png").Length)
        Assert.Single(Directory.GetFiles(Path.Combine(_raw, "Debug"), "*.12345678Z.xml"))
    End Sub

    <Fact>
    Public Sub EnlaceLorvivexChecksItsConfigurationAndNeedsTheDatabase()
        Dim config = ILorvivexConfig_3_0_1.Ajustes.SettingsPath
        Const plugin = "Lorvivex.DigiIdentidad.Integracion.EnlaceLorvivex"
        ' The plug-in checks its configuration in its constructor, in this order: an empty
        ' Identidad folder, then a folder that does not exist, then a database file that is
        ' missing.
        WriteSettings(config, "EnlaceLorvivex", "Identidad", "")
        Assert.Contains("no está configurado", Assert.Throws(Of System.Configuration.ConfigurationErrorsException)(Function() CreatePlugin(plugin)).Message)
        WriteSettings(config, "EnlaceLorvivex", "Identidad", Path.Combine(_root, "no"))
        Assert.Contains("no existe", Assert.Throws(Of System.Configuration.ConfigurationErrorsException)(Function() CreatePlugin(plugin)).Message)
        Dim mdb = Path.Combine(_root, "notario.mdb")
        WriteSettings(config, "EnlaceLorvivex", "Identidad", _root, "NotarioMdb", mdb)
        Assert.Contains("base de datos", Assert.Throws(Of System.Configuration.ConfigurationErrorsException)(Function() CreatePlugin(plugin)).Message)

        ' An empty file passes the existence check, so construction succeeds and the failure moves
        ' to the database step at store time, reported through msg.
        File.WriteAllText(mdb, "")
        Dim msg As String = Nothing
        ' Mono has no OleDb: the database step fails and the document is not stored.
        Assert.False(CreatePlugin(plugin).GuardarDocumento(Documento(), msg))
        Assert.Equal("OleDb is not implemented.", msg)
    End Sub

    <Fact>
    Public Sub EmpeniosFindsItsDatabaseAndCopiesForDebug()
        Const plugin = "Lorvivex.DigiIdentidad.Integracion.Empenios"
        ' With no database at the root, the message ends with the full path it expected: the root
        ' plus "Empenos2016_Datos.accdb".
        Dim ex = Assert.Throws(Of System.Configuration.ConfigurationErrorsException)(Function() CreatePlugin(plugin))
        Assert.EndsWith(Path.Combine(_root, "Empenos2016_Datos.accdb"), ex.Message)
        File.WriteAllText(Path.Combine(_root, "Empenos2016_Datos.accdb"), "")
        Assert.NotNull(CreatePlugin(plugin))
        ' MySettings.Default is shared across tests, so the Finally block restores both changed
        ' settings.
        Dim settings = Lorvivex.DigiIdentidad.Integracion.Empenios.My.MySettings.Default
        settings.NombreMDB = "otra.accdb"
        Try
            ' The existence check follows NombreMDB, so the missing name appears at the end of the
            ' message.
            Assert.EndsWith("otra.accdb", Assert.Throws(Of System.Configuration.ConfigurationErrorsException)(Function() CreatePlugin(plugin)).Message)
            ' The debug copy, the step before the database, follows its own setting.
            Dim debug As New Lorvivex.DigiIdentidad.Integracion.Empenios.GuardarParaDebug()
            debug.SavePOCO(Documento())
            ' With its own setting off, SavePOCO creates no Debug folder.
            Assert.False(Directory.Exists(Path.Combine(_raw, "Debug")))
            settings.GuardarParaDebug = True
            debug.SavePOCO(Documento())
            ' With the setting on, three files land in the raw folder's Debug subfolder.
            Assert.Equal(3, Directory.GetFiles(Path.Combine(_raw, "Debug")).Length)
            ' The store step; a document saved again from its stored images keeps them and an earlier copy.
            Dim guardar As New Lorvivex.DigiIdentidad.Integracion.Empenios.GuardarEstandarEnlaceLorvivex(_root)
            Dim doc = Documento()
            ' The folder the store step itself computes for this number, so the pre-placed image
            ' is where it would look.
            Dim folder = guardar.GetPathDocumentoIdentidad(doc.NumeroDocumento)
            Directory.CreateDirectory(folder)
            File.Copy(doc.RutaImagenAnverso, Path.Combine(folder, "12345678Z1.jpg"))
            doc.RutaImagenAnverso = Path.Combine(folder, "12345678Z1.jpg")
            ' Only the front is given, already pointing into the stored folder; there is no back
            ' image.
            doc.RutaImagenReverso = Nothing
            guardar.GuardarImagenesEstandar(doc)
            Assert.True(File.Exists(doc.RutaImagenAnverso))
            Assert.Single(Directory.GetFiles(folder, "12345678Z1.z.*.jpg"))
        Finally
            settings.NombreMDB = ""
            settings.GuardarParaDebug = False
        End Try
    End Sub

    <Fact>
    Public Sub ScribaWritesItsTemplateAndChecksItsConfiguration()
        Const plugin = "Lorvivex.DigiIdentidad.Integracion.Scriba"
        Dim conf = Lorvivex.DigiIdentidad.Integracion.Scriba.Configuracion.DefaultPath
        ' Deleting the configuration makes the first creation write a template file and fail on
        ' it. The second creation then finds the template unfilled.
        File.Delete(conf)
        Assert.Contains("plantilla", Assert.Throws(Of System.Configuration.ConfigurationErrorsException)(Function() CreatePlugin(plugin)).Message)
        Assert.True(File.Exists(conf))
        Assert.Contains("no está configurado", Assert.Throws(Of System.Configuration.ConfigurationErrorsException)(Function() CreatePlugin(plugin)).Message)

        Dim settings As New Lorvivex.DigiIdentidad.Integracion.Scriba.Configuracion With {
            .GuardarParaDebug = True, .ImagesPath = Path.Combine(_root, "no"), .MdbPath = Path.Combine(_root, "imagenes.mdb")}
        Lorvivex.DigiIdentidad.Integracion.Scriba.Configuracion.Guardar(settings)
        ' The images folder is checked before the database path.
        Assert.Contains("imágenes no es correcto", Assert.Throws(Of System.Configuration.ConfigurationErrorsException)(Function() CreatePlugin(plugin)).Message)
        settings.ImagesPath = _root
        Lorvivex.DigiIdentidad.Integracion.Scriba.Configuracion.Guardar(settings)
        Assert.Contains("base de datos de imágenes no es correcta", Assert.Throws(Of System.Configuration.ConfigurationErrorsException)(Function() CreatePlugin(plugin)).Message)
        ' Once the database file exists, both checks pass and the plug-in is created.
        File.WriteAllText(settings.MdbPath, "")
        Assert.NotNull(CreatePlugin(plugin))

        ' The debug copy, the step before the database.
        Call New Lorvivex.DigiIdentidad.Integracion.Scriba.GuardarParaDebug().Guardar(Documento(), Lorvivex.DigiIdentidad.Integracion.Scriba.Configuracion.Cargar())
        ' Scriba's debug copies go under its configured images path, here the root, not under the
        ' raw folder used by the other plug-ins.
        Assert.Equal(3, Directory.GetFiles(Path.Combine(_root, "Debug")).Length)
    End Sub
End Class

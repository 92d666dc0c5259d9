Imports FOXid.Common.Entities
Imports Lorvivex.DigiIdentidad.Core
Imports DigiIdentidad.Integracion.SVED.Core

''' <summary>
''' The parts of SVED that need no WPF (WPF does not run under Mono).
''' </summary>
Public Class SvedTests
    Implements IDisposable

    ''' <summary>
    ''' xUnit disposes each test class instance after its test, so deleting the settings file here
    ''' keeps a value written by basConf.Escribir from reaching the next test.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        File.Delete(basConf.SettingsPath)
    End Sub

    <Fact>
    Public Sub CommandLineTellsPathsFromNumbers()
        Dim helper As New DigiIdentidad.Integracion.SVED.CommandsLineHelper()
        ' Drive-letter and UNC image paths count as valid lines, while the program's own
        ' executable path, a bare document number and a plain word do not.
        Assert.True(helper.ValidateLine("C:\scans\12345678Z1.jpg"))
        Assert.True(helper.ValidateLine("\\servidor\scans\x.jpg"))
        Assert.False(helper.ValidateLine("C:\bin\DigiIdentidad.Integracion.SVED.exe"))
        Assert.False(helper.ValidateLine("12345678Z"))
        Assert.False(helper.ValidateLine("abrirwebestadistica"))
    End Sub

    <Fact>
    Public Sub ImagesOfAFolderAreListed()
        Dim folder = NewTempFolder()
        ' The folder holds one image and one non-image file: only the .jpg should come back, and
        ' the helper should remember the folder it read.
        File.WriteAllText(Path.Combine(folder, "a1.jpg"), "")
        File.WriteAllText(Path.Combine(folder, "a.xml"), "")
        Dim helper As New DigiIdentidad.Integracion.SVED.ImageHelper()
        Assert.Equal({"a1.jpg"}, helper.GetPicturePaths(folder).Select(Function(f) f.Name))
        Assert.Equal(folder, helper.SourceDirectoryLoaded)
    End Sub

    <Fact>
    Public Sub DocumentTypesAndFieldsAreMapped()
        Dim tipos As New ParseTipoDocumentosIdentidad()
        ' DNI2015 in the first slot gives DNI; when the first slot is Desconocido the second
        ' decides, here PASAPORTE; TarjetaCredito in the first slot gives OTRO even when the
        ' second is DNI.
        Assert.Equal(TipoDocumento.DNI, tipos.MappearTipoDocumento(obmezaTipoDocumento.DNI2015, obmezaTipoDocumento.Desconocido))
        Assert.Equal(TipoDocumento.PASAPORTE, tipos.MappearTipoDocumento(obmezaTipoDocumento.Desconocido, obmezaTipoDocumento.PasaporteBiometrico))
        Assert.Equal(TipoDocumento.OTRO, tipos.MappearTipoDocumento(obmezaTipoDocumento.TarjetaCredito, obmezaTipoDocumento.DNI))

        Dim campos As New ParseCamposSVED With {
            .DocID = New obmezaDocumentoIdentidad With {.NumeroDocumento = "12345678Z", .NombrePropio = "ANA", .Sexo = obmezaSexo.Mujer},
            .OpDetalle = New OperacionDetalle()}
        ' The document number is expected both as NumeroDocumento and as the personal Id, and
        ' obmezaSexo.Mujer as the letter F.
        campos.MappearCampos()
        Assert.Equal({"12345678Z", "12345678Z", "ANA", "F"},
                     {campos.OpDetalle.NumeroDocumento, campos.OpDetalle.DatosPersonales.Id, campos.OpDetalle.DatosPersonales.Nombre, campos.OpDetalle.DatosPersonales.Sexo})
    End Sub

    <Fact>
    Public Sub ReportPathFollowsTheSettings()
        Dim folder = NewTempFolder()
        Dim image = Path.Combine(folder, "12345678Z1.jpg")
        ' Without a CarpetaInformes setting the report goes beside the image with the same base
        ' name: folder/12345678Z1.jpg gives folder/12345678Z1.pdf.
        Assert.Equal(Path.Combine(folder, "12345678Z1.pdf"), basConf.GetRutaPDFInforme(image))
        ' The folder named here is never created, and with it set the report path comes back
        ' empty.
        basConf.Escribir("CarpetaInformes", Path.Combine(folder, "no"))
        Assert.Equal("", basConf.GetRutaPDFInforme(image))
        Assert.False(basConf.AbrirPDFSVED)
        ' No SVED licence can be had here: the control shows only its configuration.
        Assert.False(New ValidarLicenciaSVED().ValidarLicenicaSVED())
    End Sub
End Class

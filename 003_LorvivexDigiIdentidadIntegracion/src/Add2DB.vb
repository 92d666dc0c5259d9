Option Compare Text

Imports ILorvivexConfig_3_0_1
Imports Lorvivex.DigiIdentidad.Core
Imports Lorvivex.DigiIdentidad.Integracion.EnlaceLorvivex.POCOs

''' <summary>
''' Writes the document's holder into the notary database (notario.mdb) as a client: the client
''' with the same DNI is updated, or a new one is added. Country, province, municipality and
''' locality names are resolved to their codes through the helpers.
''' </summary>
Public Class Add2DB
    ''' <summary>
    ''' The link configuration handed to every DbServices this class opens; it is the only state the
    ''' object keeps between calls.
    ''' </summary>
    Private ReadOnly _confEN As IEnlaceLorvivex

    Public Sub New(confEN As IEnlaceLorvivex)
        _confEN = confEN
    End Sub

    ''' <summary>
    ''' Looks the client up by document number, creates a Cliente holding only the DNI when none is
    ''' found, fills it and writes it through UpdateClienteinDB on both paths; the Finally closes
    ''' the connection even when filling or writing throws, and in that case the closing log line is
    ''' skipped.
    ''' </summary>
    Public Sub mdb(doc As obmezaDocumentoIdentidad)
        SimpleLog.Log("Iniciando 'Add2DB.mdb' ...")
        Dim db As New DbServices(_confEN)
        Try
            Dim cli = db.GetClientePorDNI(doc.NumeroDocumento)
            If cli Is Nothing Then cli = New Cliente With {.DNI = doc.NumeroDocumento}
            ' RellenarCliente runs its code lookups on this same db, so it must run before the
            ' Finally closes it.
            RellenarCliente(cli, doc, db)
            db.UpdateClienteinDB(cli)
        Finally
            db.close()
        End Try
        SimpleLog.Log("'Add2DB.mdb' terminó correctamente")
    End Sub

    Private Sub RellenarCliente(cli As Cliente, doc As obmezaDocumentoIdentidad, db As DbServices)
        cli.NombrePropio = doc.NombrePropio
        cli.ApellidoPrimero = doc.NombreApellidoPrimero
        cli.ApellidoSegundo = doc.NombreApellidoSegundo
        ' Gives "FIRST SECOND, NAME"; Trim drops the space left by an empty second surname, so
        ' "GARCIA", "" and "ANA" give "GARCIA, ANA".
        cli.Nombre = Trim(doc.NombreApellidoPrimero & " " & doc.NombreApellidoSegundo) & ", " & doc.NombrePropio
        Dim fecha As Date
        ' A birth date that does not parse leaves the client's stored date untouched instead of
        ' clearing it.
        If Date.TryParse(doc.FechaNacimiento, fecha) Then cli.FechaNacimiento = fecha
        cli.LugarNacimiento = doc.LugarNacimiento
        cli.ProvinciaNacimiento = doc.ProvinciaNacimiento
        Select Case doc.Sexo
            Case obmezaSexo.Hombre : cli.Sexo = "V"
            Case obmezaSexo.Mujer : cli.Sexo = "M"
        End Select
        ' Los padres vienen como "PADRE / MADRE".
        If Not String.IsNullOrEmpty(doc.NombrePadres) Then
            Dim padres = doc.NombrePadres.Split("/"c)
            cli.NombrePadre = padres(0).Trim()
            ' Without a slash the whole text becomes the father's name and the mother's name keeps
            ' its earlier value.
            If padres.Length > 1 Then cli.NombreMadre = padres(1).Trim()
        End If

        Dim paises As New Helpers.PaisesHelper(db)
        ' The ISO alpha-3 lookup is tried first and the name lookup runs only when it returns
        ' Nothing.
        Dim pais = If(paises.FindPaisFromIsoAlfa3(doc.Nacion), paises.FindPaisFromName(doc.Nacion))
        If pais IsNot Nothing Then cli.CodigoPais = pais.Codigo
        Dim paisNacimiento = If(paises.FindPaisFromIsoAlfa3(doc.CodigoPais), paises.FindPaisFromName(doc.CodigoPais))
        If paisNacimiento IsNot Nothing Then cli.CodigoPaisNacimiento = paisNacimiento.Codigo

        cli.Calle = doc.Domicilio
        Dim provincia = New Helpers.ProvinciasHelper(db).FindProvinciaFromName(doc.Provincia)
        ' Without a province match the method stops here, so province, municipality and locality
        ' keep their earlier values while the street is already updated.
        If provincia Is Nothing Then Return
        cli.Cod_Prov = provincia.CodigoProvincia
        cli.Prov = provincia.NombreProvincia
        Dim municipio = New Helpers.MunicipiosHelper(db, provincia).FindMunicipioFromName(provincia.CodigoProvincia, doc.Localidad)
        If municipio IsNot Nothing Then
            cli.Cod_Muni = municipio.CodigoMunicipio
            cli.Municipio = municipio.Denominacion
        End If
        ' Municipality and locality are both searched with doc.Localidad in the matched province,
        ' each set on its own, so one can match while the other does not.
        Dim localidad = New Helpers.LocalidadesHelper(db, provincia).FindLocalidad(provincia.CodigoProvincia, doc.Localidad)
        If localidad IsNot Nothing Then
            cli.Cod_Barrio = localidad.CodigoLocalidad
            cli.Barrio = localidad.NombreLocalidad
        End If
    End Sub
End Class

' Opens a Jet database connection when the object is built. It tries several user and
' workgroup-file combinations in turn, keeps the first connection that passes a read-and-write
' test, and throws ConfigurationErrorsException when none passes. Every later query and update
' uses that one shared connection field, so the instance works only between construction and
' close(). Reference tables of countries, provinces, municipalities, localities and their
' alternative names are read into POCO lists or single objects. Client and municipality rows are
' mapped by reflection from property lists built once per instance. Client writes go through a
' data adapter whose INSERT and UPDATE commands are generated from a select by DNI.
Option Compare Text
Option Strict On

Imports System.Configuration
Imports System.Data.Common
Imports System.Data.OleDb
Imports System.IO
Imports System.Reflection
Imports System.Text
Imports Lorvivex.DigiIdentidad.Integracion.EnlaceLorvivex.POCOs
Imports ILorvivexConfig_3_0_1

Public Class DbServices
    ''' <summary>
    ''' Set by OpenConnection and read by every query and update in the class; close() sets it back
    ''' to Nothing.
    ''' </summary>
    Private _dbNotarioConnection As OleDbConnection

    ''' <summary>
    ''' In VB, field initializers such as the property lists run before this body, so the client
    ''' mapping is ready when the write test inside OpenConnection first uses it.
    ''' </summary>
    Public Sub New(ConfEN As IEnlaceLorvivex)
        OpenConnection(ConfEN)
    End Sub

    ''' <summary>
    ''' One login attempt: a user name, a password (empty means no Password key is sent) and a
    ''' workgroup information file path (empty means no system database key is set).
    ''' </summary>
    Private Class _InfoCon
        Public Property UserName As String
        Public Property Password As String
        Public Property MdwLocation As String
    End Class
    Private Sub OpenConnection(ConfEN As IEnlaceLorvivex)
        ' One builder is reused for every attempt, so each key is either set again or removed on
        ' each pass and nothing from one candidate carries into the next connection string.
        Dim ocsb As New OleDbConnectionStringBuilder
        ocsb.Provider = "Microsoft.Jet.OLEDB.4.0"
        ocsb.DataSource = ConfEN.Archivos.NotarioMdb

        ' Candidates are tried in list order: the Admin account with no password first, then the
        ' two named accounts, all against the configured workgroup file.
        Dim lstLogins As New List(Of _InfoCon) From {
                                            New _InfoCon() With {
                                                .UserName = "Admin",
                                                .Password = "",
                                                .MdwLocation = ConfEN.Archivos.Mdw
                                            },
                                            New _InfoCon() With {
                                                .UserName = "AdminLorvivex",
                                                .Password = "<PASSWORD>",
                                                .MdwLocation = ConfEN.Archivos.Mdw
                                            },
                                            New _InfoCon() With {
                                                .UserName = "DelegadoLorvivex",
                                                .Password = "<PASSWORD>",
                                                .MdwLocation = ConfEN.Archivos.Mdw
                                            }
                                        }

        ' A workgroup file under the server root's Seguridad folder adds the two named accounts
        ' again, tried after the first three, but only if that file exists.
        Dim archivoMdw = Path.Combine(ConfEN.Carpetas.RaizServidor, "Seguridad\Lorvivex.mdw")
        ' Option Compare Text makes this string comparison ignore letter case, so a path that
        ' differs from the configured one only in case is not added a second time.
        If File.Exists(archivoMdw) AndAlso archivoMdw <> ConfEN.Archivos.Mdw Then
            lstLogins.Add(New _InfoCon() With {
                                                .UserName = "AdminLorvivex",
                                                .Password = "<PASSWORD>",
                                                .MdwLocation = archivoMdw
                                            })
            lstLogins.Add(New _InfoCon() With {
                                                .UserName = "DelegadoLorvivex",
                                                .Password = "<PASSWORD>",
                                                .MdwLocation = archivoMdw
                                            })
        End If

        For Each inf As _InfoCon In lstLogins
            Try
                SimpleLog.Log("Probando usuario " + inf.UserName + " y grupo " + inf.MdwLocation)
                ocsb.Add("User ID", inf.UserName)

                ' Removing the key, rather than keeping the previous candidate's value, makes an
                ' empty password mean that no password is sent at all.
                If String.IsNullOrEmpty(inf.Password) Then
                    ocsb.Remove("Password")
                Else
                    ocsb.Add("Password", inf.Password)
                End If

                If String.IsNullOrEmpty(inf.MdwLocation) Then
                    ocsb.Remove("Jet OLEDB:System Database")
                Else
                    ocsb.Add("Jet OLEDB:System Database", inf.MdwLocation)
                End If

                ' The field is assigned before the test runs because DoReadWriteTest reads and
                ' updates the client through the field, not through its connection parameter.
                _dbNotarioConnection = New OleDbConnection(ocsb.ConnectionString)
                _dbNotarioConnection.Open()

                Dim strError As String = String.Empty
                ' A connection that opens but fails the test is closed and the loop moves on. An
                ' account that can read but cannot write is skipped this way.
                If Not DoReadWriteTest(_dbNotarioConnection, strError) Then
                    SimpleLog.Log("DoReadTest falló: " + strError)
                    close()
                Else
                    ' On success the open connection stays in the field and the throw at the end
                    ' is never reached.
                    Exit Sub
                End If
            Catch oEx As Exception
                SimpleLog.Log(Environment.NewLine)
                SimpleLog.Log("Fallo al iniciar sesión con " + inf.UserName)
                ' The log uses a copy of the builder with the Password key removed, so no password
                ' reaches the log and the working builder is left unchanged.
                Dim ocsbLog As New OleDbConnectionStringBuilder(ocsb.ConnectionString)
                ocsbLog.Remove("Password")
                SimpleLog.Log(ocsbLog.ConnectionString)
                ' The exception goes to the application log and is flushed at once, so the entry
                ' is written even if the constructor ends by throwing.
                My.Application.Log.WriteException(oEx)
                My.Application.Log.DefaultFileLogWriter.Flush()
                close()
            End Try
        Next

        ' Reached only after every candidate has either failed to open or failed the
        ' read-and-write test.
        Throw New ConfigurationErrorsException("No se ha podido conectar a la base de datos")
    End Sub

    ''' <summary>
    ''' Acts only on an open connection and then clears the field. Called between login attempts as
    ''' well as by callers when they are done.
    ''' </summary>
    Public Sub close()
        If _dbNotarioConnection IsNot Nothing AndAlso _dbNotarioConnection.State = ConnectionState.Open Then
            _dbNotarioConnection.Close()
            _dbNotarioConnection = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Built once per instance from the Cliente and Municipio types. Their order follows
    ''' GetProperties and sets the column order in the generated select lists.
    ''' </summary>
    Private _clientesInfo As List(Of PocoPropertyInfo) = GetFieldsInfo(GetType(Cliente))
    Private _municipiosFieldInfo As List(Of PocoPropertyInfo) = GetFieldsInfo(GetType(Municipio))

    ''' <summary>
    ''' A property without FieldInfoAttribute gets a default attribute built from its own name, so
    ''' it maps to a column of the same name. A property whose attribute has IsNotField set is left
    ''' out of every query and copy. Inherited attributes count, and only the first one found is
    ''' used.
    ''' </summary>
    Private Function GetFieldsInfo(pocoType As Type) As List(Of PocoPropertyInfo)
        Dim lstret As New List(Of PocoPropertyInfo)

        For Each p As PropertyInfo In pocoType.GetProperties()
            Dim oAttribs = p.GetCustomAttributes(GetType(FieldInfoAttribute), True)
            Dim infoAttrib As FieldInfoAttribute = Nothing
            If oAttribs.Length = 0 Then
                infoAttrib = New FieldInfoAttribute(p.Name, False)
            Else
                infoAttrib = DirectCast(oAttribs(0), FieldInfoAttribute)
            End If
            If Not infoAttrib.IsNotField Then
                Dim pi = New PocoPropertyInfo With {.Propiedad = p, .Attributos = infoAttrib}
                lstret.Add(pi)
            End If
        Next

        Return lstret
    End Function

    ''' <summary>
    ''' Reads one row from each of eight reference tables, then reads and rewrites the client with
    ''' DNI '-'. Any failure returns False with strMensajeError set; success clears the message. The
    ''' read loop uses the given connection, while the client read and update use the field, so both
    ''' must be the same connection.
    ''' </summary>
    Public Function DoReadWriteTest(dbNotarioConnection As OleDbConnection, ByRef strMensajeError As String) As Boolean
        For Each strTabla As String In New List(Of String) From {"Paises", "PROVIN", "Munici", "Localidad", "Paises_Sinonimos", "PROVIN_Sinonimos", "Munici_Sinonimos", "Localidad_Sinonimos"}
            ' TOP 1 keeps each probe to at most one row. An empty table still passes, because
            ' HasRows guards the Read.
            Dim strSelect As String = "Select TOP 1 * From [" + strTabla + "]"
            Dim cmdtest As New OleDbCommand(strSelect, dbNotarioConnection)
            Try
                Using drTabla As OleDbDataReader = cmdtest.ExecuteReader(CommandBehavior.SingleRow)
                    If drTabla.HasRows Then
                        drTabla.Read()
                    End If
                End Using
            Catch ex As Exception
                strMensajeError = "Error leyendo datos de " + strTabla + ": " + ex.Message
                SimpleLog.Log(ex.Message)
                SimpleLog.Log(ex.ToString())
                Return False
            End Try
        Next

        '##########################################################################################
        ' Hacer una prueba de escritura
        ' El registro de cliente que se usa para esta prueba es el "no asignado"
        ' Si la aplicación NO puede escribir y actualizar este registro, deberían cambiarse los permisos 
        ' de acceso de la aplicación. Probablemente se está conectando la aplicación con permisos de Administrador
        ' en lugar de con permisos menos privilegiados.
        '##########################################################################################
        Dim blnPruebaEscritura As Boolean = True
        Dim clienteNA As Cliente = Nothing
        Try
            '
            ' Leer el cliente No Asignado
            '
            clienteNA = GetClientePorDNI("-")
            ' A missing '-' client is turned into an exception, so it fails the test through the
            ' same path as a read error.
            If clienteNA Is Nothing Then Throw New Exception("No existe el cliente '-'")
        Catch ex As Exception
            strMensajeError = "Error leyendo el cliente No Asignado '-'"
            SimpleLog.Log(ex.Message)
            SimpleLog.Log(ex.ToString())
            Return False
        End Try
        '
        ' Intentar escribir el objeto CLiente No asignado
        ' Hay que fijar siempre una propiedad, porque si no se fijan todos los campos
        ' a su valor actual en la base de datos ==> no se actualiza el registro
        '  y por tanto no se comprueba si se tienen permisos de escritura
        '
        Try
            clienteNA.NiuProfesion = 0
            UpdateClienteinDB(clienteNA)
        Catch ex As Exception
            strMensajeError = "Error escribiendo el registro del cliente no asignado"
            SimpleLog.Log(ex.Message)
            SimpleLog.Log(ex.ToString())
            Return False
        End Try
        '##########################################################################################
        strMensajeError = ""
        Return True
    End Function


    ''' <summary>
    ''' A column holding DBNull is skipped and the property keeps the value of a new Cliente. Each
    ''' CampoOrigen is among the selected columns because GetClientesSelectColumns walks the same
    ''' list; otherwise GetOrdinal would throw.
    ''' </summary>
    Private Function GetClienteFromReader(reader As OleDbDataReader) As Cliente
        Dim cliRet As New Cliente
        For Each pi In _clientesInfo
            If Not reader.IsDBNull(reader.GetOrdinal(pi.Attributos.CampoOrigen)) Then
                pi.Propiedad.SetValue(cliRet, reader.GetValue(reader.GetOrdinal(pi.Attributos.CampoOrigen)), Nothing)
            End If
        Next
        Return cliRet
    End Function

    ''' <summary>
    ''' Works as an upsert by DNI. A matching row is overwritten from the object; otherwise a new
    ''' row is added. Update then sends the generated UPDATE or INSERT. Autonumber columns are left
    ''' out of the select, so they are never written and the database fills them on insert.
    ''' </summary>
    Public Sub UpdateClienteinDB(cli As Cliente)
        Dim dtClientes As New DataTable

        Dim strSelect As String = "Select " + GetClientesUpdateColumns() + " From Clientes Where DNI = @DNI"
        Dim daClientes As New OleDbDataAdapter(strSelect, _dbNotarioConnection)
        ' OleDbDataAdapter "ignora" el esquema de la query
        daClientes.FillSchema(dtClientes, SchemaType.Source)

        ' Se autogeneran las declaraciones INSERT y UPDATE SQL del DataAdapter
        Dim cbClientes As New OleDbCommandBuilder(daClientes)

        ' Personalizar los prefijos de las columnas Jet
        cbClientes.QuotePrefix = "["
        ' Square brackets let the generated SQL name columns that contain spaces or match reserved
        ' words.
        cbClientes.QuoteSuffix = "]"

        ' Asignar estos comandos también
        daClientes.InsertCommand = cbClientes.GetInsertCommand()
        ' Both commands are generated from the select text, so only the columns listed by
        ' GetClientesUpdateColumns are ever inserted or updated.
        daClientes.UpdateCommand = cbClientes.GetUpdateCommand()

        'Rellenar el DataTable con los datos actuales
        daClientes.SelectCommand.Parameters.AddWithValue("@DNI", cli.DNI)
        ' OLE DB binds parameters by position, not by name, so this single value fills the one
        ' placeholder in the select.
        daClientes.Fill(dtClientes)

        ' Leer los datos (que ya están en la base de datos) en un objeto DataRow
        Dim drCli As DataRow
        ' When several rows share the DNI, only the first one filled is edited.
        If dtClientes.Rows.Count > 0 Then
            drCli = dtClientes.Rows(0)
            drCli.BeginEdit()
            FillDataRowFromCliente(drCli, cli)
            drCli.EndEdit()
        Else
            ' A new row takes its values only from the object; any property that is Nothing
            ' becomes DBNull.
            drCli = dtClientes.NewRow()
            FillDataRowFromCliente(drCli, cli)
            dtClientes.Rows.Add(drCli)
        End If
        ' Sends one command for each added or modified row, and a database error, such as a lack
        ' of write permission, surfaces here as an exception.
        daClientes.Update(dtClientes)
    End Sub

    Private Sub FillDataRowFromCliente(drCliente As DataRow, cli As Cliente)
        ' Keeps only properties whose column exists in the filled table, so autonumber columns,
        ' which are absent from the select, are never assigned. A property that is Nothing writes
        ' DBNull, so clearing a property clears the stored value.
        For Each pi As PocoPropertyInfo In _clientesInfo.Where(Function(f) drCliente.Table.Columns.Contains(f.Attributos.CampoOrigen))
            Dim valRet As Object = pi.Propiedad.GetValue(cli, Nothing)
            If valRet IsNot Nothing Then
                drCliente(pi.Attributos.CampoOrigen) = valRet
            Else
                drCliente(pi.Attributos.CampoOrigen) = DBNull.Value
            End If
        Next
    End Sub

    ''' <summary>
    ''' Returns Nothing when no client has the DNI. With several matches, only the first row read is
    ''' mapped, because of CommandBehavior.SingleRow.
    ''' </summary>
    Public Function GetClientePorDNI(strDNI As String) As Cliente
        Dim strColumns As String = GetClientesSelectColumns()
        Dim CmdDNI As String = "Select " & strColumns & " From Clientes Where DNI = @dni"
        Dim cmd As New OleDbCommand(CmdDNI, _dbNotarioConnection)
        cmd.Parameters.AddWithValue("@dni", strDNI)
        Using drResult As OleDbDataReader = cmd.ExecuteReader(CommandBehavior.SingleRow)
            If Not drResult.HasRows Then
                Return Nothing
            End If
            drResult.Read()
            Return GetClienteFromReader(drResult)
        End Using
    End Function

    ''' <summary>
    ''' Wraps each mapped column in its attribute's quote characters and separates them with commas.
    ''' For example, columns DNI and Nombre with prefix "[" and suffix "]" give "[DNI], [Nombre]".
    ''' </summary>
    Private Function GetClientesSelectColumns() As String
        Dim sbSelectColumns As New StringBuilder

        For Each pi As PocoPropertyInfo In _clientesInfo
            If (sbSelectColumns.Length > 0) Then
                sbSelectColumns.Append(", ")
            End If
            Dim strColumn = pi.Attributos.QuotePrefix & pi.Attributos.CampoOrigen & pi.Attributos.QuoteSufix
            sbSelectColumns.Append(strColumn)
        Next
        Return sbSelectColumns.ToString
    End Function

    ''' <summary>
    ''' The same list as the select columns minus autonumber fields, used only as the adapter query
    ''' in UpdateClienteinDB.
    ''' </summary>
    Private Function GetClientesUpdateColumns() As String
        Dim sbSelectColumns As New StringBuilder

        For Each pi As PocoPropertyInfo In _clientesInfo.Where(Function(f) Not f.Attributos.EsAutoNumerico)
            If (sbSelectColumns.Length > 0) Then
                sbSelectColumns.Append(", ")
            End If
            Dim strColumn = pi.Attributos.QuotePrefix & pi.Attributos.CampoOrigen & pi.Attributos.QuoteSufix
            sbSelectColumns.Append(strColumn)
        Next
        Return sbSelectColumns.ToString
    End Function


    ''' <summary>
    ''' Codigo and Territorio are read with GetString and throw on DBNull. A null Siglas or
    ''' Iso3166_Alfa3 becomes an empty string instead.
    ''' </summary>
    Private Function GetPaisFromReader(reader As OleDbDataReader) As Pais
        Dim paisRet As New Pais()
        paisRet.Codigo = reader.GetString(reader.GetOrdinal("Codigo"))
        paisRet.Territorio = reader.GetString(reader.GetOrdinal("Territorio"))
        If (reader.IsDBNull(reader.GetOrdinal("Siglas"))) Then
            paisRet.Siglas = String.Empty
        Else
            paisRet.Siglas = reader.GetString(reader.GetOrdinal("Siglas"))
        End If
        If (reader.IsDBNull(reader.GetOrdinal("Iso3166_Alfa3"))) Then
            paisRet.Iso3166_Alfa3 = String.Empty
        Else
            paisRet.Iso3166_Alfa3 = reader.GetString(reader.GetOrdinal("Iso3166_Alfa3"))
        End If
        Return paisRet
    End Function

    ''' <summary>
    ''' An empty table yields an empty list rather than Nothing; the other list readers below behave
    ''' the same way.
    ''' </summary>
    Public Function GetPaisAll() As IList(Of Pais)
        Dim lstret As New List(Of Pais)

        Dim cmdPaises As New OleDbCommand("Select * from Paises", _dbNotarioConnection)
        Dim drPaises As OleDbDataReader = cmdPaises.ExecuteReader()
        If Not drPaises.HasRows Then
            Return lstret
        End If
        While drPaises.Read()
            lstret.Add(GetPaisFromReader(drPaises))
        End While

        Return lstret
    End Function

    Public Function GetProvinciasAll() As IList(Of Provincia)
        Dim lstret As New List(Of Provincia)
        ' The aliases rename the columns to match the Provincia properties read below. Both
        ' columns must hold non-null text for GetString to succeed.
        Dim cmdProvincias As New OleDbCommand("Select [Provincia INE] as CodigoProvincia, Municipio as NombreProvincia From PROVIN", _dbNotarioConnection)
        Dim drProvincias As OleDbDataReader = cmdProvincias.ExecuteReader()
        If Not drProvincias.HasRows Then
            Return lstret
        End If
        While drProvincias.Read()
            Dim pr As New Provincia With {
                .CodigoProvincia = drProvincias.GetString(drProvincias.GetOrdinal("CodigoProvincia")),
                .NombreProvincia = drProvincias.GetString(drProvincias.GetOrdinal("NombreProvincia"))
            }
            lstret.Add(pr)
        End While

        Return lstret
    End Function

    ''' <summary>
    ''' Unlike the client mapping, a DBNull column sets the property to String.Empty, so every
    ''' mapped Municipio property must accept a string. Select * must return every CampoOrigen, or
    ''' GetOrdinal throws.
    ''' </summary>
    Private Function GetMunicipioFromReader(reader As OleDbDataReader) As Municipio
        Dim munRet As New Municipio()

        For Each pi In _municipiosFieldInfo
            If Not reader.IsDBNull(reader.GetOrdinal(pi.Attributos.CampoOrigen)) Then
                pi.Propiedad.SetValue(munRet, reader.GetValue(reader.GetOrdinal(pi.Attributos.CampoOrigen)), Nothing)
            Else
                pi.Propiedad.SetValue(munRet, String.Empty, Nothing)
            End If
        Next

        Return munRet
    End Function
    ''' <summary>
    ''' Returns every municipality whose [Provincia ine] equals the given code, in the order the
    ''' database returns them, or an empty list.
    ''' </summary>
    Public Function GetMunicipiosDeProvincia(strCodigoProvincia As String) As IList(Of Municipio)
        Dim lstRet As New List(Of Municipio)
        Dim strSelect As String = "Select * from Munici Where [Provincia ine] = @codProv"
        Dim cmd As New OleDbCommand(strSelect, _dbNotarioConnection)
        cmd.Parameters.AddWithValue("@codProv", strCodigoProvincia)
        Dim drMuns As OleDbDataReader = cmd.ExecuteReader()
        If Not drMuns.HasRows Then
            Return lstRet
        End If
        While drMuns.Read()
            Dim mun As Municipio = GetMunicipioFromReader(drMuns)
            lstRet.Add(mun)
        End While
        Return lstRet
    End Function

    Public Function GetMunicipioFromCodigos(strCodigoProvincia As String, strCodigoMunicipio As String) As Municipio
        ' The parameters below are added in the same order as their placeholders, because OLE DB
        ' binds them by position.
        Dim strSelect As String = "Select * from Munici Where [Provincia ine] = @codProv And Municipio = @codMuni"
        Dim cmd As New OleDbCommand(strSelect, _dbNotarioConnection)
        cmd.Parameters.AddWithValue("@codProv", strCodigoProvincia)
        cmd.Parameters.AddWithValue("@codMuni", strCodigoMunicipio)
        Dim drMun As OleDbDataReader = cmd.ExecuteReader(CommandBehavior.SingleRow)
        ' Nothing means no municipality matches this pair of codes.
        If Not drMun.HasRows Then
            Return Nothing
        End If
        drMun.Read()
        Return GetMunicipioFromReader(drMun)
    End Function

    ''' <summary>
    ''' Every column is read with GetString, so a DBNull value in any of them throws instead of
    ''' becoming empty; the other synonym readers below follow the same rule.
    ''' </summary>
    Private Function GetSinonimoPaisFromReader(reader As OleDbDataReader) As SinonimoPais
        Dim spRet As New SinonimoPais
        spRet.CodigoPais = reader.GetString(reader.GetOrdinal("CodigoPais"))
        spRet.NombreAlternativo = reader.GetString(reader.GetOrdinal("NombreAlternativo"))
        Return spRet
    End Function

    Public Function GetSinonimosPaises() As IList(Of SinonimoPais)
        Dim lstRet As New List(Of SinonimoPais)
        Dim cmdPaises As New OleDbCommand("Select * from Paises_Sinonimos", _dbNotarioConnection)
        Dim drPaises As OleDbDataReader = cmdPaises.ExecuteReader()
        If Not drPaises.HasRows Then
            Return lstRet
        End If
        While drPaises.Read()
            Dim sp As SinonimoPais = GetSinonimoPaisFromReader(drPaises)
            lstRet.Add(sp)
        End While
        Return lstRet
    End Function


    Private Function GetSinonimoProvinciaFromReader(reader As OleDbDataReader) As SinonimoProvincia
        Dim spRet As New SinonimoProvincia
        spRet.CodigoProvincia = reader.GetString(reader.GetOrdinal("CodigoProvincia"))
        spRet.NombreAlternativo = reader.GetString(reader.GetOrdinal("NombreAlternativo"))
        Return spRet
    End Function

    Public Function GetSinonimosProvincias() As IList(Of SinonimoProvincia)
        Dim lstRet As New List(Of SinonimoProvincia)
        Dim cmdProvs As New OleDbCommand("Select * from PROVIN_Sinonimos", _dbNotarioConnection)
        Dim drProvs As OleDbDataReader = cmdProvs.ExecuteReader()
        If Not drProvs.HasRows Then
            Return lstRet
        End If
        While drProvs.Read()
            Dim sp As SinonimoProvincia = GetSinonimoProvinciaFromReader(drProvs)
            lstRet.Add(sp)
        End While
        Return lstRet
    End Function

    Private Function GetSinonimoMunicipioFromReader(reader As OleDbDataReader) As SinonimoMunicipio
        Dim smRet As New SinonimoMunicipio
        smRet.CodigoProvincia = reader.GetString(reader.GetOrdinal("CodigoProvincia"))
        smRet.CodigoMunicipio = reader.GetString(reader.GetOrdinal("CodigoMunicipio"))
        smRet.NombreAlternativo = reader.GetString(reader.GetOrdinal("NombreAlternativo"))
        Return smRet
    End Function

    Public Function GetSinonimosMunicipiosDeProvincia(strCodigoProvincia As String) As IList(Of SinonimoMunicipio)
        Dim lstRet As New List(Of SinonimoMunicipio)
        Dim strSelect As String = "Select * from Munici_Sinonimos Where CodigoProvincia = @codProv"
        Dim cmd As New OleDbCommand(strSelect, _dbNotarioConnection)
        cmd.Parameters.AddWithValue("@codProv", strCodigoProvincia)
        Dim drMuns As OleDbDataReader = cmd.ExecuteReader()
        If Not drMuns.HasRows Then
            Return lstRet
        End If
        While drMuns.Read()
            Dim munsin As SinonimoMunicipio = GetSinonimoMunicipioFromReader(drMuns)
            lstRet.Add(munsin)
        End While
        Return lstRet
    End Function

    ''' <summary>
    ''' The CodigoCiudad column feeds CodigoMunicipio, so the table's column names differ from the
    ''' POCO's property names here.
    ''' </summary>
    Private Function GetSinonimoLocalidadFromReader(reader As OleDbDataReader) As SinonimoLocalidad
        Dim slRet As New SinonimoLocalidad
        slRet.CodigoProvincia = reader.GetString(reader.GetOrdinal("CodigoProvincia"))
        slRet.CodigoMunicipio = reader.GetString(reader.GetOrdinal("CodigoCiudad"))
        slRet.CodigoBarrio = reader.GetString(reader.GetOrdinal("CodigoBarrio"))
        slRet.NombreAlternativo = reader.GetString(reader.GetOrdinal("NombreAlternativo"))
        Return slRet
    End Function

    Public Function GetSinonimosLocalidadDeProvincia(strCodigoProvincia As String) As IList(Of SinonimoLocalidad)
        Dim lstRet As New List(Of SinonimoLocalidad)
        Dim strSelect As String = "Select * from Localidad_Sinonimos Where CodigoProvincia = @codProv"
        Dim cmd As New OleDbCommand(strSelect, _dbNotarioConnection)
        cmd.Parameters.AddWithValue("@codProv", strCodigoProvincia)
        Dim drLocsSin As OleDbDataReader = cmd.ExecuteReader()
        If Not drLocsSin.HasRows Then
            Return lstRet
        End If
        While drLocsSin.Read()
            Dim locSin As SinonimoLocalidad = GetSinonimoLocalidadFromReader(drLocsSin)
            lstRet.Add(locSin)
        End While
        Return lstRet
    End Function

    ''' <summary>
    ''' Maps CodigoBarrio to CodigoLocalidad and Barrio to NombreLocalidad; all four columns must
    ''' hold non-null text.
    ''' </summary>
    Private Function GetLocalidadFromReader(reader As OleDbDataReader) As Localidad
        Dim localidad As New Localidad()
        localidad.CodigoLocalidad = reader.GetString(reader.GetOrdinal("CodigoBarrio"))
        localidad.CodigoMunicipio = reader.GetString(reader.GetOrdinal("CodigoCiudad"))
        localidad.CodigoProvincia = reader.GetString(reader.GetOrdinal("CodigoProvincia"))
        localidad.NombreLocalidad = reader.GetString(reader.GetOrdinal("Barrio"))
        Return localidad
    End Function


    Public Function GetLocalidadesDeProvincia(strCodigoProvincia As String) As IList(Of Localidad)
        Dim lstRet As New List(Of Localidad)
        Dim strSelect As String = "Select * from Localidad Where CodigoProvincia = @codprov"
        Dim cmd As New OleDbCommand(strSelect, _dbNotarioConnection)
        cmd.Parameters.AddWithValue("@codprov", strCodigoProvincia)
        Dim reader As OleDbDataReader = cmd.ExecuteReader()
        If reader.HasRows Then
            While reader.Read()
                lstRet.Add(GetLocalidadFromReader(reader))
            End While
        End If
        Return lstRet
    End Function
    ''' <summary>
    ''' The name match is done by the database's own comparison, since Option Compare Text affects
    ''' only VB string operators. Returns the first matching row, or Nothing if there is none.
    ''' </summary>
    Public Function GetLocalidadFromName(strCodigoProvincia As String, strNombreLocalidad As String) As Localidad
        Dim strSelect As String = "Select * from Localidad Where CodigoProvincia = @codprov and Barrio = @barrio"
        Dim cmd As New OleDbCommand(strSelect, _dbNotarioConnection)
        cmd.Parameters.AddWithValue("@codprov", strCodigoProvincia)
        cmd.Parameters.AddWithValue("@barrio", strNombreLocalidad)
        Dim reader As OleDbDataReader = cmd.ExecuteReader()
        If Not reader.HasRows Then
            Return Nothing
        End If
        reader.Read()
        Return GetLocalidadFromReader(reader)
    End Function

End Class

Imports System.Data.OleDb
Imports System.IO
''' <summary>
''' Opens an Access file by trying every provider and login pair in turn. It returns the first
''' connection that can actually read the given tables, or Nothing if none can. It never throws for
''' a failed attempt.
''' </summary>
Public Class MdbConnection


    ''' <summary>
    ''' Declared As Object, so ArchivoNotarioMdb and ArchivoMdw are resolved by late binding at run
    ''' time. A misspelt member fails only when it is used.
    ''' </summary>
    Protected _confUtl As Object = New ClsConfigUtl()

    ''' <summary>
    ''' Abre el archivo notario.mdb
    ''' </summary>
    Public Function OpenNotarioMdbConnection() As OleDbConnection
        ' Opening is accepted only if Escrituras can be read, not merely if the file opens.
        Dim listaTablas As New List(Of String)(New String() {"Escrituras"})
        Return OpenMdbConnection(_confUtl.ArchivoNotarioMdb, listaTablas)
    End Function

    ''' <summary>
    ''' Intenta abrir la base de datos y comprueba que sea accesible
    ''' </summary>
    Protected Function OpenMdbConnection(mdbPath As String, ByVal listaTablas As List(Of String)) As OleDbConnection
        ' Jet is tried before ACE. The first pair that opens and reads wins, so the order decides
        ' which provider is used.
        Dim listaProviders As New List(Of String)(New String() {
             "Microsoft.Jet.OLEDB.4.0",  '32 bits
             "Microsoft.ACE.OLEDB.12.0" '64 bits
        })
        'Se han detectado casos en los que la contraseña de AdminLorvivex no 
        'se ha borrado o ha vuelto a assignarse de forma accidental.
        '20231009. Trabajo con esa premisa como pasada, pero de forma defensiva.
        Dim listaDatosLogin As New List(Of KeyValuePair(Of String, String))(New KeyValuePair(Of String, String)() {
            New KeyValuePair(Of String, String)("Admin", ""),
            New KeyValuePair(Of String, String)("AdminLorvivex", "PASSWORD_PLACEHOLDER")
       })
        ' Every login is tried with Jet before moving to ACE, so there are at most 4 attempts. Any
        ' exception, from Open or from the test query, is swallowed and the next pair is tried.
        For Each provider In listaProviders
            For Each datosLogin In listaDatosLogin
                Dim conn As OleDbConnection = Nothing
                Try
                    ' The workgroup file ArchivoMdw supplies the user accounts, so User Id and
                    ' Password are checked against it and not against the mdb.
                    Dim connStr As String = _
                        "Provider=" & provider &
                        ";Data Source=" & mdbPath &
                        ";User Id=" & datosLogin.Key &
                        ";Password=" & datosLogin.Value &
                        ";Jet OLEDB:System Database=" & _confUtl.ArchivoMdw & ";" &
                        "Persist Security Info=False"
                    conn = New OleDbConnection
                    conn.ConnectionString = connStr
                    ' Open can succeed for a user who still lacks read permission on the tables,
                    ' so the test query below is what proves access.
                    conn.Open()
                    'Hacemos una pequeña comprobación si queremos obtener datos
                    'de todas las tablas indicadas
                    For Each tabla In listaTablas
                        ' Count(*) always yields exactly one row, so a successful read shows the
                        ' table exists and is readable.
                        Dim strSQL As String = "SELECT Count(*) From " & tabla & ";"
                        Using cmd As New OleDbCommand(strSQL, conn)
                            Using reader = cmd.ExecuteReader()
                                If reader.HasRows Then
                                    reader.Read() 'Leemos el primer registro
                                End If
                            End Using
                        End Using
                    Next

                    ' The caller owns the returned open connection and must dispose it.
                    Return conn
                Catch ex As Exception
                    ' A connection that opened but failed the test is closed before the next try.
                    If conn IsNot Nothing Then conn.Dispose()
                End Try
                'Si téngo que obtener datos podría intentar
                'con un Provider distinto o con un password
                'distinto respecto al actual
                'porque el archivo notario.mdb no me deja
            Next
        Next
        'Si no se puede abrir el archivo con ninguna
        'combinación devolvemos nothing
        Return Nothing
    End Function

    ''' <summary>
    ''' Busca en notario.mdb la lista de notarios actualmente activos
    ''' para buscar sus documentos no enviados
    ''' </summary>
    ''' <param name="fechaReferencia">
    ''' fecha desde la que se buscan documentos</param>
    Public Function GetListaDniNotariosActivos(ByVal fechaReferencia As Date) As List(Of String)
        ' Every early exit returns this empty list, never Nothing, so callers can iterate the
        ' result without a check.
        Dim resultados As New List(Of String)
        Dim mdbPath = _confUtl.ArchivoNotarioMdb
        If String.IsNullOrEmpty(mdbPath) Then
            SimpleLog.Log("La ruta de notario.mdb no está configurado. Saliendo")
            Return resultados
        End If
        If Not File.Exists(mdbPath) Then
            SimpleLog.Log("El archivo no existe o no está disponible " & mdbPath & ". Saliendo")
            Return resultados
        End If
        Using conn = OpenNotarioMdbConnection()
            If conn Is Nothing Then
                SimpleLog.Log("No se pudo abrir una conexión a la base de datos o no se dispone de permisos de lectura")
                Return resultados
            End If
            'Buscamos las notarías del archivo que no sea 00
            'pues esta es la notaría general que no sirve para nada
            Dim dicNotarios As New List(Of KeyValuePair(Of String, String))
            ' Notary 00 is excluded, as the comment above explains.
            Using cmd As New OleDbCommand("Select * from Notarios Where Id_Notario <> '00'", conn)
                Using reader As OleDbDataReader = cmd.ExecuteReader
                    If reader.HasRows Then
                        Do While reader.Read()
                            ' Both values are trimmed before use. The trimmed Id_Notario is the
                            ' value later bound to the query parameter.
                            Dim IdNotario As String = reader.GetString(reader.GetOrdinal("Id_Notario"))
                            IdNotario = IdNotario.Trim
                            Dim dni As String = reader.GetString(reader.GetOrdinal("DNI"))
                            dni = dni.Trim
                            dicNotarios.Add(New KeyValuePair(Of String, String)(IdNotario, dni))
                        Loop
                    End If
                End Using
            End Using
            For Each kvp In dicNotarios
                SimpleLog.Log(kvp.Key & " " & kvp.Value)
            Next

            ' Jet SQL reads #...# date literals month first, with slashes, whatever the Windows
            ' locale. Day 5 of month 3 becomes #03/05/…#. The time part is dropped, so activity
            ' counts from the start of that day.
            Dim formattedDateStr = fechaReferencia.ToString("MM/dd/yyyy", Globalization.CultureInfo.InvariantCulture)
            formattedDateStr = "#" & formattedDateStr & "#"

            'Por cada notario buscamos si le ha 
            'habido actividad superior a fechaReferencia
            Dim dicTablas As New List(Of KeyValuePair(Of String, String))(New KeyValuePair(Of String, String)() {
                New KeyValuePair(Of String, String)("Escrituras", "Fecha"),
                New KeyValuePair(Of String, String)("Polizas", "Fecha_Indubitacion")
            })
            '->Buscamos en cada escritura
            For Each nt In dicNotarios
                ' Each table has its own date column: Escrituras uses Fecha and Polizas uses
                ' Fecha_Indubitacion.
                For Each t In dicTablas
                    Dim strSqlEsc As String = _
                        "SELECT Count(*) as NumDoc From " & t.Key &
                        " Where Id_Notario = ?" &
                        " And " & t.Value & " >= " & formattedDateStr & " ;"
                    Using cmd As New OleDbCommand(strSqlEsc, conn)
                        ' OLE DB binds ? parameters by position, so the name is ignored. Only the
                        ' date is inlined as a literal.
                        cmd.Parameters.AddWithValue("@IdNotario", nt.Key)
                        Using reader As OleDbDataReader = cmd.ExecuteReader
                            If reader.HasRows Then
                                reader.Read()
                                Dim numDoc As Integer = CInt(reader.GetValue(reader.GetOrdinal("NumDoc")))
                                If numDoc > 0 Then
                                    resultados.Add(nt.Value)
                                    ' This leaves only the table loop. A notary's DNI is added at
                                    ' most once, as soon as any table shows activity.
                                    Exit For
                                End If
                            End If
                        End Using
                    End Using
                Next

            Next

        End Using

        Return resultados

    End Function

End Class

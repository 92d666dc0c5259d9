Imports System.Data.OleDb
Imports Lorvivex.DigiIdentidad.Core

''' <summary>
''' Inserts the document's holder into the Clientes table of the pawn-shop database (an .accdb,
''' through the ACE 12.0 provider). The table is described in Add2DB.sql.
''' </summary>
Public Class Add2DB
    ''' <summary>
    ''' Path to the database file, placed directly into the connection string.
    ''' </summary>
    Private ReadOnly _rutaMdb As String

    Public Sub New(rutaMdb As String)
        _rutaMdb = rutaMdb
    End Sub

    ''' <summary>
    ''' Always inserts a new row without looking for an existing client, so two calls for the same
    ''' document add two rows; Using disposes the connection and command even when ExecuteNonQuery
    ''' throws.
    ''' </summary>
    Public Sub AddFromCurrentDocument(currentDoc As obmezaDocumentoIdentidad)
        My.Application.Log.WriteEntry("Iniciando 'Add2DB' en " & _rutaMdb & " ...")
        Using conexion As New OleDbConnection("Provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & _rutaMdb)
            conexion.Open()
            ' OleDb binds the ? placeholders by position, so the order of the parameters added
            ' below must follow this column list exactly.
            Using comando As New OleDbCommand("INSERT INTO Clientes (DNI, TipoDocumento, Nombre, Apellido1, Apellido2, FechaNacimiento, Sexo, " &
                                              "Nacionalidad, Domicilio, Localidad, Provincia, FechaAlta) VALUES (?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?)", conexion)
                Dim fechaNacimiento As Date
                With comando.Parameters
                    .AddWithValue("DNI", Valor(currentDoc.NumeroDocumento))
                    .AddWithValue("TipoDocumento", currentDoc.TipoDeDocumento.ToString())
                    .AddWithValue("Nombre", Valor(currentDoc.NombrePropio))
                    .AddWithValue("Apellido1", Valor(currentDoc.NombreApellidoPrimero))
                    .AddWithValue("Apellido2", Valor(currentDoc.NombreApellidoSegundo))
                    ' A birth date that does not parse is stored as NULL instead of failing the
                    ' insert; the parameter is typed as Date explicitly.
                    .Add("FechaNacimiento", OleDbType.Date).Value = If(Date.TryParse(currentDoc.FechaNacimiento, fechaNacimiento), CObj(fechaNacimiento), DBNull.Value)
                    ' Any sex other than Hombre or Mujer is stored as an empty string, not as the
                    ' NULL that Valor gives for empty text.
                    .AddWithValue("Sexo", If(currentDoc.Sexo = obmezaSexo.Hombre, "V", If(currentDoc.Sexo = obmezaSexo.Mujer, "M", "")))
                    .AddWithValue("Nacionalidad", Valor(currentDoc.Nacion))
                    .AddWithValue("Domicilio", Valor(currentDoc.Domicilio))
                    .AddWithValue("Localidad", Valor(currentDoc.Localidad))
                    .AddWithValue("Provincia", Valor(currentDoc.Provincia))
                    .Add("FechaAlta", OleDbType.Date).Value = Now
                End With
                comando.ExecuteNonQuery()
            End Using
        End Using
        My.Application.Log.WriteEntry("'Add2DB' terminó correctamente")
    End Sub

    ''' <summary>
    ''' Nothing or empty text becomes DBNull, so the column receives NULL rather than "".
    ''' </summary>
    Private Shared Function Valor(texto As String) As Object
        Return If(String.IsNullOrEmpty(texto), CObj(DBNull.Value), texto)
    End Function
End Class

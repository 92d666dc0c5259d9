''' <summary>
''' Holds a computer identifier with its creation date and parameters, and renders them as
''' multi-line Spanish text with one tab-indented line per parameter.
''' </summary>
<Serializable()>
<System.Runtime.InteropServices.ComVisible(False)>
Public Class IdUniqueComputerGenerationInfo

    Public Property IdUniqueComputer As String
    Public Property CreationDate As Date?
    Public Property CreationParameters As Dictionary(Of String, String)


    Public Overrides Function ToString() As String
        If Me Is Nothing Then
            Return String.Empty
        End If

        ' A CreationDate of Nothing prints as empty text after "Creada ".
        Dim retVal As String = "ID: " & Me.IdUniqueComputer & vbCrLf & "Creada " & Me.CreationDate.ToString() & vbCrLf & "Parámetros " & vbCrLf

        ' A Nothing CreationParameters lists no parameters.
        For Each parameter In If(Me.CreationParameters, New Dictionary(Of String, String))
            ' Entries are appended in the dictionary's enumeration order, and a Nothing value
            ' prints as empty text after the colon.
            retVal &= vbTab & parameter.Key & ": " & parameter.Value & vbCrLf
        Next

        Return retVal
    End Function


End Class

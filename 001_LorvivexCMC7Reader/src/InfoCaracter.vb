''' <summary>
''' Shared size limits for one CMC7 glyph image, and the six indexes in a read line where separator
''' symbols are expected.
''' </summary>
Friend Module InfoCaracter
    Public Property MinAnchoCaracter As Integer = 28
    Public Property MinAltoCaracter As Integer = 30
    Public Property StdAltoCaracter As Integer = 36
    Public Property MaxAltoCaracter As Integer = 39
    Public Property MaxAnchoCaracter As Integer = 33
    Public Property PosicionesEspeciales As List(Of Integer) = New List(Of Integer) From {0, 8, 13, 18, 29, 34}
End Module

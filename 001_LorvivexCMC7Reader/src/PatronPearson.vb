''' <summary>
''' A character sample as a vector of values, compared by Pearson correlation.
''' </summary>
<Serializable()>
Public Class PatronPearson(Of T)
    Private ReadOnly _Vector As T()

    Public Sub New(vector As T())
        _Vector = vector
    End Sub

    Public ReadOnly Property GetVector As T()
        Get
            Return _Vector
        End Get
    End Property
End Class

''' <summary>
''' A character as 33x39 pixels, row by row, True where there is ink.
''' </summary>
<Serializable()>
Public Class PatronPearsonBooleano
    Inherits PatronPearson(Of Boolean)

    Public Sub New(vector As Boolean())
        MyBase.New(vector)
    End Sub
End Class

''' <summary>
''' Turns a character image, already resized to 33x39, into its pattern.
''' </summary>
Friend Class CalculadorDePatronesPearson
    Friend Function CalcularPatron(bmp As Drawing.Bitmap) As PatronPearsonBooleano
        Dim vector(InfoPatronesPearson.LongitudDelVector) As Boolean
        For y = 0 To InfoCaracter.MaxAltoCaracter - 1
            For x = 0 To InfoCaracter.MaxAnchoCaracter - 1
                vector(y * InfoCaracter.MaxAnchoCaracter + x) = bmp.GetPixel(x, y).GetBrightness() < 0.5
            Next
        Next
        Return New PatronPearsonBooleano(vector)
    End Function
End Class

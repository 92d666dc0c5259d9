''' <summary>
''' Best match found by the comparer: pattern, character and Pearson score.
''' </summary>
Friend Class ResultadoComparadorPatronesPearson
    Public Property Match As PatronPearson(Of Boolean)
    Public Property CaracterMatch As EnumCMC7
    Public Property Score As Double
End Class

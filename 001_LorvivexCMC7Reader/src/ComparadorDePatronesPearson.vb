Imports Lorvivex.CMC7Reader.Lorvivex.Math.Metrics

Public Class ComparadorDePatronesPearson


    Sub New()

    End Sub

    ''' <summary>
    ''' Compares the pattern against every stored pattern using Pearson correlation and keeps the
    ''' highest score other than exactly 1; the outer repository index is stored as the matched
    ''' character. With no better score, it returns NoDetectado, score -1 and no match.
    ''' </summary>
    Friend Function CompararPatronPearson(patron As PatronPearson(Of Boolean)) As ResultadoComparadorPatronesPearson

        Dim Resultado As New ResultadoComparadorPatronesPearson

        Resultado.CaracterMatch = EnumCMC7.NoDetectado
        Resultado.Score = -1
        Resultado.Match = Nothing

        Dim baseDeMediciones As ISimilarity
        baseDeMediciones = New PearsonCorrelation

        Dim repositorio = RepositorioPatronesPearson.Instance.GetVector


        For i = 0 To repositorio.Length - 1
            Dim Vector = repositorio(i)
            If IsNothing(Vector) Then Continue For
            For Each p In Vector
                Dim ScorePearson = baseDeMediciones.GetSimilarityScore(patron.GetVector, p.GetVector)
                If ScorePearson > Resultado.Score And ScorePearson <> 1 Then
                    Resultado.Score = ScorePearson
                    Resultado.Match = p
                    Resultado.CaracterMatch = i
                End If
                ' Returns at the first score above 0.9 in scan order: scores 0.8, 0.93 and 0.99
                ' give 0.93.
                If ScorePearson > 0.9 And ScorePearson <> 1 Then
                    Return Resultado
                End If
            Next
        Next

        Return Resultado

    End Function


End Class

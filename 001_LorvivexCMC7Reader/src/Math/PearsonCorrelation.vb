Namespace Lorvivex.Math.Metrics
    Public Interface ISimilarity
        Function GetSimilarityScore(x As Boolean(), y As Boolean()) As Double
    End Interface

    ''' <summary>
    ''' Pearson correlation of two vectors of the same length (ink = 1): 1 for the same shape, 0 when
    ''' either vector is constant.
    ''' </summary>
    Public Class PearsonCorrelation
        Implements ISimilarity

        Public Function GetSimilarityScore(x As Boolean(), y As Boolean()) As Double Implements ISimilarity.GetSimilarityScore
            Dim n = System.Math.Min(x.Length, y.Length)
            Dim sx, sy, sxx, syy, sxy As Double
            For i = 0 To n - 1
                Dim a = If(x(i), 1.0, 0.0)
                Dim b = If(y(i), 1.0, 0.0)
                sx += a
                sy += b
                sxx += a * a
                syy += b * b
                sxy += a * b
            Next
            Dim den = System.Math.Sqrt((n * sxx - sx * sx) * (n * syy - sy * sy))
            If den = 0 Then Return 0
            Return (n * sxy - sx * sy) / den
        End Function
    End Class
End Namespace

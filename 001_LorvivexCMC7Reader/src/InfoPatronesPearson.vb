''' <summary>
''' Module-wide mutable sizes: pattern vector length and repository slot count.
''' </summary>
Friend Module InfoPatronesPearson
    Public LongitudDelVector As Integer = 1286
    Public LongitudDelRepositorio As Integer = 14
End Module

Namespace Main
    ''' <summary>
    ''' One licence entry of the licence file.
    ''' </summary>
    Public Interface ILicenseFileDataNode
        Property IdLicense As Integer
        Property IdVersion As Integer
        Property CompleteVersion As String
        Property ProgramName As String
        Property IdDistributor As Integer?
        Property DistributorName As String
        Property UpdateDateLimit As DateTime?
        Property CaducityDate As DateTime?
        Property IdRequest As Integer
        Property RequestDate As Date
        Property CounterKey As String
        Property IdCounterKeyAlgorithm As Integer?
        Property IdLicenseType As Integer
        Property LicenseTypeName As String
        Property IdProductMode As Integer
        Property ProductMode As String
        Property AdditionalData As LicenseFileDataNodeAdditionalData
    End Interface

    ''' <summary>
    ''' Extra data of a licence entry as "Key#Value" entries; the licence file may leave it empty.
    ''' </summary>
    Public Class LicenseFileDataNodeAdditionalData
        Public Property Entries As New List(Of String)
    End Class
End Namespace

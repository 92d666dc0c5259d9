' Maps each barcode type to a scanner class and builds scanners by reflection, optionally keeping
' one instance per type for reuse. Every mapped class reads the same shared imaging object, so a
' cached scanner and a fresh scanner of one type see the same scan results.
Imports Lorvivex.BarcodeReader.Interfaces

Friend Class BarcodeScannersFactory

    ''' <summary>
    ''' Only the caching path fills this, and an entry stays for the life of the factory.
    ''' </summary>
    Private Property scannerCache As New Dictionary(Of EnumBarcodeType, IBarcodeScanner)
    Private Property scannerTypes As New Dictionary(Of EnumBarcodeType, Type)

    Sub New()
        scannerTypes.Add(EnumBarcodeType.OneD, GetType(OneDScanner))
        scannerTypes.Add(EnumBarcodeType.DataMatrix, GetType(DataMatrixScanner))
        scannerTypes.Add(EnumBarcodeType.PDF417, GetType(PDF417Scanner))
        scannerTypes.Add(EnumBarcodeType.QRCode, GetType(QRScanner))
    End Sub

    Public Function GetBarcodeScanner(ByVal type As EnumBarcodeType) As IBarcodeScanner
        Return GetBarcodeScanner(type, False)
    End Function

    ''' <summary>
    ''' With usecache False, every call builds a new scanner. With True, the first call for a type
    ''' creates and stores one, and later calls return that same instance; the one-argument overload
    ''' never caches.
    ''' </summary>
    Public Function GetBarcodeScanner(ByVal type As EnumBarcodeType, ByVal usecache As Boolean) As IBarcodeScanner
        If usecache = False Then
            Return CreateNewIBarcodeScanner(type)
        Else
            If scannerCache.ContainsKey(type) Then
                Return scannerCache(type)
            Else
                Dim scanner = CreateNewIBarcodeScanner(type)
                scannerCache.Add(type, scanner)
                Return scanner
            End If
        End If
    End Function

    Private Function CreateNewIBarcodeScanner(ByVal type As EnumBarcodeType) As IBarcodeScanner
        ' A type with no entry in scannerTypes throws KeyNotFoundException. Each mapped class needs a
        ' public parameterless constructor for Activator.
        Dim t As Type = scannerTypes(type)
        Return CType(Activator.CreateInstance(t), IBarcodeScanner)
    End Function


End Class

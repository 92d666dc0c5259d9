Imports Lorvivex.BarcodeReader.Interfaces

''' <summary>
''' Maps each EnumBarcodeType to its scanner class and builds instances by reflection.
''' </summary>
Friend Class BarcodeScannersFactory

    Private Property dicContent As New Dictionary(Of EnumBarcodeType, IBarcodeScanner)
    Private Property dicc As New Dictionary(Of EnumBarcodeType, Type)

    Sub New()
        dicc.Add(EnumBarcodeType.OneD, GetType(OneDScanner))
        dicc.Add(EnumBarcodeType.DataMatrix, GetType(DataMatrixScanner))
        dicc.Add(EnumBarcodeType.PDF417, GetType(PDF417Scanner))
        dicc.Add(EnumBarcodeType.QRCode, GetType(QRScanner))
    End Sub

    ''' <summary>
    ''' Never uses the cache, so each call returns a new instance.
    ''' </summary>
    Public Function GetBarcodeScanner(ByVal type As EnumBarcodeType) As IBarcodeScanner
        Return GetBarcodeScanner(type, False)
    End Function

    ''' <summary>
    ''' With usecache, the first instance built for a type is stored and returned on every later
    ''' call for that type.
    ''' </summary>
    Public Function GetBarcodeScanner(ByVal type As EnumBarcodeType, ByVal usecache As Boolean) As IBarcodeScanner
        If usecache = False Then
            Return CreateNewIBarcodeScanner(type)
        Else
            If dicContent.ContainsKey(type) Then
                Return dicContent(type)
            Else
                Dim scanner = CreateNewIBarcodeScanner(type)
                dicContent.Add(type, scanner)
                Return scanner
            End If
        End If
    End Function

    Private Function CreateNewIBarcodeScanner(ByVal type As EnumBarcodeType) As IBarcodeScanner
        ' A type with no entry in dicc throws KeyNotFoundException. Each mapped class needs a
        ' public parameterless constructor for Activator.
        Dim t As Type = dicc(type)
        Return CType(Activator.CreateInstance(t), IBarcodeScanner)
    End Function


End Class

''' <summary>
''' Barcode families selectable for a scan; OneD is the zero default.
''' </summary>
Public Enum EnumBarcodeType
    OneD = 0
    DataMatrix = 1
    PDF417 = 2
    QRCode = 3
End Enum

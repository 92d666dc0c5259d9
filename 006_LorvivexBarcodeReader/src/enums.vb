''' <summary>
''' Each value is a distinct power of two, so formats can be combined with Or and tested with And.
''' </summary>
Public Enum EnumBarcode1DFormat
    None = 0
    Industrial2of5 = 1
    Inverted2of5 = 2
    Interleaved2of5 = 4
    Iata2of5 = 8
    Matrix2of5 = 16
    Code39 = 32
    Codeabar = 64
    BcdMatrix = 128
    DataLogic2of5 = 256
    Code128 = 4096
    EAN128 = 8192
    CODE93 = 16384
    EAN13 = 32768
    UPCA = 65536
    EAN8 = 131072
    UPCE = 262144
    ADD5 = 524288
    ADD2 = 1048576
End Enum

Public Enum EnumScanMode
    Speed = 0
    Quality = 1
End Enum

Public Enum EnumBarcodeType
    OneD = 0
    DataMatrix = 1
    PDF417 = 2
    QRCode = 3
End Enum

''' <summary>
''' Reader scan mode; Speed, being zero, is the default value.
''' </summary>
Public Enum EnumScanMode
    Speed = 0
    Quality = 1
End Enum

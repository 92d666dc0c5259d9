''' <summary>
''' Tipos de cheque según el código identificador de cuenta
''' </summary>
''' <remarks></remarks>
Public Enum EnumCheckType As Integer
    ''' <summary>
    ''' Members equal their numeric codes; Desconocido is -1, outside every code.
    ''' </summary>
    Desconocido = -1
    Carburante = 11
    CC = 42
    CC_no_residente = 43
    bancario = 75
    bancario_no_residente = 76
    nomina = 77
    viaje = 78
    Pagare_CC = 82
    Pagare_CC_no_residente = 83
    Pago_domiciliado = 90
    Pago_domiciliado_no_residente = 91
End Enum

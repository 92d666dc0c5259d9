''' <summary>
''' Caracteres del alfabeto CMC7. Los dígitos valen su propio número (índice en el archivo de patrones),
''' los cinco símbolos especiales van de 10 a 14 y NoDetectado es -1.
''' </summary>
Public Enum EnumCMC7 As Integer
    NoDetectado = -1
    Cero = 0
    Uno = 1
    Dos = 2
    Tres = 3
    Cuatro = 4
    Cinco = 5
    Seis = 6
    Siete = 7
    Ocho = 8
    Nueve = 9
    ''' <summary>
    ''' Símbolo de inicio de la línea; F10 es el mismo símbolo.
    ''' </summary>
    S3 = 10
    F10 = 10
    S1 = 11
    S2 = 12
    S4 = 13
    S5 = 14
End Enum

''' <summary>
''' Interface para interactuar con caracteres en el modelo
''' </summary>
''' <remarks></remarks>
Public Interface ICMC7Character
    ''' <summary>
    ''' Puntos de delimitación del caracter
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Property Delimitation() As ICharacterDelimitation

    ''' <summary>
    ''' Valor ASCII Extendido del carácter
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    ReadOnly Property Value() As String
    ''' <summary>
    ''' Valor en el enumerado EnumCMC7 del carácter
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Property Character() As EnumCMC7

    ''' <summary>
    ''' Fiabilidad del carácter. Cantidad en décimas entre 0 (poco fiable) y 1 (muy fiable)
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Property Confidence() As Decimal
End Interface

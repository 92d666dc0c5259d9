''' <summary>
''' Interface para interactuar con las lecturas de los caracteres.
''' </summary>
''' <remarks></remarks>
Public Interface ICMC7Read
''' <summary>
''' Listado de caracteres que resultan del proceso de lectura
''' </summary>
''' <value></value>
''' <returns></returns>
''' <remarks></remarks>
Property CMC7Characters() As List(Of ICMC7Character)
''' <summary>
''' Listado de caracteres que resultan del proceso de lectura, en forma de Array
''' </summary>
''' <value></value>
''' <returns></returns>
''' <remarks></remarks>
ReadOnly Property CMC7CharactersAsArray() As ICMC7Character()
''' <summary>
''' Lectura directa, cadena sin interpretar de 32 caracteres con valor de EnumCMC7, CC Exterior o valor ascii extendido en caso de carácter especial.
''' </summary>
''' <value></value>
''' <returns></returns>
''' <remarks></remarks>
ReadOnly Property RawRead() As String
''' <summary>
''' Número de cheque
''' </summary>
''' <value></value>
''' <returns></returns>
''' <remarks></remarks>
ReadOnly Property CheckNumber() As String
''' <summary>
''' Número identificador de cuenta (11 dígitos)
''' </summary>
''' <value></value>
''' <returns></returns>
''' <remarks></remarks>
ReadOnly Property IdentificationCode() As String
''' <summary>
''' Entidad bancaria
''' </summary>
''' <value></value>
''' <returns></returns>
''' <remarks></remarks>
ReadOnly Property Bank() As String
''' <summary>
''' Número de cuenta del cheque
''' </summary>
''' <value></value>
''' <returns></returns>
''' <remarks></remarks>
ReadOnly Property AccountNumber() As String
''' <summary>
''' Sucursal donde pertenece el cheque
''' </summary>
''' <value></value>
''' <returns></returns>
''' <remarks></remarks>
ReadOnly Property Office() As String
''' <summary>
''' Tipo de cheque según el primer dígito del código identificador de cuenta. Para tipo de cheque como valor on Enumeración, utilizar EnumCheckType.
''' </summary>
''' <value></value>
''' <returns></returns>
''' <remarks></remarks>
ReadOnly Property CheckType() As String
''' <summary>
''' Tipo de cheque como valor de enumeración
''' </summary>
''' <value></value>
''' <returns></returns>
''' <remarks></remarks>
ReadOnly Property EnumCheckType() As EnumCheckType
''' <summary>
''' Banco y oficina. 8 Dígitos. Equivale a la concatenación de Bank y Office
''' </summary>
''' <value></value>
''' <returns></returns>
''' <remarks></remarks>
ReadOnly Property BankData() As String
''' <summary>
''' Cadena con los 7 dígitos de control desde CheckNumber (algoritmo Modulo10) seguido del dígito de control (algoritmo Módulo 11)
''' </summary>
''' <value></value>
''' <returns></returns>
''' <remarks></remarks>
ReadOnly Property DCCheckNumber() As Integer
''' <summary>
''' Dos dígitos de control del IdentificationCode (Algoritmo Módulo10 + Módulo11)
''' </summary>
''' <value></value>
''' <returns></returns>
''' <remarks></remarks>
ReadOnly Property DCIdentificationCode() As Integer
''' <summary>
''' Dos dígitos de control del BankData (Algoritmo Módulo10 + Módulo11)
''' </summary>
''' <value></value>
''' <returns></returns>
''' <remarks></remarks>
ReadOnly Property DCBankAndOffice() As Integer
''' <summary>
''' Cadena compleja que se compone de dos subcadenas: La primera está compuesta por 10 dígitos de control del AccountNumber (algoritmo Modulo10) y la segunda por el IdentificationCode como control formado por 2 dígitos: el primero hace referencia a la primera cifra de la cuenta del cliente (AccountNumber) y el segundo el primer dígito del código identificador de cuenta.
''' </summary>
''' <value></value>
''' <returns></returns>
''' <remarks></remarks>
ReadOnly Property DCAccountNumber() As Integer
''' <summary>
''' Fiabilidad global de la lectura. Número decimal entre 0 (no fiable) y 1 (muy fiable)
''' </summary>
''' <value></value>
''' <returns></returns>
''' <remarks></remarks>
ReadOnly Property GlobalConfidence() As Decimal
''' <summary>
''' Indica si se produjo un error durante el proceso de lectura
''' </summary>
''' <value></value>
''' <returns></returns>
''' <remarks></remarks>
Property [Error]() As Boolean
''' <summary>
''' Último mensaje de error
''' </summary>
''' <value></value>
''' <returns></returns>
''' <remarks></remarks>
Property ErrorMessage() As String

''' <summary>
''' Listado de objetos caracter erroneos que se han necesitado descartar durante la lecturaa
''' </summary>
''' <value></value>
''' <returns>Lista de objetos de tipo ICharacterDelimitation </returns>
''' <remarks></remarks>
ReadOnly Property ListOfDelimitations() As List(Of ICharacterDelimitation)

''' <summary>
''' Listado de delimitaciones descartadas durante la lectura, en forma de Array
''' </summary>
''' <value></value>
''' <returns></returns>
''' <remarks></remarks>
ReadOnly Property ListOfDelimitationsAsArray() As ICharacterDelimitation()

End Interface

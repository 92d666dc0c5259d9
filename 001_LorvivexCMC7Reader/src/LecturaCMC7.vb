''' <summary>
''' The reading of one CMC7 line. The line holds its special symbols at positions 0, 8, 13, 18, 29
''' and 34 (InfoCaracter.PosicionesEspeciales) and digits between them: positions 1-7 are the cheque
''' number, 9-12 the bank, 14-17 the office, 19-28 the account number, and 30-33 close the line.
''' The identification code is the account number followed by position 30; its first two digits are
''' the cheque type (EnumCheckType). The control digits are computed from the fields read, so a
''' caller can compare them with those printed on the cheque: Modulo 10 (Luhn) followed by
''' Modulo 11 (weights 2 to 7 from the right). A field with an unread digit gives -1.
''' </summary>
Public Class LecturaCMC7
    Implements ICMC7Read

    Public Sub New()
        Me.New(New List(Of ICMC7Character))
    End Sub

    Public Sub New(caracteres As List(Of ICMC7Character))
        CMC7Characters = caracteres
    End Sub

    Public Property CMC7Characters As List(Of ICMC7Character) Implements ICMC7Read.CMC7Characters
    Public Property [Error] As Boolean Implements ICMC7Read.Error
    Public Property ErrorMessage As String Implements ICMC7Read.ErrorMessage

    Public ReadOnly Property CMC7CharactersAsArray As ICMC7Character() Implements ICMC7Read.CMC7CharactersAsArray
        Get
            Return CMC7Characters.ToArray()
        End Get
    End Property

    Public ReadOnly Property RawRead As String Implements ICMC7Read.RawRead
        Get
            Return String.Concat(CMC7Characters.Select(Function(c) c.Value))
        End Get
    End Property

    Public ReadOnly Property CheckNumber As String Implements ICMC7Read.CheckNumber
        Get
            Return Digitos(1, 7)
        End Get
    End Property

    Public ReadOnly Property Bank As String Implements ICMC7Read.Bank
        Get
            Return Digitos(9, 12)
        End Get
    End Property

    Public ReadOnly Property Office As String Implements ICMC7Read.Office
        Get
            Return Digitos(14, 17)
        End Get
    End Property

    Public ReadOnly Property AccountNumber As String Implements ICMC7Read.AccountNumber
        Get
            Return Digitos(19, 28)
        End Get
    End Property

    Public ReadOnly Property IdentificationCode As String Implements ICMC7Read.IdentificationCode
        Get
            Return Digitos(19, 28) & Digitos(30, 30)
        End Get
    End Property

    Public ReadOnly Property BankData As String Implements ICMC7Read.BankData
        Get
            Return Bank & Office
        End Get
    End Property

    Public ReadOnly Property CheckType As String Implements ICMC7Read.CheckType
        Get
            Return Left(IdentificationCode, 2)
        End Get
    End Property

    Public ReadOnly Property EnumCheckType As EnumCheckType Implements ICMC7Read.EnumCheckType
        Get
            Dim codigo As Integer
            If Integer.TryParse(CheckType, codigo) AndAlso [Enum].IsDefined(GetType(EnumCheckType), codigo) Then Return CType(codigo, EnumCheckType)
            Return Interfaces.EnumCheckType.Desconocido
        End Get
    End Property

    Public ReadOnly Property DCCheckNumber As Integer Implements ICMC7Read.DCCheckNumber
        Get
            Return DobleDigito(CheckNumber)
        End Get
    End Property

    Public ReadOnly Property DCIdentificationCode As Integer Implements ICMC7Read.DCIdentificationCode
        Get
            Return DobleDigito(IdentificationCode)
        End Get
    End Property

    Public ReadOnly Property DCBankAndOffice As Integer Implements ICMC7Read.DCBankAndOffice
        Get
            Return DobleDigito(BankData)
        End Get
    End Property

    ''' <summary>
    ''' Modulo 10 of the account number, then the first digit of the account and the first digit of
    ''' the identification code.
    ''' </summary>
    Public ReadOnly Property DCAccountNumber As Integer Implements ICMC7Read.DCAccountNumber
        Get
            Dim cuenta = AccountNumber
            Dim codigo = IdentificationCode
            If Not EsNumero(cuenta) OrElse Not EsNumero(codigo) Then Return -1
            Return Modulo10(cuenta) * 100 + CInt(cuenta.Substring(0, 1)) * 10 + CInt(codigo.Substring(0, 1))
        End Get
    End Property

    Public ReadOnly Property GlobalConfidence As Decimal Implements ICMC7Read.GlobalConfidence
        Get
            If CMC7Characters.Count = 0 Then Return 0
            Return CMC7Characters.Average(Function(c) c.Confidence)
        End Get
    End Property

    ''' <summary>
    ''' The boxes of the characters that could not be recognised.
    ''' </summary>
    Public ReadOnly Property ListOfDelimitations As List(Of ICharacterDelimitation) Implements ICMC7Read.ListOfDelimitations
        Get
            Return CMC7Characters.Where(Function(c) c.Character = EnumCMC7.NoDetectado AndAlso c.Delimitation IsNot Nothing).
                Select(Function(c) c.Delimitation).ToList()
        End Get
    End Property

    Public ReadOnly Property ListOfDelimitationsAsArray As ICharacterDelimitation() Implements ICMC7Read.ListOfDelimitationsAsArray
        Get
            Return ListOfDelimitations.ToArray()
        End Get
    End Property

    Private Function Digitos(desde As Integer, hasta As Integer) As String
        Return String.Concat(CMC7Characters.Skip(desde).Take(hasta - desde + 1).Select(Function(c) c.Value))
    End Function

    Private Shared Function EsNumero(cadena As String) As Boolean
        Return cadena.Length > 0 AndAlso cadena.All(Function(c) Char.IsDigit(c))
    End Function

    Private Shared Function DobleDigito(cadena As String) As Integer
        If Not EsNumero(cadena) Then Return -1
        Return Modulo10(cadena) * 10 + Modulo11(cadena)
    End Function

    Private Shared Function Modulo10(cadena As String) As Integer
        Dim suma = 0
        For i = 0 To cadena.Length - 1
            Dim d = CInt(cadena(cadena.Length - 1 - i).ToString()) * If(i Mod 2 = 0, 2, 1)
            suma += d \ 10 + d Mod 10
        Next
        Return (10 - suma Mod 10) Mod 10
    End Function

    Private Shared Function Modulo11(cadena As String) As Integer
        Dim suma = 0
        For i = 0 To cadena.Length - 1
            suma += CInt(cadena(cadena.Length - 1 - i).ToString()) * (2 + i Mod 6)
        Next
        Dim dc = 11 - suma Mod 11
        Return If(dc = 11, 0, If(dc = 10, 1, dc))
    End Function
End Class

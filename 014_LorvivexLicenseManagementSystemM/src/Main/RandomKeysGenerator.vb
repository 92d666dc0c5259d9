Imports System.Threading
Imports System.Security.Cryptography
Namespace Main
''' <summary>
''' Class allowing to generate random keys of different length / grouping
''' </summary>
Public Class RandomKeysGenerator
    Implements IRandomKeysGenerator

    ' Caracteres validos para un producto (no numero y mayusculas)
    Private Shared KEY_CHARS_LCASE As String = "abcdefgijkmnopqrstwxyzabcdefgijkmnopqrstwxyzabcdefgijkmnopqrstwxyz"
    ''' <summary>
    ''' Each set holds its characters three times, so one character can appear up to three times
    ''' before its group is refilled. Keys never contain 0, I, O, U or V, nor h, l, u or v when
    ''' lowercase is allowed.
    ''' </summary>
    Private Shared KEY_CHARS_UCASE As String = "ABCDEFGHJKLMNPQRSTWXYZABCDEFGHJKLMNPQRSTWXYZABCDEFGHJKLMNPQRSTWXYZ"
    Private Shared KEY_CHARS_NUMERIC As String = "123456789123456789123456789"
    ''' <summary>
    ''' The defaults give 5 groups of 5, a 25-character key. No separators are put between groups.
    ''' </summary>
    Private Shared DEFAULT_GROUP_LENGHT As Integer = 5
    Private Shared DEFAULT_GROUP_NUMBER As Integer = 5
    ''' <summary>
    ''' Millisecond value of the last seed handed out, shared by all instances.
    ''' </summary>
    Private Shared _lastseed As Integer = 0

    Private _AllowLowerCase As Boolean
    ''' <summary>
    ''' Shared by all instances and created on first use by getRandom.
    ''' </summary>
    Private Shared _random As Random = Nothing

    ''' <summary>
    ''' Constructor de la clase
    ''' </summary>
    Sub New()
        Me.AllowLowerCase = False
    End Sub

    ''' <summary>
    ''' Propiedad que indica si se ha de permitir las minusculas en los codigos
    ''' </summary>
    Public Property AllowLowerCase As Boolean Implements IRandomKeysGenerator.AllowLowerCase
        Get
            Return Me._AllowLowerCase
        End Get
        Set(ByVal value As Boolean)
            Me._AllowLowerCase = value
        End Set
    End Property

    ''' <summary>
    ''' generate a random key
    ''' </summary>
    ''' <returns>random key</returns>
    Overloads Function Generate() As String Implements IRandomKeysGenerator.Generate
        Dim random As Random = getRandom()
        Dim anotherKey As String = Me.Generate(DEFAULT_GROUP_LENGHT, DEFAULT_GROUP_NUMBER, random)
        Return anotherKey
    End Function

    ''' <summary>
    ''' Genera una clave aleatoria de la longitud asignada
    ''' </summary>
    ''' <paramref name="groupLength">long alguna longitud de clave</paramref>
    ''' <returns>Cadena con clave aleatoria</returns>
    Overloads Function Generate(ByVal groupLength As Integer, ByVal numberOfGroups As Integer) As String Implements IRandomKeysGenerator.Generate
        Dim random As Random = getRandom()
        Dim anotherKey As String = Me.Generate(groupLength, numberOfGroups, random)
        Return anotherKey
    End Function

    ''' <summary>
    ''' Genera una clave aleatoria en grupos
    ''' </summary>
    ''' <paramref name="groupLength">long Long de clave por grupo</paramref>
    '''  <paramref name="numberOfGroups">long Número de grupos</paramref>
    ''' <returns>Cadena con clave aleatoria</returns>
    Overloads Function Generate(ByVal groupLength As Integer, ByVal numberOfGroups As Integer, ByVal random As Random)
        ' Both arguments must be positive. The key length is their product, e.g. 4 groups of 6
        ' give 24 characters.
        If groupLength <= 0 Or numberOfGroups <= 0 Then
            Throw New Exception("Invalid parameters")
        End If

        Dim charTab As Char()() 'the array of available characters to use

        If Me.AllowLowerCase Then
            charTab = New Char()() {KEY_CHARS_LCASE.ToCharArray, KEY_CHARS_UCASE.ToCharArray, KEY_CHARS_NUMERIC.ToCharArray}
        Else
            charTab = New Char()() {KEY_CHARS_UCASE.ToCharArray, KEY_CHARS_NUMERIC.ToCharArray}
        End If


        Dim keyLenght As Integer = numberOfGroups * groupLength
        Dim keyLenghtMax As Integer = numberOfGroups * groupLength

        'Inicializacion de variables
        'Numero de caracteres disponibles para cada grupo
        Dim sizeOfGroups As Integer() = New Integer(charTab.Length - 1) {}
        Dim i As Integer
        For i = 0 To sizeOfGroups.Length - 1
            sizeOfGroups(i) = charTab(i).Length
        Next

        'Array auxiliar, que indica por orden los numeros de los grupos, para
        'simplificar el acceso
        Dim groupNumbers As Integer() = New Integer(charTab.Length - 1) {}
        For i = 0 To groupNumbers.Length - 1
            groupNumbers(i) = i
        Next

        Dim key As Char()
        If keyLenght < keyLenghtMax Then
            'El valor estara situado en algun lugar entre el minimo y el maximo,
            'a elegir de forma aleatoria
            key = New Char(random.Next(keyLenght - 1, keyLenghtMax)) {}
        Else
            key = New Char(keyLenght - 1) {}
        End If

        Dim index, grupoSel, posSel, posLast, numGroups As Integer
        'Obtenemos el numero de grupos disponibles
        numGroups = groupNumbers.Length - 1
        For i = 0 To key.Length - 1
            'Obtenemos el grupo en el que hay que obtener el caracter
            If numGroups = 0 Then
                index = 0
            Else
                ' Next excludes its upper bound, so only the first numGroups entries can be
                ' chosen, and the chosen one is then swapped to position numGroups. With lowercase
                ' off the group order is therefore fixed (upper, digit, digit, upper, upper,
                ' digit, ...), and only the characters inside each group are random.
                index = random.Next(0, numGroups)
            End If

            grupoSel = groupNumbers(index)
            posLast = sizeOfGroups(grupoSel) - 1
            If posLast = 0 Then
                posSel = 0
            Else
                ' The chosen character is swapped to the end of the group's live range and the
                ' range shrinks, so each position is used once before the group is refilled.
                ' charTab is built from new ToCharArray copies on every call, so this state does
                ' not carry from one key to the next.
                posSel = random.Next(0, posLast + 1)
            End If
            'assign the final character to the key
            key(i) = charTab(grupoSel)(posSel)

            If posLast = 0 Then
                'We have no more available characters in this group, we will
                'therefore mark this group for removal (or put it back)
                sizeOfGroups(grupoSel) = charTab(grupoSel).Length
            Else
                If posLast <> posSel Then
                    'and replace it with the last available
                    Dim tmp As Char = charTab(grupoSel)(posLast)
                    charTab(grupoSel)(posLast) = charTab(grupoSel)(posSel)
                    charTab(grupoSel)(posSel) = tmp
                End If
                'Decrement the number of available characters in this group
                sizeOfGroups(grupoSel) -= 1
            End If

            If numGroups = 0 Then
                'We reset the group array
                numGroups = groupNumbers.Length - 1
            Else
                If numGroups <> index Then
                    'replace the element in the array at index
                    Dim tmp As Integer = groupNumbers(numGroups)
                    groupNumbers(numGroups) = groupNumbers(index)
                    groupNumbers(index) = tmp
                End If
                'and we decrement the group count
                numGroups -= 1
            End If
        Next
        Return New String(key)
    End Function

    ''' <summary>
    ''' Funcion para generar un numero aleatorio, tal y como se almacenó en la
    ''' clase LicenseKey, Evitandonos asi la posibilidad de tener repetida la
    ''' misma clave.
    ''' </summary>
    ''' Devuelve un numero entero
    Private Function generateSeed() As Integer
        Dim seed As Integer = DateTime.Now.Millisecond
        If seed <> RandomKeysGenerator._lastseed Then
            RandomKeysGenerator._lastseed = seed
            Return seed
        Else
            ' Milliseconds run from 0 to 999. Waiting 20 ms moves the clock on so the retry yields
            ' a value different from the previous seed.
            Thread.Sleep(20)
            Return generateSeed()
        End If
    End Function

    Private Function getRandom() As Random
        'One random instance is enough
        If Not IsNothing(_random) Then
            Return _random
        Else
            Dim seed As Integer = generateSeed()
            _random = New CryptoRandom(seed)
            Return _random
        End If
    End Function

    ' Random whose samples come from a cryptographic generator
    Private Class CryptoRandom
        Inherits Random

        ''' <summary>
        ''' Values drawn through Next(min, max) come from Sample below, so they come from this
        ''' generator and not from the seed given to the base class.
        ''' </summary>
        Private ReadOnly _rng As New RNGCryptoServiceProvider()

        Sub New(ByVal seed As Integer)
            MyBase.New(seed)
        End Sub

        Protected Overrides Function Sample() As Double
            Dim bytes(7) As Byte
            _rng.GetBytes(bytes)
            ' Keeps the top 53 bits and divides by 2^53 (9007199254740992), giving a double in [0,
            ' 1) where every value is exact.
            Return CDbl(BitConverter.ToUInt64(bytes, 0) >> 11) / 9007199254740992.0
        End Function
    End Class

End Class
End Namespace

''' <summary>
''' One character of the line. Until it is recognised it stays NoDetectado, shown as configured in
''' ConfigMostrarCaracteres.
''' </summary>
Public Class CaracterCMC7
    Implements ICMC7Character

    Public Property Delimitation As ICharacterDelimitation Implements ICMC7Character.Delimitation
    Public Property Character As EnumCMC7 = EnumCMC7.NoDetectado Implements ICMC7Character.Character
    Public Property Confidence As Decimal Implements ICMC7Character.Confidence

    Public ReadOnly Property Value As String Implements ICMC7Character.Value
        Get
            Return ConfigMostrarCaracteres.ConfiguracionMostrarCaracteres(Character)
        End Get
    End Property
End Class

''' <summary>
''' The box of one character in the image, in pixels.
''' </summary>
Public Class DelimitacionDeCaracter
    Implements ICharacterDelimitation

    Public Property Left As Integer Implements ICharacterDelimitation.Left
    Public Property Top As Integer Implements ICharacterDelimitation.Top
    Public Property Width As Integer Implements ICharacterDelimitation.Width
    Public Property Height As Integer Implements ICharacterDelimitation.Height
End Class

''' <summary>
''' Rectángulo que delimita un carácter en la imagen, en píxeles.
''' </summary>
Public Interface ICharacterDelimitation
    Property Left() As Integer
    Property Top() As Integer
    Property Width() As Integer
    Property Height() As Integer
End Interface

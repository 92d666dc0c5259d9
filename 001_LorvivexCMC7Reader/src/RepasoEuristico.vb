Imports System.Math
Imports Lorvivex.CMC7Reader.Interfaces


Friend Class RepasoEuristico
    ''' <summary>
    ''' Handles every entry at a position listed in InfoCaracter.PosicionesEspeciales whose
    ''' confidence is 0.9 or less, and returns the same LecturaCMC7 it was given after
    ''' TratarCaracterEspecial has set those entries.
    ''' </summary>
    Friend Function Repasar(Lista As LecturaCMC7) As LecturaCMC7
        If IsNothing(Lista) Then
            Throw New ArgumentNullException("La lista no puede ser nula")
        End If

        Dim i As Integer = 0
        Dim elto As ICMC7Character

        For i = 0 To Lista.CMC7Characters.Count - 1
            elto = Lista.CMC7Characters.Item(i)
            If elto.Confidence > 0.9 Then Continue For
            If Not InfoCaracter.PosicionesEspeciales.Contains(i) Then Continue For
            TratarCaracterEspecial(elto, i)
        Next

        Return Lista
    End Function

    ''' <summary>
    ''' Each special position expects one symbol. A read that already agrees is confirmed at 1.0,
    ''' and any other read is replaced by that symbol at 0.4; at index 29, S2 read at 0.7 becomes
    ''' 1.0, while a digit becomes S2 at 0.4.
    ''' </summary>
    Private Sub TratarCaracterEspecial(ByRef elto As ICMC7Character, index As Integer)
        Dim carCMC7 As EnumCMC7 = EnumCMC7.NoDetectado

        Select Case index
            Case 0, 13
                carCMC7 = EnumCMC7.S3
            Case 8, 18
                carCMC7 = EnumCMC7.S5
            Case 29
                carCMC7 = EnumCMC7.S2
            Case 34
                carCMC7 = EnumCMC7.S1
        End Select

        If elto.Character = carCMC7 Then
            elto.Confidence = 1.0
            Return
        End If

        elto.Character = carCMC7
        elto.Confidence = 0.4
    End Sub
End Class

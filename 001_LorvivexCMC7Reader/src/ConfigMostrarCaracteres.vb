''' <summary>
''' Builds, once on first use of the module, the lookup from each EnumCMC7 value to its display
''' text. Digits map to their own character, S1 to S5 map to bracketed tags, and NoDetectado maps to
''' an underscore.
''' </summary>
Friend Module ConfigMostrarCaracteres

    Friend Property ConfiguracionMostrarCaracteres As Dictionary(Of EnumCMC7, String)

    Sub New()
        ConfiguracionMostrarCaracteres = New Dictionary(Of EnumCMC7, String) From _
            {{EnumCMC7.NoDetectado, "_"}, _
            {EnumCMC7.Cero, "0"}, _
            {EnumCMC7.Uno, "1"}, _
            {EnumCMC7.Dos, "2"}, _
            {EnumCMC7.Tres, "3"}, _
            {EnumCMC7.Cuatro, "4"}, _
            {EnumCMC7.Cinco, "5"}, _
            {EnumCMC7.Seis, "6"}, _
            {EnumCMC7.Siete, "7"}, _
            {EnumCMC7.Ocho, "8"}, _
            {EnumCMC7.Nueve, "9"}, _
            {EnumCMC7.S1, "[S1]"}, _
            {EnumCMC7.S2, "[S2]"}, _
            {EnumCMC7.S3, "[S3]"}, _
            {EnumCMC7.S4, "[S4]"}, _
            {EnumCMC7.S5, "[S5]"}}

    End Sub

End Module

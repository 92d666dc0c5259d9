Imports IntercaladorSV600Boton

Public Class IniTests

    Private Function NewIni(text As String) As ClsIni
        Dim path = IO.Path.Combine(NewTempFolder(), "t.ini")
        File.WriteAllText(path, text)
        Return New ClsIni(path)
    End Function

    <Fact>
    Public Sub SectionKeepsLastValueAndListsNamesAndValues()
        Dim ini = NewIni("[A]" & vbLf & "a=1" & vbLf & "b=22" & vbLf & "[B]" & vbLf & "c=3" & vbLf)
        Assert.Equal({"a", "1", "b", "22"}, ini.ReadSection_Base("a"))
        Assert.Equal({"A", "B"}, ini.ReadSections())
        Assert.Equal({Nothing}, ini.ReadSection_Base("missing"))
    End Sub

    <Fact>
    Public Sub EntriesMatchWithoutCaseAndFallBackToDefault()
        Dim ini = NewIni("[Datos]" & vbLf & "Clave = valor " & vbLf)
        Assert.Equal("valor", ini.ReadEntry_Base("DATOS", "clave"))
        Assert.Equal("def", ini.ReadEntry_Base("Datos", "otra", "def"))
        Assert.Equal("def", ini.ReadEntry_Base("Nada", "Clave", "def"))
    End Sub

    <Fact>
    Public Sub WritesCreateAndDeleteKeysAndSections()
        Dim path = IO.Path.Combine(NewTempFolder(), "nuevo.ini")
        Dim ini As New ClsIni(path)
        ini.WriteEntry_Base("S1", "k1", "v1")
        ini.WriteEntry_Base("S1", "k2", "v2")
        ini.WriteEntry_Base("S2", "k", "x")
        ini.WriteEntry_Base("s1", "k1", "nuevo")
        Assert.Equal({"k1", "nuevo", "k2", "v2"}, ini.ReadSection_Base("S1"))

        ini.DeleteKey_Base("S1", "k2")
        Assert.Equal({"k1", "nuevo"}, ini.ReadSection_Base("S1"))
        ini.DeleteSection_Base("S1")
        Assert.Equal({"S2"}, ini.ReadSections())
        Assert.True(ini.ExisteEntrada_Base("S2", "k"))
    End Sub
End Class

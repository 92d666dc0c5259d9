''' <summary>
''' Registers the GdPicture keys before the imaging object is used.
''' </summary>
Friend Class GDPictureLicenser
    Private Property keyV7 As String = "YOUR-GDPICTURE-V7-LICENSE-KEY"
    Private Property keyV8 As String = "YOUR-GDPICTURE-V8-LICENSE-KEY"
    Private Property keyV9 As String = "YOUR-GDPICTURE-V9-LICENSE-KEY"

    Friend Sub SetGDPictureKey()
        Dim Gdp = New GdPicture9.LicenseManager()
        Gdp.RegisterKEY(keyV7)
        Gdp.RegisterKEY(keyV8)
        Gdp.RegisterKEY(keyV9)
    End Sub
End Class

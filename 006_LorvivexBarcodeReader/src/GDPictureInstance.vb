' Registers license keys and creates the single imaging object that every scanner class shares.
Imports GdPicture9
Friend Class GDPictureInstance

    Public Shared Property GDPicture As GdPicture9.GdPictureImaging
    Private Shared Property keyV7 As String = "YOUR-GDPICTURE-V7-LICENSE-KEY"
    Private Shared Property keyV8 As String = "YOUR-GDPICTURE-V8-LICENSE-KEY"
    Private Shared Property keyV9 As String = "YOUR-GDPICTURE-V9-LICENSE-KEY"

    ''' <summary>
    ''' A shared constructor runs once, before the first use of GDPicture, so all three keys are
    ''' registered before the imaging object is created.
    ''' </summary>
    Shared Sub New()
        Dim Gdp = New GdPicture9.LicenseManager()
        Gdp.RegisterKEY(keyV7)
        Gdp.RegisterKEY(keyV8)
        Gdp.RegisterKEY(keyV9)
        GDPicture = New GdPicture9.GdPictureImaging()
    End Sub

End Class

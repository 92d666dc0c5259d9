Imports Microsoft.Practices.Unity

Namespace Main
    ''' <summary>
    ''' Contenedor compartido con las implementaciones de Misc.
    ''' </summary>
    Public NotInheritable Class MiscIoC
        ''' <summary>
        ''' Built once, the first time the class is used, and then shared by every caller that
        ''' resolves through it.
        ''' </summary>
        Public Shared ReadOnly Property Container As IUnityContainer = CreateContainer()

        Private Shared Function CreateContainer() As IUnityContainer
            Dim c As New UnityContainer()
            ' Registered with no lifetime manager, so each Resolve gives a new instance of the
            ' mapped class.
            c.RegisterType(Of IHashCalculator, HashCalculator)()
            c.RegisterType(Of ISysInfoExtractor, SysInfoExtractor)()
            c.RegisterType(Of IOfficeInfoExtractor, OfficeInfoExtractor)()
            c.RegisterType(Of ILicenseFile, LicenseFile)()
            Return c
        End Function
    End Class
End Namespace

''' <summary>
''' Public entry point that picks one of two licence routes from a flag. True requests execution
''' through ControlLicencias, false only checks it. The chosen result is returned unchanged.
''' </summary>
Public Class LicenseManager
    Private Property ControlLicencias() As ControlLicencias

    Public Sub New()
        ControlLicencias = New ControlLicencias
    End Sub

    Public Function CheckLicencia(PedirSiNoSeTiene As Boolean) As Boolean
        If (PedirSiNoSeTiene = True) Then
            Return ConsultarLicenciaYPedirlaSiNoSeTiene()
        End If

        Return ConsultarLicenciaSinTomarAccionesSiNoSeTiene()
    End Function

    Private Function ConsultarLicenciaSinTomarAccionesSiNoSeTiene() As Boolean
        Return ControlLicencias.ComprobacionEjecucion()
    End Function

    Private Function ConsultarLicenciaYPedirlaSiNoSeTiene() As Boolean
        Return ControlLicencias.SolicitudEjecucion()
    End Function

End Class

Imports Lorvivex.LicenseManagementSystem.ZaldaRen.Interfaces

Partial Friend Class ControlLicencias
    ''' <summary>
    ''' Each agent answer code to its handler; a code without a handler of its own gets NothingValue.
    ''' </summary>
    Private Sub llenarDiccionarioConGestores()
        ' Every value of EnumResponseCode is first given NothingValue, so any defined code finds a
        ' handler in _Acciones; the assignments after the loop then replace that default for the
        ' codes that have their own handler, and putting the loop after them would wipe those
        ' handlers out again.
        For Each code As EnumResponseCode In [Enum].GetValues(GetType(EnumResponseCode))
            _Acciones(code) = AddressOf _ComportamientoLicencias.NothingValue
        Next
        _Acciones(EnumResponseCode.OperationGranted) = AddressOf _ComportamientoLicencias.OperationGranted
        ' SecurityFail is routed to AgentNotFound, a handler whose name differs from the code's;
        ' keep this pairing in mind when renaming either side.
        _Acciones(EnumResponseCode.SecurityFail) = AddressOf _ComportamientoLicencias.AgentNotFound
        _Acciones(EnumResponseCode.CancelledByUser) = AddressOf _ComportamientoLicencias.CancelledByUser
        _Acciones(EnumResponseCode.IOFail) = AddressOf _ComportamientoLicencias.IOFail
        _Acciones(EnumResponseCode.NotImplPoperation) = AddressOf _ComportamientoLicencias.NotImplementedRequest
        _Acciones(EnumResponseCode.PreactivatedRejected) = AddressOf _ComportamientoLicencias.PreactivatedKeyRejected
        _Acciones(EnumResponseCode.Serialize) = AddressOf _ComportamientoLicencias.ProblemSerializingLicenseFile
        _Acciones(EnumResponseCode.ThisFileIsNotForMe) = AddressOf _ComportamientoLicencias.ThisFileIsNotForMe
        _Acciones(EnumResponseCode.Unauthorized) = AddressOf _ComportamientoLicencias.Unauthorized
        _Acciones(EnumResponseCode.UnauthorizedAccess) = AddressOf _ComportamientoLicencias.UnauthorizedAccess
        ' WebOperationFail goes to WebOperations; the handler names do not always repeat the code
        ' names, so match them by this table and not by spelling.
        _Acciones(EnumResponseCode.WebOperationFail) = AddressOf _ComportamientoLicencias.WebOperations
        _Acciones(EnumResponseCode.WebserviceTimeOut) = AddressOf _ComportamientoLicencias.WebserviceTimeOut
    End Sub
End Class

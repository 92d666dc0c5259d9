' Contacts the licence agent and records the outcome in EstadoLicencia. SolicitudEjecucion sends
' CanIRun with product, version, major version and mode, then passes the response to
' ProcesarRespuesta. ProcesarRespuesta runs the handler for the response code, may prompt and
' retry, and stores expiry and demo status when permission is given. ComprobacionEjecucion sends
' HaveIRight with product and major version and only sets permission, with no handlers or retries.
' Both return True at once when permission is already held, so the agent is contacted only until a
' grant is recorded.
Imports System.ServiceModel
Imports Lorvivex.LicenseManagementSystem.ZaldaRen.Interfaces
Imports Lorvivex.LicenseManagementSystem.ZaldaRen.Main

Partial Friend Class ControlLicencias
    Private ReadOnly _ProductName As String
    Private ReadOnly _VersionId As Integer
    Private ReadOnly _MayorVersion As Integer
    Private ReadOnly _ModeId As Integer
    Private ReadOnly _Agente As IAgent

    ''' <summary>
    ''' These are the function names passed to IAgent.InvokeFunction; CanIRun is sent four strings
    ''' and HaveIRight two.
    ''' </summary>
    Private ReadOnly _CanIRun As String = "CanIRun"
    Private ReadOnly _HaveIRight As String = "HaveIRight"

    Private ReadOnly _ComportamientoLicencias As New ComportamientoLicencias

    Private Delegate Sub GestordeIResponses()

    ''' <summary>
    ''' ProcesarRespuesta indexes this table by response code. The constructor calls
    ''' llenarDiccionarioConGestores before any lookup can happen.
    ''' </summary>
    Private ReadOnly _Acciones As New Dictionary(Of EnumResponseCode, GestordeIResponses)

    Friend Sub New()
        'Parametros de Ejecución para este producto
        _VersionId = 32
        ' These four values make up the CanIRun argument list; only the product name and major
        ' version are sent with HaveIRight.
        _MayorVersion = 1
        _ModeId = 2
        _ProductName = "BarcodeReader"


        llenarDiccionarioConGestores()
        _Agente = New Agent
    End Sub

    Friend Function SolicitudEjecucion() As Boolean
        ' Once permission is granted, this early return means no further agent calls, prompts or
        ' retries happen while the shared state holds True.
        If (EstadoLicencia.PermisoEjecutar = True) Then Return True
        ' VB arrays are declared by upper bound, so (3) gives four slots, 0 to 3.
        Dim ArgInvocacion(3) As String
        ArgInvocacion(0) = _ProductName
        ArgInvocacion(1) = _VersionId.ToString
        ArgInvocacion(2) = _MayorVersion.ToString
        ArgInvocacion(3) = _ModeId.ToString


        Dim r As IResponse
        Try
            r = _Agente.InvokeFunction(_CanIRun, ArgInvocacion)
        Catch CnEx As EndpointNotFoundException
            ' Only an unreachable endpoint is handled here: the user is told, permission is denied
            ' and the message appended. Any other exception from InvokeFunction propagates to the
            ' caller.
            Dim Respuesta As String = "No se ha podido conectar con el servidor para validar su licencia." & Environment.NewLine
            Respuesta += "Asegurese de que cuenta con una conexión a Internet y reintente en unos minutos"
            MsgBox(Respuesta)
            EstadoLicencia.PermisoEjecutar = False
            EstadoLicencia.TextoParaIntegrador += "Se necesita conexión a internet para validar su licencia"
            EstadoLicencia.DeboReintentar = False
            EstadoLicencia.Intentos = 1
            Return False
        End Try

        ' Runs the handler and any retries before returning; the value returned is this first
        ' response's Response flag, not the outcome of a nested retry.
        ProcesarRespuesta(r)
        Return r.Response

    End Function

    Friend Function ComprobacionEjecucion() As Boolean
        If (EstadoLicencia.PermisoEjecutar = True) Then Return True

        Dim ArgInvocacion(1) As String
        ArgInvocacion(0) = _ProductName
        ArgInvocacion(1) = _MayorVersion.ToString


        Dim r As IResponse
        Try
            r = _Agente.InvokeFunction(_HaveIRight, ArgInvocacion)
            ' Only a positive answer is cached in the shared state. A negative one leaves
            ' PermisoEjecutar False, which it must already be given the early return.
            If (r.Response = True) Then EstadoLicencia.PermisoEjecutar = True
            Return r.Response
        Catch
            ' This catches every exception, not only endpoint failures, so any problem reaching
            ' the agent shows a message box and yields False.
            Dim Respuesta As String = "Ocurrió un problema con al contactar con el agente de licencias" & Environment.NewLine
            Respuesta += "Asegurese de que cuenta con una conexión a Internet y reintente en unos minutos"
            MsgBox(Respuesta)
            EstadoLicencia.PermisoEjecutar = False
            EstadoLicencia.TextoParaIntegrador += "Ocurrió un problema al contactar con el agente de licencias. ¿Está instalado y actualizado?"
            EstadoLicencia.DeboReintentar = False
            EstadoLicencia.Intentos = 1
            Return False
        End Try

    End Function

    Private Sub ProcesarRespuesta(respuesta As IResponse)

        ' The handler must run first, because the retry test below reads the DeboReintentar and
        ' Intentos values it has just written.
        _Acciones(respuesta.Code).Invoke()        'Ejecuto la acción que se deriva de la respuesta

        ' Starting from Intentos 1, the first rejection raises it to 2 and retries, and the second
        ' raises it to 3 and retries. The third fails the < 3 test and stops, giving three CanIRun
        ' calls at most. The nested call's result is ignored, since it updates the shared state
        ' itself.
        If (EstadoLicencia.DeboReintentar = True AndAlso EstadoLicencia.Intentos < 3) Then  'Si debo reintentar
            EstadoLicencia.Intentos += 1
            Dim Reintenta As String = "Parece que su clave preactivada o su combinación de Usuario/Password es erronea." & Environment.NewLine
            Reintenta += "Por favor intentelo de nuevo."
            MsgBox(Reintenta)
            SolicitudEjecucion()                                           'Lo vuelvo a intentar
        End If

        If (respuesta.Response = True) Then                          'Marco las licencias si se me ha dado permiso
            ' A missing expiry date is treated as never expiring and stored as Date.MaxValue.
            If IsNothing(respuesta.ExpireDate) Then
                EstadoLicencia.FechaCaducidad = Date.MaxValue
            Else
                EstadoLicencia.FechaCaducidad = CDate(respuesta.ExpireDate)   'En Cualquier caso, si se me dá permiso, hay licencia
            End If
            EstadoLicencia.EsDemo = verSiEsDemo(respuesta)
        End If

    End Sub

    ''' <summary>
    ''' Annual guest, monthly guest and preactivated licences count as demo; every other type
    ''' returns False.
    ''' </summary>
    Private Function verSiEsDemo(respuesta As IResponse) As Boolean
        If (respuesta.LicenseType = EnumlicenseType.AnnualGuest OrElse respuesta.LicenseType = EnumlicenseType.MonthlyGuest OrElse
            respuesta.LicenseType = EnumlicenseType.Preactivated) Then Return True
        Return False
    End Function

End Class

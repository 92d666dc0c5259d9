Imports Lorvivex.LicenseManagementSystem.ZaldaRen.Interfaces
Imports Lorvivex.LicenseManagementSystem.ZaldaRen.Main
Imports System.ServiceModel

Partial Friend Class ControlLicencias

#Region "CabeceraClase"

    ''' <summary>
    ''' Parameterless handler signature matching the ComportamientoLicencias subs stored in
    ''' _Acciones.
    ''' </summary>
    Private Delegate Sub GestordeIResponses()
    'Campos
    Private ReadOnly _ProductName As String
    Private ReadOnly _VersionId As Integer
    Private ReadOnly _MayorVersion As Integer
    Private ReadOnly _ModeId As Integer
    Private ReadOnly _Agente As IAgent
    ''' <summary>
    ''' Function names sent to the agent through InvokeFunction.
    ''' </summary>
    Private ReadOnly _CanIRun As String = "CanIRun"
    Private ReadOnly _HaveIRight As String = "HaveIRight"
    Private ReadOnly _ComportamientoLicencias As New ComportamientoLicencias
    ''' <summary>
    ''' Map from response code to handler; ProcesarRespuesta reads it with Item, which throws
    ''' KeyNotFoundException for a code without a handler.
    ''' </summary>
    Private ReadOnly _Acciones As New Dictionary(Of EnumResponseCode, GestordeIResponses)
#End Region

    ''' <summary>
    ''' Fixed identity sent to the agent; the handler map is filled before the agent is created.
    ''' </summary>
    Friend Sub New()
        'Valores fijos
        _VersionId = 29
        _MayorVersion = 1
        _ModeId = 2
        _ProductName = "CMC7"
        llenarDiccionarioConGestores()
        _Agente = New Agent()

    End Sub

    ''' <summary>
    ''' Skips the agent once EstadoLicencia already allows execution. Otherwise it sends CanIRun
    ''' with product, version id, major version and mode id, here CMC7, 29, 1 and 2, and lets
    ''' ProcesarRespuesta update the shared state.
    ''' </summary>
    Friend Function SolicitudEjecucion() As Boolean
        'Al no dispoer de la información sobre otros parámetros los 
        ' estamos ignorando en esta fase.
        If EstadoLicencia.PermisoEjecutar Then Return True
        Dim parameters() As String = {_ProductName, _VersionId.ToString, _MayorVersion.ToString, _ModeId.ToString}
        Dim respuesta As IResponse

        Try
            respuesta = _Agente.InvokeFunction(_CanIRun, parameters)
        Catch e As EndpointNotFoundException
            Dim mensaje As String = "No se ha podido conectar con el servidor para validar su licencia." & Environment.NewLine
            mensaje += "Asegurese de que cuenta con una conexión a Internet y reintente en unos minutos"
            MsgBox(mensaje)
            EstadoLicencia.PermisoEjecutar = False
            EstadoLicencia.TextoParaIntegrador += "Se necesita conexión a internet para validar su licencia"
            EstadoLicencia.DeboReintentar = False
            EstadoLicencia.Intentos = 1
            ' Exit Function returns the Boolean default, False; exceptions other than
            ' EndpointNotFoundException are not caught here.
            Exit Function
        End Try

        ProcesarRespuesta(respuesta)

        ' The value comes from this call's response; a retry run inside ProcesarRespuesta changes
        ' EstadoLicencia but not this value.
        Return respuesta.Response
    End Function

    ''' <summary>
    ''' A lighter check that sends only product and major version; a True answer sets the shared
    ''' permission, so later calls return at once. Any exception shows a message and returns False.
    ''' </summary>
    Friend Function ComprobacionEjecucion() As Boolean
        If EstadoLicencia.PermisoEjecutar Then Return True

        Dim valoresDeIdentidad() As String = {_ProductName, _MayorVersion.ToString}
        Dim respuesta As IResponse
        Try
            respuesta = _Agente.InvokeFunction(_HaveIRight, valoresDeIdentidad)

            If respuesta.Response Then
                EstadoLicencia.PermisoEjecutar = True
            End If
            Return respuesta.Response
        Catch
            Dim mensaje As String = "Ocurrió un problema con al contactar con el agente de licencias" & Environment.NewLine
            mensaje += "Asegurese de que cuenta con una conexión a Internet y reintente en unos minutos"
            MsgBox(mensaje)
            EstadoLicencia.PermisoEjecutar = False
            EstadoLicencia.TextoParaIntegrador += "Ocurrió un problema al contactar con el agente de licencias. ¿Está instalado y actualizado?"
            EstadoLicencia.DeboReintentar = False
            EstadoLicencia.Intentos = 1
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Runs the handler for the response code first, because it sets DeboReintentar and Intentos,
    ''' which the retry step reads. With Intentos starting at 1, consecutive rejections retry at 1
    ''' and 2 and stop at 3, so at most two recursive SolicitudEjecucion calls follow.
    ''' </summary>
    Private Sub ProcesarRespuesta(respuesta As IResponse)
        '1° ejecutamos la parte del agente, representando seteo de variables
        _Acciones.Item(respuesta.Code).Invoke()
        '2° en el caso de que se deba gestionar un reintento, adicionamos el contador
        If EstadoLicencia.DeboReintentar AndAlso EstadoLicencia.Intentos < 3 Then
            EstadoLicencia.Intentos += 1
            Dim mensaje As String = "Parece que su clave preactivada o su combinación de Usuario/Password es erronea." & Environment.NewLine
            mensaje += "Por favor intentelo de nuevo."
            MsgBox(mensaje)
            SolicitudEjecucion()
        End If

        If respuesta.Response Then 'Si se me dió permiso
            'Sólo en caso de que la respuesta sea positiva, se modifica la expiración.
            If IsNothing(respuesta.ExpireDate) Then
                EstadoLicencia.FechaCaducidad = Date.MaxValue
            Else
                EstadoLicencia.FechaCaducidad = CDate(respuesta.ExpireDate)
            End If
            EstadoLicencia.EsDemo = verSiEsDemo(respuesta)
        End If

    End Sub

    ''' <summary>
    ''' Demo, trial and testing license types all count as demo; any other type does not.
    ''' </summary>
    Private Function verSiEsDemo(respuesta As IResponse) As Boolean
        If respuesta.LicenseType = EnumlicenseType.demo OrElse
        respuesta.LicenseType = EnumlicenseType.trial OrElse
        respuesta.LicenseType = EnumlicenseType.testing Then
            Return True
        Else
            Return False
        End If
    End Function

End Class

Imports Lorvivex.LicenseManagementSystem.ZaldaRen.Interfaces

''' <summary>
''' Handlers for agent response codes, each writing the shared EstadoLicencia state: execute
''' permission, message for the integrator, retry flag and attempt counter. ControlLicencias runs
''' one per response before it deals with retries and expiry.
''' </summary>
Public Class ComportamientoLicencias
    ''' <summary>
    ''' Modifica el estado de la licencia según el valor de la respuesta recibida.
    ''' </summary>
    Friend Sub OperationGranted()
        ' The only handler that grants execution; it clears the message and resets the counter.
        EstadoLicencia.PermisoEjecutar = True
        EstadoLicencia.TextoParaIntegrador = String.Empty
        EstadoLicencia.DeboReintentar = False
        ' Resetting Intentos to 1 gives a later rejection the full set of retries in
        ' ProcesarRespuesta.
        EstadoLicencia.Intentos = 1
    End Sub

    Friend Sub AgentNotFound()
        EstadoLicencia.PermisoEjecutar = False
        EstadoLicencia.TextoParaIntegrador = "El agente de licencias Lorvivex No está presente en el equipo"
        EstadoLicencia.DeboReintentar = False
        EstadoLicencia.Intentos = 1
    End Sub

    Friend Sub CancelledByUser()
        EstadoLicencia.PermisoEjecutar = False
        EstadoLicencia.TextoParaIntegrador = "El Usuario ha cancelado el proceso de Registro"
        EstadoLicencia.DeboReintentar = False
        EstadoLicencia.Intentos = 1
    End Sub

    Friend Sub IOFail()
        EstadoLicencia.PermisoEjecutar = False
        EstadoLicencia.TextoParaIntegrador = "Ha ocurrido un error al grabar/leer el archivo de licencias"
        EstadoLicencia.DeboReintentar = False
        EstadoLicencia.Intentos = 1
    End Sub

    Friend Sub NothingValue()
        EstadoLicencia.PermisoEjecutar = False
        EstadoLicencia.TextoParaIntegrador = "Error sin determinar"
        EstadoLicencia.DeboReintentar = False
        EstadoLicencia.Intentos = 1
    End Sub

    Friend Sub NotImplementedRequest()
        EstadoLicencia.PermisoEjecutar = False
        EstadoLicencia.TextoParaIntegrador = "Error en la comunicación con la interfaz del agente"
        EstadoLicencia.DeboReintentar = False
        EstadoLicencia.Intentos = 1
    End Sub

    ''' <summary>
    ''' Unlike most handlers, this one and Unauthorized ask for a retry and leave Intentos
    ''' untouched, so ProcesarRespuesta's counter keeps growing across consecutive rejections
    ''' instead of restarting at 1.
    ''' </summary>
    Friend Sub PreactivatedKeyRejected()
        EstadoLicencia.PermisoEjecutar = False
        EstadoLicencia.TextoParaIntegrador = "Su clave ha sido rechazada"
        EstadoLicencia.DeboReintentar = True
    End Sub

    Friend Sub ProblemSerializingLicenseFile()
        EstadoLicencia.PermisoEjecutar = False
        EstadoLicencia.TextoParaIntegrador = "Error de formato en el archivo de licencias"
        EstadoLicencia.DeboReintentar = False
        EstadoLicencia.Intentos = 1
    End Sub

    ''' <summary>
    ''' Denies execution when the license file belongs to another identity; the second line of the
    ''' message asks for reactivation.
    ''' </summary>
    Friend Sub ThisFileIsNotForMe()
        EstadoLicencia.PermisoEjecutar = False
        EstadoLicencia.TextoParaIntegrador = "Archivo de licencias de identidad desconocida." & Environment.NewLine
        EstadoLicencia.TextoParaIntegrador += "Necesita reactivar la licencia"
        EstadoLicencia.DeboReintentar = False
        EstadoLicencia.Intentos = 1
    End Sub


    ''' <summary>
    ''' Wrong credentials: a retry is requested and the counter is kept as it is, the same as for a
    ''' rejected preactivated key.
    ''' </summary>
    Friend Sub Unauthorized()
        EstadoLicencia.PermisoEjecutar = False
        EstadoLicencia.TextoParaIntegrador = "No tiene autorización para ejecutar core: Usuario/Password incorrecto"
        EstadoLicencia.DeboReintentar = True
    End Sub

    Friend Sub UnauthorizedAccess()
        EstadoLicencia.PermisoEjecutar = False
        EstadoLicencia.TextoParaIntegrador = "Problemas con los permisos"
        EstadoLicencia.DeboReintentar = False
        EstadoLicencia.Intentos = 1
    End Sub

    ''' <summary>
    ''' Execution stays denied while the user is sent to the license web; the two-line message tells
    ''' the integrator to restart afterwards.
    ''' </summary>
    Friend Sub WebOperations()
        EstadoLicencia.PermisoEjecutar = False
        EstadoLicencia.TextoParaIntegrador = "Se ha redireccionado al usuario a la web de licencias" & Environment.NewLine
        EstadoLicencia.TextoParaIntegrador += "Se recomienda reiniciar la aplicación cuando el usuario termine"
        EstadoLicencia.DeboReintentar = False
        EstadoLicencia.Intentos = 1
    End Sub

    Friend Sub WebserviceTimeOut()
        EstadoLicencia.PermisoEjecutar = False
        ' Appends with += instead of assigning, so any text already in TextoParaIntegrador stays
        ' in front of this message.
        EstadoLicencia.TextoParaIntegrador += "Se necesita conexión a internet para validar su licencia"
        EstadoLicencia.DeboReintentar = False
        EstadoLicencia.Intentos = 1
    End Sub
End Class

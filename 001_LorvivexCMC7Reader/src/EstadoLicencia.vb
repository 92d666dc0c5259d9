''' <summary>
''' Holds the licence state as module-wide values that every caller in the assembly shares, through
''' plain get/set properties with no checks. A licence consultation writes the permission, the
''' message for the integrator, the retry flag and the attempt count, and callers read them
''' afterwards. The values change only when something assigns them.
''' </summary>
Friend Module EstadoLicencia
    Private _permisoEjecutar As Boolean = False
    Friend Property PermisoEjecutar() As Boolean
        Get
            Return _permisoEjecutar
        End Get
        Set(value As Boolean)
            _permisoEjecutar = value
        End Set
    End Property

    ''' <summary>
    ''' This initial text is what callers read until a consultation assigns or appends to the
    ''' message.
    ''' </summary>
    Private _textoParaIntegrador As String = "Aún no consultada"
    Friend Property TextoParaIntegrador() As String
        Get
            Return _textoParaIntegrador
        End Get
        Set(value As String)
            _textoParaIntegrador = value
        End Set
    End Property

    Private _deboReintentar As Boolean = False
    Friend Property DeboReintentar() As Boolean
        Get
            Return _deboReintentar
        End Get
        Set(value As Boolean)
            _deboReintentar = value
        End Set
    End Property

    ''' <summary>
    ''' The attempt counter starts at 1, not 0.
    ''' </summary>
    Private _Intentos As Integer = 1
    Friend Property Intentos() As Integer
        Get
            Return _Intentos
        End Get
        Set(value As Integer)
            _Intentos = value
        End Set
    End Property

    ''' <summary>
    ''' Nothing on a Date gives its default value, Date.MinValue, so an unset expiry reads as that
    ''' date and not as a null.
    ''' </summary>
    Private _FechaCaducidad As Date = Nothing
    Friend Property FechaCaducidad() As Date
        Get
            Return _FechaCaducidad
        End Get
        Set(value As Date)
            _FechaCaducidad = value
        End Set
    End Property

    Private _EsDemo As Boolean = False
    Public Property EsDemo() As Boolean
        Get
            Return _EsDemo
        End Get
        Set(value As Boolean)
            _EsDemo = value
        End Set
    End Property
End Module

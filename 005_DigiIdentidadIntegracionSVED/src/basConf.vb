Imports LorvivexConfig_3_0_3
Public Module basConf
    ''' <summary>
    ''' Carga de acceso a LorvivexConfig
    ''' </summary>
    Private _mConfEN As Identidad
    ''' <summary>
    ''' Identidad is created on first use. If its constructor throws, the error reaches the caller
    ''' and the next access tries again.
    ''' </summary>
    Public ReadOnly Property ConfEN() As Identidad
        Get
            Try
                If _mConfEN Is Nothing Then
                    _mConfEN = New Identidad
                End If
            Catch ex As Exception
                Throw
            End Try
            Return _mConfEN
        End Get
    End Property

    ''' <summary>
    ''' Obtener la ruta de las imágenes procesadas
    ''' </summary>
    Public Function RutaImagenesProcesadasLorvivexConfig() As String
        ' An empty folder setting shows a message and returns an empty string, which callers treat
        ' as not configured.
        Dim vRta As String = String.Empty
        vRta = ConfEN.Carpetas.DocUni.Identidad
        If String.IsNullOrEmpty(vRta) Then
            Dim msg As String = "El directorio destino de las imágenes no está configurado."
            System.Windows.MessageBox.Show(msg)
            Return String.Empty
        Else
            Return vRta
        End If
    End Function
End Module

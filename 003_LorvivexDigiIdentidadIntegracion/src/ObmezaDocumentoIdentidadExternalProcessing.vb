' Plugs the identity-document pipeline into the Enlace Lorvivex setup. The constructor loads that
' configuration and refuses to start unless it is usable, and GuardarDocumento then writes each
' scanned document out. Saving runs in a fixed sequence over the same document: register files for
' cleanup, save a debug copy, insert the record into the database, write images to the configured
' folder, generate the ini file, then clean up. A failure in any step logs the exception and
' reports it through the error message instead of throwing.
Option Compare Text

Public Class ObmezaDocumentoIdentidadExternalProcessing
    Inherits Global.Lorvivex.DigiIdentidad.Integracion.EscanIdentidad.ObmezaDocumentoIdentidadExternalProcessing
    Private _confEN As ILorvivexConfig_3_0_1.IEnlaceLorvivex = Nothing
    Private _listaArchivos2Borrar As IList(Of String) = Nothing


    Sub New()
        MyBase.New()
        SimpleLog.Log(System.Reflection.Assembly.GetExecutingAssembly.GetName.Name & " iniciando constructor ...")
        ' A factory failure is logged and rethrown as ConfigurationErrorsException with the
        ' original as inner exception, so the checks below never run with _confEN unset.
        Try
            Dim objClsConfig As New ILorvivexConfig_3_0_1.ClsFactory
            _confEN = objClsConfig.NewClsEnlaceLorvivex

        Catch ex As Exception
            SimpleLog.Log("Excepción instanciando ILorvivexConfig_3_0_1.IEnlaceLorvivex")
            SimpleLog.Log(ex.ToString)
            Throw New System.Configuration.ConfigurationErrorsException("Excepción instanciando ILorvivexConfig_3_0_1.IEnlaceLorvivex", ex)
        End Try

        ' The empty check comes before the Exists check so that a missing setting gets its own
        ' message.
        If _confEN.Carpetas.DocUni.Identidad = "" Then
            Dim t = "El directorio destino de las imágenes no está configurado en Enlace Lorvivex"
            SimpleLog.Log(t)
            Throw New System.Configuration.ConfigurationErrorsException(t)
        End If

        If Not System.IO.Directory.Exists(_confEN.Carpetas.DocUni.Identidad) Then
            Dim t = "El directorio destino de las imágenes configurado en Enlace Lorvivex no existe o no está disponible: " & _confEN.Carpetas.DocUni.Identidad
            SimpleLog.Log(t)
            Throw New System.Configuration.ConfigurationErrorsException(t)
        End If

        If Not System.IO.File.Exists(_confEN.Archivos.NotarioMdb) Then
            Dim t = "La base de datos no existe o no está disponible: " & _confEN.Archivos.NotarioMdb
            SimpleLog.Log(t)
            Throw New System.Configuration.ConfigurationErrorsException(t)
        End If

        SimpleLog.Log(System.Reflection.Assembly.GetExecutingAssembly.GetName.Name & " instanciado correctamente")
    End Sub

    ''' <summary>
    ''' Returns True only when every step completes. On an exception, strMensajeError receives its
    ''' Message, the full text goes to the log, and MyBase.Limpiar is not reached.
    ''' </summary>
    Public Overrides Function GuardarDocumento(ByVal currentDoc As Global.Lorvivex.DigiIdentidad.Core.obmezaDocumentoIdentidad, ByRef strMensajeError As String) As Boolean
        SimpleLog.Log("Iniciando 'GuardarDocumento' ...")
        ' Convertirlo en ficheros

        Try
            MyBase.InicializarArchivos2Borrar(currentDoc)

            Dim objGuardarParaDebug As New Global.Lorvivex.DigiIdentidad.Integracion.EscanIdentidad.GuardarParaDebug
            objGuardarParaDebug.GuardarParaDebug(currentDoc, MyBase.HelperDigiIdentidad)
            objGuardarParaDebug = Nothing

            Dim add2DB As New Integracion.EnlaceLorvivex.Add2DB(_confEN)
            add2DB.mdb(currentDoc)
            add2DB = Nothing

            Dim objGuardarImagenes As New Global.Lorvivex.DigiIdentidad.Integracion.EscanIdentidad.GuardarImagenesEstandar(_confEN.Carpetas.DocUni.Identidad)

            objGuardarImagenes.GuardarImagenesEstandar(currentDoc)

            objGuardarImagenes.GenerarIni(currentDoc) 'Este falla con documentos con demasiadas páginas
            objGuardarImagenes = Nothing

            MyBase.Limpiar()
        Catch ex As Exception
            strMensajeError = ex.Message
            SimpleLog.Log(ex.ToString)
            Return False
        End Try
        SimpleLog.Log("'GuardarDocumento' terminó correctamente")
        Return True
    End Function


End Class

Imports Lorvivex.Actualizar.LibreriaBase

''' <summary>
''' Start of the updater: reads its configuration, downloads the updates XML, and writes which
''' products it offers, with their action, to its log and the console. -auto (the scheduler's
''' start) runs without any window, as every start does here.
''' </summary>
Module Program
    Function Main(args As String()) As Integer
        Dim auto = args.Any(Function(a) a.Equals("-auto", StringComparison.OrdinalIgnoreCase))
        Informar("QuameTra iniciado" & If(auto, " (-auto)", ""))
        QuameTraConfig.ExtractConfToFileIfNotExist()
        Dim config = QuameTraConfig.LoadOrDefault()
        Try
            UpdatesInfo.DownloadXml(UpdatesInfo.DefaultPath, config.ConnectivityCheck.FtpMiliSecondsTimeOut)
        Catch ex As Exception
            Informar("No se pudo obtener la lista de actualizaciones: " & ex.Message)
            Return 1
        End Try
        Dim productos As New ProductosClass(New UpdatesInfo(UpdatesInfo.DefaultPath))
        productos.UpdateListaMostrar()
        For Each producto In productos.ListaMostrar
            Informar("Disponible: " & producto.ProductID & If(producto.EstaInstalado(), " (instalado)", " (no instalado, acción " & producto.AccionSiNoInstalado.ToString() & ")"))
        Next
        Return 0
    End Function

    Private Sub Informar(mensaje As String)
        SimpleLog.Log(mensaje)
        Console.WriteLine(mensaje)
    End Sub
End Module

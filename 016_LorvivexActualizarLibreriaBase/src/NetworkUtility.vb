Option Compare Text
Imports System.IO
Imports System.Security.Permissions
Imports System.Text.RegularExpressions
Imports System.Threading
Imports System.Management
Imports Microsoft.Win32
''' <summary>
''' Option Compare Text makes every = and &lt;&gt; string comparison in this file case-insensitive.
''' </summary>
Public Class NetworkUtility

    ''' <summary>
    ''' All lookups in this file use lower-case "x:" keys produced by UnidadLetraDospuntos.
    ''' </summary>
    Dim _unidadesAPI As Dictionary(Of String, WNet.NetResource)
    Dim _dicLetraToUNC As Dictionary(Of String, String)
    Private _confUpdater As QuameTraConfig = QuameTraConfig.LoadOrDefault
    Public Sub New()
        _unidadesAPI = WNet.WNetResource()

        _dicLetraToUNC = New Dictionary(Of String, String)
        ' HKCU\Network has one subkey per persistent mapped drive letter, each with a RemotePath
        ' value. Drives mapped without persistence do not appear here, so they are not translated.
        Using keyNetwork = Registry.CurrentUser.OpenSubKey("Network")
            If keyNetwork IsNot Nothing Then
                For Each letter In keyNetwork.GetSubKeyNames()
                    Using keyLetter = keyNetwork.OpenSubKey(letter)
                        Dim RemotePath = CStr(keyLetter.GetValue("RemotePath"))
                        _dicLetraToUNC.Add(letter.ToLower, RemotePath)
                    End Using
                Next
            End If
        End Using
    End Sub

    ''' <summary>
    ''' This requires "X:\". A bare "R:" or "R:file" returns an empty string.
    ''' </summary>
    Private Function ExtractDriveLetter(path As String) As String
        Dim re As New System.Text.RegularExpressions.Regex(
            "^(?<letra>[A-Z]):\\.*$",
            RegexOptions.IgnoreCase)
        Dim matches = re.Match(path)
        If Not matches.Success Then
            Return String.Empty
        End If
        Return matches.Groups("letra").Value.ToLower
    End Function


    'Transforma rutas del tipo "R:\docs\c.pdf"
    'a su ruta UNC "\\server_name\docs\c.pdf"
    Public Function TransformToUnc(sPath As String) As String
        Dim retorno = sPath
        Dim letter As String = Me.ExtractDriveLetter(sPath).ToLower
        If String.IsNullOrEmpty(letter) Then
            Return retorno
        End If
        If _dicLetraToUNC.ContainsKey(letter) Then
            ' Substring(2) keeps everything after "R:". With RemotePath "\\srv\share",
            ' "R:\docs\c.pdf" becomes "\\srv\share\docs\c.pdf". Letters that are not mapped are
            ' returned unchanged.
            retorno = _dicLetraToUNC(letter) & sPath.Substring(2)
        End If
        Return retorno
    End Function

    ''' <summary>
    ''' Colon and backslash are optional, so any string starting with a letter yields that letter.
    ''' "R", "r:\x" and "Reports" all give "r:". A UNC path or an empty string gives "".
    ''' </summary>
    Private Function UnidadLetraDospuntos(path As String) As String
        Dim re As New System.Text.RegularExpressions.Regex(
            "^(?<letra>[A-Z]):?\\?.*$",
            RegexOptions.IgnoreCase)
        Dim Matches = re.Match(path)
        If Not Matches.Success Then
            Return String.Empty
        End If
        Return Matches.Groups("letra").Value.ToLower & ":"
    End Function

    Public Function IsNetWorkDrive(strUnidad As String) As Boolean
        Dim u = UnidadLetraDospuntos(strUnidad)
        If _unidadesAPI.ContainsKey(u) Then
            Return True
        Else
            Return False
        End If
    End Function

    Public Function IsNetworkDriveReady(unidad As String) As Boolean
        Dim u = UnidadLetraDospuntos(unidad)
        ' Being listed in GetDrives is not enough, because a dropped share stays listed. Reading
        ' the root is the real test.
        Dim deviceInfo = IO.DriveInfo.GetDrives
        For Each diUnidad In deviceInfo
            Dim d As String = UnidadLetraDospuntos(diUnidad.Name)
            If d = u Then
                'Encontre la unidad
                'Intento obtener el listado de directorios
                'Si se ha desconectado explotará
                Try
                    Directory.GetDirectories(diUnidad.RootDirectory.FullName)
                    Return True
                Catch ex As Exception
                    Return False
                End Try
            End If
        Next
        'El device name no está en la lista de 
        'devices conectados
        Return False
    End Function

    ''' <summary>
    ''' ¿La ruta está en una unidad de red?
    ''' </summary>
    Public Function PathIsInNetWorkDrive(path As String) As Boolean
        ' For a UNC path GetPathRoot returns "\\server\share", which has no letter, so the result
        ' is False.
        Dim u = UnidadLetraDospuntos(IO.Path.GetPathRoot(path))
        If _unidadesAPI.ContainsKey(u) Then
            Return True
        Else
            Return False
        End If
    End Function

    Public Function ReactivateDrives() As Boolean
        ' This calls the private overload, which works on NetResource objects.
        Return ReactivateDrives(Me.GetNetworkDrives)
    End Function

    ''' <summary>
    ''' Fuerza la reactivación de una lista de unidades de red
    ''' </summary>
    Public Function ReactivateDrives(driveList As List(Of String)) As Boolean
        ' Letters that the API does not report as network drives are dropped silently. If none
        ' remain, the result is True.
        Dim listaUnidades As New List(Of WNet.NetResource)
        For Each unidad In driveList
            Dim unidadStr = UnidadLetraDospuntos(unidad)
            If _unidadesAPI.ContainsKey(unidadStr) Then
                listaUnidades.Add(_unidadesAPI(unidadStr))
            End If
        Next
        Return Me.ReactivateDrives(listaUnidades)
    End Function

    ''' <summary>
    ''' Intenta reactivar las unidades indicadas
    ''' </summary>
    ''' <param name="driveList">Lista de unidades a reactivar</param>
    Private Function ReactivateDrives(driveList As List(Of WNet.NetResource)) As Boolean
        SimpleLog.Log("Verificando unidades")
        Dim nTries = 1
        'Repetimos el intento de reactivar lo que haya pendiente n veces
        If driveList.Count = 0 Then
            SimpleLog.Log("La lista de unidades esta vacía. Nada que hacer. Saliendo")
            Return True
        End If
        ' Each pass re-checks which drives are down, so drives restored in an earlier pass are not
        ' relaunched.
        Do
            SimpleLog.Log("Intento nº " & nTries)
            'La función GetDisconnected filtra las unidades funcionales
            Dim disconnected As List(Of WNet.NetResource)
            disconnected = Me.GetDisconnectedNetworkDrives(driveList)
            If disconnected.Count = 0 Then
                SimpleLog.Log("Todas las unidades están conectadas. Saliendo")
                Return True
            End If
            Dim bRet As Boolean = True
            For Each s In disconnected
                If Not Me.ReactivarUnidadDeRed(s.lpLocalName) Then
                    bRet = False
                End If
            Next
            ' Returns True as soon as every relaunch in a pass reports its drive available, with
            ' no further re-check.
            If bRet Then
                Return True
            End If
            ' nTries starts at 1 and only a value above MaxTries stops the loop, so there are
            ' MaxTries + 1 passes and MaxTries sleeps. With MaxTries 3, the fourth failed pass
            ' returns False.
            If nTries > _confUpdater.ReactivateDrives.MaxTries Then
                Return False
            Else
                nTries += 1
                Thread.Sleep(_confUpdater.ReactivateDrives.MilisecondsToWaitBetweenTries)
            End If


        Loop


    End Function

    Public Function GetNetworkDrives() As List(Of WNet.NetResource)
        Dim retorno As New List(Of WNet.NetResource)
        For Each d In _unidadesAPI.Values
            retorno.Add(d)
        Next
        Return retorno
    End Function

    ''' <summary>
    ''' A drive counts as disconnected if it is missing from DriveInfo, if IsReady is False, or if
    ''' its root cannot be listed.
    ''' </summary>
    Friend Function GetDisconnectedNetworkDrives(networkDrivesUsed As List(Of WNet.NetResource)) As List(Of WNet.NetResource)
        Dim retorno As New List(Of WNet.NetResource)
        For Each d As WNet.NetResource In networkDrivesUsed
            'Obtenemos el driveInfo para esta unidad
            Dim diUnidad As DriveInfo = GetDriveByLetter(d.lpLocalName)
            If diUnidad Is Nothing Then
                SimpleLog.Log("IO.DriveInfo.GetDrives no contiene " & d.lpLocalName & ". Añadiendo a la lista de unidades desconectadas")
                retorno.Add(d)
            ElseIf Not diUnidad.IsReady Then
                SimpleLog.Log(diUnidad.Name & " IsReady = False. Añadiendo a la lista de unidades desconectadas")
                retorno.Add(d)
            Else
                'Aquí está el truco
                'Potencialmente el objeto de la API puede decir que todo
                'va bien, pero eso no es cierto. La unidad ha perdido 
                'conectividad de red y por eso no es posible acceder
                'a la unidad. El siguiente paso es ver si podemos obtener el 
                'listado de directorios. Sólo si la unidad es funcional la operación
                'será posible.
                SimpleLog.Log(diUnidad.Name & " informa IsReady = True. Recuperando lista de directorios")
                Try
                    Directory.GetDirectories(diUnidad.RootDirectory.FullName)
                    SimpleLog.Log("Lista de directorios recuperada con éxito")
                Catch ex As Exception
                    SimpleLog.Log("Excepción recuperando directorios de " & diUnidad.Name & ". Añadiendo a la lista de unidades desconectadas")
                    retorno.Add(d)
                End Try
            End If
        Next
        Return retorno
    End Function

    Private Function BackslashAdd(ByVal entrada As String) As String
        If entrada.EndsWith("\") Then
            Return entrada
        Else
            Return entrada & "\"
        End If
    End Function

    Private Function BackslashRemove(ByVal entrada As String) As String
        If entrada.EndsWith("\") Then
            Return entrada.Substring(0, entrada.Length - 1)
        Else
            Return entrada
        End If
    End Function


    ''' <summary>
    ''' Dada una unidad (o ruta) devuelve el driveInfo correspondiente
    ''' </summary>
    Private Function GetDriveByLetter(unidad As String) As DriveInfo
        Dim u = Me.UnidadLetraDospuntos(unidad)
        Dim deviceInfo = IO.DriveInfo.GetDrives
        For Each diUnidad In deviceInfo
            Dim d As String = UnidadLetraDospuntos(diUnidad.Name)
            If d = u Then
                Return diUnidad
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Asumiendo que la unidad especificada es una unidad de red
    ''' </summary>
    ''' <param name="unidad"></param>
    Public Function ReactivarUnidadDeRed(unidad As String) As Boolean
        SimpleLog.Log("Reactivando unidad " & unidad)
        Dim ret As Boolean = False
        Dim u = UnidadLetraDospuntos(unidad)
        ' Precondition: the letter must be a known network drive. The indexer throws for any other
        ' letter.
        Dim unidadAPI = _unidadesAPI(u)
        ' Matched case-insensitively against explorer window titles, for example "(r:)".
        Dim searchStr = "(" & u & ")"
        'Para reactivar una unidad de red 
        'lanzamos un proceso explorer, el timeout es implícito
        Dim pi As New System.Diagnostics.ProcessStartInfo
        pi.FileName = "Explorer.exe"
        pi.Arguments = unidadAPI.lpLocalName
        pi.WindowStyle = ProcessWindowStyle.Minimized
        ' The drive letter is opened through the shell. ErrorDialog False means a failed start
        ' shows no dialog.
        pi.UseShellExecute = True
        pi.ErrorDialog = False
        SimpleLog.Log("Lanzando proceso explorer.exe con " & unidadAPI.lpLocalName)
        System.Diagnostics.Process.Start(pi)?.Dispose()
        'Esperamos un momento a que la unidad esté disponible
        ret = Me.WaitDriveAvailable(unidadAPI, 30000)
        'La duda es si el proceso que hemos lanzado el día de hoy
        'sigue estando disponible, así que buscamos en la lista de
        'procesos explorer
        Dim listaProcessExplorer = WaitForExplorerProcesses(searchStr, 30000)
        'Nos quedamos con las ventanas que contengan el string
        For Each explorerWindow In listaProcessExplorer
            SimpleLog.Log("Finalizando proceso " & explorerWindow.Id & " '" & explorerWindow.MainWindowTitle & "'")
            ' Every explorer process whose main window title contains the text has that window
            ' closed, not just the one started here. It is killed only while the window stays open:
            ' a process whose window closed may have ended, or be the shell holding the desktop.
            explorerWindow.WaitForInputIdle()
            explorerWindow.CloseMainWindow()
            If Not explorerWindow.WaitForExit(5000) Then
                explorerWindow.Refresh()
                If explorerWindow.MainWindowTitle.ToLower.Contains(searchStr.ToLower) Then explorerWindow.Kill()
            End If
            explorerWindow.Dispose()
        Next

        Return ret
    End Function

    ''' <summary>
    ''' Espera un número de segundos a que la unidad 
    ''' esté disponible
    ''' </summary>
    ''' <param name="drv">Una unidad de red</param>
    ''' <param name="miliSecondsTimeOut">
    ''' Número máximo de milisegundos a esperar
    ''' </param>
    Private Function WaitDriveAvailable(drv As WNet.NetResource, miliSecondsTimeOut As Integer) As Boolean
        ' Polls every 100 ms. The timeout is checked only after each attempt, and a GetDirectories
        ' call on a dropped share can itself block, so the total wait can exceed the limit.
        Dim watcher As New Stopwatch
        watcher.Start()
        Do
            'Intentamos obtener la lista de directorios hasta que 
            'lo conseguimos
            Try
                Directory.GetDirectories(drv.lpLocalName)
                SimpleLog.Log("La unidad " & drv.lpLocalName & " ya parece estar disponible")
                Return True
            Catch ex As Exception
                Thread.Sleep(100)
            End Try
        Loop While watcher.ElapsedMilliseconds <= miliSecondsTimeOut
        SimpleLog.Log("Timeout superado")
        watcher.Stop()
        Return False

    End Function

    ''' <summary>
    ''' Espera un número de segundos máximo a que aparezca el window
    ''' del proceso explorer con determinado título
    ''' </summary>
    ''' <param name="searchText">
    ''' Texto para buscar en la ventana de Windows Explorer
    ''' </param>
    ''' <param name="miliSecondsTimeOut">Número máximo de milisegundos 
    ''' a esperar</param>
    Private Function WaitForExplorerProcesses(searchText As String, miliSecondsTimeOut As Integer) As List(Of Process)
        SimpleLog.Log("Experando ventana de Windows Explorer para " & searchText)
        ' The list is rebuilt on each pass. The result is never Nothing but may be empty on
        ' timeout.
        Dim retorno As List(Of Process) = Nothing
        Dim watcher As New Stopwatch
        watcher.Start()
        Do
            retorno = New List(Of Process)
            Dim ps = Process.GetProcessesByName("explorer")
            For Each p In ps
                ' Processes without a main window have an empty title and never match.
                If p.MainWindowTitle.ToLower.Contains(searchText.ToLower) Then
                    retorno.Add(p)
                Else
                    p.Dispose()
                End If
            Next
            If retorno.Count > 0 Then
                SimpleLog.Log("Ventana localizada. Saliendo")
                Exit Do
            End If

            If watcher.ElapsedMilliseconds > miliSecondsTimeOut Then
                SimpleLog.Log("Timeout superado")
                Exit Do
            End If

            Thread.Sleep(100)
        Loop While True
        watcher.Stop()
        Return retorno
    End Function

    ''' <summary>
    ''' Obtiene la ruta remota de una unidad con
    ''' método WMI
    ''' </summary>
    ''' <param name="driveName">Letra de la unidad con o sin carácteres dos puntos</param>
    Public Function GetNetworkShare(driveName As String) As String
        Dim drvName As String = UnidadLetraDospuntos(driveName)
        ' DeviceID has the "x:" form. An unparsable name gives DeviceID = '', which finds no rows
        ' and returns an empty string.
        Dim strSQL As String = String.Format("SELECT * FROM Win32_LogicalDisk WHERE DeviceID = '{0}'", drvName)
        Dim objs As New System.Management.ManagementObjectSearcher("root\CIMV2", strSQL)
        Dim col = objs.Get
        If col.Count = 0 Then
            Return String.Empty
        Else
            For Each mo As ManagementObject In col
                ' Returns the first match's ProviderName, which is the remote path for network
                ' disks. For a local disk it can be Nothing.
                Return mo("ProviderName")
            Next
            Return String.Empty
        End If
    End Function


End Class

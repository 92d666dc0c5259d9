' Decides which Lorvivex components the updater offers. The constructor builds one object per
' product. UpdateListaMostrar then sets each product's AccionSiNoInstalado based on what else is
' installed. The constructor must run first, because UpdateListaMostrar reads every property it
' fills. UpdateListaMostrar rebuilds ListaTodos from scratch, adding the viewer, its Nexo bundle
' and DigiIdentidad only for certain install combinations, then copies into ListaMostrar each
' product that is installed or whose action is Actualizar. Blocks later in the method overwrite
' actions set by earlier ones, so their order decides the outcome.
Imports Lorvivex.Actualizar.LibreriaBase
Public Class ProductosClass
    Public Property Updater As QuameTraMain
    Public Property LorvivexLib As Lorvivex.LorvivexLib.Actualizar.LorvivexLibMain
    Public Property LorvivexConfig As Lorvivex.LorvivexConfig.Actualizar.LorvivexConfigMain
    Public Property Enlace As Lorvivex.Enlace.Actualizar.EnlaceMain
    Public Property GestionAddins As Lorvivex.Enlace.gestion.Addins.EnlaceGestionAddinsMain
    Public Property Niu As Lorvivex.NIU.Actualizar.NiuMain
    Public Property IntegracionDigiIdentidadEnlaceLorvivex As Lorvivex.Integracion.DigiIdentidad.EnlaceLorvivex.IntegracionMain
    Public Property IntegracionDigiIdentidadEscanIdentidad As Lorvivex.Integracion.DigiIdentidad.EscanIdentidad.IntegracionMain
    Public Property SegundasCopias As Lorvivex.SegundasCopias.SegundasCopiasMain
    Public Property DigigenV4Lexnet As Lorvivex.DigigenV4Lexnet.DigigenV4LexnetMain
    Public Property LorvivexVisor As Lorvivex.EscanIdentidad.Visor.EscanIdentidadVisorMain
    Public Property NexoEscanIdentidad As Lorvivex.NexoEscanIdentidad.NexoEscanIdentidadMain
    Public Property DocumentosUnidos As Lorvivex.NexoDocumentosUnidos.NexoDocumentosUnidosMain
    Public Property DigiIdentidad As Lorvivex.DigiIdentidad.DigiIdentidadMain
    ''' <summary>
    ''' Every candidate product for the current pass. It is cleared and refilled on each
    ''' UpdateListaMostrar call, so entries from an earlier call never linger.
    ''' </summary>
    Public Property ListaTodos As New List(Of IActualizarLibLorvivex)
    ''' <summary>
    ''' Subset of ListaTodos, kept in the same order, holding the products whose MostrarDisponible
    ''' ended up True in the last UpdateListaMostrar call.
    ''' </summary>
    Public Property ListaMostrar As New List(Of IActualizarLibLorvivex)


    ''' <summary>
    ''' Enlace is created first because Niu, LorvivexLib, LorvivexConfig, GestionAddins and the
    ''' DigiIdentidad integration for Enlace all receive it.
    ''' </summary>
    Public Sub New(ByVal objWithUpdatesInfo As IHashUpdateInfo)
        Updater = New QuameTraMain
        Enlace = New Lorvivex.Enlace.Actualizar.EnlaceMain
        Niu = New Lorvivex.NIU.Actualizar.NiuMain(Enlace)
        LorvivexLib = New Lorvivex.LorvivexLib.Actualizar.LorvivexLibMain(Enlace)
        LorvivexConfig = New Lorvivex.LorvivexConfig.Actualizar.LorvivexConfigMain(Enlace)
        GestionAddins = New Lorvivex.Enlace.gestion.Addins.EnlaceGestionAddinsMain(Enlace)
        IntegracionDigiIdentidadEnlaceLorvivex = New Lorvivex.Integracion.DigiIdentidad.EnlaceLorvivex.IntegracionMain(Enlace)
        IntegracionDigiIdentidadEscanIdentidad = New Lorvivex.Integracion.DigiIdentidad.EscanIdentidad.IntegracionMain
        SegundasCopias = New Lorvivex.SegundasCopias.SegundasCopiasMain
        DigigenV4Lexnet = New Lorvivex.DigigenV4Lexnet.DigigenV4LexnetMain
        LorvivexVisor = New Lorvivex.EscanIdentidad.Visor.EscanIdentidadVisorMain
        NexoEscanIdentidad = New Lorvivex.NexoEscanIdentidad.NexoEscanIdentidadMain
        DocumentosUnidos = New Lorvivex.NexoDocumentosUnidos.NexoDocumentosUnidosMain
        ' DigiIdentidad is built from objWithUpdatesInfo; every other product here takes either no
        ' argument or the shared Enlace instance.
        DigiIdentidad = New Lorvivex.DigiIdentidad.DigiIdentidadMain(objWithUpdatesInfo)

    End Sub

    ''' <summary>
    ''' Recomputes both lists and each product's flags from the EstaInstalado results at the moment
    ''' of the call, so call it again whenever the install state may have changed.
    ''' </summary>
    Public Sub UpdateListaMostrar()
        SimpleLog.Log("MOSTRAR PRODUCTOS ACTUALIZADOS")

        '***********MOSTRAR INSTALADO QUAMETRA*******************

        Updater.AccionSiNoInstalado = AccionSiNoInstaladoEnum.Actualizar
        Updater.MostrarDisponible = True
        ' *****************************************************************

        '**LorvivexLib***
        If (Enlace.EstaInstalado() Or SegundasCopias.EstaInstalado()) Then
            LorvivexLib.AccionSiNoInstalado = AccionSiNoInstaladoEnum.Actualizar
        Else
            LorvivexLib.AccionSiNoInstalado = AccionSiNoInstaladoEnum.NoActualizar
        End If

        'REGION LORVIVEX_CONFIG
        If (Enlace.EstaInstalado() Or SegundasCopias.EstaInstalado()) Then
            LorvivexConfig.AccionSiNoInstalado = AccionSiNoInstaladoEnum.Actualizar
        Else
            LorvivexConfig.AccionSiNoInstalado = AccionSiNoInstaladoEnum.NoActualizar
        End If

        'LIBRERIA NIU
        If Enlace.EstaInstalado() Then
            Niu.AccionSiNoInstalado = AccionSiNoInstaladoEnum.Actualizar
        Else
            Niu.AccionSiNoInstalado = AccionSiNoInstaladoEnum.NoActualizar
        End If


        '**SI LORVIVEX VISOR ESTA INSTALADO ES NECESARIO INSTALAR LIB Y CONFIG
        If LorvivexVisor.EstaInstalado Then
            LorvivexLib.AccionSiNoInstalado = AccionSiNoInstaladoEnum.Actualizar
            LorvivexConfig.AccionSiNoInstalado = AccionSiNoInstaladoEnum.Actualizar
        End If


        '**SI SEGUNDAS COPIAS ESTA INSTALADO ES NECESARIO INSTALAR LIB Y CONFIG
        If SegundasCopias.EstaInstalado() Then
            LorvivexLib.AccionSiNoInstalado = AccionSiNoInstaladoEnum.Actualizar
            LorvivexConfig.AccionSiNoInstalado = AccionSiNoInstaladoEnum.Actualizar
        End If

        '*********PRODUCTOS QUE DEPENDEN DE DI****
        If Not IntegracionDigiIdentidadEnlaceLorvivex.DigiIdentidadHelper.Instalado Then
            IntegracionDigiIdentidadEnlaceLorvivex.AccionSiNoInstalado = AccionSiNoInstaladoEnum.NoActualizar
        ElseIf Not Enlace.EstaInstalado() Then
            IntegracionDigiIdentidadEnlaceLorvivex.AccionSiNoInstalado = AccionSiNoInstaladoEnum.NoActualizar
        ElseIf IntegracionDigiIdentidadEscanIdentidad.EstaInstalado Then
            IntegracionDigiIdentidadEnlaceLorvivex.AccionSiNoInstalado = AccionSiNoInstaladoEnum.NoActualizar
        Else
            IntegracionDigiIdentidadEnlaceLorvivex.AccionSiNoInstalado = AccionSiNoInstaladoEnum.Actualizar
        End If
        ' The EscanIdentidad integration is never set to install on a machine lacking it, so it
        ' reaches ListaMostrar only if it is already installed.
        IntegracionDigiIdentidadEscanIdentidad.AccionSiNoInstalado = AccionSiNoInstaladoEnum.NoActualizar


        '*************PRODUCTOS DEJADOS AL AUTOSERVICIO************************** 
        '**ENLACE***
        If Enlace.EstaInstalado() Then
            Me.GestionAddins.AccionSiNoInstalado = AccionSiNoInstaladoEnum.Actualizar
        Else
            Me.GestionAddins.AccionSiNoInstalado = AccionSiNoInstaladoEnum.NoActualizar
        End If
        ' Enlace is never installed from here. With action NoActualizar, the final loop recomputes
        ' the same MostrarDisponible as the next line sets.
        Enlace.AccionSiNoInstalado = AccionSiNoInstaladoEnum.NoActualizar
        Enlace.MostrarDisponible = Enlace.EstaInstalado()
        ' *****************************************************************

        Updater.ActualizaComponente = True

        '*********************ACTUALIZAR EN UNA LISTA LOS PRODUCTOS MOSTRAR*****
        SimpleLog.Log("Verificando productos disponibles ...")
        ' Clearing first keeps repeated calls from adding products twice.
        ListaTodos.Clear()
        ' The order of these eleven entries is the order in which they appear in ListaMostrar.
        ListaTodos.AddRange(New IActualizarLibLorvivex() {Updater,
                    LorvivexLib,
                    LorvivexConfig,
                    GestionAddins,
                    Niu,
                    IntegracionDigiIdentidadEnlaceLorvivex,
                    IntegracionDigiIdentidadEscanIdentidad,
                    Enlace,
                    SegundasCopias,
                    DigigenV4Lexnet,
                    DocumentosUnidos})

        '***********LorvivexVisor / NexoEscanIdentidad**********
        If LorvivexVisor.EstaInstalado And NexoEscanIdentidad.EstaInstalado() Then
            ListaTodos.Add(NexoEscanIdentidad)
        ElseIf LorvivexVisor.EstaInstalado And Not NexoEscanIdentidad.EstaInstalado() Then
            ListaTodos.Add(LorvivexVisor)
        ElseIf Not LorvivexVisor.EstaInstalado And NexoEscanIdentidad.EstaInstalado() Then
            SimpleLog.Log("OJO: Instalación inconsistente. NexoEscanIdentidad incluye siempre el visor. Pero este último no se encuentra instalado")
            SimpleLog.Log("Añadiendo el visor a la lista de productos para que sea instalado automáticamente")
            LorvivexVisor.AccionSiNoInstalado = AccionSiNoInstaladoEnum.Actualizar
            ListaTodos.Add(LorvivexVisor)
            ListaTodos.Add(NexoEscanIdentidad)
        ElseIf Not LorvivexVisor.EstaInstalado And Not NexoEscanIdentidad.EstaInstalado() Then
        End If
        '**********************************
        If (NexoEscanIdentidad.EstaInstalado() = False) Then
            ' DigiIdentidad is listed only when the Nexo product is absent and InstalledBranch
            ' converts to an Int16 above 3. For example, branch "4" adds it and "3" does not. A
            ' non-numeric branch makes Convert.ToInt16 throw.
            If (DigiIdentidad.EstaInstalado() AndAlso (Convert.ToInt16(DigiIdentidad.InstalledBranch) > 3)) Then ListaTodos.Add(DigiIdentidad)
        End If

        ListaMostrar.Clear()
        ' An installed product is always shown. A missing product is shown only when its action is
        ' Actualizar. For products whose action this method does not set, the value they already
        ' hold decides.
        For Each updt As IActualizarLibLorvivex In ListaTodos
            If updt.EstaInstalado() Then
                SimpleLog.Log(updt.ProductID + " está instalado => Disponible SI")
                updt.MostrarDisponible = True
            Else
                If updt.AccionSiNoInstalado = AccionSiNoInstaladoEnum.Actualizar Then
                    SimpleLog.Log(updt.ProductID + " NO está instalado pero su acción es instalar => Disponible SI")
                    updt.MostrarDisponible = True
                Else
                    SimpleLog.Log(updt.ProductID + " NO está instalado y su acción es NO instalar => Disponible NO")
                    updt.MostrarDisponible = False
                End If
            End If
            ' Reads the flag just assigned, so ListaMostrar matches the MostrarDisponible values
            ' left on each product.
            If updt.MostrarDisponible Then ListaMostrar.Add(updt)
        Next

    End Sub
 
End Class

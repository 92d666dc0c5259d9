' Keeps a queue of identity documents waiting for verification and a list of processed operations,
' and uses one FOXidMainWindow to run each operation as a modal dialog. Documents enter ListDNI
' through AnnadirDi. AbrirSinIniciar, IniciarValidacion or the start button copy the queue and
' pass it to IniciarValidacionLista, which builds an OperacionDetalle for each document, starts
' it, and removes the document once the dialog closes. The FOXid window's finished, cancelled and
' sent-to-expert events, plus expert notifications from FOXidContext, add entries to OperationList
' or update them, matching on Id. None of this is wired up unless the constructor's licence check
' passes; otherwise only the configuration panel is shown.
Imports FOXid.Common.Entities
Imports FOXid.SVED.Controls

Imports FOXid.SVED.Controls.Models
Imports System.Collections.Generic
Imports System.ComponentModel
Imports FOXid.SVED.Controls.Shared.Models

Imports Lorvivex.DigiIdentidad.Core
Imports System.Windows.Threading
Imports System.Windows

Public Class MainWindow
    Implements INotifyPropertyChanged
    ''' <summary>
    ''' One FOXid window is reused for every operation. It is created and subscribed only after the
    ''' licence check passes, so it stays Nothing when the constructor shows the configuration panel
    ''' instead.
    ''' </summary>
    Private _foxWindow As FOXidMainWindow
    ''' <summary>
    ''' Each event handler matches entries by Id with FirstOrDefault, so when several entries share
    ''' an Id, only the first one is updated.
    ''' </summary>
    Private _operationList As BindingList(Of OperacionDetalle)
    Private _selectedOperation As OperacionDetalle
    ''' <summary>
    ''' Snapshot of ListDNI taken when validation starts. DescargarInformeOP searches it later,
    ''' after the document has already been removed from ListDNI.
    ''' </summary>
    Private _ListDIOrigen As List(Of IntnDocumentoIdentidad)
    ''' <summary>
    ''' Document of the most recently started operation. DescargarInformeOP tries it first and
    ''' searches _ListDIOrigen only when its number does not match.
    ''' </summary>
    Private _UltimoDoc As IntnDocumentoIdentidad

    Public Property OperationList As BindingList(Of OperacionDetalle)
        Get
            Return _operationList
        End Get
        Set(ByVal value As BindingList(Of OperacionDetalle))
            SetProperty(_operationList, value)
        End Set
    End Property

    Public Property SelectedOperation As OperacionDetalle
        Get
            Return _selectedOperation
        End Get
        Set(ByVal value As OperacionDetalle)
            SetProperty(_selectedOperation, value)
        End Set
    End Property


    ''' <summary>
    ''' Pending documents. IniciarValidacionLista removes each one after its operation dialog
    ''' closes.
    ''' </summary>
    Private _ListDNI As BindingList(Of IntnDocumentoIdentidad)
    Public Property ListDNI As BindingList(Of IntnDocumentoIdentidad)
        Get
            Return _ListDNI

        End Get
        Set(value As BindingList(Of IntnDocumentoIdentidad))
            SetProperty(_ListDNI, value)
        End Set
    End Property

    Private _ValidadorLicencia As ValidarLicenciaSVED
    ''' <summary>
    ''' This setter and the EsperandoExperto setter assign their fields directly, so unlike the
    ''' SetProperty-backed properties they raise no PropertyChanged.
    ''' </summary>
    Public Property ValidadorLicencia As ValidarLicenciaSVED
        Get
            Return _ValidadorLicencia
        End Get
        Set(value As ValidarLicenciaSVED)
            _ValidadorLicencia = value
        End Set
    End Property

    Private _EsperandoExperto As Boolean = False
    ''' <summary>
    ''' Set to True when an operation is sent to an expert and to False when an expert notification
    ''' arrives.
    ''' </summary>
    Public Property EsperandoExperto As Boolean
        Get
            Return _EsperandoExperto
        End Get
        Set(value As Boolean)
            _EsperandoExperto = value
        End Set
    End Property

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    ''' <summary>
    ''' Returns False and raises nothing when the new value equals the stored one by the default
    ''' comparer, so assigning the same list twice does not notify. No caller here passes a name, so
    ''' the event carries Nothing, which WPF binding treats as all properties having changed.
    ''' </summary>
    Protected Function SetProperty(Of T)(ByRef storage As T, ByVal value As T, Optional ByVal propertyName As String = Nothing) As Boolean
        If EqualityComparer(Of T).Default.Equals(storage, value) Then
            Return False
        End If

        storage = value
        RaisePropertyChange(propertyName)
        Return True
    End Function

    Protected Sub RaisePropertyChange(ByVal propertyName As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
    End Sub

    Public Sub New()
        Try
            SimpleLog.Log("InitializeComponent.MainWindows.Core -----------------------------------------")

            InitializeComponent()

            SimpleLog.Log("FIN.--InitializeComponent.MainWindows.Core ------------------------------------")

            _ValidadorLicencia = New ValidarLicenciaSVED()


            ' If the licence check fails, only the configuration panel is shown and the
            ' constructor returns early. The lists, the DataContext, the FOXid window and every
            ' handler are then left unset.
            If _ValidadorLicencia.ValidarLicenicaSVED() = False Then

                SimpleLog.Log("Mostrar configuración")
                MostrarConfig()
                Return

            End If

            ' Goes through the property setter, so a change notification is raised, unlike
            ' AnnadirDi, which creates the backing list directly.
            If ListDNI Is Nothing Then
                ListDNI = New BindingList(Of IntnDocumentoIdentidad)
            End If

            SimpleLog.Log("New OperationList ")
            ' Bindings on this window resolve against its own properties. Because this is set
            ' first, the OperationList assignment below notifies an existing binding.
            Me.DataContext = Me

            OperationList = New BindingList(Of OperacionDetalle)()

            ' The notification listener is initialized before NotificationReceived is subscribed,
            ' and expert results arrive through that handler.
            FOXidContext.Instance().InitializeNotificationListener()
            AddHandler FOXidContext.Instance.NotificationReceived, AddressOf Instance_NotificationReceived

            SimpleLog.Log("New FOXidMainWindow")

            _foxWindow = New FOXidMainWindow()

            SimpleLog.Log("OK: New FOXidMainWindow")

            AddHandler _foxWindow.OperationFinished, AddressOf Foxwindow_OperationFinished
            AddHandler _foxWindow.OperationCancelled, AddressOf Foxwindow_OperationCancelled
            AddHandler _foxWindow.OperationSentToExpert, AddressOf Foxwindow_OperationSentToExpert


            SimpleLog.Log("Fin NEW MainWindows")
        Catch ex As Exception
            ' An exception here is only shown in a message box, so every wiring step after the
            ' failing one is skipped.
            MessageBox.Show(ex.Message)


        End Try
    End Sub

    Private Sub Foxwindow_OperationCancelled(sender As Object, e As OperationArgs)
        Try

            ' A cancelled operation whose Id is already in the list is not added a second time, so
            ' repeated cancels of one operation leave a single entry.
            If (Me.OperationList.Any(Function(x) x.Id = e.Operation.Id)) Then

                SimpleLog.Log("Foxwindow_OperationCancelled. 'Excluimos incorporar a la lista una que ya está sin finalizar: " + e.Operation.Id)

                Exit Sub

            End If

            SimpleLog.Log("Foxwindow_OperationCancelled")
            OperationList.Add(e.Operation)
            SimpleLog.Log("OperationList.Add: " + e.Operation.Id)
        Catch ex As Exception

            SimpleLog.Log("Error: Foxwindow_OperationCancelled: -> " + ex.Message)

        End Try
    End Sub
    Private Sub Foxwindow_OperationFinished(sender As Object, e As OperationArgs)

        Try

            SimpleLog.Log("Foxwindow_OperationFinished")

            ' Finds the entry added earlier by a cancel or sent-to-expert event.
            Dim op As OperacionDetalle = OperationList.FirstOrDefault(Function(x) x.Id = e.Operation.Id)
            SimpleLog.Log("DescargarInformeOP: " + e.Operation.Id)

            If (Not IsNothing(op)) Then

                ' The report download has its own Try, so a failed download still lets the state
                ' and results below be copied.
                Try
                    DescargarInformeOP(e.Operation)
                Catch ex As Exception
                    SimpleLog.Log("ERROR DescargarInformeOP: " + e.Operation.Id)
                End Try
                SimpleLog.Log("op.Estado = EstadoOperacion.CLOSED_REVISED: -> " + e.Operation.Id)

                ' CLOSED_REVISED makes ViewButtonClick reopen this entry with ViewOfflineOperation
                ' instead of ViewOperation.
                op.Estado = EstadoOperacion.CLOSED_REVISED


                op.ResultadoAutomatica = e.Operation.ResultadoAutomatica
                op.ResultadoAsistida = e.Operation.ResultadoAsistida
                op.ResultadoExperta = e.Operation.ResultadoExperta

                op.ResultadoFinal = e.Operation.ResultadoFinal

                ' The entry's properties were changed in place rather than replaced, so the
                ' processed list is laid out again to show the new values.
                ListaProcesados.UpdateLayout()
            Else
                SimpleLog.Log("op.Nothing. Ojo por aquí no debería pasar." + e.Operation.Id)
                ' An operation that finishes without a prior entry is added as received, with no
                ' report download and no state change.
                OperationList.Add(e.Operation)
            End If
        Catch ex As Exception
            SimpleLog.Log("Error: Foxwindow_OperationFinished: -> " + ex.Message)
        End Try
    End Sub
    Private Sub Foxwindow_OperationSentToExpert(sender As Object, e As OperationArgs)

        Try
            SimpleLog.Log("Foxwindow_OperationSentToExpert")

            Dim op As OperacionDetalle = OperationList.FirstOrDefault(Function(x) x.Id = e.Operation.Id)

            _EsperandoExperto = True
            If (Not IsNothing(op)) Then
                SimpleLog.Log("Modificando lista: -> " + e.Operation.Id)
                ' Replacing through the indexer makes the BindingList raise ListChanged for that
                ' position, so the list shows the new object in place of the old one.
                OperationList(OperationList.IndexOf(op)) = e.Operation
            Else
                OperationList.Add(e.Operation)
            End If
        Catch ex As Exception

            SimpleLog.Log("Error: Foxwindow_OperationSentToExpert: -> " + ex.Message)
        End Try

    End Sub

    Private Sub Instance_NotificationReceived(sender As Object, e As NotificationArgs)
        Try
            SimpleLog.Log(String.Format("Expert notification received, result:{0}", e.Operation.InformeExperto))
            _EsperandoExperto = False

            ' Dispatcher.Invoke runs this on the UI thread and waits for it, and ShowDialog is
            ' modal. The list below is therefore updated only after the user closes the review
            ' window. A window already shown only views the operation.
            Me.Dispatcher.Invoke(Sub()
                                     _foxWindow.ViewOperation(e.Operation)
                                     If Not _foxWindow.IsVisible Then _foxWindow.ShowDialog()
                                 End Sub)


            ' Reached only after Dispatcher.Invoke returns, that is, after any review dialog
            ' opened above has been closed.
            Dim op As OperacionDetalle = OperationList.FirstOrDefault(Function(x) x.Id = e.Operation.Id)

            If Not IsNothing(op) Then

                op.ResultadoExperta = e.Operation.ResultadoExperta
                SimpleLog.Log("   op.ResultadoExperta = e.Operation.ResultadoExperta: -> " & e.Operation.ResultadoExperta)
                op.InformeExperto = e.Operation.InformeExperto
                SimpleLog.Log("   op.ResultadoExperta = e.Operation.InformeExperto: -> " + e.Operation.InformeExperto)
                op.ResultadoFinal = e.Operation.ResultadoFinal
                SimpleLog.Log("op.ResultadoFinal = e.Operation.ResultadoFinal: -> " & e.Operation.ResultadoFinal)


            Else
                OperationList.Add(e.Operation)
            End If
        Catch ex As Exception
            SimpleLog.Log("Error: Instance_NotificationReceived: -> " + ex.Message)

        End Try
    End Sub

    ''' <summary>
    ''' Shows the given text in a modal MensajesWindows and returns once the user closes it.
    ''' </summary>
    Private Sub AMensajeExperto(strinfor As String)
        Dim MensajesWin As New MensajesWindows
        MensajesWin.TextoMensaje.Text = strinfor
        MensajesWin.ShowDialog()

        Return

    End Sub


    ''' <summary>
    ''' Saves an operation's PDF report to a local path derived from the document's front-image
    ''' path, and optionally opens it. Without a report URL it shows a message and stops, and any
    ''' exception is logged rather than raised.
    ''' </summary>
    Private Sub DescargarInformeOP(ID As OperacionDetalle)
        Try

            If String.IsNullOrEmpty(ID.UrlInforme) Then
                MessageBox.Show("Informe no Obtenido", "No se ha generado el informe.", MessageBoxButton.OK, MessageBoxImage.Information)
                Exit Sub
            End If


            ' Otros normally holds the front-image path set in IniciarValidacionLista. When it is
            ' empty, the path is recovered from the source document and written back into Otros.
            If String.IsNullOrEmpty(ID.Otros) Then
                SimpleLog.Log("Campo ID.Otros no Obtenido.-------------------------------")
                Dim Correcto As Boolean = True
                ' Example: if the last document started has number 111 and the operation's
                ' DatosPersonales.Id is 222, _ListDIOrigen is searched for a document whose
                ' NumeroDocumento equals the operation's NumeroDocumento. If none matches,
                ' Correcto stays False and the method stops.
                If _UltimoDoc.NumeroDocumento <> ID.DatosPersonales.Id Then
                    Correcto = False
                    For Each doc As obmezaDocumentoIdentidad In _ListDIOrigen
                        If doc.NumeroDocumento = ID.NumeroDocumento Then
                            _UltimoDoc = doc
                            Correcto = True
                            Exit For
                        End If
                    Next
                End If
                If Correcto = False Then
                    MessageBox.Show("Informe no encontrado" & vbCr & "Documento " & _UltimoDoc.NumeroDocumento & "Operacion " & ID.NumeroDocumento, "No se ha generado el informe.", MessageBoxButton.OK, MessageBoxImage.Information)
                    Exit Sub
                End If

                ID.Otros = _UltimoDoc.RutaImagenAnverso

            End If

            ' The destination depends only on Otros, so two operations with the same front-image
            ' path write to the same report file.
            Dim RutaDestino = basConf.GetRutaPDFInforme(ID.Otros)

            If String.IsNullOrEmpty(RutaDestino) Then
                MessageBox.Show("Ruta Informe destino Informe no encontrada " & vbCr & RutaDestino, "No se ha encontrado el destino del informe.", MessageBoxButton.OK, MessageBoxImage.Information)
                Exit Sub
            End If

            ' An existing report is deleted before the download. If the delete fails, this is only
            ' logged and the download is still attempted.
            If (IO.File.Exists(RutaDestino)) Then
                Try
                    IO.File.Delete(RutaDestino)


                Catch ex As Exception
                    SimpleLog.Log("Error eliminar informe PDF existente: " & ex.Message)
                End Try


            End If
            Dim DescargaFile As New DescargarFileHelper()

            DescargaFile.DownloadFile(ID.UrlInforme, RutaDestino)

            ' The report is opened with the shell's default handler only when the AbrirPDFSVED
            ' setting is on.
            If basConf.AbrirPDFSVED Then
                Process.Start(RutaDestino)
            End If


        Catch ex As Exception
            SimpleLog.Log("Error Obtener informe PDF" & ex.Message)
        End Try

    End Sub
    ''' <summary>
    ''' With no operations, opens the statistics web page. With operations but no selection, asks
    ''' first. Otherwise opens the selection modally, read-only when it is closed and revised.
    ''' </summary>
    Private Sub ViewButtonClick(sender As Object, e As RoutedEventArgs)
        If OperationList Is Nothing OrElse OperationList.Count = 0 Then
            NavegarURLUserMain()
        ElseIf IsNothing(SelectedOperation) Then


            Dim res As MessageBoxResult = MessageBox.Show("No ha seleccionado ninguna operación. ¿Desea abrir la WEB de estadísticas?", "Operación no seleccionada", MessageBoxButton.YesNo, MessageBoxImage.Question, MessageBoxResult.No)

            If res = MessageBoxResult.Yes Then
                NavegarURLUserMain()
            End If

        Else

            'Open FoxidMainWindow
            If SelectedOperation.Estado = EstadoOperacion.CLOSED_REVISED Then
                ' ViewOfflineOperation is used for entries that Foxwindow_OperationFinished has
                ' marked CLOSED_REVISED.
                _foxWindow.ViewOfflineOperation(SelectedOperation)
                _foxWindow.ShowDialog()

            Else
                _foxWindow.ViewOperation(SelectedOperation)
                _foxWindow.ShowDialog()
            End If

        End If
    End Sub
    ''' <summary>
    ''' Snapshots the pending documents, then starts validation at once unless the IniciarSVEDManual
    ''' setting says the user must press the start button.
    ''' </summary>
    Public Sub AbrirSinIniciar()
        SimpleLog.Log("Abrir Sin iniciar.-----------------------")
        SimpleLog.Log("ListDNI.count: " + Me.ListDNI.Count.ToString)
        ' Validation removes items from ListDNI, so it runs over this copy. Removing from the list
        ' being enumerated would throw.
        _ListDIOrigen = New List(Of IntnDocumentoIdentidad)()
        _ListDIOrigen.AddRange(ListDNI)
        If basConf.IniciarSVEDManual = False Then
            BotonIniciar.Visibility = Visibility.Collapsed
            IniciarValidacionLista(_ListDIOrigen)
        Else
            BotonIniciar.Visibility = Visibility.Visible
        End If

    End Sub

    ''' <summary>
    ''' Same as the automatic path of AbrirSinIniciar, but it ignores IniciarSVEDManual and does not
    ''' change the start button's visibility.
    ''' </summary>
    Public Sub IniciarValidacion()
        Try

            _ListDIOrigen = New List(Of IntnDocumentoIdentidad)()
            _ListDIOrigen.AddRange(ListDNI)
            IniciarValidacionLista(_ListDIOrigen)

        Catch ex As Exception
            SimpleLog.Log("Error: IniciarValidacion Lista externa" + ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Processes the documents one at a time. Each gets an OperacionDetalle with image bytes, MRZ,
    ''' mapped fields and document type, and is then run in the modal FOXid window. Any exception
    ''' ends the whole loop, and the remaining documents stay in ListDNI.
    ''' </summary>
    Public Sub IniciarValidacionLista(ListaVerificar As List(Of IntnDocumentoIdentidad))
        Try
            Dim ParseTipoDoc As New ParseTipoDocumentosIdentidad
            Dim ParseCampos As New ParseCamposSVED


            For Each doc As obmezaDocumentoIdentidad In ListaVerificar
                SimpleLog.Log("Iniciando Verificación Documento " & doc.NumeroDocumento)

                ' A document whose front image is missing is skipped and stays in ListDNI.
                If Not IO.File.Exists(doc.RutaImagenAnverso) Then
                    SimpleLog.Log("Documento No encontrado.Se salta" & doc.RutaImagenAnverso)
                    Continue For
                End If
                Dim mNewOperacion As OperacionDetalle = New OperacionDetalle()
                Dim esArchivoBloqueado As Boolean = False

                mNewOperacion.Imagenes = New OperacionImagen()
                SimpleLog.Log("New Operacion Detalle, Operación Imagen")
                ' A failed read of the front image is treated as a locked file and retried from a
                ' temporary copy below.
                Try
                    mNewOperacion.Imagenes.AnversoVisible = System.IO.File.ReadAllBytes(doc.RutaImagenAnverso)

                    SimpleLog.Log("OK: IniciarValidacion.File.ReadAllBytes(doc.RutaImagenAnverso) ")

                Catch ex As Exception
                    SimpleLog.Log("Error: IniciarValidacion.File.ReadAllBytes(doc.RutaImagenAnverso) " + ex.Message)
                    esArchivoBloqueado = True
                End Try

                ' Both sides are copied to temporary paths, overwriting any earlier copy, and read
                ' from there. A failure in this branch is not caught per document, so it ends the
                ' whole loop.
                If esArchivoBloqueado Then
                    SimpleLog.Log("Iniciando copia de imágenes al temporal")
                    Dim rutatemp As String

                    Dim copiasTemporales As New ArchivosTemporalesUtilidades
                    rutatemp = copiasTemporales.ObtenerRutaArchivoPagina(doc.RutaImagenAnverso)

                    System.IO.File.Copy(doc.RutaImagenAnverso, rutatemp, True)
                    SimpleLog.Log("Copia de imágenes al temporal finalizada")

                    mNewOperacion.Imagenes = New OperacionImagen()

                    mNewOperacion.Imagenes.AnversoVisible = System.IO.File.ReadAllBytes(rutatemp)
                    If Not String.IsNullOrEmpty(doc.RutaImagenReverso) Then
                        If System.IO.File.Exists(doc.RutaImagenReverso) Then
                            rutatemp = copiasTemporales.ObtenerRutaArchivoPagina(doc.RutaImagenReverso)
                            System.IO.File.Copy(doc.RutaImagenReverso, rutatemp, True)
                            mNewOperacion.Imagenes.ReversoVisible = System.IO.File.ReadAllBytes(rutatemp)

                        End If
                    End If
                Else
                    '17/11/2019 se capturan las imágenes originales
                    If Not String.IsNullOrEmpty(doc.RutaImagenReverso) Then
                        If System.IO.File.Exists(doc.RutaImagenReverso) Then
                            mNewOperacion.Imagenes.ReversoVisible = System.IO.File.ReadAllBytes(doc.RutaImagenReverso)
                            SimpleLog.Log("OK: IniciarValidacion.File.ReadAllBytes(doc.RutaImagenReverso) ")

                        End If
                    End If

                End If

                If (Not String.IsNullOrEmpty(doc.MRZ)) Then
                    ' Only line feeds are removed. For example, "AB\nCD" becomes "ABCD", and a
                    ' carriage return in "AB\r\nCD" would remain.
                    mNewOperacion.Mrz = doc.MRZ.Replace(vbLf, "")
                End If

                ' Passes this document and this new operation to the field mapper. Both are
                ' reassigned for every document, so each MappearCampos call works on the current
                ' pair.
                ParseCampos.DocID = doc
                ParseCampos.OpDetalle = mNewOperacion
                ParseCampos.MappearCampos()

                ' DescargarInformeOP later turns this path into the report's destination path.
                mNewOperacion.Otros = doc.RutaImagenAnverso


                mNewOperacion.TipoDocumento = ParseTipoDoc.MappearTipoDocumento(doc.TipoDeDocumento, doc.TipoDeDocumentoAnverso)


                ' Recorded before the operation starts, so the finished handler can match it when
                ' the dialog raises OperationFinished.
                _UltimoDoc = doc
                ' When AsistidasPeticion is on, every operation is started as requiring assisted
                ' review; otherwise it is started with no extra action.
                If basConf.AsistidasPeticion = False Then


                    SimpleLog.Log("StartOperation, [Shared].Models.Action.NONE")
                    _foxWindow.StartOperation(mNewOperacion, [Shared].Models.Action.NONE)
                Else
                    SimpleLog.Log("StartOperation, [Shared].Models.Action.ASSISTED_REQUIRED")
                    _foxWindow.StartOperation(mNewOperacion, [Shared].Models.Action.ASSISTED_REQUIRED)
                End If
                SimpleLog.Log("ShowDialog")
                ' ShowDialog blocks until the FOXid window closes, so documents are processed
                ' strictly one after another.
                _foxWindow.ShowDialog()
                ' Removed only after its dialog closes. Once the queue is empty, the grid and the
                ' start button are hidden.
                Me.ListDNI.Remove(doc)
                If Me.ListDNI.Count = 0 Then
                    DataGridListaDI.Visibility = Visibility.Collapsed
                    BotonIniciar.Visibility = Visibility.Collapsed
                End If
            Next

        Catch ex As Exception
            SimpleLog.Log("Error: IniciarValidacion" + ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' The backing field is created directly, so no PropertyChanged is raised for ListDNI. Each Add
    ''' still raises the BindingList's ListChanged.
    ''' </summary>
    Public Sub AnnadirDi(doc As obmezaDocumentoIdentidad)
        If _ListDNI Is Nothing Then
            _ListDNI = New BindingList(Of IntnDocumentoIdentidad)()
        End If
        _ListDNI.Add(doc)
    End Sub

    Private Sub BotonConfig_Click(sender As Object, e As RoutedEventArgs)
        MostrarConfig()
    End Sub

    Private Sub UserControlConf_IsVisibleChanged(sender As Object, e As DependencyPropertyChangedEventArgs)

        ' The main view is restored only when the configuration control becomes Hidden. Becoming
        ' Collapsed does not trigger it.
        If UserControlConf.Visibility = Visibility.Hidden Then
            OcultarConfig()
        End If
    End Sub

    Private Sub MostrarConfig()
        ListaProcesados.Visibility = Visibility.Collapsed
        BotonVer.Visibility = Visibility.Collapsed
        BotonConfig.Visibility = Visibility.Collapsed
        UserControlConf.Visibility = Visibility.Visible
        DataGridListaDI.Visibility = Visibility.Collapsed
        BotonIniciar.Visibility = Visibility.Collapsed

    End Sub
    Private Sub OcultarConfig()
        ListaProcesados.Visibility = Visibility.Visible
        BotonVer.Visibility = Visibility.Visible
        BotonConfig.Visibility = Visibility.Visible
        ' The queue and the start button come back only when documents are still pending.
        If Not ListDNI Is Nothing AndAlso ListDNI.Count > 0 Then
            BotonIniciar.Visibility = Visibility.Visible
            DataGridListaDI.Visibility = Visibility.Visible
        End If


    End Sub

    ''' <summary>
    ''' Opens the statistics page with the licence validator created in the constructor.
    ''' </summary>
    Public Sub NavegarURLUserMain()
        Dim NewEstadisticas As New EstadisticasSVED
        NewEstadisticas.NavegarURLUser(_ValidadorLicencia)

    End Sub
    Private Sub BotonIniciar_Click(sender As Object, e As RoutedEventArgs)
        Try


            If ListDNI Is Nothing OrElse ListDNI.Count = 0 Then
                MessageBox.Show("No hay D.I. para verificar.", "Sin documentos para verificar", MessageBoxButton.OK, MessageBoxImage.Information)
                Exit Sub
            End If

            Dim listaDi As New List(Of IntnDocumentoIdentidad)

            ' With nothing selected, every row is selected, and the layout is updated so that
            ' SelectedItems reflects the selection before it is read.
            If DataGridListaDI.SelectedItems.Count = 0 Then
                DataGridListaDI.SelectAll()
                DataGridListaDI.UpdateLayout()
            End If

            ' The selection is copied into a separate list, so IniciarValidacionLista does not
            ' enumerate the grid's live selection while it removes documents from ListDNI.
            For Each D As IntnDocumentoIdentidad In DataGridListaDI.SelectedItems
                listaDi.Add(D)
            Next
            IniciarValidacionLista(listaDi)

        Catch ex As Exception
            SimpleLog.Log("Error botón iniciar: " + ex.Message)
        End Try
    End Sub
End Class
'Valor de parámetro: situación es: 3 asistida.

Imports System.Reflection
Imports System.IO


Friend Class fMain

    ''' <summary>
    ''' Shared state for the whole run. Each step in fMain_Load fills part of it, so the steps must
    ''' keep their order.
    ''' </summary>
    Dim perfilAinstalar As New NuevoPerfil()
    Dim recolector As New ManejadorEstadoDigiIdentidad

    ''' <summary>
    ''' Set only in fMain_Load, so AsignarNombrePerfil and the steps that follow must run after it
    ''' is created.
    ''' </summary>
    Dim rellenaDatosAusentes As EstablecerValoresNoObtenidos
    Private instalador As New InstaladorDePerfil
    Private registrador As New RegistroDePerfil

    Public Sub New()

        ' Call to a designer-generated code.
        InitializeComponent()

    End Sub

    ''' <summary>
    ''' Sale de la ejecución
    ''' </summary>
    Private Sub salir()
        ' Environment.Exit ends the process at once instead of closing the form, so the button
        ' ends the application.
        Environment.Exit(0)
    End Sub

    ''' <summary>
    ''' Borra las carpetas y salir de la ejecución
    ''' </summary>
    Private Sub borrarySalir()

        ' This recursive delete removes the whole LorvivexPerfilesScanSnap folder, not only the
        ' profile folder made in this run. Directory.Delete throws if the folder does not exist.
        Directory.Delete(Path.Combine(Environment.GetFolderPath(System.Environment.SpecialFolder.ApplicationData), "LorvivexPerfilesScanSnap"), True)
        Environment.Exit(0)
    End Sub

    ''' <summary>
    ''' Rellena los campos del formulario
    ''' </summary>
    Public Sub rellenarDatos()

        ' Nombre and PathArchivoIni are set in ProcesoDeInstalacion, so this must run after it.
        TextBoxNombrePerfil.Text = perfilAinstalar.Nombre
        TextBoxDigiIdentidadInstalado.Text = If(perfilAinstalar.EstadoDigiIdentidad.EstaInstaladoDigiIdentidad, "Instalado", "No Instalado")
        TextBoxEscanerSeleccionado.Text = perfilAinstalar.EstadoDigiIdentidad.EscanerSelecionado
        TextBoxRuataDirectorioPerfil.Text = perfilAinstalar.PathDeInstalacion
        TextBoxRutaCarpetaSinProcesar.Text = perfilAinstalar.EstadoDigiIdentidad.CarpetaSinProcesar
        TextBoxRutaInstalacionEjecutable.Text = perfilAinstalar.EstadoDigiIdentidad.RutaInstalacionDigiIdentidad
        TextBoxRutaEjecutable.Text = perfilAinstalar.EstadoDigiIdentidad.RutaEjecutableDigiIdentidad
        TextBoxRutaArchivoConfiguracion.Text = perfilAinstalar.PathArchivoIni


    End Sub

    ''' <summary>
    '''  Método que recolecta toda la información necesaria para crear el perfil
    ''' </summary>
    Public Sub RecolectarInformacion()
        'Ruta destino
        perfilAinstalar.PathDeInstalacion = instalador.CrearDirectorioDeInstalacion()
        ' When this is false, the scanner, folder and executable fields keep whatever NuevoPerfil
        ' set, and EstablecerValoresNoObtenidos is left to fill them.
        perfilAinstalar.EstadoDigiIdentidad.EstaInstaladoDigiIdentidad = recolector.ObtenerDigiIdentidad()


        'Si DigiIdentidad esta instalado, rellena los campos del perfil a través de la libreria DigiIdentidad
        If (perfilAinstalar.EstadoDigiIdentidad.EstaInstaladoDigiIdentidad) Then


            'Nombre de la marca de escaner
            perfilAinstalar.EstadoDigiIdentidad.EscanerSelecionado = recolector.ObtenerEscanerDigiIdentidad()
            'Directorio
            perfilAinstalar.EstadoDigiIdentidad.CarpetaSinProcesar = recolector.ObtenerCarpetaSinProcesar()
            'Ejecutable
            perfilAinstalar.EstadoDigiIdentidad.RutaEjecutableDigiIdentidad = recolector.ObtenerEjecutableDigiIdentidad()
            'Directorio de instalacion digiIdentidad
            perfilAinstalar.EstadoDigiIdentidad.RutaInstalacionDigiIdentidad = recolector.ObtenerRutaDeInstalacionDigiIdentidad()


        End If

    End Sub

    ''' <summary>
    ''' Método que crea un nuevo perfil, crea la carpeta donde se instala, (Añadido más tarde) y crea ofrece la opción 
    ''' de seleccinar perfil cuando DigiIdentidad este instalado o sea imposible averiguar la marca que deberia ir en el
    ''' nombre del perfil.
    ''' </summary>
    Public Sub ProcesoDeInstalacion()

        AsignarNombrePerfil()
        ' This depends on Nombre, so it must come after AsignarNombrePerfil.
        perfilAinstalar.PathArchivoIni = Path.Combine(perfilAinstalar.PathDeInstalacion, perfilAinstalar.Nombre + ".ini")
        ' The .ini is written only if the folder from RecolectarInformacion exists. PathArchivoIni
        ' is set either way.
        If Directory.Exists(perfilAinstalar.PathDeInstalacion) Then
            CrearYCopiarDirectorioPerfil(perfilAinstalar.PathDeInstalacion)
        End If

    End Sub

    ''' <summary>
    ''' Registra el perfil utilizando la libreria SsMonReg.dll
    ''' </summary>
    Public Sub RegistrarPerfil()

        'Llama al método ejecuta la libreria SsMonReg.dll , registra el perfil.
        registrador.EjecutarRegistro(perfilAinstalar.EstadoDigiIdentidad.RutaEjecutableDigiIdentidad.Split("\"c).Last(), perfilAinstalar.PathArchivoIni, perfilAinstalar.EstadoDigiIdentidad.RutaInstalacionDigiIdentidad, "R")
    End Sub

    'Copia el archivo de recursos del ensamblado a la ruta del directorio del perfil.
    ''' <summary>
    ''' Crea el perfil en su ruta
    ''' </summary>
    ''' <param name="rutaDelPerfil">Directorio donde estará el perfil</param>
    Public Sub CrearYCopiarDirectorioPerfil(rutaDelPerfil As String)
        Directory.CreateDirectory(rutaDelPerfil)
        ' Without its configuration file the profile is not registered.
        If Not FileCopier(perfilAinstalar.Nombre, rutaDelPerfil) Then
            MsgBox("No se pudo crear el archivo de configuración del perfil " & perfilAinstalar.Nombre & ".")
            borrarySalir()
        End If
    End Sub

    ''' <summary>
    ''' Funcion que crea el archivo de configuración y lo copia en la ruta del perfil.
    ''' </summary>
    ''' <param name="nameProfile">Nombre del perfil</param>
    ''' <param name="Destination">Direccion donde estará el perfil</param>
    ''' <returns>Devuelve verdadero cuando el proceso se realiza satisfactoriamente y falso cuando algo falla</returns>
    Private Function FileCopier(ByVal nameProfile As String, ByVal Destination As String) As Boolean
        Dim assembly As Assembly = Assembly.GetExecutingAssembly()

        Try
            ' The resource name is the namespace, then the profile name, then ".ini". For example,
            ' "SV600" gives "InstaladorDePerfilesLorvivexScanSnap.SV600.ini". Each selectable
            ' scanner name needs a matching embedded file.
            Using recurso As Stream = assembly.GetManifestResourceStream("InstaladorDePerfilesLorvivexScanSnap" & "." & nameProfile & ".ini") 'Nombre del archivo incrustado

                ' Create replaces an existing file's content.
                Using file As New FileStream(Path.Combine(Destination, nameProfile & ".ini"), FileMode.Create)
                    file.Flush()

                    recurso.CopyTo(file)
                End Using
            End Using

            Return True
        Catch ex As Exception
            ' Any failure, including a missing resource stream, ends here as False.
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Asigna el nombre al perfil, si se obtienen los datos sin problema los obtiene de DigiIdentidad, de
    ''' en caso contrario abre una ventana modal que pide que se seleccione el modelo
    ''' </summary>
    Public Sub AsignarNombrePerfil()


        ' exitProgram is read again here, so this method needs rellenaDatosAusentes to be already
        ' built.
        If Not rellenaDatosAusentes.exitProgram Then

            'Busca en archivo .tbd los datos
            Dim escaner As String = perfilAinstalar.EstadoDigiIdentidad.EscanerSelecionado

            'Si no los ha encontrado los pide por ventana modal
            If escaner Is Nothing Then

                ' The choices are the member names of EnumeradoDeEscaneres. The chosen name
                ' becomes the profile name and the resource name.
                Dim seleccion As New VentanaSeleccionEscaner(System.Enum.GetNames(GetType(EnumeradoDeEscaneres)))
                If seleccion.ShowDialog() = Windows.Forms.DialogResult.OK Then

                    perfilAinstalar.Nombre = seleccion.EscanerSeleccionado
                    perfilAinstalar.EstadoDigiIdentidad.EscanerSelecionado = seleccion.EscanerSeleccionado

                Else
                    ' Cancelling here deletes the folders and ends the process, so
                    ' ProcesoDeInstalacion does not go on.
                    borrarySalir()
                End If
            Else
                'Marca escaner extraido de archivo .tbd 
                perfilAinstalar.Nombre = escaner
            End If
        Else
            Me.Close()
        End If


    End Sub

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        salir()
    End Sub

    Private Sub fMain_Load(sender As Object, e As EventArgs) Handles Me.Load

        'Si ScanSnap Manager no esta corriendo sale de la aplicación
        If isScanSnapManagerRunning() Then

            'Recolectar datos disponibles de digiIdentidad y del sistema
            RecolectarInformacion()

            'Todo lo que hemos podido recojer , recopilaremos y si no podemos recogerlos los pondremos nosotros. El metodo que devolvia un 1 o 0 ahora verifica si la app ha sido cancelada por el usuario.
            rellenaDatosAusentes = New EstablecerValoresNoObtenidos(perfilAinstalar)

            'Si el usario ha cancelado el proceso cierra el formulario.
            If (rellenaDatosAusentes.exitProgram) Then

                ' The user cancelled while missing values were being set, so the created folders
                ' are removed.
                borrarySalir()

            Else

                'Creación e instalación del perfil en el directorio
                ProcesoDeInstalacion()

                'Rellena el estructura  de datos
                rellenarDatos()

                ' Registration needs PathArchivoIni and the executable path, so it comes after
                ' installation.
                RegistrarPerfil()

                rellenaDatosAusentes.EstablecerRutaSinProcesar()

                'Si el perfil es SV600 hay que realizar ciertos reajustes a nivel de sistema.
                If perfilAinstalar.EstadoDigiIdentidad.EscanerSelecionado = "SV600" Then
                    rellenaDatosAusentes.sv600Operacion()
                End If

            End If

        Else
            ' Nothing has been created yet at this point, so closing needs no cleanup.
            MsgBox("La instalación requiere que Fujitsu ScanSnap Manager este instalado y corriendo en el equipo.")
            Me.Close()

        End If

    End Sub

    ''' <summary>
    ''' Informa si ScanSnap manager esta corriendo
    ''' </summary>
    ''' <returns>true si esta corriendo false si no lo esta</returns>
    Private Function isScanSnapManagerRunning() As Boolean

        ' The name has no ".exe". Any matching process counts, in any session.
        If Process.GetProcessesByName("PfuSsMon").Count > 0 Then
            Return True
        Else
            Return False
        End If

    End Function

End Class

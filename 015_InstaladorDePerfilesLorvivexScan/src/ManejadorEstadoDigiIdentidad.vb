' Queries an installed DigiIdentidad application through late-bound COM objects and the
' local-machine registry. ObtenerDigiIdentidad must run first, because it creates the two COM
' objects kept in the private properties that ObtenerEscanerDigiIdentidad and
' ObtenerCarpetaSinProcesar read through. Called earlier, those methods hit Nothing, and their
' catch returns Nothing. Every query swallows exceptions and reports failure as False or Nothing,
' and the enum lists the scanner model names accepted as valid.
Imports Microsoft.Win32
Imports System.Management
Imports System.IO

''' <summary>
''' Member names are compared as text against the reported scanner name, so each must match the
''' model text exactly, including case.
''' </summary>
Public Enum EnumeradoDeEscaneres
    SV600
    IX500
    S1500
    S1100
    S300
    IX100
    OtherSimplex
    OtherDuplex
End Enum

Class ManejadorEstadoDigiIdentidad

#Region "Propiedades"

    Private Property iDigiIdentidadFactoria As Object
    Private Property iDigiIdentidadConfiguracion As Object
#End Region

#Region "Verificar Estado DigiIdentidad"

    Public Function ObtenerDigiIdentidad() As Boolean

        Try

            iDigiIdentidadFactoria = CreateObject("Lorvivex.DigiIdentidad.Core.obmezaFactoria")
            iDigiIdentidadConfiguracion = CreateObject("Lorvivex.DigiIdentidad.Core.Configuracion.ConfiguracionCOM")

            Return True

        Catch
            Return False
        End Try

    End Function

    Public Function ObtenerEscanerDigiIdentidad() As String

        Try

            Dim escanerDigiIdentidad As String
            escanerDigiIdentidad = iDigiIdentidadFactoria.CrearIConfig.EscanerNombre
            ' Strips the product prefix, for example "ScanSnap_SV600" becomes "SV600", so it can
            ' match an enum member name.
            escanerDigiIdentidad = escanerDigiIdentidad.Replace("ScanSnap_", String.Empty)
            Dim ListaDeEnumDigiID As String() = System.Enum.GetNames(GetType(EnumeradoDeEscaneres))

            ' List.Contains compares with exact case, so only a name spelled like an enum member
            ' is returned and anything else yields Nothing.
            Return IIf(ListaDeEnumDigiID.ToList.Contains(escanerDigiIdentidad), escanerDigiIdentidad, Nothing)

        Catch ex As Exception
            Return Nothing
        End Try

    End Function

    Public Function ObtenerCarpetaSinProcesar() As String

        Try

            Dim RutaCarpetaSinProcesarIntegracionDigiIdentidad As String
            ' The value from the custom configuration key is passed back unchanged, and any COM
            ' failure becomes Nothing.
            RutaCarpetaSinProcesarIntegracionDigiIdentidad = iDigiIdentidadConfiguracion.LeerClavePersonalizada("Integracion_DigiIdentidad", "RutaCarpetaSinProcesarIntegracionDigiIdentidad")

            Return RutaCarpetaSinProcesarIntegracionDigiIdentidad

        Catch ex As Exception
            Return Nothing
        End Try

    End Function

    Public Function ObtenerEjecutableDigiIdentidad() As String

        Try

            Dim DirectorioDigiIdentidad

            ' OpenSubKey returns Nothing when the key is absent, so key.GetValue then throws and
            ' the catch returns Nothing.
            Using key = Registry.LocalMachine.OpenSubKey("Software\Lorvivex\DigiIdentidad")
                DirectorioDigiIdentidad = key.GetValue("PATH")
            End Using

            If IO.Directory.Exists(DirectorioDigiIdentidad) Then
                ' Re-queries the scanner through the COM factory, so the SV600-specific executable
                ' is chosen only after ObtenerDigiIdentidad has succeeded; otherwise the general
                ' executable is returned.
                If Me.ObtenerEscanerDigiIdentidad = "SV600" Then
                    Return Path.Combine(DirectorioDigiIdentidad, "IntercaladorSV600Boton.exe")
                End If
                Return Path.Combine(DirectorioDigiIdentidad, "Lorvivex.DigiIdentidad.DigiIdentidad.exe")
            End If

            ' Reached when the registry PATH value does not name an existing directory.
            Return Nothing

        Catch ex As Exception
            Return Nothing
        End Try

    End Function

    Public Function ObtenerRutaDeInstalacionDigiIdentidad() As String

        Try

            Dim DirectorioDigiIdentidad

            Using key = Registry.LocalMachine.OpenSubKey("Software\Lorvivex\DigiIdentidad")
                DirectorioDigiIdentidad = key.GetValue("PATH")
            End Using

            If IO.Directory.Exists(DirectorioDigiIdentidad) Then
                Return DirectorioDigiIdentidad
            End If

            Return Nothing

        Catch ex As Exception
            Return Nothing
        End Try

    End Function

#End Region

End Class

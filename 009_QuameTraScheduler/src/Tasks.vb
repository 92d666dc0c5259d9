Imports Lorvivex.Actualizar.LibreriaBase
Imports Microsoft.Win32

''' <summary>
''' Makes sure the .NET Framework 4 is installed: when Windows' record of it is missing, starts its
''' installer from the additional-files folder and waits for it.
''' </summary>
Public Class NET4Task
    Inherits LorvivexTaskBase

    Private Const Instalador As String = "dotNetFx40_Full_x86_x64.exe"

    Private Shared Function Net4Instalado() As Boolean
        Return CInt(If(Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\Microsoft\NET Framework Setup\NDP\v4\Full", "Install", 0), 0)) = 1
    End Function

    Protected Overrides Sub DoRealWork()
        If Net4Instalado() Then
            RaiseShowMessageEvent(Me, ".NET Framework 4 instalado")
        Else
            Dim ruta = IO.Path.Combine(New ClsConfigUtl().CarpetaArchivosAdicionales, Instalador)
            If IO.File.Exists(ruta) Then
                RaiseShowMessageEvent(Me, "Instalando .NET Framework 4 ...")
                Using p = Process.Start(ruta, "/q /norestart")
                    p.WaitForExit()
                End Using
            Else
                RaiseShowMessageEvent(Me, "Instalador de .NET Framework 4 no encontrado: " & ruta)
            End If
        End If
        NextExecutionTime = Now.AddMinutes(IntervalInMinutes)
    End Sub
End Class

''' <summary>
''' Gives this installation a new installation GUID.
''' </summary>
Public Class ChangeInstallationGuidTask
    Inherits LorvivexTaskBase

    Protected Overrides Sub DoRealWork()
        Dim nuevo = Guid.NewGuid().ToString("B").ToUpper()
        Dim config As New ClsConfigUtl()
        config.EstablecerInstallationGUID(nuevo)
        RaiseShowMessageEvent(Me, "Nuevo GUID de instalación " & nuevo)
        NextExecutionTime = Now.AddMinutes(IntervalInMinutes)
    End Sub
End Class

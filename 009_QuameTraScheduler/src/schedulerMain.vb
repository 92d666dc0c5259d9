' Finds QuameTra.exe beside this executable, or in a relative development folder when a debugger
' is attached, and runs the Planificador form only if one exists; otherwise it exits silently.
Imports System.IO

Module schedulerMain
    Public Property QuameTraPath As String = String.Empty

    Public Property DefaultExecutionInterval As Integer = 120

    <STAThread>
    Sub Main()
        QuameTraPath = Path.Combine(Path.GetDirectoryName(Application.ExecutablePath), "QuameTra.exe")

        If Not File.Exists(QuameTraPath) Then
            If Not Debugger.IsAttached Then
                Exit Sub
            End If
            'Entorno de desarrollo, ajustemos los paths para el ejecutable de name updater
            Dim ruta As String
            ' The path being combined with includes the executable's file name, so the first ".."
            ' only drops that name and the five steps climb four directories.
            ruta = Path.GetFullPath(Path.Combine(Application.ExecutablePath, "..\..\..\..\..\ActualizarLorvivexComunIU\bin\x86\Debug"))
            ruta = Path.Combine(ruta, "QuameTra.exe")
            If File.Exists(ruta) Then
                QuameTraPath = ruta
            Else
                Exit Sub
            End If
        End If

        Application.Run(New Planificador)
    End Sub


End Module

' Stand-in for the vendor's FOXid SVED SDK (remote verification of identity documents), which cannot
' be had: only the types and members the SVED control calls, so that it builds. It verifies nothing.
Imports System.Windows
Imports FOXid.Common.Entities
Imports FOXid.SVED.Controls.Models

Namespace FOXid.Common.Entities
    Public Enum EstadoOperacion
        OPEN
        SENT_TO_EXPERT
        CANCELLED
        CLOSED_REVISED
    End Enum

    Public Enum TipoDocumento
        OTRO
        DNI
        PASAPORTE
        PERMISO_RESIDENCIA
        NIE
        PERMISO_CONDUCIR
    End Enum

    Public Class OperacionImagen
        Public Property AnversoVisible As Byte()
        Public Property ReversoVisible As Byte()
    End Class

    Public Class DatosPersonales
        Public Property Id As String
        Public Property Nombre As String
        Public Property Apellido1 As String
        Public Property Apellido2 As String
        Public Property FechaNacimiento As String
        Public Property FechaCaducidad As String
        Public Property Sexo As String
        Public Property Nacionalidad As String
    End Class

    Public Class OperacionDetalle
        Public Property Id As String
        Public Property NumeroDocumento As String
        Public Property Estado As EstadoOperacion
        Public Property TipoDocumento As TipoDocumento
        Public Property Mrz As String
        Public Property Otros As String
        Public Property UrlInforme As String
        Public Property InformeExperto As String
        Public Property ResultadoAutomatica As String
        Public Property ResultadoAsistida As String
        Public Property ResultadoExperta As String
        Public Property ResultadoFinal As String
        Public Property Imagenes As OperacionImagen
        Public Property DatosPersonales As New DatosPersonales
    End Class
End Namespace

Namespace FOXid.SVED.Controls.Shared.Models
    Public Enum Action
        NONE
        ASSISTED_REQUIRED
    End Enum
End Namespace

Namespace FOXid.SVED.Controls.Models
    Public Class OperationArgs
        Inherits EventArgs
        Public Property Operation As OperacionDetalle
    End Class

    Public Class NotificationArgs
        Inherits EventArgs
        Public Property Operation As OperacionDetalle
    End Class
End Namespace

Namespace FOXid.SVED.Controls
    Public Class FOXidMainWindow
        Inherits Window
        Public Event OperationFinished(sender As Object, e As OperationArgs)
        Public Event OperationCancelled(sender As Object, e As OperationArgs)
        Public Event OperationSentToExpert(sender As Object, e As OperationArgs)

        Public Sub StartOperation(operation As OperacionDetalle, action As [Shared].Models.Action)
        End Sub

        Public Sub ViewOperation(operation As OperacionDetalle)
        End Sub

        Public Sub ViewOfflineOperation(operation As OperacionDetalle)
        End Sub
    End Class

    Public Class FOXidContext
        Private Shared ReadOnly _instance As New FOXidContext
        Public Event NotificationReceived(sender As Object, e As NotificationArgs)

        Public Shared Function Instance() As FOXidContext
            Return _instance
        End Function

        Public Sub InitializeNotificationListener()
        End Sub
    End Class
End Namespace

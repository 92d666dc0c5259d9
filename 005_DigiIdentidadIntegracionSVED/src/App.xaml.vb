' WPF application class whose startup handler does nothing; Info wraps the executing assembly's
' metadata in an AssemblyInfo on every read.
Imports System.Windows

Class Application

    Private Sub Application_Startup(sender As Object, e As StartupEventArgs) Handles Me.Startup

    End Sub

    Friend ReadOnly Property Info() As Microsoft.VisualBasic.ApplicationServices.AssemblyInfo
        <System.Diagnostics.DebuggerHidden()>
        Get
            Return New Microsoft.VisualBasic.ApplicationServices.AssemblyInfo(System.Reflection.Assembly.GetExecutingAssembly())
        End Get
    End Property
End Class

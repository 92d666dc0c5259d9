Imports Microsoft.Win32

Namespace Main
    ''' <summary>
    ''' Checks of the environment the agent runs in. Each answers False where the thing is absent.
    ''' </summary>
    Public Class ServerInformation

        Public Function RunningInApache() As Boolean
            Return AnyProcess("httpd", "apache", "apache2")
        End Function

        Public Function RunningInIIS() As Boolean
            Return AnyProcess("w3wp", "inetinfo")
        End Function

        Public Function RunningInCitrix() As Boolean
            Return AnyProcess("wfshell", "picadm") OrElse KeyExists("SOFTWARE\Citrix\ICA Client") OrElse KeyExists("SOFTWARE\Wow6432Node\Citrix\ICA Client")
        End Function

        ''' <summary>
        ''' Windows names a remote desktop session "RDP-Tcp#n" in SESSIONNAME.
        ''' </summary>
        Public Function RunningInRDP() As Boolean
            Dim session = Environment.GetEnvironmentVariable("SESSIONNAME")
            Return session IsNot Nothing AndAlso session.StartsWith("RDP-", StringComparison.OrdinalIgnoreCase)
        End Function

        ''' <summary>
        ''' A Windows server installation says "Server" in its installation type.
        ''' </summary>
        Public Function RunningInAServerOS() As Boolean
            Dim installationType = ReadValue("SOFTWARE\Microsoft\Windows NT\CurrentVersion", "InstallationType")
            Return installationType IsNot Nothing AndAlso installationType.ToString().Contains("Server")
        End Function

        ''' <summary>
        ''' Terminal Server (Remote Desktop Session Host) is listed in the product suite.
        ''' </summary>
        Public Function RunningInTerminalServer() As Boolean
            Dim suite = TryCast(ReadValue("SYSTEM\CurrentControlSet\Control\ProductOptions", "ProductSuite"), String())
            Return suite IsNot Nothing AndAlso suite.Contains("Terminal Server") AndAlso Not suite.Contains("Single User TS")
        End Function

        Private Shared Function AnyProcess(ParamArray names As String()) As Boolean
            Return names.Any(Function(n) Process.GetProcessesByName(n).Length > 0)
        End Function

        Private Shared Function KeyExists(path As String) As Boolean
            Try
                Using key = Registry.LocalMachine.OpenSubKey(path, False)
                    Return key IsNot Nothing
                End Using
            Catch ex As Exception
                Return False
            End Try
        End Function

        Private Shared Function ReadValue(path As String, name As String) As Object
            Try
                Using key = Registry.LocalMachine.OpenSubKey(path, False)
                    Return If(key Is Nothing, Nothing, key.GetValue(name))
                End Using
            Catch ex As Exception
                Return Nothing
            End Try
        End Function
    End Class
End Namespace

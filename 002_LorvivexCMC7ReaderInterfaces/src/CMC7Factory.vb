' Loads a CMC7 reader implementation and returns it as ICMC7Reader, with the caller's pattern file
' path already set. It first looks for CMC7Reader.dll in the application folder and creates the
' named reader type from it. Only when that file is absent does it try a COM object, then the web
' application's bin folder. If no reader is obtained, it throws an exception whose message lists
' the sources tried.
Option Strict On
Option Explicit On
Public Class CMC7Factory
    Public Function GetCMC7Reader(ByVal PatternPathFile As String) As ICMC7Reader
        Dim ret As ICMC7Reader = Nothing
        Dim path As String
        Dim exceptionString As String = ""
        path = System.IO.Path.Combine(My.Application.Info.DirectoryPath, "CMC7Reader.dll")
        If System.IO.File.Exists(path) Then
            Try

                Dim oh As System.Runtime.Remoting.ObjectHandle
                oh = Activator.CreateInstanceFrom(path, "Lorvivex.CMC7Reader.LectorCMC7")
                ret = DirectCast(oh.Unwrap(), ICMC7Reader)
            Catch ex As Exception
                ' A failure while creating the reader from an existing DLL skips the COM and web
                ' fallbacks.
                exceptionString &= path & "---"
            End Try
        Else
            exceptionString &= path & "---"
            ret = TryCreateCom() ' Tratar de cargar el componente por COM
            exceptionString &= "Failed Com instanciation --- "
            If IsNothing(ret) Then
                ' Outside a web request HttpContext.Current is Nothing, so the MapPath call throws
                ' and the catch records the path.
                Try
                    'Ver si se encuentra el componente desde bin (web)
                    path = System.IO.Path.Combine(System.Web.HttpContext.Current.Server.MapPath("~\bin"), "CMC7Reader.dll")
                    If System.IO.File.Exists(path) Then
                        Dim oh As System.Runtime.Remoting.ObjectHandle
                        oh = Activator.CreateInstanceFrom(path, "Lorvivex.CMC7Reader.LectorCMC7")
                        ret = DirectCast(oh.Unwrap(), ICMC7Reader)
                    End If

                    exceptionString &= path

                Catch ex As Exception
                    exceptionString &= path

                End Try

            End If

        End If
        If Not IsNothing(ret) Then
            ret.PatternFilePath = PatternPathFile
        Else
            Throw New Exception(exceptionString)
        End If
        Return ret
    End Function

    Private Function TryCreateCom() As ICMC7Reader
        Try
            ' An unregistered ProgID or a failed cast throws, and Nothing is returned so that
            ' GetCMC7Reader can try the bin folder.
            Return DirectCast(CreateObject("Lorvivex.CMC7Reader.Interfaces.CMC7Reader"), ICMC7Reader)
        Catch ex As Exception
            Return Nothing
        End Try

    End Function
End Class

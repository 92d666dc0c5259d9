' Decides whether the current UI culture is Spanish and then pins the thread's UI culture to es-ES
' or en-GB, logging each step.
Imports System.Globalization
Public Class CultureDetector
    Public Function IsCultureSpanish() As Boolean

        LogModule.LogToFile("Cultura:" & CultureInfo.CurrentUICulture.Name)
        ' Upper-casing makes the test case-insensitive, so any Spanish variant such as es-MX
        ' counts as Spanish.
        Return (CultureInfo.CurrentUICulture.Name.ToUpper.StartsWith("ES"))
    End Function
    Public Sub SetUICulture()
        LogModule.LogToFile("Detectando Cultura")
        If IsCultureSpanish() Then
            LogModule.LogToFile("Cultura española")
            Threading.Thread.CurrentThread.CurrentUICulture = New CultureInfo("es-ES")
        Else
            LogModule.LogToFile("Cultura NO española")
            ' Every other culture, such as fr-FR, falls back to British English.
            Threading.Thread.CurrentThread.CurrentUICulture = New CultureInfo("en-GB")
        End If
    End Sub
End Class

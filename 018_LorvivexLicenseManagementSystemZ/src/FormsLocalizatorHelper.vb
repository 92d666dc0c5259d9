''' <summary>
''' Returns the Spanish or English message for a key according to the current UI culture, or returns
''' the key itself when the lookup throws.
''' </summary>
Public Class FormsLocalizatorHelper
    Private Property CultureHelper As New CultureDetector

    Public Function LocalizeMessage(ByVal Key As String) As String
        Try
            Return If(CultureHelper.IsCultureSpanish, FormsLocalizationStrings.ESfrmLocalizedStrings(Key), FormsLocalizationStrings.ENfrmLocalizedStrings(Key))

        Catch
            Return Key
        End Try

    End Function

End Class

''' <summary>
''' Holds two parallel key-to-message tables, one Spanish and one English, for form validation
''' messages. The shared constructor fills both once, before the class is first used.
''' </summary>
Public Class FormsLocalizationStrings
    ''' <summary>
    ''' These are public settable properties, so callers can replace or change either table after it
    ''' has been filled.
    ''' </summary>
    Public Shared Property ESfrmLocalizedStrings As New Dictionary(Of String, String)
    Public Shared Property ENfrmLocalizedStrings As New Dictionary(Of String, String)

    ''' <summary>
    ''' Adding to both tables in one call keeps their key sets identical. A duplicate key makes
    ''' Dictionary.Add throw, which in the shared constructor surfaces as
    ''' TypeInitializationException.
    ''' </summary>
    Private Shared Sub Add(ByVal key As String, ByVal spanish As String, ByVal english As String)
        ESfrmLocalizedStrings.Add(key, spanish)
        ENfrmLocalizedStrings.Add(key, english)
    End Sub

    Shared Sub New()
        Add("frmClient_USERPASSREQUIRED", "Si no desea una Demo, y no dispone de clave preactivada, deberá suministrar Usuario y Password", "If you don't want a trial demo, and you don't have a serial key, then you must supply an User and a Password")
        Add("frmClient_EMPTYSERIAL", "Si selecciona la opción clave preactivada, la clave no puede estar vacía", "For a Serial Key option, the key can't be empty")
        ' This entry reads as a header, and the dash-prefixed entries below read as list items
        ' under it.
        Add("frmUntrustedClientData_PROBLEMLIST", "Debe solventar los siguientes problemas antes de continuar:", "You must resolve the following issues:")
        Add("frmUntrustedClientData_BADCIF", "- El campo CIF/NIF no puede estar vacío", "- The filed VAT ID can't be empty")
        Add("frmUntrustedClientData_BADPHONE", "- El formato del número de teléfono es incorrecto", "- The phone number format is invalid.")
        Add("frmUntrustedClientData_BADNAME", "- Debe rellenar el campo Nombre", "- Name field is mandatory")
        Add("frmUntrustedClientData_BADCITY", "- Debe rellenar el campo Ciudad", "- City field is mandatory")
        Add("frmUntrustedClientData_BADADDRESS", "- Debe rellenar el campo Dirección", "- Address field is mandatory")
        Add("frmUntrustedClientData_BADMAIL", "- Debe rellenar el campo Mail con el formato correcto", "- Mail format is invalid")
    End Sub
End Class

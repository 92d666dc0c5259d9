' Exposes the client CIF string used by the license-change form.
Imports System.Windows.Forms

<System.Runtime.InteropServices.ComVisible(False)>
Public Interface IfrmChangeLicense
    Property ClientCif() As String
End Interface

' Exposes the request being edited in the add-request form.
Imports System.Windows.Forms

<System.Runtime.InteropServices.ComVisible(False)>
Public Interface IfrmAddRequest
    Property CurrentItem() As IDisplayRequest
End Interface

Imports System.Windows.Forms

<System.Runtime.InteropServices.ComVisible(False)>
Public Interface IFormManager
    ''' <summary>
    ''' This interface is named IFormManager, not IObmezaRunner as the file name suggests.
    ''' </summary>
    Function GetUntrustedClientDataForm() As Form
End Interface

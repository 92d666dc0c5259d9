Imports System.Runtime.InteropServices

<Serializable>
<ComVisible(False)>
Public Class DataClient
	Public Property UserName As String
	Public Property Password As String
	''' <summary>
	''' Defaults to the moment the instance is constructed, unless an object initializer sets it.
	''' </summary>
	Public Property CreationDate As Date? = DateTime.Now
End Class

' Serializable holder for a user name, password and optional creation date, hidden from COM; the
' constructor stamps the creation date with the local current time, and all three values can then
' be read or replaced freely through plain properties.
Imports System
<Serializable(),System.Runtime.InteropServices.ComVisible(False)> _
Public Class DataDistributor

    Private _UserName As String
    Private _Password As String
    Private _CreationDate As Date?

    Sub New()
        Me.CreationDate = DateTime.Now
    End Sub

    Public Property UserName As String
        Get
            Return Me._UserName
        End Get
        Set(value As String)
            Me._UserName = value
        End Set
    End Property

    Public Property Password As String
        Get
            Return Me._Password
        End Get
        Set(value As String)
            Me._Password = value
        End Set
    End Property

    Public Property CreationDate As Date?
        Get
            Return Me._CreationDate
        End Get
        Set(value As Date?)
            Me._CreationDate = value
        End Set
    End Property

End Class

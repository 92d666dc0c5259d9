''' <summary>
''' Holds a DigiIdentidadHelper supplied by the caller, and nests a private type that groups three
''' file paths for one document: front, back and XML.
''' </summary>
Public Class ReprocesarArchivos

#Region "properties"
    ''' <summary>
    ''' Only the constructor assigns this field, so it holds whatever helper was passed in.
    ''' </summary>
    Private _helperDigiIdentidad As DigiIdentidadHelper = Nothing
#End Region

    ''' <summary>
    ''' Each property just reads or writes its backing field with no checks, so any of the three
    ''' paths may be Nothing.
    ''' </summary>
    Private Class ArchivosDocumento
#Region "properties"

        Public Property RutaAnverso() As String
            Get
                Return _RutaAnverso
            End Get
            Set(ByVal value As String)
                _RutaAnverso = value
            End Set
        End Property
        Private _RutaAnverso As String

        Public Property RutaReverso() As String
            Get
                Return _RutaReverso
            End Get
            Set(ByVal value As String)
                _RutaReverso = value
            End Set
        End Property
        Private _RutaReverso As String

        Public Property RutaXML() As String
            Get
                Return _RutaXML
            End Get
            Set(ByVal value As String)
                _RutaXML = value
            End Set
        End Property
        Private _RutaXML As String

#End Region
    End Class

#Region "constructores"
    ''' <summary>
    ''' Keeps the helper without a Nothing check, so a Nothing argument is stored as is.
    ''' </summary>
    Public Sub New(ByVal helperDigiIdentidad As DigiIdentidadHelper)
        _helperDigiIdentidad = helperDigiIdentidad

    End Sub

#End Region

    Public Sub DoWork()
    End Sub

#Region "métodos privados"
#End Region

End Class

''' <summary>
''' Attribute placed on a property to describe how it maps to a stored field: the source field name,
''' whether it is auto-numbered, and optional text placed before and after its value. The
''' single-Boolean constructor only marks the property as not a field, leaving the name and quote
''' strings empty and the auto-number flag False. PocoPropertyInfo pairs a property with this
''' attribute, and every value is fixed at construction and exposed read-only.
''' </summary>
<AttributeUsage(AttributeTargets.Property, Inherited:=True, AllowMultiple:=False)> _
Public Class FieldInfoAttribute
    Inherits Attribute

#Region "Declarations"
    Private _CampoOrigen As String = String.Empty
    ''' <summary>
    ''' Stays empty unless the four-argument constructor is used, as does the suffix.
    ''' </summary>
    Private _QuotePrefix As String = String.Empty
    Private _QuoteSufix As String = String.Empty
    Private _EsAutoNumerico As Boolean = False
    Private _IsNotField As Boolean = False
#End Region

#Region "Constructor"
    Public Sub New(ByVal strCampoOrigen As String, _
                   ByVal bEsAutoNumerico As Boolean)
        _CampoOrigen = strCampoOrigen
        _EsAutoNumerico = bEsAutoNumerico
    End Sub

    Public Sub New(ByVal strCampoOrigen As String, _
               ByVal bEsAutoNumerico As Boolean, _
               ByVal strQuotePrefix As String, _
               ByVal strQuoteSufix As String)
        _CampoOrigen = strCampoOrigen
        _EsAutoNumerico = bEsAutoNumerico
        _QuotePrefix = strQuotePrefix
        _QuoteSufix = strQuoteSufix
    End Sub

    Public Sub New(ByVal bIsNotField As Boolean)
        _IsNotField = bIsNotField
    End Sub
#End Region

#Region "Properties"
    Public ReadOnly Property CampoOrigen() As String
        Get
            Return _CampoOrigen
        End Get
    End Property

    Public ReadOnly Property EsAutoNumerico() As Boolean
        Get
            Return _EsAutoNumerico
        End Get
    End Property

    Public ReadOnly Property IsNotField() As Boolean
        Get
            Return _IsNotField
        End Get
    End Property

    Public ReadOnly Property QuotePrefix() As String
        Get
            Return _QuotePrefix
        End Get
    End Property

    Public ReadOnly Property QuoteSufix() As String
        Get
            Return _QuoteSufix
        End Get
    End Property
#End Region
End Class

' Holds the result of a license check: a yes/no flag, code, reason, message, expiry, license type,
' product mode and a growable list of key/value pairs. The pairs live in two parallel arrays.
' AddDataValue appends to both arrays at the same index, and GetDataValue reads a pair back.
' ToString writes every field and pair as Spanish-labelled lines.
Imports System
Imports Lorvivex.LicenseManagementSystem.ZaldaRen.Interfaces
Namespace Main
<System.Runtime.InteropServices.Guid("4868490A-1280-4881-AEC0-8D3CCF94FFCA")> _
Public Class Response
    Implements IResponse

    Public Property Response As Boolean Implements IResponse.Response


    Public Property Code As EnumResponseCode Implements IResponse.Code
    Public Property Reason As String Implements IResponse.Reason
    Public Property Message As String Implements IResponse.Message
    Public Property AdditionalData As String Implements IResponse.AdditionalData
    Public Property ExpireDate As String Implements IResponse.ExpireDate
    Public Property LicenseType As EnumlicenseType Implements IResponse.LicenseType
    Public Property ProductMode As EnumProductMode Implements IResponse.ProductMode
    ''' <summary>
    ''' Key(i) pairs with Value(i), and both arrays always grow together.
    ''' </summary>
    Public Property Key As String() Implements IResponse.Data
    Public Property Value As String() Implements IResponse.Value

    <System.Runtime.InteropServices.ComVisible(False)> _
    Public Sub AddDataValue(ByVal NewKey As String, ByVal NewValue As String) Implements IResponse.AddDataValue
        Dim PreSize As Integer = 0
        ' The current count is also the next free index. With 2 pairs, ReDim to upper bound 2
        ' gives length 3, and the new pair lands at index 2. On the first call the count is 0 and
        ' ReDim Preserve allocates one slot.
        PreSize = Me.DataValuesCount
        ReDim Preserve Me.Key(PreSize)
        ReDim Preserve Value(PreSize)

        Key(PreSize) = NewKey
        Value(PreSize) = NewValue
    End Sub
    Public Function GetDataValue(ByVal index As Integer) As String()
        ' Only the upper bound is checked, so a negative index fails at the array access instead.
        If index > UBound(Key) Then
            Throw New IndexOutOfRangeException
        End If
        Dim d(1) As String
        d(0) = Key(index)
        d(1) = Value(index)
        Return d
    End Function

    Public Overrides Function ToString() As String
        Dim s As String = "Respuesta:"
        If Response Then
            s &= "SI" & Environment.NewLine
        Else
            s &= "NO" & Environment.NewLine
        End If
        s &= "Codigo:" & Code.ToString & Environment.NewLine
        s &= "Razón:" & Reason & Environment.NewLine
        s &= "Mensaje:" & Message & Environment.NewLine
        s &= "Caducidad:" & ExpireDate & Environment.NewLine
        s &= "Tipo de Licencia:" & LicenseType.ToString & Environment.NewLine
        s &= "Modalidad del producto:" & ProductMode.ToString & Environment.NewLine
        s &= "Otros Datos:" & AdditionalData & Environment.NewLine
        For j As Integer = 0 To Me.DataValuesCount - 1 Step 1
            Dim dato() As String = GetDataValue(j)
            s &= dato(0) & "->" & dato(1) & Environment.NewLine
        Next

        Return s
    End Function

    Public ReadOnly Property DataValuesCount As Integer Implements IResponse.DataValuesCount
        Get
            ' An unallocated Key array makes Length throw, and that case is reported as 0 pairs.
            Try
                Return Me.Key.Length
            Catch
                Return 0
            End Try
        End Get
    End Property
End Class
End Namespace

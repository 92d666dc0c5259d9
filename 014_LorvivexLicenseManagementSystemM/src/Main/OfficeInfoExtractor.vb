Imports Microsoft.Win32

Namespace Main
    Public Interface IOfficeInfoExtractor
        Function GetMarketingComponentVersion(component As OfficeInfoExtractor.OfficeComponent, method As OfficeInfoExtractor.MethodOfExtraction) As String
    End Interface

    ''' <summary>
    ''' Versión comercial de los componentes de Office instalados, leída del registro.
    ''' </summary>
    Public Class OfficeInfoExtractor
        Implements IOfficeInfoExtractor

        ''' <summary>
        ''' Returned when the component's CurVer key or its default value is missing or empty.
        ''' </summary>
        Public Const NotInstalled As String = "No instalado"

        Public Enum OfficeComponent
            Word
            Access
            Excel
        End Enum

        Public Enum MethodOfExtraction
            Register
        End Enum

        ''' <summary>
        ''' Versión interna de Office (HKCR\&lt;Componente&gt;.Application\CurVer) y su nombre comercial.
        ''' </summary>
        Private Shared ReadOnly MarketingNames As New Dictionary(Of Integer, String) From {
            {8, "97"}, {9, "2000"}, {10, "XP"}, {11, "2003"}, {12, "2007"}, {14, "2010"}, {15, "2013"}, {16, "2016"}}

        Public Function GetMarketingComponentVersion(component As OfficeComponent, method As MethodOfExtraction) As String Implements IOfficeInfoExtractor.GetMarketingComponentVersion
            Dim curVer As String = Nothing
            ' Reads the default value of HKCR\<component>.Application\CurVer read-only. For
            ' example, Excel gives the key Excel.Application\CurVer.
            Using key = Registry.ClassesRoot.OpenSubKey(component.ToString() & ".Application\CurVer", False)
                If key IsNot Nothing Then curVer = CStr(key.GetValue(""))
            End Using
            If String.IsNullOrEmpty(curVer) Then Return NotInstalled
            ' CurVer is "Word.Application.16": the last part is the internal version.
            Dim version As Integer
            ' For example, "Word.Application.16" gives 16, which the table maps to "2016". If the
            ' last part is not numeric, the raw CurVer text is returned.
            If Not Integer.TryParse(curVer.Split("."c).Last(), version) Then Return curVer
            ' A version missing from the table, such as 13, comes back as its number, "13".
            Return If(MarketingNames.ContainsKey(version), MarketingNames(version), version.ToString())
        End Function
    End Class
End Namespace

' Produces and checks SHA-1 digests of text as hex strings. CreateStringHash encodes the text as
' UTF-8, hashes it and passes the bytes to ByteArrayToString, which the shared ToString also
' exposes. VerifyStringAgainstHash rehashes a candidate string and compares the result with a
' stored digest.
Option Strict On

Imports System
Imports System.IO
Imports System.Security
Imports System.Text
Imports System.Runtime.InteropServices
Imports System.Security.Cryptography
Namespace SHA1
Public Class Demo

    Public Shared Function CreateStringHash(ByVal srcString As String) As String
        ' A Nothing source fails here, before the Try, so that error is not wrapped in the message
        ' below.
        Dim srcByte() As Byte = Encoding.UTF8.GetBytes(srcString)
        Dim hash() As Byte = Nothing
        Dim strHash As String = Nothing
        Dim sha1 As System.Security.Cryptography.SHA1 = System.Security.Cryptography.SHA1.Create()

        Try
            ' Calculate the hash for the string data.
            hash = sha1.ComputeHash(srcByte)

            ' Set string if we have no errors.
            strHash = ByteArrayToString(hash)
        Catch ex As Exception
            Throw New Exception("Problems creating hash value from string.", ex)
        Finally
            ' finishing and releasing resources.
            sha1.Clear()
        End Try

        Return strHash
    End Function

    Public Shared Function VerifyStringAgainstHash( _
        ByVal srcString As String, _
        ByVal challengeHash As String _
    ) As Boolean
        Dim stringHash As String = CreateStringHash(srcString)

        ' The comparison ignores case, so an upper-case stored digest still matches the lower-case
        ' output.
        Return (0 = String.Compare(stringHash, challengeHash, True))
    End Function

    ''' <summary>
    ''' Shadows hides Object.ToString behind this shared overload, which takes bytes.
    ''' </summary>
    Public Shared Shadows Function ToString( _
        ByVal hash() As Byte _
    ) As String
        ' Convert bytes to string.
        Return ByteArrayToString(hash)
    End Function

    Protected Shared Function ByteArrayToString( _
        ByVal arrInput() As Byte _
    ) As String
        Const nOffset As Integer = 87

        If arrInput Is Nothing Then
            Return Nothing
        End If

        ' Initialize the string builder with the needed capacity.
        Dim sb As StringBuilder = New StringBuilder(arrInput.Length \ 2)

        ' Convert bytes to string.
        For i As Integer = 0 To arrInput.Length - 1
            ' Each byte becomes two characters, high nibble first: 0x3C gives 3 + 48 = '3' and 12
            ' + 87 = 'c', so "3c".
            Dim b As Integer = arrInput(i) >> 4
            sb.Append(Convert.ToChar(b + If(b < 10, 48, nOffset)))
            b = arrInput(i) And &HF
            sb.Append(Convert.ToChar(b + If(b < 10, 48, nOffset)))
        Next

        ' Return string.
        Return sb.ToString()
    End Function
End Class
End Namespace

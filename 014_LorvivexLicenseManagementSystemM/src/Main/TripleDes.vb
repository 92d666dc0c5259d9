Imports System.Security.Cryptography

Namespace Main
    ''' <summary>
    ''' Triple DES (CBC, PKCS7) with a fixed key and IV; SysInfoExtractor keeps mpf.bin with it.
    ''' </summary>
    Public Class TripleDes
        ''' <summary>
        ''' The arrays are stored as given, so if the caller later changes them, this instance's
        ''' later transforms change too.
        ''' </summary>
        Private ReadOnly _Key As Byte()
        Private ReadOnly _IV As Byte()

        Public Sub New(key As Byte(), iv As Byte())
            _Key = key
            _IV = iv
        End Sub

        Public Function Encrypt(data As Byte()) As Byte()
            Using provider As New TripleDESCryptoServiceProvider()
                ' A new provider and transform are made per call with the stored key and IV. A key
                ' or IV of a size Triple DES does not accept throws CryptographicException.
                Using transform = provider.CreateEncryptor(_Key, _IV)
                    ' TransformFinalBlock pads to whole 8-byte blocks, so 10 bytes of input give
                    ' 16 bytes of output.
                    Return transform.TransformFinalBlock(data, 0, data.Length)
                End Using
            End Using
        End Function

        Public Function Decrypt(data As Byte()) As Byte()
            Using provider As New TripleDESCryptoServiceProvider()
                Using transform = provider.CreateDecryptor(_Key, _IV)
                    ' Input that is not a multiple of 8 bytes, or that has bad padding, throws
                    ' CryptographicException.
                    Return transform.TransformFinalBlock(data, 0, data.Length)
                End Using
            End Using
        End Function
    End Class
End Namespace

Imports System.Security.Cryptography
Imports System.Text

Namespace Main
    Public Class HashCalculator
        Implements IHashCalculator

        ''' <summary>
        ''' Reads from the stream's current position up to stream.Length bytes and hashes them with
        ''' MD5. The result is upper-case hex pairs joined by dashes, so bytes 0x0A, 0xFF would
        ''' appear as "0A-FF". Closing the BinaryReader also closes the stream it wraps, so the
        ''' caller cannot reuse the stream afterwards.
        ''' </summary>
        Public Function CalculateStreamHashMD5(stream As IO.Stream) As String Implements IHashCalculator.CalculateStreamHashMD5
            Dim computedHash As Byte()

            Dim md5 As MD5CryptoServiceProvider = New MD5CryptoServiceProvider()
            Dim r As IO.BinaryReader = New IO.BinaryReader(stream)
            computedHash = md5.ComputeHash(r.ReadBytes(stream.Length))
            r.Close()

            Return BitConverter.ToString(computedHash)
        End Function

        ''' <summary>
        ''' Returns the MD5 of the UTF-8 bytes as 32 lower-case hex characters with no separators,
        ''' or an empty string for Nothing. SysInfoExtractor takes the first 24 of these characters
        ''' as its TripleDes key, so changing the casing or format here would change that key.
        ''' </summary>
        Public Function getMD5Hash(sSource As String) As String Implements IHashCalculator.getMD5Hash
            Dim sDest As String = String.Empty

            ' Si la cadena de entrada es un valor nulo, devolver una cadena en blanco   
            If sSource Is Nothing Then
                Return String.Empty
            End If

            Dim md5 As MD5CryptoServiceProvider = New MD5CryptoServiceProvider()
            Dim hashBytes As Byte() = md5.ComputeHash(Encoding.UTF8.GetBytes(sSource))
            For Each hashByte As Byte In hashBytes
                sDest &= hashByte.ToString("x2")
            Next
            Return sDest
        End Function

        ''' <summary>
        ''' Returns 128 upper-case hex characters, two for each of SHA-512's 64 bytes.
        ''' ReadFileOfMacPersistence splits its decrypted text at exactly this length. Passing
        ''' Nothing makes GetBytes throw.
        ''' </summary>
        Public Function CalculateStringHashSHA512(ByVal input As String) As String Implements IHashCalculator.CalculateStringHashSHA512
            Dim sourceBytes As Byte()

            sourceBytes = Encoding.UTF8.GetBytes(input) 'Convert string to UTF8 encodded array of bytes
            Dim hashedBytes As Byte() = CalculateArrayHashSHA512(sourceBytes) 'Compute hash 
            Return BitConverter.ToString(hashedBytes).Replace("-", "") 'Return the resulting string, removing the "-"
        End Function

        ''' <summary>
        ''' The SHA512 instance is created for every call and is not shared.
        ''' </summary>
        Public Function CalculateArrayHashSHA512(ByVal input As Byte()) As Byte() Implements IHashCalculator.CalculateArrayHashSHA512
            Dim shaAlgorithm As SHA512 = SHA512.Create()
            Dim hash As Byte() = shaAlgorithm.ComputeHash(input)
            Return hash
        End Function

    End Class


End Namespace

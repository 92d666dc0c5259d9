Namespace Main
    Public Interface IHashCalculator

        ''' <summary>
        ''' Defines a method that calculates a 128-bit string hash from a stream.
        ''' </summary>
        ''' <param name="stream">The input stream from which the hash would be calculated.</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Function CalculateStreamHashMD5(stream As IO.Stream) As String

        ''' <summary>
        ''' Defines a method that calculates the 128-bit hash of the input.
        ''' </summary>
        ''' <param name="input">The input from which the hash would be calculated.</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Function getMD5Hash(input As String) As String

        ''' <summary>
        ''' Defines a method that calculates a 512-bit hash from a string.
        ''' </summary>
        ''' <param name="input">The input from which the hash would be calculated.</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Function CalculateStringHashSHA512(input As String) As String

        ''' <summary>
        ''' Defines a method that calculates a 512-bit hash from an array of bytes.
        ''' </summary>
        ''' <param name="input">The array of bytes from which the hash would be calculated.</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Function CalculateArrayHashSHA512(input As Byte()) As Byte()

    End Interface


End Namespace

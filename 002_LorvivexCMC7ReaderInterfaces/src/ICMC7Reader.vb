Imports System.Drawing

''' <summary>
''' CMC7Factory loads implementations from a library, through COM or from a web bin folder, and
''' casts each to this interface. A component that does not implement it is never returned. Each
''' source has a whole-image ReadCMC7 overload and a ReadCMC7FromPartialImage overload. The sources
''' are a file path, a Bitmap and an Integer image handle. Results arrive as ICMC7Read, whose Error
''' and ErrorMessage report a failed read.
''' </summary>
Public Interface ICMC7Reader

    ''' <summary>
    ''' GetCMC7Reader sets this from its PatternPathFile argument on every reader it returns, after
    ''' loading and before returning.
    ''' </summary>
    Property PatternFilePath() As String
    ''' <summary>
    ''' Carga un carácter especial en el sistema de re-conocimiento
    ''' </summary>
    ''' <param name="CMC7Character">Carácter a cargar de tipo EnumCMC7</param>
    ''' <param name="StringToShow">Path a la imagen representativa del carácter a cargar</param>
    ''' <remarks></remarks>
    Sub ConfigureSpecialCharacter(ByVal CMC7Character As EnumCMC7, ByVal StringToShow As String)

    ''' <summary>
    ''' Funcion que lanza el análisis de línea de lectura CMC7 desde una imagen
    ''' </summary>
    ''' <param name="ImgPtr">Handle de la imagen</param>
    ''' <returns>Objeto ICMC7Read con la lectura</returns>
    ''' <remarks></remarks>
    Function ReadCMC7(ByVal ImgPtr As Integer) As ICMC7Read

    ''' <summary>
    ''' Obtiene la lectura CMC7 a partir de un archivo de imagen
    ''' </summary>
    ''' <param name="Path">Path al archivo de imagen</param>
    ''' <returns>Lectura en forma de objeto ICMC7Read</returns>
    ''' <remarks></remarks>
    Function ReadCMC7(ByVal Path As String) As ICMC7Read

    ''' <summary>
    ''' Funcion que lanza el análisis de línea de lectura CMC7 desde una imagen parcial
    ''' </summary>
    ''' <param name="ImgPtr">Handle de la imagen</param>
    ''' <returns>Objeto ICMC7Read con la lectura</returns>
    ''' <remarks></remarks>
    Function ReadCMC7FromPartialImage(ByVal ImgPtr As Integer) As ICMC7Read

    ''' <summary>
    ''' Obtiene la lectura CMC7 a partir de un Bitmap
    ''' </summary>
    ''' <param name="bmp">Bitmap</param>
    ''' <returns>Lectura en forma de objeto ICMC7Read</returns>
    ''' <remarks></remarks>
    Function ReadCMC7(ByVal bmp As Bitmap) As ICMC7Read

    ''' <summary>
    ''' Obtiene la lectura CMC7 a partir de un Bitmap
    ''' </summary>
    ''' <param name="bmp">Bitmap</param>
    ''' <returns>Lectura en forma de objeto ICMC7Read</returns>
    ''' <remarks></remarks>
    Function ReadCMC7FromPartialImage(ByVal bmp As Bitmap) As ICMC7Read


    ''' <summary>
    ''' Obtiene la lectura CMC7 a partir de un archivo de imagen
    ''' </summary>
    ''' <param name="Path">Path al archivo de imagen Tiff</param>
    ''' <returns>Lectura en forma de objeto ICMC7Read</returns>
    ''' <remarks></remarks>
    Function ReadCMC7FromPartialImage(ByVal Path As String) As ICMC7Read

    ''' <summary>
    ''' Funcion que comprueba si se ha activado la licencia buena
    ''' </summary>
    ''' <returns>True o false según exista licencia válida y activada</returns>
    ''' <remarks></remarks>
    Function CheckLicense() As Boolean

    ''' <summary>
    ''' Funcion que solicita la licencia
    ''' </summary>
    ''' <returns>True o false según el resultado de la solicitud</returns>
    ''' <remarks></remarks>
    Function AskLicense() As Boolean
End Interface

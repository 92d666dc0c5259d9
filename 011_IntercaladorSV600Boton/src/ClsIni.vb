#Region " Imports "
Imports System.IO
#End Region


''' <summary>
''' CLASE INI
''' </summary>
Public Class ClsIni
#Region " API declarations "
    Private Declare Function GetPrivateProfileSectionNames Lib "kernel32" _
         Alias "GetPrivateProfileSectionNamesA" _
        (ByVal lpszReturnBuffer As String, _
         ByVal nSize As Int32, _
         ByVal lpFileName As String) As Int32

    Private Declare Function GetPrivateProfileSection Lib "kernel32" _
         Alias "GetPrivateProfileSectionA" _
        (ByVal lpAppName As String, _
         ByVal lpReturnedString As String, _
         ByVal nSize As Int32, _
         ByVal lpFileName As String) As Int32

    Private Declare Function GetPrivateProfileString Lib "kernel32" _
         Alias "GetPrivateProfileStringA" _
    (ByVal lpApplicationName As String, _
     ByVal lpKeyName As String, _
     ByVal lpDefault As String, _
     ByVal lpReturnedString As String, _
     ByVal nSize As Int32, _
     ByVal lpFileName As String) As Int32

    Private Declare Function WritePrivateProfileString Lib "kernel32" _
         Alias "WritePrivateProfileStringA" _
    (ByVal lpApplicationName As String, _
     ByVal lpKeyName As String, _
     ByVal lpString As String, _
     ByVal lpFileName As String) As Int32
#End Region

#Region " Variables "
    ''' <summary>
    ''' The profile APIs look for a name without a directory in the Windows folder. StreamReader and
    ''' File.Exists resolve the same name against the current directory, so pass a full path to keep
    ''' all methods on one file.
    ''' </summary>
    Private _strIniFile As String
    ''' <summary>
    ''' Shared by ReadSection_Base and ReadSections. Each call replaces its content.
    ''' </summary>
    Private sBuffer As String
#End Region

#Region " Public procedures "
    ''' <summary>
    ''' Leaves _strIniFile as Nothing; the file methods need the constructor that takes a path.
    ''' </summary>
    Public Sub New()
    End Sub

    ''' <summary>
    ''' TRANSFORMADOR DE Valor 1/0/Verdadero/Falso/Si/No a Boolean True/False
    ''' </summary>
    ''' <returns>Un valor True/False de tipo Boolean</returns>
    ''' <remarks>Si entra un número distinto de 1/-1/0 o un texto distinto de Verdadero/Falso/Si/No/True/False devuelve un valor False</remarks>
    Public Function BoolFromStr_Base(strValor As String) As Boolean
        Dim bValor As Boolean = False
        If strValor Is Nothing Then Return False
        ' No trimming: " 1" and "yes" both give False. ToLower uses the current culture.
        Select Case strValor.ToLower
            Case "1", "-1", "true", "verdadero", "si", "sí" : bValor = True
            Case "0", "false", "falso", "no" : bValor = False
            Case Else : bValor = False
        End Select
        Return bValor
    End Function

    Public Function StrFromBool_Base(bValor As Boolean) As String
        ' Writes "1"/"0", which BoolFromStr_Base reads back as True/False.
        If bValor Then Return "1" Else Return "0"
    End Function

    Public Sub New(sIniFile As String)
        Me._strIniFile = sIniFile
    End Sub

    ''' <summary>
    ''' PATH_BASE: GET del nombre del archivo iniFile
    ''' </summary>
    ''' <value>nombre del archivo iniFile</value>
    Public ReadOnly Property Path_Base As String
        Get
            Return _strIniFile
        End Get
    End Property

    ''' <summary>
    ''' EXISTS: devuelve un Boolean indicando la existencia del archivo Ini
    ''' </summary>
    ''' <value>True si el archivo Ini especificado en la clase</value>
    ''' <returns>Boolean</returns>
    Public ReadOnly Property Exists_Base() As Boolean
        Get
            Exists_Base = File.Exists(_strIniFile)
        End Get
    End Property

    ''' <summary>
    ''' Determina si la entrada existe en el archivo INI
    ''' </summary>
    ''' <param name="sSection">Seccion del archivo INI en la que buscar la entrada</param>
    ''' <param name="sEntry">Entrada a buscar</param>
    ''' <returns>True si la entrada existe en el archivo</returns>
    Public Function ExisteEntrada_Base(sSection As String,
                                       sEntry As String) As Boolean
        Dim bExists As Boolean = False
        Dim sHeader As String
        Dim sFoundEntry As String

        ' Open file and search for entry
        Using sr As New StreamReader(_strIniFile, System.Text.Encoding.Default)

            ' Cheack for entry
            Dim blnHaSidoLeidaLaSeccion As Boolean = False
            While sr.Peek >= 0
                sHeader = sr.ReadLine
                ' The match is exact and case-sensitive: "[files]" does not match "FILES".
                If sHeader.Trim = "[" & sSection & "]" Then
                    blnHaSidoLeidaLaSeccion = True
                ElseIf sHeader.Trim.StartsWith("[") And sHeader.Trim.EndsWith("]") Then	' ¿Es el principio de otra seccion?
                    ' ================================================================
                    blnHaSidoLeidaLaSeccion = False						' Si: deja de leer las entradas
                ElseIf blnHaSidoLeidaLaSeccion Then                     ' No: lee las entradas
                    ' ================================================================
                    If sHeader.IndexOf("=") <> -1 Then
                        sFoundEntry = sHeader.Substring(0, sHeader.IndexOf("="))
                        ' Only the section name is compared after trimming the line. The key is
                        ' the raw text before "=", so "Clave = 1" yields "Clave " and does not
                        ' match "Clave".
                        If sFoundEntry = sEntry Then
                            bExists = True
                            Exit While
                        End If
                    End If
                End If
            End While
        End Using
        Return bExists
    End Function


    ''' <summary>
    ''' Determina si la seccion existe en el archivo INI
    ''' </summary>
    ''' <param name="sSection">Seccion del archivo INI en la que buscar la entrada</param>
    ''' <returns>True si la entrada existe en el archivo</returns>
    Public Function ExisteSeccion(sSection As String) As Boolean
        ' Recordamos que tenemos que buscar obligatoriamente las secciones con [ ]
        ' Ej: [Base desarrollo aviso version chip],[Base produccion aviso version chip].

        ExisteSeccion = False
        Dim shead As String
        ' Open file and search for entry
        Using Sr As New StreamReader(_strIniFile, System.Text.Encoding.Default)
            ' Cheack for entry
            While Sr.Peek >= 0
                shead = Sr.ReadLine
                If shead.Trim = "[" & sSection & "]" Then
                    ' We have found the section
                    ExisteSeccion = True
                    Exit While
                End If
            End While
        End Using
    End Function

    ''' <summary>
    ''' DELETEKEY_BASE: Borra una entrada de una sección perteneciente al archivo Ini
    ''' </summary>
    ''' <param name="sSection">Sección donde está la entrada</param>
    ''' <param name="sKey">Entrada a borrar</param>
    Public Sub DeleteKey_Base(sSection As String,
                         Optional sKey As String = "")
        ' Len treats Nothing as 0, so an omitted, empty or Nothing key removes the whole section.
        If Len(sKey) = 0 Then
            ' Delete entire section instead
            Call WritePrivateProfileString(sSection, vbNullString, _
                                           vbNullString, _strIniFile)
        Else
            ' Delete Key
            Call WritePrivateProfileString(sSection, sKey, _
                                           vbNullString, _strIniFile)
        End If
    End Sub

    ''' <summary>
    ''' DELETESECTION_BASE: Borra una sección de un archivo Ini.
    ''' </summary>
    ''' <param name="sSection">Nombre de la sección a borrar</param>
    Public Sub DeleteSection_Base(sSection As String)
        Call WritePrivateProfileString(sSection, vbNullString, _
                                       vbNullString, _strIniFile)
    End Sub

    ''' <summary>
    ''' READENTRY: lee parámetro indicado de la sección y archivo Ini indicados
    ''' </summary>
    ''' <param name="sSection">Nombre de la sección del archivo Ini</param>
    ''' <param name="sKeyName">Nombre de la entrada</param>
    ''' <param name="sDefault">SValor por defecto de la entrada</param>
    ''' <returns>Un String con el parámetro o el valor por defecto, si algo hubiera ido mal</returns>
    Public Function ReadEntry_Base(sSection As String, _
                                   sKeyName As String, _
                                   Optional sDefault As String = "") As String
        Dim nLen As Int32
        Dim sTemp As String

        ' Allocate space for return value
        sTemp = New String(Chr(0), 255)

        nLen = GetPrivateProfileString(sSection, sKeyName, _
                                       sDefault, sTemp, Len(sTemp), _strIniFile)

        ' Verify section and entry was found in INI file
        If nLen = 0 Then
            ReadEntry_Base = sDefault
        Else
            ReadEntry_Base = Left(sTemp, nLen)
        End If
    End Function

    ''' <summary>
    ''' WRITEENTRY: guarda una entrada en el archivo Ini
    ''' </summary>
    ''' <param name="sSection">Sección en la que se guarda la entrada</param>
    ''' <param name="sKeyName">Nombre de la entrada</param>
    ''' <param name="sValue">Valor a guardar de la entrada</param>
    Public Sub WriteEntry_Base(sSection As String, _
                               sKeyName As String, _
                               sValue As String)

        ' Passing Nothing as sValue removes the key instead of writing it.
        Call WritePrivateProfileString(sSection, sKeyName, _
                                       sValue, _strIniFile)
    End Sub

    ''' <summary>
    ''' READSECTION: obtiene los nombres de todas las entradas de una sección.
    ''' Cada posición (impar, comienza en 0) tiene el nombre de una entrada y, la siguiente (pares) tiene el valor.
    ''' </summary>
    ''' <param name="sSection">Nombre de la Sección a leer</param>
    ''' <returns>Un array con los nombres de las entradas y sus valores</returns>
    Public Function ReadSection_Base(sSection As String) As String()
        Dim nLen As Int32
        Dim sResult(0) As String

        ' Allocate space for return value
        sBuffer = New String(Chr(0), 32767)

        nLen = GetPrivateProfileSection(sSection, sBuffer, _
                                        sBuffer.Length, _strIniFile)

        ' A missing or empty section leaves sResult as a one-element array holding Nothing, not an
        ' empty array.
        If nLen > 0 Then
            ' Strip off extra Chr(0) at end and Trim the results
            sBuffer = sBuffer.Substring(0, nLen - 1).TrimEnd()

            ' Split on vbNullChar (Chr(0)), then each entry at its first "=", so a value keeps its own "="
            sResult = sBuffer.Split(vbNullChar).SelectMany(Function(x) x.Split({"="c}, 2)).ToArray()
        End If
        Return sResult
    End Function

    ''' <summary>
    ''' READSECTIONNAMES: obtiene los nombres de todas las secciones del archivo Ini
    ''' </summary>
    ''' <returns>Un array con los nombres de las secciones</returns>
    Public Function ReadSections() As String()
        Dim nLen As Int32
        Dim sResult(0) As String

        ' Allocate space for return value
        sBuffer = New String(Chr(0), 32767)

        nLen = GetPrivateProfileSectionNames(sBuffer, _
                                             sBuffer.Length, _strIniFile)

        If nLen > 0 Then
            ' Strip off extra Chr(0) at end and Trim the results
            sBuffer = sBuffer.Substring(0, nLen - 1).TrimEnd()

            ' Split on vbNullChar (Chr(0))
            sResult = sBuffer.Split(vbNullChar)
        End If
        Return sResult
    End Function

    ''' <summary>
    ''' APPPATH_BASE: devuelve directorio de ejecución de la aplicación (carpeta del Ini)
    ''' </summary>
    ''' <param name="backSlash">Opcional, si no se informa es False. Indica si se devuelve o no con una barra\</param>
    Public Function AppPath_Base(Optional backSlash As Boolean = False) As String
        Dim functionReturnValue As String
        ' This is the folder of the assembly that calls this method. It does not depend on
        ' _strIniFile.
        functionReturnValue = System.IO.Path.GetDirectoryName(
        System.Reflection.Assembly.GetCallingAssembly.Location)
        If backSlash = True Then
            functionReturnValue += "\"
        End If
        Return functionReturnValue
    End Function

#End Region
End Class

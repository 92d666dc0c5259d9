' Wraps one INI file, whose path is fixed by the constructor, and reads and writes it in two ways:
' through the ANSI kernel32 profile functions, and by scanning the file line by line for the
' existence checks. Reads copy API output into preallocated null-filled string buffers and then
' cut them to the returned length. Boolean helpers convert to and from "1"/"0", so values written
' with StrFromBool_Base read back through BoolFromStr_Base. The sBuffer field is scratch space
' that each section-listing call overwrites.
Imports System.Runtime.InteropServices

Public Class ClsIni
    '===============================================================================================
    'Declaraciones
    '-----------------------------------------------------------------------------------------------
    Private Declare Function GetPrivateProfileSectionNames Lib "kernel32" Alias "GetPrivateProfileSectionNamesA" (ByVal lpszReturnBuffer As String, ByVal nSize As Integer, ByVal lpFileName As String) As Integer
    Private Declare Function GetPrivateProfileSection Lib "kernel32" Alias "GetPrivateProfileSectionA" (ByVal lpAppName As String, ByVal lpReturnedString As String, ByVal nSize As Integer, ByVal lpFileName As String) As Integer
    Private Declare Function GetPrivateProfileString Lib "kernel32" Alias "GetPrivateProfileStringA" (ByVal lpApplicationName As String, ByVal lpKeyName As String, ByVal lpDefault As String, ByVal lpReturnedString As String, ByVal nSize As Integer, ByVal lpFileName As String) As Integer
    Private Declare Function WritePrivateProfileString Lib "kernel32" Alias "WritePrivateProfileStringA" (ByVal lpApplicationName As String, ByVal lpKeyName As String, ByVal lpString As String, ByVal lpFileName As String) As Integer


    '===============================================================================================
    'Funciones de entrada/salida de bool
    '-----------------------------------------------------------------------------------------------
    Public Function BoolFromStr_Base(ByVal strValor As String) As Boolean
        Dim mbValor As Boolean = False

        If strValor Is Nothing Then
            BoolFromStr_Base = False
            Exit Function
        End If

        ' ToLower makes the match case-insensitive, so "SÍ" or "True" give True. Any unrecognised
        ' text, such as "yes", falls to False, the same result as a Nothing input.
        Select Case strValor.ToLower()
            Case "1", "-1", "true", "verdadero", "si", "sí"
                mbValor = True

            Case "0", "false", "falso", "no"
                mbValor = False

            Case Else
                mbValor = False 'Valor por defecto
        End Select

        BoolFromStr_Base = mbValor

    End Function
    '-----------------------------------------------------------------------------------------------
    Public Function StrFromBool_Base(ByVal bValor As Boolean) As String

        If bValor = True Then
            StrFromBool_Base = "1"
        Else
            StrFromBool_Base = "0"
        End If

    End Function
    '-----------------------------------------------------------------------------------------------

    'Variables locales
    '-----------------------------------------------------------------------------------------------
    Private _strIniFile As String 'Path completo del archivo INI
    ''' <summary>
    ''' Shared scratch buffer that ReadSection_Base and ReadSections reallocate and overwrite on
    ''' every call.
    ''' </summary>
    Private sBuffer As String

#Region "contructor"
    ''' <summary>
    ''' Leaves the INI path as Nothing, so every file-based member depends on the other constructor
    ''' being used.
    ''' </summary>
    Public Sub New()

    End Sub

    Public Sub New(ByVal sIniFile As String)
        _strIniFile = sIniFile
    End Sub

#End Region

    Public ReadOnly Property Path_Base() As String
        'Devuelve el path del archivo INI
        Get
            Path_Base = _strIniFile
        End Get
    End Property

    Public ReadOnly Property Exists_Base() As Boolean
        'Comprueba si existe el archivo
        Get
            Exists_Base = System.IO.File.Exists(_strIniFile)
        End Get
    End Property

    Public Function ExisteEntrada_Base(ByVal sSection As String, ByVal sEntry As String) As Boolean
        'Comprueba si existe una clave
        ExisteEntrada_Base = False
        ' StreamReader throws FileNotFoundException when the file is missing, so callers should
        ' check Exists_Base first.
        Using objStreamReader As System.IO.StreamReader = New System.IO.StreamReader(_strIniFile, System.Text.Encoding.Default)
            Dim bSeccionEncontrada As Boolean = False
            Dim sEntryString As String
            While objStreamReader.Peek >= 0
                Dim sLinea As String = objStreamReader.ReadLine()
                ' Header matching compares the trimmed line to the exact text "[section]", so it
                ' is case-sensitive. Any other bracketed line ends the current section.
                If sLinea.Trim() = "[" & sSection & "]" Then
                    'He encontrado la Section
                    bSeccionEncontrada = True
                ElseIf (sLinea.Trim().StartsWith("[") And sLinea.Trim().EndsWith("]")) Then
                    bSeccionEncontrada = False
                Else
                    If bSeccionEncontrada Then
                        If sLinea.IndexOf("=") <> -1 Then
                            ' The key is the raw text before the first "=", compared exactly. A
                            ' line "Key = 1" yields "Key " and does not match "Key".
                            sEntryString = sLinea.Substring(0, sLinea.IndexOf("="))
                            If sEntryString = sEntry Then
                                Return True
                            End If
                        End If
                    End If
                End If
            End While
        End Using
    End Function

    Public Function ExisteSeccion(ByVal sSection As String) As Boolean
        'Comprueba si existe la seccion
        ExisteSeccion = False
        Using objStreamReader As System.IO.StreamReader = New System.IO.StreamReader(_strIniFile, System.Text.Encoding.Default)
            While objStreamReader.Peek >= 0
                Dim sLinea As String = objStreamReader.ReadLine()
                ' Only the first matching header matters, and the method stops reading there.
                If sLinea.Trim() = "[" & sSection & "]" Then
                    'He encontrado la Section
                    Return True
                End If
            End While
        End Using
    End Function


    Public Sub DeleteKey_Base(ByVal sSection As String, Optional ByVal sKey As String = "")
        'Borra una seccion o una clave
        If Len(sKey) = 0 Then
            Call WritePrivateProfileString(sSection, vbNullString, vbNullString, _strIniFile)
        Else
            Call WritePrivateProfileString(sSection, sKey, vbNullString, _strIniFile)
        End If
    End Sub

    Public Sub DeleteSection_Base(ByVal sSection As String)
        Call WritePrivateProfileString(sSection, vbNullString, vbNullString, _strIniFile)
    End Sub

    Public Function ReadEntry_Base(ByVal sSection As String, ByVal sKeyName As String, Optional ByVal sDefault As String = "") As String
        'Devulve el valor de una clave si no existe se devuelve el valor por defecto
        Dim lpBuffer As String
        Dim nLen As Integer

        ' The 255-character buffer limits how much of a long value can be returned.
        lpBuffer = New String(Chr(0), 255)
        nLen = GetPrivateProfileString(sSection, sKeyName, sDefault, lpBuffer, Len(lpBuffer), _strIniFile)
        ' A zero length also happens when the key exists with an empty value. For example, "Key="
        ' returns sDefault rather than "".
        If nLen = 0 Then
            ReadEntry_Base = sDefault
            Exit Function
        End If
        ReadEntry_Base = Left(lpBuffer, nLen)
    End Function

    ''' <summary>
    ''' WritePrivateProfileString creates the file, section and key as needed and overwrites an
    ''' existing value.
    ''' </summary>
    Public Sub WriteEntry_Base(ByVal sSection As String, ByVal sKeyName As String, ByVal sValue As String)
        'Escribe el valor de una clave
        Call WritePrivateProfileString(sSection, sKeyName, sValue, _strIniFile)
    End Sub

    Public Function ReadSection_Base(ByVal sSection As String) As String()
        'Devuelve una lista con los nombres de las claves de una seccion
        Dim sList(0) As String
        ' 32767 characters is the largest section text this call can return.
        sBuffer = New String(Chr(0), 32767)
        Dim dwBufferLength As Integer = GetPrivateProfileSection(sSection, sBuffer, sBuffer.Length, _strIniFile)
        If (dwBufferLength > 0) Then
            sBuffer = sBuffer.Substring(0, dwBufferLength - 1).TrimEnd()
            ' The split uses both null and "=", so the array alternates key, value, key, value. A
            ' value that itself contains "=" adds extra elements.
            sList = sBuffer.Split(ControlChars.NullChar, "="c)
        End If
            ' When the section is empty or missing, the result is a one-element array holding
            ' Nothing, not an empty array.
            Return sList
    End Function

    Public Function ReadSections() As String()
        'Devuelve una lista con los nombres de las secciones de un archivo
        Dim sList(0) As String
        sBuffer = New String(Chr(0), 32767)
        Dim dwBufferLength As Integer = GetPrivateProfileSectionNames(sBuffer, sBuffer.Length, _strIniFile)
        If (dwBufferLength > 0) Then
            sBuffer = sBuffer.Substring(0, dwBufferLength - 1).TrimEnd
            ' Section names come back as one null-separated block, so splitting on the null
            ' character gives one name per element.
            sList = sBuffer.Split(vbNullChar)
        End If
            Return sList

    End Function

    'El path de la aplicación
    Public Function AppPath_Base(Optional ByVal backSlash As Boolean = False) As String
        ' GetCallingAssembly gives the folder of the assembly that called this method, which may
        ' differ from the program's entry executable.
        Dim mstrPath As String = System.IO.Path.GetDirectoryName(System.Reflection.Assembly.GetCallingAssembly(). _
          Location)

        If backSlash Then
            mstrPath = mstrPath & "\"
        End If
        AppPath_Base = mstrPath
    End Function

End Class

' Builds a list of machine-identifying key strings from the local disk and network adapters.
' CalcularClaves asks LeerDatosDisco for a drive's letter, size and serial and combines them with
' the computer name and Codificar checksums into one composite key. It then adds an upper-cased
' MD5 hash for each distinct adapter MAC address from GetMACAddress_WMI, plus one for the empty
' string. Disk and checksum failures are reported by message box rather than thrown.
Imports System.Management
Imports Lorvivex.LicenseManagementSystem.Misc.Main
Imports System
Public Class DeprecatedIDUniqueCalculator


    Function CalcularClaves() As List(Of String)

        Dim unidad As String = String.Empty
        Dim tamaño As String = String.Empty
        Dim serie As String = String.Empty
        Dim macInterfazRed As String = String.Empty
        Dim cadena As String = String.Empty
        Dim Unica As String = String.Empty
        Dim clave As String = "YOUR_FIXED_KEY"

        On Error Resume Next
        Dim macAdressList As List(Of String) = Me.GetMACAddress_WMI(" ")
        ' Appending an empty entry means the loop below adds at least one hash, even on a machine
        ' with no matching adapters.
        macAdressList.Add(String.Empty)

        Dim ClaveUnica As New List(Of String)

        ' From here any error shows a message box and exits through L0 without reaching Return, so
        ' the caller gets Nothing instead of a partial list.
        On Error GoTo L1
        If LeerDatosDisco(unidad, tamaño, serie) Then
            ' Despite its name, this holds a checksum of the fixed text, serial, size and drive
            ' letter, followed by the drive's first character, for example "C" for "C:".
            macInterfazRed = Codificar(clave & serie & tamaño & unidad) & Microsoft.VisualBasic.Left(unidad, 1)
            cadena = "YOUR_PREFIX" & serie & My.Computer.Name
            Unica = macInterfazRed & "-" & serie & "-" & tamaño & Microsoft.VisualBasic.Left(unidad, 1) & "-" & Codificar(cadena) & Codificar(My.Computer.Name)
            ClaveUnica.Add(Unica.ToUpper)
        End If

        For Each macAdress As String In macAdressList
            Dim hasher As New HashCalculator
            Unica = hasher.getMD5Hash(macAdress)
            ClaveUnica.Add(Unica.ToUpper)
        Next

        Return ClaveUnica

L0:
        On Error Resume Next
        Exit Function

L1:
        MsgBox("Error " & Err.Number & ": " & Err.Description, vbCritical, "LicenciaLorvivex.CalcularClave")
        Resume L0
        Resume
    End Function
  
    Function GetMACAddress_WMI(Optional ByVal strSeparador As String = " ") As List(Of String)
        Dim macaddress As New List(Of String)
        Dim query As New ManagementObjectSearcher("root\CIMV2", "Select MACAddress from Win32_NetworkAdapter Where AdapterType = 'Ethernet 802.3' and Manufacturer <> 'Microsoft'")
        Dim queryCollection As ManagementObjectCollection = query.Get()
        Dim m As ManagementObject
        For Each m In queryCollection
            Dim newmacaddres As String = DirectCast(m.Item("MACAddress"), String)
            ' With the default separator, "00:1A:2B" becomes "00 1A 2B".
            newmacaddres = newmacaddres.Replace(":", strSeparador)
            macaddress.Add(newmacaddres)
        Next
        macaddress = macaddress.Distinct.ToList
        Return macaddress
    End Function

    Function LeerDatosDisco(ByRef vunidad As String, ByRef vtamaño As String, ByRef vserie As String) As Boolean
        Dim tipo As Integer = 2     'Constantes para TIPO

        On Error GoTo L1

        Dim oUnidades As Object 'Objeto que va a retornar la funcion CreateObject
        Dim oUnidad As Object   'Elemento que guardara un objeto de la solucion
        LeerDatosDisco = False
        oUnidades = CreateObject("Scripting.FileSystemObject")
        vunidad = ""
        vtamaño = ""
        vserie = ""

        ' A matching C: drive ends the search at once; otherwise every drive of type tipo
        ' overwrites the outputs, so the last one found wins, and the result stays False when none
        ' matches.
        For Each oUnidad In oUnidades.Drives
            If (tipo = oUnidad.DriveType) Then
                If (UCase(oUnidad.Path) = "C:") Then
                    vunidad = "C:"
                    vtamaño = oUnidad.TotalSize
                    vserie = Hex(oUnidad.SerialNumber)
                    LeerDatosDisco = True
                    Exit For
                End If
                vunidad = UCase(oUnidad.Path)
                vtamaño = oUnidad.TotalSize
                vserie = Hex(oUnidad.SerialNumber)
                LeerDatosDisco = True
            End If
        Next

L0:
        On Error Resume Next
        oUnidades = Nothing
        oUnidad = Nothing
        Exit Function

L1:
        MsgBox("Error " & Err.Number & ": " & Err.Description, vbCritical, "LicenciaLorvivex.LeerDatosDisco")
        Resume L0
        Resume

    End Function

    'esta función formatea un numero (en Long) en hexadecimal y lo devuelve con formato texto
    Function Codificar(ByVal vorigen As String) As String
        On Error GoTo L1

        Dim num As Long
        Dim i As Integer
        Dim letra

        num = 0

        ' Sums the character codes and returns the total in hex: "AB" gives 65 + 66 = 131,
        ' returned as "83", and an empty string gives "0".
        For i = 1 To Len(vorigen)
            letra = Mid(vorigen, i, 1)
            num = num + Asc(letra)
        Next

        Codificar = Hex(num)

L0:
        On Error Resume Next
        Exit Function

L1:
        MsgBox("Error " & Err.Number & ": " & Err.Description, vbCritical, "LicenciaLorvivex.Codificar")
        Resume L0
        Resume
    End Function

End Class

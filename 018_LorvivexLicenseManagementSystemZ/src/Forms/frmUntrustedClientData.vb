Imports System.Drawing
Imports System.Text.RegularExpressions
Imports System.Windows.Forms
Imports Lorvivex.LicenseManagementSystem.ServiceProxy.Lorvivex.LicenseManagementSystem.ServiceLayerContract.Contracts

''' <summary>
''' Asks the client's data (CIF, name, address, city, phone and e-mail) before a licence request.
''' OK closes it only when the data is valid; CurrentItem then holds it.
''' </summary>
<Runtime.InteropServices.ComVisible(False)>
Public Class frmUntrustedClientData
    Inherits Form
    Implements IfrmUntrustedClientData

    Friend WithEvents TxtCIF As New TextBox
    Friend WithEvents TxtName As New TextBox
    Friend WithEvents TxtAddress As New TextBox
    Friend WithEvents TxtCity As New TextBox
    Friend WithEvents TxtPhone As New TextBox
    Friend WithEvents TxtMail As New TextBox
    ''' <summary>
    ''' Unlike CmdCancel, CmdOk has no DialogResult, so clicking it or pressing Enter does not close
    ''' the form; CmdOk_Click closes it only after validation.
    ''' </summary>
    Friend WithEvents CmdOk As New Button With {.Text = "Aceptar"}
    Friend WithEvents CmdCancel As New Button With {.Text = "Cancelar", .DialogResult = DialogResult.Cancel}
    ''' <summary>
    ''' Turns the problem keys from Problemas into messages for the user.
    ''' </summary>
    Private ReadOnly _Localizator As New FormsLocalizatorHelper

    Public Property CurrentItem As POCOUntrustedclients Implements IfrmUntrustedClientData.CurrentItem

    Public Sub New()
        Text = "Datos del cliente"
        FormBorderStyle = FormBorderStyle.FixedDialog
        StartPosition = FormStartPosition.CenterScreen
        ClientSize = New Size(360, 250)
        ' Each label and box pair sits 30 px below the previous one; after the six rows y is 192,
        ' so the buttons land at 202 and end at 227, inside the 250 px client area.
        Dim y = 12
        For Each field In {Tuple.Create("CIF/NIF", TxtCIF), Tuple.Create("Nombre", TxtName), Tuple.Create("Dirección", TxtAddress),
                           Tuple.Create("Ciudad", TxtCity), Tuple.Create("Teléfono", TxtPhone), Tuple.Create("Mail", TxtMail)}
            ' The 3 px offset lines the label's text up with the box beside it.
            Controls.Add(New Label With {.Text = field.Item1, .Location = New Point(12, y + 3), .AutoSize = True})
            field.Item2.SetBounds(100, y, 245, 20)
            Controls.Add(field.Item2)
            y += 30
        Next
        CmdOk.SetBounds(190, y + 10, 75, 25)
        CmdCancel.SetBounds(270, y + 10, 75, 25)
        Controls.AddRange({CmdOk, CmdCancel})
        AcceptButton = CmdOk
        CancelButton = CmdCancel
    End Sub

    ''' <summary>
    ''' The problems of the data typed, each as its localized message; empty when it is valid.
    ''' </summary>
    Friend Function Problemas() As List(Of String)
        Dim lista As New List(Of String)
        ' Trimming makes a field that holds only spaces count as empty.
        If TxtCIF.Text.Trim() = "" Then lista.Add("frmUntrustedClientData_BADCIF")
        If TxtName.Text.Trim() = "" Then lista.Add("frmUntrustedClientData_BADNAME")
        If TxtAddress.Text.Trim() = "" Then lista.Add("frmUntrustedClientData_BADADDRESS")
        If TxtCity.Text.Trim() = "" Then lista.Add("frmUntrustedClientData_BADCITY")
        ' Allows an optional leading + and then 9 to 15 digits or spaces, with spaces counted in
        ' the length: "+34 600 123 456" (14 after the +) passes, while "600-123-456" fails on the
        ' dashes.
        If Not Regex.IsMatch(TxtPhone.Text.Trim(), "^\+?[0-9 ]{9,15}$") Then lista.Add("frmUntrustedClientData_BADPHONE")
        If Not Regex.IsMatch(TxtMail.Text.Trim(), "^[^@\s]+@[^@\s]+\.[^@\s]+$") Then lista.Add("frmUntrustedClientData_BADMAIL")
        ' Keys are collected in field order and localized only at the end, so messages appear in
        ' the same order as the fields.
        Return lista.Select(Function(k) _Localizator.LocalizeMessage(k)).ToList()
    End Function

    Private Sub CmdOk_Click(sender As Object, e As EventArgs) Handles CmdOk.Click
        Dim lista = Problemas()
        If lista.Count > 0 Then
            ' Every problem is shown in one message box; the Return keeps the dialog open and
            ' leaves CurrentItem as it was.
            MsgBox(_Localizator.LocalizeMessage("frmUntrustedClientData_PROBLEMLIST") & Environment.NewLine & String.Join(Environment.NewLine, lista))
            Return
        End If
        ' The stored values are trimmed exactly as they were validated.
        CurrentItem = New POCOUntrustedclients With {.CIF = TxtCIF.Text.Trim(), .Name = TxtName.Text.Trim(), .Address = TxtAddress.Text.Trim(),
                                                     .City = TxtCity.Text.Trim(), .Phone = TxtPhone.Text.Trim(), .Mail = TxtMail.Text.Trim()}
        ' Setting DialogResult closes the modal dialog, and ShowDialog returns OK to
        ' CanRunProgram.
        DialogResult = DialogResult.OK
    End Sub
End Class

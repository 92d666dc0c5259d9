Imports System.Drawing
Imports System.Windows.Forms
Imports Lorvivex.LicenseManagementSystem.ZaldaRen.Main

''' <summary>
''' Help window of frmDistributor: this computer's id, to give to the distributor, and the help
''' address.
''' </summary>
<Runtime.InteropServices.ComVisible(False)>
Public Class ShowIDUnique
    Inherits Form

    ''' <summary>
    ''' Read-only and multiline so the id can be selected and copied but not edited.
    ''' </summary>
    Friend ReadOnly TxtIdUnique As New TextBox With {.ReadOnly = True, .Multiline = True}
    Friend WithEvents LnkHelp As New LinkLabel
    ''' <summary>
    ''' The button's DialogResult closes the modal dialog with OK without a click handler, and
    ''' AcceptButton makes Enter do the same.
    ''' </summary>
    Friend WithEvents CmdClose As New Button With {.Text = "Cerrar", .DialogResult = DialogResult.OK}

    Public Sub New(url As String)
        Text = "Identificador del equipo"
        FormBorderStyle = FormBorderStyle.FixedDialog
        StartPosition = FormStartPosition.CenterParent
        ClientSize = New Size(420, 160)
        Controls.Add(New Label With {.Text = "Identificador de este equipo:", .Location = New Point(12, 12), .AutoSize = True})
        TxtIdUnique.SetBounds(12, 32, 396, 60)
        TxtIdUnique.Text = AgentConfig.Instance.IdUniqueComputer
        LnkHelp.SetBounds(12, 100, 396, 20)
        LnkHelp.Text = url
        CmdClose.SetBounds(333, 125, 75, 25)
        Controls.AddRange({TxtIdUnique, LnkHelp, CmdClose})
        AcceptButton = CmdClose
    End Sub

    Private Sub LnkHelp_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles LnkHelp.LinkClicked
        ' The url passed to the constructor is both the link's text and what Process.Start opens,
        ' so changing one changes the other.
        Process.Start(LnkHelp.Text)
    End Sub
End Class

' Modal dialog that stores a client-license flag and trimmed client credentials in properties when
' OK is pressed, and opens general help from the configured application path.
Imports Lorvivex.LicenseManagementSystem.ZaldaRen.Main

Public Class frmDistributor

    Public Property ItsALicenseForAClient As Boolean

    Public Property ClientUserName As String

    Public Property ClientPassword As String

    Private Sub CmdOk_Click(sender As Object, e As EventArgs) Handles CmdOk.Click
        Me.ItsALicenseForAClient = ChkItsForAClient.Checked
        Me.ClientUserName = TxtUserName.Text.Trim()
        Me.ClientPassword = TxtPassword.Text.Trim()
        ' Setting DialogResult closes the modal form with OK, after which the caller reads the
        ' properties above.
        DialogResult = Windows.Forms.DialogResult.OK
    End Sub

    Private Sub CmdHelp_Click(sender As Object, e As EventArgs) Handles CmdHelp.Click
        Dim lURL As String = AgentConfig.Instance.InternetApplicationPath & "GeneralHelp"
        ' The help window is disposed once its modal display ends.
        Using oFrmHelp As New ShowIDUnique(lURL)
            oFrmHelp.ShowDialog()
        End Using
    End Sub

End Class

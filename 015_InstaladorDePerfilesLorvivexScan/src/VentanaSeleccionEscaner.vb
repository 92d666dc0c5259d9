''' <summary>
''' Lets the user pick a scanner. The constructor fills the combo box with the given names and
''' preselects index 0, so an empty array throws. OK stores the selected text in EscanerSeleccionado
''' and returns DialogResult.OK. Cancel stores a fixed message instead, so callers should check
''' DialogResult before using the property.
''' </summary>
Class VentanaSeleccionEscaner

    Property EscanerSeleccionado As String

    Sub New(ByVal listaDeEscaneres As String())
        InitializeComponent()
        RellenarCombo(listaDeEscaneres)
        ComboBox1.SelectedIndex = 0
    End Sub

    Private Sub RellenarCombo(ByVal listaDeEscaneres As String())

        For Each escaner In listaDeEscaneres
            ComboBox1.Items.Add(escaner)
        Next

    End Sub

    Private Sub ButtonOK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ButtonOK.Click
        EscanerSeleccionado = ComboBox1.SelectedItem.ToString
        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub ButtonCancelar_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ButtonCancelar.Click
        EscanerSeleccionado = "Escaner NO selecionado!"
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

End Class

''' <summary>
''' A message window (TextoMensaje) with one button.
''' </summary>
Public Class MensajesWindows
    Private Sub Aceptar_Click(sender As Object, e As System.Windows.RoutedEventArgs)
        Close()
    End Sub
End Class

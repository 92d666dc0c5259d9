''' <summary>
''' The configuration panel: edits the settings basConf reads. Cerrar hides it (Visibility Hidden),
''' which gives the main view back.
''' </summary>
Public Class Configuracionxaml
    ''' <summary>
    ''' Fields are reloaded from basConf each time the panel becomes visible, so unsaved edits are
    ''' lost after closing; the change to hidden is ignored.
    ''' </summary>
    Private Sub Configuracionxaml_IsVisibleChanged(sender As Object, e As System.Windows.DependencyPropertyChangedEventArgs) Handles Me.IsVisibleChanged
        If Not IsVisible Then Return
        ChkAbrirPDF.IsChecked = basConf.AbrirPDFSVED
        ChkManual.IsChecked = basConf.IniciarSVEDManual
        ChkAsistidas.IsChecked = basConf.AsistidasPeticion
        TxtCarpetaInformes.Text = basConf.Leer("CarpetaInformes")
        TxtUrlEstadisticas.Text = basConf.UrlEstadisticas
    End Sub

    Private Sub Guardar_Click(sender As Object, e As System.Windows.RoutedEventArgs)
        ' IsChecked is a nullable Boolean; comparing it with True saves an indeterminate Nothing
        ' as False.
        basConf.Escribir("AbrirPDFSVED", CStr(ChkAbrirPDF.IsChecked = True))
        basConf.Escribir("IniciarSVEDManual", CStr(ChkManual.IsChecked = True))
        basConf.Escribir("AsistidasPeticion", CStr(ChkAsistidas.IsChecked = True))
        basConf.Escribir("CarpetaInformes", TxtCarpetaInformes.Text.Trim())
        basConf.Escribir("UrlEstadisticas", TxtUrlEstadisticas.Text.Trim())
    End Sub

    ''' <summary>
    ''' Only hides the panel; nothing is saved here, that happens in Guardar_Click alone.
    ''' </summary>
    Private Sub Cerrar_Click(sender As Object, e As System.Windows.RoutedEventArgs)
        Visibility = System.Windows.Visibility.Hidden
    End Sub
End Class

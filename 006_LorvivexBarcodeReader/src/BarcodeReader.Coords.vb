Partial Public Class BarcodeReader
    ''' <summary>
    ''' The four corners of result i, clockwise from the top left.
    ''' </summary>
    Private Sub SetCoords(ByVal i As Integer, ByVal response As BarcodeResponse)
        response.CornersCoordenates = {New Drawing.Point(facade.X1(i), facade.Y1(i)), New Drawing.Point(facade.X2(i), facade.Y2(i)),
                                       New Drawing.Point(facade.X3(i), facade.Y3(i)), New Drawing.Point(facade.X4(i), facade.Y4(i))}
    End Sub
End Class

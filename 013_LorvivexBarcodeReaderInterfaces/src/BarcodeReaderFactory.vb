' Loads a barcode reader at run time from BarcodeReader.dll, first from the application folder and
' then from the web application's bin folder. It returns the created object as IBarCodeReader, or
' Nothing when neither file exists. Only the first branch stores its result in cache for later
' calls.
Imports System.IO
Imports System.Runtime.Remoting
Imports System.Web

Public Class BarcodeReaderFactory
    Private Property cache As IBarCodeReader = Nothing
    Public Function CreateBarcodeReader() As IBarCodeReader
        If Not IsNothing(cache) Then Return cache
        Dim libraryToLoad As String = System.IO.Path.Combine(My.Application.Info.DirectoryPath, "BarcodeReader.dll")
        If File.Exists(libraryToLoad) Then
            Dim obj = Activator.CreateInstanceFrom(libraryToLoad, "Lorvivex.BarcodeReader.BarcodeReader")
            Dim instance = CType(obj.Unwrap(), IBarCodeReader)
            cache = instance
            Return instance
        Else
            Try
                ' Outside a web request HttpContext.Current is Nothing, so this line throws, and
                ' the empty Catch turns that into a Nothing result.
                libraryToLoad = Path.Combine(HttpContext.Current.Server.MapPath("~\bin"), "BarcodeReader.dll")
                If File.Exists(libraryToLoad) Then
                    Dim obj = Activator.CreateInstanceFrom(libraryToLoad, "Lorvivex.BarcodeReader.BarcodeReader")
                    Dim instance = CType(obj.Unwrap(), IBarCodeReader)
                    Return instance
                End If
            Catch ex As System.Exception

            End Try
        End If
        Return Nothing
    End Function
End Class

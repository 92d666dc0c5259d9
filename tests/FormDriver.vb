Imports System.Threading
Imports System.Windows.Forms

''' <summary>
''' Acts on a modal window once it shows, from another thread, as a user would. A test that starts
''' watches ends them with EndWatches (its Dispose), so none acts on a later test's window.
''' </summary>
Public Module FormDriver
    Private ReadOnly _watches As New List(Of Tasks.Task)
    Private _stop As New CancellationTokenSource()

    Public Function WhenShown(Of T As Form)(action As Action(Of T), Optional match As Func(Of T, Boolean) = Nothing) As Tasks.Task
        Dim token = _stop.Token
        Dim watch = Tasks.Task.Run(
            Sub()
                Dim deadline = Date.Now.AddSeconds(60)
                While Date.Now < deadline AndAlso Not token.IsCancellationRequested
                    Dim found As T = Nothing
                    Try
                        found = Application.OpenForms.OfType(Of T)().FirstOrDefault(Function(f) f.Visible AndAlso (match Is Nothing OrElse match(f)))
                    Catch ex As InvalidOperationException
                    End Try
                    If found IsNot Nothing Then
                        found.BeginInvoke(Sub() action(found))
                        Return
                    End If
                    Thread.Sleep(50)
                End While
                Throw New TimeoutException(GetType(T).Name & " was not shown")
            End Sub)
        _watches.Add(watch)
        Return watch
    End Function

    ''' <summary>Closes the first message box or window whose title is the given text.</summary>
    Public Function CloseWhenShown(title As String) As Tasks.Task
        Return WhenShown(Of Form)(Sub(f) f.Close(), Function(f) f.Text = title)
    End Function

    ''' <summary>Ends the watches that are still waiting for their window.</summary>
    Public Sub EndWatches()
        _stop.Cancel()
        For Each watch In _watches
            Try
                watch.Wait()
            Catch ex As AggregateException
            End Try
        Next
        _watches.Clear()
        _stop = New CancellationTokenSource()
    End Sub
End Module

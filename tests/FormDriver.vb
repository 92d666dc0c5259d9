Imports System.Threading
Imports System.Windows.Forms

''' <summary>
''' Acts on a modal window once it shows, from another thread, as a user would.
''' </summary>
Public Module FormDriver
    Public Function WhenShown(Of T As Form)(action As Action(Of T), Optional match As Func(Of T, Boolean) = Nothing) As Tasks.Task
        Return Tasks.Task.Run(
            Sub()
                Dim deadline = Date.Now.AddSeconds(60)
                While Date.Now < deadline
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
            End Sub)
    End Function

    ''' <summary>Closes the first message box or window whose title is the given text.</summary>
    Public Function CloseWhenShown(title As String) As Tasks.Task
        Return WhenShown(Of Form)(Sub(f) f.Close(), Function(f) f.Text = title)
    End Function
End Module

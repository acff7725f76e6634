' Shows an exception in a modal winError dialog on the application's dispatcher thread. Calls from
' other threads are marshalled with a blocking Dispatcher.Invoke, and the string overload wraps
' its message in an ApplicationException that starts with a line feed.
Imports System.Threading
Public Class clsError
    Private Shared except As Exception
    Delegate Sub ErrorDelegate(ex As Exception)
    Friend Shared Sub ShowError(ex As Exception)
        If Thread.CurrentThread Is Application.Current.Dispatcher.Thread Then
            DisplayError(ex)
        Else
            Dim d1 As New ErrorDelegate(AddressOf DisplayError)
            Application.Current.Dispatcher.Invoke(d1, ex)
        End If
    End Sub
    Friend Shared Sub ShowError(Message As String)
        ShowError(New ApplicationException(vbLf & Message))
    End Sub
    Private Shared Sub DisplayError(ex As Exception)
        With New winError(ex)
            .ShowDialog()
        End With
    End Sub
End Class

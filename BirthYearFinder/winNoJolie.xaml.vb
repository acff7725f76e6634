Imports System.Windows

''' <summary>
''' Dialog that shows one fixed message and a single OK button, and hands no data back to its
''' caller.
''' </summary>
Public Class winNoJolie

    Private Sub winNoJolie_Loaded(sender As Object, e As RoutedEventArgs) Handles MyBase.Loaded
        ' The text is set on Loaded, so it replaces whatever txtMessage held before the window is
        ' shown.
        txtMessage.Text = "If you do have HTTPJolie enabled in DVD Profiler, check if Settings here need to " &
            "be changed. If so, change as needed, exit and restart BirthYearFinder."
    End Sub
    ''' <summary>
    ''' Closing without setting DialogResult makes ShowDialog return False.
    ''' </summary>
    Private Sub btnOK_Click(sender As Object, e As RoutedEventArgs) Handles btnOK.Click
        Me.Close()
    End Sub
End Class

''' <summary>
''' Shows an exception's message and its full ToString text, including the stack trace, until OK
''' closes it.
''' </summary>
Public Class winError
    Public Sub New(ex As Exception)
        InitializeComponent()

        txtMessage.Text = ex.Message
        txtDetails.Text = ex.ToString
    End Sub

    Private Sub btnOK_Click(sender As Object, e As RoutedEventArgs) Handles btnOK.Click
        Me.Close()
    End Sub
End Class

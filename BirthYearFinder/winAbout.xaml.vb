''' <summary>
''' Fills the about window from the running application's assembly information when it loads, shows
''' any exception through clsError.ShowError, and closes when OK is pressed.
''' </summary>
Public Class winAbout
    Private Sub winAbout_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        Try
            With My.Application.Info
                txtProduct.Text = .ProductName
                txtVersion.Text = $"Version {.Version}"
                txtCopyright.Text = .Copyright
                txtDescription.Text = .Description
            End With
        Catch ex As Exception
            Call clsError.ShowError(ex)
        End Try
    End Sub

    Private Sub btnOK_Click(sender As Object, e As RoutedEventArgs) Handles btnOK.Click
        Me.Close()
    End Sub
End Class

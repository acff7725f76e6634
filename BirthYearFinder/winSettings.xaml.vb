''' <summary>
''' Edits the program's settings: on load it copies the clsSettings values into the text boxes and
''' check boxes, and on OK it writes them back, saves them and sets DialogResult to True, which
''' closes a window opened with ShowDialog. Cancel sets DialogResult to False instead. The server
''' name is stored trimmed. Any exception goes to clsError.ShowError and leaves the window open.
''' </summary>
Public Class winSettings
    Private Sub winSettings_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        Try
            txtJolieServer.Text = clsSettings.JolieServer
            txtJoliePort.Text = CStr(clsSettings.JoliePort)
            chkShowTV.IsChecked = clsSettings.ShowTV
            chkNoPersonLink.IsChecked = clsSettings.NoPersonLink
            chkShowCollNr.IsChecked = clsSettings.ShowCollNr
            chkShowMedia.IsChecked = clsSettings.ShowMedia
        Catch ex As Exception
            Call clsError.ShowError(ex)
        End Try
    End Sub

    Private Sub btnOK_Click(sender As Object, e As RoutedEventArgs) Handles btnOK.Click
        Try
            ' The port is read first, so a port that is not a number changes nothing.
            clsSettings.JoliePort = CInt(txtJoliePort.Text)
            clsSettings.JolieServer = txtJolieServer.Text.Trim
            clsSettings.ShowTV = chkShowTV.IsChecked
            clsSettings.NoPersonLink = chkNoPersonLink.IsChecked
            clsSettings.ShowCollNr = chkShowCollNr.IsChecked
            clsSettings.ShowMedia = chkShowMedia.IsChecked
            Call clsSettings.Save()
            DialogResult = True
        Catch ex As Exception
            Call clsError.ShowError(ex)
        End Try
    End Sub

    Private Sub btnCancel_Click(sender As Object, e As RoutedEventArgs) Handles btnCancel.Click
        DialogResult = False
    End Sub
End Class

' Collects the flag categories the user ticks in a dialog: each checkbox click rebuilds Categories
' from the checked boxes and enables OK only while at least one is checked, so a caller reads
' Categories after an OK result.
Imports System.Windows.Controls

Public Class winFlag
    Private m_Categories As New List(Of String)

    ReadOnly Property Categories As List(Of String)
        Get
            Return m_Categories
        End Get
    End Property
    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles btnCancel.Click
        DialogResult = False
    End Sub

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles btnOK.Click
        DialogResult = True
    End Sub

    Private Sub chkMismatch_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles chkMultiple.Click, chkNoMovie.Click, chkNoPerson.Click, chkNoTmdb.Click, chkMismatch.Click
        btnOK.IsEnabled = BuildList()
    End Sub

    Private Function BuildList() As Boolean
        Dim chk As CheckBox

        m_Categories.Clear()

        ' Every child of spCategories is treated as a CheckBox, and its caption becomes the
        ' category string.
        For Each chk In spCategories.Children
            If chk.IsChecked Then
                m_Categories.Add(chk.Content)
            End If
        Next

        Return m_Categories.Count > 0
    End Function
End Class

Imports System.Windows

''' <summary>
''' Interaction logic for winNotFound.xaml
''' </summary>
Public Class winNotFound
    Public Sub New(ByVal Name As String)
        ' This call is required by the designer.
        InitializeComponent()

        ' This must follow InitializeComponent, which creates txtNotFound.
        txtNotFound.Text = $"{Name} not found!"
        ' Add any initialization after the InitializeComponent() call.
    End Sub


    Private Sub btnOk_Click(sender As Object, e As RoutedEventArgs) Handles btnOk.Click
        Me.Close()
    End Sub
End Class

Imports System.Windows
Imports System.Windows.Controls

''' <summary>
''' Shows the notes, newest last, in one small top-most window at the bottom right of the work
''' area. The window closes with its last note, so it never keeps the program alive.
''' </summary>
Public Class Notification
    Private m_Window As Window
    Private m_Notes As StackPanel

    Public Function AddNotification(Header As String, Message As String, Type As ucNotification.eType, Time As Integer) As Guid
        Dim Note As New ucNotification(Message, Header, Type, Time)
        If m_Window Is Nothing Then
            m_Notes = New StackPanel
            m_Window = New Window With {
                .WindowStyle = WindowStyle.None,
                .ResizeMode = ResizeMode.NoResize,
                .Topmost = True,
                .ShowInTaskbar = False,
                .ShowActivated = False,
                .Width = 300,
                .SizeToContent = SizeToContent.Height,
                .Content = m_Notes,
                .Owner = System.Windows.Application.Current.MainWindow
            }
            AddHandler m_Window.SizeChanged, AddressOf Window_SizeChanged
            AddHandler m_Window.Closed, Sub() m_Window = Nothing
            m_Window.Show()
        End If
        AddHandler Note.CloseRequested, AddressOf Note_CloseRequested
        m_Notes.Children.Add(Note)
        Return Note.NoteID
    End Function

    Public Sub UpdateNotification(NoteID As Guid, Message As String, Time As Integer)
        If m_Window Is Nothing Then Exit Sub
        For Each Note As ucNotification In m_Notes.Children
            If Note.NoteID = NoteID Then
                ' Time first: the Message setter restarts the close timer with it.
                Note.Time = Time
                Note.Message = Message
                Exit For
            End If
        Next
    End Sub

    Private Sub Note_CloseRequested(Sender As ucNotification)
        m_Notes.Children.Remove(Sender)
        If m_Notes.Children.Count = 0 Then m_Window.Close()
    End Sub

    Private Sub Window_SizeChanged(sender As Object, e As SizeChangedEventArgs)
        m_Window.Left = SystemParameters.WorkArea.Right - m_Window.ActualWidth
        m_Window.Top = SystemParameters.WorkArea.Bottom - m_Window.ActualHeight
    End Sub
End Class

Imports System.Globalization

''' <summary>
''' Saves and restores a window's position, size and state, one section for each window type.
''' </summary>
Public Class clsWindowPosition
    ''' <summary>
    ''' Also makes the window visible again: DisplayWindow stays collapsed until the birth-year
    ''' list is in.
    ''' </summary>
    Public Shared Sub SetWindowPos(Wnd As Window)
        Try
            Dim AppName As String = My.Application.Info.ProductName
            Dim Bounds As String = GetSetting(AppName, Wnd.GetType.Name, "Bounds", String.Empty)
            If Bounds <> String.Empty Then
                Dim Saved As Rect = Rect.Parse(Bounds)
                Wnd.Left = Saved.Left
                Wnd.Top = Saved.Top
                Wnd.Width = Saved.Width
                Wnd.Height = Saved.Height
                If CBool(GetSetting(AppName, Wnd.GetType.Name, "Maximized", "False")) Then
                    Wnd.WindowState = WindowState.Maximized
                End If
            End If
            Wnd.Visibility = Visibility.Visible
        Catch ex As Exception
            Call clsError.ShowError(ex)
        End Try
    End Sub

    Public Shared Sub SaveWindowPos(Wnd As Window)
        Try
            Dim AppName As String = My.Application.Info.ProductName
            ' RestoreBounds holds the normal position while the window is maximized or minimized.
            Dim Bounds As Rect = New Rect(Wnd.Left, Wnd.Top, Wnd.Width, Wnd.Height)
            If Wnd.WindowState <> WindowState.Normal Then Bounds = Wnd.RestoreBounds
            SaveSetting(AppName, Wnd.GetType.Name, "Bounds", Bounds.ToString(CultureInfo.InvariantCulture))
            SaveSetting(AppName, Wnd.GetType.Name, "Maximized", CStr(Wnd.WindowState = WindowState.Maximized))
        Catch ex As Exception
            Call clsError.ShowError(ex)
        End Try
    End Sub
End Class

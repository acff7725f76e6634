Imports Microsoft.Web.WebView2.Core
Imports Microsoft.Web.WebView2.Wpf
Imports Newtonsoft.Json

''' <summary>
''' The first tab holds the result grid. Selecting a row there opens the row's web pages, each in
''' a tab of its own.
''' </summary>
Public Class ucMultiWeb
    Public Event NotFound(Name As String)
    Public Event TabChanged()

    ''' <summary>
    ''' The selected row's name without the uncredited mark, looked for in each page that loads.
    ''' </summary>
    Private m_Name As String = String.Empty

    Public ReadOnly Property SelectedTabIndex As Integer
        Get
            Return tabMain.SelectedIndex
        End Get
    End Property

    Public Sub ResetTabs()
        Try
            While tabMain.Items.Count > 1
                CType(CType(tabMain.Items(1), TabItem).Content, WebView2).Dispose()
                tabMain.Items.RemoveAt(1)
            End While
            tabMain.SelectedIndex = 0
        Catch ex As Exception
            Call clsError.ShowError(ex)
        End Try
    End Sub

    Private Sub tabMain_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles tabMain.SelectionChanged
        Try
            ' A selection in the grid bubbles up to here too.
            If e.OriginalSource Is tabMain Then
                RaiseEvent TabChanged()
            ElseIf TypeOf e.OriginalSource Is DataGrid AndAlso e.AddedItems.Count = 1 Then
                ShowPages(CType(e.AddedItems(0), DataRowView))
            End If
        Catch ex As Exception
            Call clsError.ShowError(ex)
        End Try
    End Sub

    Private Sub ShowPages(Row As DataRowView)
        ResetTabs()
        m_Name = CStr(Row("Name")).Replace(" *", String.Empty)
        For Each Url As String In CStr(Row("URLs")).Split({" "c}, StringSplitOptions.RemoveEmptyEntries)
            AddTab(Url)
        Next
        Dim ImdbID As String = CStr(Row("ImdbID"))
        If ImdbID.StartsWith("nm") Then
            AddTab($"https://www.imdb.com/name/{ImdbID}/")
        ElseIf ImdbID.StartsWith("tt") Then
            AddTab($"https://www.imdb.com/title/{ImdbID}/")
        End If
    End Sub

    Private Sub AddTab(Url As String)
        Dim Web As New WebView2 With {.Source = New Uri(Url)}
        AddHandler Web.NavigationCompleted, AddressOf Web_NavigationCompleted
        tabMain.Items.Add(New TabItem With {.Header = Web.Source.Host, .Content = Web})
    End Sub

    Private Async Sub Web_NavigationCompleted(sender As Object, e As CoreWebView2NavigationCompletedEventArgs)
        Try
            ' The script's answer comes back as JSON: true or false.
            Dim Found As String = Await CType(sender, WebView2).ExecuteScriptAsync($"window.find({JsonConvert.ToString(m_Name)})")
            RaiseEvent NotFound(If(Found = "true", String.Empty, m_Name))
        Catch ex As Exception
            Call clsError.ShowError(ex)
        End Try
    End Sub
End Class

' Keeps the run's result in the shared g_resultTable and shows it in dgResult. Add turns each
' sEntry into a row in m_Columns order and adds the TMDb years and check result from m_ByCheck.
' SaveResult and LoadJson move the table to and from a JSON file, SaveCSV exports it, and Remember
' records the file in clsSettings. Search changes the grid's view through Bind, which reapplies
' the Title grouping each time.
Imports System.IO
Imports System.Text
Imports Microsoft.Win32
Imports Newtonsoft.Json

''' <summary>
''' Shows g_resultTable. Each added row is checked against TMDb by the control's own clsByCheck.
''' </summary>
Public Class ucResult
    ''' <summary>
    ''' The caller fills this and passes it to Add. UrlList must not be Nothing: String.Join throws
    ''' on it, and then the row is not added.
    ''' </summary>
    Public Structure sEntry
        Public ID As String
        Public CastCrew As String
        Public Title As String
        Public SearchTitle As String
        Public BirthYear As String
        Public Name As String
        Public UrlList As List(Of String)
        Public CollNr As String
        Public ProdYear As String
        Public Media As String
        Public OriginalTitle As String
        Public CreditedAs As String
    End Structure

    ''' <summary>
    ''' In this order: the flag export reads ID and Check by their index.
    ''' </summary>
    Private Shared ReadOnly m_Columns As String() = {"CollNr", "Media", "Title", "ID", "ProdYear", "Name", "CastCrew", "CreditedAs", "BirthYear",
        "TmdbBirthYear", "Check", "TmdbProdYear", "ImdbID", "OriginalTitle", "SearchTitle", "URLs"}
    ''' <summary>
    ''' Add reads TmdbBirthYear and TmdbProdYear from this instance right after calling Check with
    ''' the entry.
    ''' </summary>
    Private m_ByCheck As New clsByCheck
    ''' <summary>
    ''' Group runs again on every Bind, so the flag is kept here to reapply the grouping to each new
    ''' view.
    ''' </summary>
    Private m_Grouped As Boolean

    ''' <summary>
    ''' Add sets this and Remember clears it; ClearResult and SaveCSV leave it unchanged.
    ''' </summary>
    Public Property isDirty As Boolean
    Public Property AutoScroll As Boolean

    Public Sub New()
        InitializeComponent()

        ' Every menu then works on an empty table.
        InitializeDatatable()
    End Sub

    ''' <summary>
    ''' Builds a new table in place of the old one and binds the grid to it. Each String column
    ''' defaults to String.Empty, so a value of Nothing never becomes DBNull, which CStr in Search
    ''' and SaveCSV could not convert.
    ''' </summary>
    Public Sub InitializeDatatable()
        Try
            g_resultTable = New DataTable("Result")
            For Each Name As String In m_Columns
                g_resultTable.Columns.Add(Name, GetType(String)).DefaultValue = String.Empty
            Next
            Bind(g_resultTable.DefaultView)
        Catch ex As Exception
            Call clsError.ShowError(ex)
        End Try
    End Sub

    Public Sub Add(Entry As sEntry)
        Try
            ' Values are placed by position, so this list must follow m_Columns. A TMDb year of 0
            ' or less is stored as empty, while 1954 is stored as "1954".
            Dim Result As clsByCheck.CheckResult = m_ByCheck.Check(Entry)
            ' A value of Nothing leaves the column at its default, String.Empty.
            g_resultTable.Rows.Add(Entry.CollNr, Entry.Media, Entry.Title, Entry.ID, Entry.ProdYear, Entry.Name, Entry.CastCrew, Entry.CreditedAs,
                Entry.BirthYear, If(m_ByCheck.TmdbBirthYear > 0, CStr(m_ByCheck.TmdbBirthYear), Nothing), Result.ByResult.ToString,
                If(m_ByCheck.TmdbProdYear > 0, CStr(m_ByCheck.TmdbProdYear), Nothing), Result.ImdbID, Entry.OriginalTitle, Entry.SearchTitle,
                String.Join(" ", Entry.UrlList))
            isDirty = True
            If AutoScroll Then dgResult.ScrollIntoView(dgResult.Items(dgResult.Items.Count - 1))
        Catch ex As Exception
            Call clsError.ShowError(ex)
        End Try
    End Sub

    Public Sub AllowGrouping(Allow As Boolean)
        Try
            m_Grouped = Allow
            Group()
        Catch ex As Exception
            Call clsError.ShowError(ex)
        End Try
    End Sub

    Public Sub ClearResult()
        Try
            g_resultTable.Clear()
        Catch ex As Exception
            Call clsError.ShowError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Shows only the rows whose Name or Title contains the text, ignoring case; an empty text shows
    ''' all. Rows added later are filtered too.
    ''' </summary>
    Public Sub Search(Text As String)
        Try
            ' Trim only decides whether the text counts as empty. The search itself uses Text
            ' unchanged, so " ab" matches only where a space comes before "ab".
            If Text.Trim = String.Empty Then
                Bind(g_resultTable.DefaultView)
            Else
                Bind(g_resultTable.AsEnumerable.Where(Function(Row) CStr(Row("Name")).IndexOf(Text, StringComparison.OrdinalIgnoreCase) >= 0 OrElse
                                                          CStr(Row("Title")).IndexOf(Text, StringComparison.OrdinalIgnoreCase) >= 0).AsDataView)
            End If
        Catch ex As Exception
            Call clsError.ShowError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Otherwise visibility is set only when AutoGeneratingColumn creates a column; this call
    ''' applies ShowCollNr and ShowMedia to the columns that already exist.
    ''' </summary>
    Public Sub CheckColumns()
        Try
            For Each Column As DataGridColumn In dgResult.Columns
                ShowColumn(Column)
            Next
        Catch ex As Exception
            Call clsError.ShowError(ex)
        End Try
    End Sub

    Public Sub SaveResult()
        Try
            Dim FileSaver As New SaveFileDialog With {
                .Title = "Save result",
                .Filter = "Result (*.json)|*.json",
                .InitialDirectory = clsSettings.SavePath
            }
            ' ShowDialog returns a Nullable Boolean, and only True passes, so a cancelled dialog
            ' writes nothing.
            If FileSaver.ShowDialog Then
                File.WriteAllText(FileSaver.FileName, JsonConvert.SerializeObject(g_resultTable))
                Remember(FileSaver.FileName)
            End If
        Catch ex As Exception
            Call clsError.ShowError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' False when the dialog is cancelled.
    ''' </summary>
    Public Function LoadResult() As Boolean
        LoadResult = False
        Try
            Dim FileSelector As New OpenFileDialog With {
                .Title = "Load result",
                .Filter = "Result (*.json)|*.json",
                .InitialDirectory = clsSettings.SavePath
            }
            If FileSelector.ShowDialog Then
                LoadJson(FileSelector.FileName)
                LoadResult = True
            End If
        Catch ex As Exception
            Call clsError.ShowError(ex)
        End Try
    End Function

    Public Sub LoadJson(FileName As String)
        Try
            ' The file is read before InitializeDatatable, so a file that fails to parse throws
            ' here and the current table and view stay in place.
            Dim Loaded As DataTable = JsonConvert.DeserializeObject(Of DataTable)(File.ReadAllText(FileName))
            ' Merged into a new table, so the columns keep their order and their default.
            InitializeDatatable()
            ' The table has no primary key, so Merge appends every loaded row. Columns are matched
            ' by name, and a column in the file that is missing from m_Columns is added after
            ' them.
            g_resultTable.Merge(Loaded)
            Remember(FileName)
        Catch ex As Exception
            Call clsError.ShowError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' A header line, then a line for each row; every field is quoted.
    ''' </summary>
    Public Sub SaveCSV()
        Try
            Dim FileSaver As New SaveFileDialog With {
                .Title = "Export CSV",
                .Filter = "CSV (*.csv)|*.csv",
                .InitialDirectory = clsSettings.SavePath
            }
            If FileSaver.ShowDialog Then
                Dim CSV As New StringBuilder
                ' The header lists m_Columns while each line lists the row's ItemArray, so the two
                ' line up only while the table holds exactly those columns in that order.
                CSV.AppendLine(CsvLine(m_Columns))
                For Each Row As DataRow In g_resultTable.Rows
                    CSV.AppendLine(CsvLine(Row.ItemArray.Select(Function(Field) CStr(Field))))
                Next
                File.WriteAllText(FileSaver.FileName, CSV.ToString, Encoding.UTF8)
            End If
        Catch ex As Exception
            Call clsError.ShowError(ex)
        End Try
    End Sub

    Private Sub dgResult_AutoGeneratingColumn(sender As Object, e As DataGridAutoGeneratingColumnEventArgs) Handles dgResult.AutoGeneratingColumn
        Try
            ShowColumn(e.Column)
        Catch ex As Exception
            Call clsError.ShowError(ex)
        End Try
    End Sub

    Private Sub ShowColumn(Column As DataGridColumn)
        Select Case CStr(Column.Header)
            Case "CollNr"
                Column.Visibility = If(clsSettings.ShowCollNr, Visibility.Visible, Visibility.Collapsed)
            Case "Media"
                Column.Visibility = If(clsSettings.ShowMedia, Visibility.Visible, Visibility.Collapsed)
        End Select
    End Sub

    Private Sub Bind(View As DataView)
        dgResult.ItemsSource = View
        Group()
    End Sub

    Private Sub Group()
        ' Clearing first means repeated calls never add a second Title grouping.
        dgResult.Items.GroupDescriptions.Clear()
        If m_Grouped Then dgResult.Items.GroupDescriptions.Add(New PropertyGroupDescription("Title"))
    End Sub

    ''' <summary>
    ''' SavePath and LastUsedResult then name the file, which Re-load joins.
    ''' </summary>
    Private Sub Remember(FileName As String)
        ' SavePath is the folder that the next save, load or CSV export dialog opens in.
        clsSettings.SavePath = Path.GetDirectoryName(FileName)
        clsSettings.LastUsedResult = Path.GetFileName(FileName)
        isDirty = False
    End Sub

    Private Function CsvLine(Fields As IEnumerable(Of String)) As String
        ' Inner quotes are doubled, so commas and line breaks stay inside their field: ab"c
        ' becomes "ab""c".
        Return String.Join(",", Fields.Select(Function(Field) $"""{Field.Replace("""", """""")}"""))
    End Function
End Class

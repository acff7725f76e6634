' Main window that loads an exported XML collection, picks out profiles whose cast or crew carry a
' birth year, fetches each one again through m_Jolie by its ID, and lists every person whose
' stored birth year differs from the fetched one. Control passes from mnuOpen_Click to
' m_objData.Load. The load's completion event calls Run, which filters m_Dict into
' m_ProfilesWithBY on a worker task and then starts ExamineProfiles. ExamineProfiles compares each
' kept profile on a second worker task and feeds mismatches to ResultGrid through m_FoundProgress.
' m_Abort stops the comparison loop, and m_Loading blocks result reloading while a run is in
' progress. The other handlers save, reload and search results, export flag files and save window
' state on close.
Imports System.Collections.Generic
Imports System.ComponentModel
Imports System.Data
Imports System.Linq
Imports System.Threading.Tasks
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Documents
Imports System.Windows.Input
Imports System.Windows.Media
Imports BirthYear
Imports ProfilerData
Imports ProfilerData.ProData
Imports DalviTra
Imports System.Windows.Controls.Primitives
Imports System.Xml.Linq
Imports Syncfusion.Windows.Controls
Imports System.IO
Imports Microsoft.Win32
Imports System.Text

Public Class DisplayWindow
    ''' <summary>
    ''' Set by mnuAbort_Click on the window's thread and polled by the ExamineProfiles worker before
    ''' each profile; Run's filtering loop does not check it, and only mnuOpen_Click resets it to
    ''' False.
    ''' </summary>
    Private m_Abort As Boolean
    Private m_Jolie As New clsJolie
    ''' <summary>
    ''' True from the start of an XML load until the load fails or ExamineProfiles finishes;
    ''' mnuLoadResult_Click and mnuOpenLast_Click do nothing while it is set.
    ''' </summary>
    Private m_Loading As Boolean
    ''' <summary>
    ''' Recreated empty by Run, filled by CheckForBirthYear on Run's worker task, then read by index
    ''' in ExamineProfiles.
    ''' </summary>
    Private m_ProfilesWithBY As List(Of clsProfile)
    ''' <summary>
    ''' Taken from ProfilerDictionary when loading completes; Run walks its values by index.
    ''' </summary>
    Private m_Dict As Dictionary(Of String, clsProfile)
    Private m_List As TitleID()
    ''' <summary>
    ''' Set at the start of Run, so the remaining-time estimate in GetEstimated also counts the time
    ''' spent filtering.
    ''' </summary>
    Private m_Started As DateTime
    Private m_LastRun As DateTime
    Private m_objData As ProData
    ''' <summary>
    ''' Assigned in DisplayWindow_Initialized from the first tab of multiWeb; every result display,
    ''' save, load and search goes through it.
    ''' </summary>
    Private ResultGrid As ucResult
    Private m_DalviTra As New Notification
    ''' <summary>
    ''' Id of the "Loading birth year list" notification, kept so BirthYearListLoaded can update
    ''' that same notification instead of adding a new one.
    ''' </summary>
    Private m_ByNoteID As Guid
    ''' <summary>
    ''' The Progress is built on the window's own thread, so reports made from worker tasks run
    ''' ResultGrid.Add back on that thread. ResultGrid is read when each report runs, which is after
    ''' Initialized has set it.
    ''' </summary>
    Private m_FoundProgress As IProgress(Of ucResult.sEntry) = New Progress(Of ucResult.sEntry)(Sub(value) ResultGrid.Add(value))

    Private Delegate Sub BusyDelegate(sender As Object, e As EventArgs)

    Private Sub mnuOpen_Click(sender As Object, e As RoutedEventArgs) Handles mnuOpen.Click
        Try
            ' Both Yes and No clear isDirty, so nothing prompts again before the results are
            ' replaced; Cancel leaves the window exactly as it was.
            Dim eSave As MessageBoxResult = QuerySave()
            Select Case eSave
                Case MessageBoxResult.Yes
                    ResultGrid.SaveResult()
                    ResultGrid.isDirty = False
                Case MessageBoxResult.No
                    ResultGrid.isDirty = False
                Case MessageBoxResult.Cancel
                    Exit Sub
            End Select

            Dim FileSelector As New OpenFileDialog With {
                .Filter = "Profiler exports (*.xml)|*.xml",
                .FilterIndex = 0,
                .Title = "Select exported collection",
                .InitialDirectory = clsSettings.LoadPath
            }
            ' ShowDialog returns a nullable Boolean, and only True, meaning a file was chosen,
            ' starts a load.
            If FileSelector.ShowDialog Then
                Me.Title = $"BirthYearFinder - {FileSelector.FileName}"
                m_Loading = True
                clsUndo.Clear()
                multiWeb.ResetTabs()
                ResultGrid.ClearResult()
                clsSettings.LoadPath = Path.GetDirectoryName(FileSelector.FileName)
                m_Abort = False
                ' These menus stay disabled until AfterLoaded or the end of ExamineProfiles turns
                ' them back on, so no second load or save can start during a run.
                mnuOpen.IsEnabled = False
                mnuLoadResult.IsEnabled = False
                mnuSave.IsEnabled = False
                mnuFlags.IsEnabled = False
                mnuSaveResult.IsEnabled = False
                mnuExit.IsEnabled = False
                ' A fresh ProData per load, with both handlers attached before Load is called, so
                ' no progress report or completion is raised before this window listens.
                m_objData = New ProData
                AddHandler m_objData.ProgressChanged, AddressOf objData_ProgressChanged
                AddHandler m_objData.RunWorkerCompleted, AddressOf objData_RunWorkedCompleted
                txtShowProcessing.Text = "Loading the xml file"
                m_objData.Load(FileSelector.FileName, String.Empty)
                pbarLoad.Value = 0
                ' Maximum 100 matches the percentage values that objData_ProgressChanged writes
                ' into the bar.
                pbarLoad.Maximum = 100
                pbarLoad.Foreground = Brushes.Green
                pbarLoad.Background = Brushes.White
            End If
            FileSelector = Nothing
        Catch ex As Exception
            Call clsError.ShowError(ex)
        End Try
    End Sub

    Private Sub objData_ProgressChanged(sender As Object, e As ProgressChangedEventArgs)

        txtShowProcessing.Text = $"Processing {e.ProgressPercentage}%"
        pbarLoad.Value = e.ProgressPercentage

    End Sub

    ''' <summary>
    ''' Run is called whether or not the load was cancelled, so it works on whatever
    ''' ProfilerDictionary holds at that point. A failed load runs nothing: its error is shown and
    ''' the menus come back.
    ''' </summary>
    Private Sub objData_RunWorkedCompleted(sender As Object, e As RunWorkerCompletedEventArgs)

        Try
            If e.Error IsNot Nothing Then
                m_Loading = False
                txtShowProcessing.Text = String.Empty
                AfterLoaded()
                Call clsError.ShowError(e.Error)
                Exit Sub
            End If

            ' Copied even when the load was cancelled, so Run works on whatever the dictionary
            ' holds at that point.
            m_Dict = m_objData.ProfilerDictionary
            m_List = m_objData.TitleList

            If (e.Cancelled) Then
                txtShowProcessing.Text = "Aborted!"
            Else
                txtShowProcessing.Text = String.Empty
                ' Forces a full bar, since the last percentage reported may be below 100.
                pbarLoad.Value = 100
            End If

            ' Run is an Async Sub and returns at its first Await, so this handler finishes while
            ' filtering still continues.
            Run()
        Catch ex As Exception
            Call clsError.ShowError(ex)
        End Try
    End Sub

    Private Sub AddEntry(Entry As ucResult.sEntry)
        Try
            ' Report queues the row instead of adding it inline, so it can appear after the worker
            ' has moved on.
            m_FoundProgress.Report(Entry)
        Catch ex As Exception
            Call clsError.ShowError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Restores the menu state that mnuOpen_Click and Run changed and turns grouping back on; used
    ''' after a failed load and after loading a saved result, while ExamineProfiles repeats these
    ''' steps itself at the end of a run.
    ''' </summary>
    Private Sub AfterLoaded()
        Try

            mnuOpen.IsEnabled = True
            mnuLoadResult.IsEnabled = True
            mnuAbort.IsEnabled = False
            mnuAbort.FontWeight = FontWeights.Normal
            mnuSave.IsEnabled = True
            mnuFlags.IsEnabled = True
            mnuExit.IsEnabled = True
            mnuSaveResult.IsEnabled = True
            ResultGrid.AllowGrouping(True)
        Catch ex As Exception
            Call clsError.ShowError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Raised by g_BirthYear after Initialize, which DisplayWindow_Loaded calls. The flag set here
    ''' decides, in CompareCast and CompareCrew, whether a mismatch must also be found in the birth
    ''' year list before it is reported.
    ''' </summary>
    Private Sub BirthYearListLoaded(Success As Boolean)
        Try
            txtProgress.Text = String.Empty
            If Success Then
                m_DalviTra.UpdateNotification(m_ByNoteID, "Birth year list loaded", 5)
                g_BirthYearListAvailable = True
            Else
                m_DalviTra.AddNotification(My.Application.Info.ProductName, "Failed to load birth year list!", ucNotification.eType.Failure, 15)
                g_BirthYearListAvailable = False
            End If

            ' Window position is restored only once the list reports back, whether or not it
            ' loaded.
            Call clsWindowPosition.SetWindowPos(Me)
        Catch ex As Exception
            Call clsError.ShowError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Runs on Run's worker task. A profile is kept when any actor, or failing that any crew
    ''' member, has a birth year that is neither Nothing nor "0". For example, all actors at "0" and
    ''' one crew member at "1950" keeps the profile. Television profiles are skipped unless ShowTV
    ''' is set.
    ''' </summary>
    Private Sub CheckForBirthYear(Profile As clsProfile)

        Try
            ' OrElse skips the genre scan entirely when ShowTV is on.
            If clsSettings.ShowTV OrElse IsTelevision(Profile) = False Then
                Dim HasBirthDates As Boolean = False
                For Each Actor As clsActor In Profile.Cast
                    If Actor.BirthYear IsNot Nothing AndAlso Actor.BirthYear <> "0" Then
                        HasBirthDates = True
                        Exit For
                    End If
                Next
                If HasBirthDates = False Then
                    For Each crew As clsCredit In Profile.Crew
                        If crew.BirthYear IsNot Nothing AndAlso crew.BirthYear <> "0" Then
                            HasBirthDates = True
                            Exit For
                        End If
                    Next
                End If
                If HasBirthDates Then
                    m_ProfilesWithBY.Add(Profile)
                End If
            End If
        Catch ex As Exception
            Call clsError.ShowError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' For each actor with a birth year other than "0", this looks up the same first, middle and
    ''' last name among the fetched Actor elements. A row is reported only when a match is found and
    ''' its year differs. The row shows the stored year, not the fetched one: stored "1962" against
    ''' fetched "1963" yields BirthYear "1962". A name with no match returns Nothing and adds no
    ''' row.
    ''' </summary>
    Private Sub CompareCast(xCastList As IEnumerable(Of XElement), castList() As clsActor, Profile As clsProfile)

        Try
            For Each Actor In castList
                If Actor.BirthYear <> "0" Then
                    Dim BirthYear As String = FindByBirthyear(xCastList, Actor.FirstName, Actor.MiddleName, Actor.LastName)
                    If BirthYear IsNot Nothing AndAlso BirthYear <> Actor.BirthYear Then
                        Dim Entry As New ucResult.sEntry With {
                            .ID = Profile.ID,
                            .CastCrew = "Actor",
                            .Title = Profile.Title
                        }
                        ' The search title prefers the original title whenever one is set.
                        If Profile.OriginalTitle = String.Empty Then
                            Entry.SearchTitle = Profile.Title
                        Else
                            Entry.SearchTitle = Profile.OriginalTitle
                        End If
                        Entry.BirthYear = Actor.BirthYear
                        ' The Replace collapses the double space that an empty middle name leaves:
                        ' "John", "" and "Smith" give "John  Smith", which becomes "John Smith".
                        Entry.Name = $"{Actor.FirstName} {Actor.MiddleName} {Actor.LastName}".Replace("  ", " ")
                        Entry.UrlList = New List(Of String)
                        Entry.CollNr = Profile.CollectionNumber
                        Entry.ProdYear = Profile.ProductionYear
                        Entry.Media = String.Join(", ", Profile.MediaTypes)
                        Entry.OriginalTitle = Profile.OriginalTitle
                        Entry.CreditedAs = Actor.CreditedAs

                        ' With the list available, a mismatch is reported only if the lower-cased
                        ' name is in the list, and the list's URLs fill UrlList. Without the list,
                        ' every mismatch is reported with an empty UrlList.
                        If g_BirthYearListAvailable Then
                            Dim ByEntry As clsByEntry = g_BirthYear.GetBirthYears(Entry.Name.ToLower)
                            If ByEntry IsNot Nothing Then
                                Entry.UrlList = ByEntry.URL
                                ' The " *" marker for uncredited actors is added after the list
                                ' lookup, so it never becomes part of the lookup key.
                                If Actor.Uncredited Then
                                    Entry.Name &= " *"
                                End If
                                Call AddEntry(Entry)
                            End If
                        Else
                            If Actor.Uncredited Then
                                Entry.Name &= " *"
                            End If
                            Call AddEntry(Entry)
                        End If

                    End If
                End If
            Next
        Catch ex As Exception
            Call clsError.ShowError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Same matching as CompareCast, but against the fetched Credit elements. The credit subtype
    ''' fills CastCrew, and crew rows get no uncredited marker.
    ''' </summary>
    Private Sub CompareCrew(xCrewList As IEnumerable(Of XElement), crewList() As clsCredit, Profile As clsProfile)

        Try
            For Each Crew In crewList
                If Crew.BirthYear <> "0" Then
                    Dim BirthYear As String = FindByBirthyear(xCrewList, Crew.FirstName, Crew.MiddleName, Crew.LastName)
                    If BirthYear IsNot Nothing AndAlso BirthYear <> Crew.BirthYear Then
                        Dim Entry As New ucResult.sEntry With {
                            .ID = Profile.ID,
                            .CastCrew = Crew.CreditSubtype,
                            .Title = Profile.Title
                        }
                        If Profile.OriginalTitle = String.Empty Then
                            Entry.SearchTitle = Profile.Title
                        Else
                            Entry.SearchTitle = Profile.OriginalTitle
                        End If
                        Entry.BirthYear = Crew.BirthYear
                        Entry.Name = $"{Crew.FirstName} {Crew.MiddleName} {Crew.LastName}".Replace("  ", " ")
                        Entry.UrlList = New List(Of String)
                        Entry.CollNr = Profile.CollectionNumber
                        Entry.ProdYear = Profile.ProductionYear
                        Entry.Media = String.Join(", ", Profile.MediaTypes)
                        Entry.OriginalTitle = Profile.OriginalTitle
                        Entry.CreditedAs = Crew.CreditedAs
                        If g_BirthYearListAvailable Then
                            Dim ByEntry As clsByEntry = g_BirthYear.GetBirthYears(Entry.Name.ToLower)
                            If ByEntry IsNot Nothing Then
                                Entry.UrlList = ByEntry.URL
                                Call AddEntry(Entry)
                            End If
                        Else
                            Call AddEntry(Entry)
                        End If
                    End If
                End If
            Next
        Catch ex As Exception
            Call clsError.ShowError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' ResultGrid must be set here, before Loaded and every menu handler, because they all use it;
    ''' the first tab's content is taken as the result grid.
    ''' </summary>
    Private Sub DisplayWindow_Initialized(sender As Object, e As EventArgs) Handles Me.Initialized
        Dim TabItem As TabItem = multiWeb.tabMain.Items(0)
        ResultGrid = TabItem.Content
    End Sub

    ''' <summary>
    ''' Called once per kept profile from the ExamineProfiles worker, with one m_Jolie request each.
    ''' If the reply lacks an Actors or Credits element, Element returns Nothing, the next call
    ''' throws, and the Catch shows the error, so neither comparison runs for that profile.
    ''' </summary>
    Private Sub ExamineProfile(Profile As clsProfile)
        Try
            Dim JolieResult As XElement = m_Jolie.GetFromHttpJolie(Profile.ID)
            If JolieResult IsNot Nothing Then
                Dim CastList As IEnumerable(Of XElement) = JolieResult.Element("Actors").Elements("Actor")
                Dim CrewList As IEnumerable(Of XElement) = JolieResult.Element("Credits").Elements("Credit")
                CompareCast(CastList, Profile.Actors, Profile)
                CompareCrew(CrewList, Profile.Credits, Profile)
            End If
        Catch ex As Exception
            Call clsError.ShowError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Second phase of a run, started by Run. The Reporter is built on the window's thread, so its
    ''' lambda updates the bar and texts there while the loop runs on a worker task.
    ''' </summary>
    Private Async Sub ExamineProfiles()
        Try
            Dim Reporter As IProgress(Of Integer) = New Progress(Of Integer)(Sub(value)
                                                                                  pbarLoad.Value = value
                                                                                  txtProgress.Text = $"#{value} of {m_ProfilesWithBY.Count}"
                                                                                  txtEstimated.Text = GetEstimated(value, m_ProfilesWithBY.Count)
                                                                              End Sub)
            pbarLoad.Value = 0
            ' The bar's Maximum is Count - 1 because the loop reports zero-based indexes.
            pbarLoad.Maximum = m_ProfilesWithBY.Count - 1
            Await Task.Run(Sub()
                               Dim i As Integer
                               For i = 0 To m_ProfilesWithBY.Count - 1
                                   If m_Abort Then
                                       Exit For
                                   End If
                                   Dim Profile As clsProfile = m_ProfilesWithBY(i)
                                   ' The index is reported before the profile is examined, so "#i"
                                   ' shows the profile now being worked on.
                                   Reporter.Report(i)
                                   ExamineProfile(Profile)
                               Next
                               ' After a full loop the For variable has passed the last index:
                               ' with 50 profiles the loop reports 0 to 49 and then 50, so the
                               ' text reads "#50 of 50". After an abort, i is the index where the
                               ' loop stopped.
                               Reporter.Report(i)
                           End Sub)
            ' Code after the Await runs back on the window's thread, so these UI updates happen
            ' there.
            m_Loading = False
            pbarLoad.Value = 0
            pbarLoad.Foreground = Brushes.White
            If m_Abort Then
                txtProgress.Text = "Aborted!"
                txtEstimated.Text = String.Empty
            Else
                txtProgress.Text = "Done!"
            End If
            ' Stored with ToBinary; DisplayWindow_Loaded reads it back with Date.FromBinary.
            clsSettings.LastRun = Now.ToBinary
            mnuOpen.IsEnabled = True
            mnuLoadResult.IsEnabled = True
            mnuSave.IsEnabled = True
            mnuFlags.IsEnabled = True
            mnuExit.IsEnabled = True
            mnuAbort.IsEnabled = False
            mnuAbort.FontWeight = FontWeights.Normal
            mnuSaveResult.IsEnabled = True
            ResultGrid.AllowGrouping(True)
        Catch ex As Exception
            Call clsError.ShowError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Returns the BirthYear attribute of the first element whose FirstName, MiddleName and
    ''' LastName attributes all equal the given names, compared case-sensitively, or Nothing when
    ''' none match. An element missing any of the four attributes throws, which ends the search at
    ''' the Catch, and the result stays Nothing.
    ''' </summary>
    Private Function FindByBirthyear(XList As IEnumerable(Of XElement), FirstName As String, MiddleName As String, LastName As String) As String
        FindByBirthyear = Nothing
        Try
            For Each Item In XList
                Dim fn As String = Item.Attributes("FirstName")(0).Value
                Dim mn As String = Item.Attributes("MiddleName")(0).Value
                Dim ln As String = Item.Attributes("LastName")(0).Value
                Dim bd As String = Item.Attributes("BirthYear")(0).Value
                If fn = FirstName AndAlso mn = MiddleName AndAlso ln = LastName Then
                    FindByBirthyear = bd
                    Exit For
                End If
            Next
        Catch ex As Exception
            Call clsError.ShowError(ex)
        End Try

    End Function

    ''' <summary>
    ''' Returns an empty string for the first 11 reports so early estimates are not shown. After
    ''' that, the remaining time is the average time per profile times the profiles left, rounded to
    ''' whole seconds by CInt. For example, 120 s elapsed at current 20 of 100 gives 6 s times 80,
    ''' so "00:08:00 remaining" plus the clock time that implies.
    ''' </summary>
    Private Function GetEstimated(Current As Integer, Total As Integer) As String
        GetEstimated = String.Empty
        Try
            If Current > 10 Then
                Dim elapsed As TimeSpan = Now - m_Started
                Dim est As TimeSpan = TimeSpan.FromSeconds(CInt(elapsed.TotalSeconds / Current * (Total - Current)))
                Dim nowEsti As DateTime = Now + est

                GetEstimated = $"{est} remaining ({nowEsti.ToLongTimeString})."
            End If
        Catch ex As Exception
            Call clsError.ShowError(ex)
        End Try

    End Function

    ''' <summary>
    ''' Exact, case-sensitive match on "Television"; the loop keeps going after a match, but the
    ''' result stays True.
    ''' </summary>
    Private Function IsTelevision(Profile As clsProfile) As Boolean
        IsTelevision = False
        For Each genre In Profile.Genres
            If genre = "Television" Then
                IsTelevision = True
            End If
        Next
    End Function

    ''' <summary>
    ''' Yes saves and then closes, No closes without saving, and Cancel keeps the window open.
    ''' Because QuerySave returns Cancel when it fails, an error there also keeps the window open.
    ''' Window position and settings are saved only when the close goes ahead.
    ''' </summary>
    Private Sub DisplayWindow_Closing(sender As Object, e As CancelEventArgs) Handles Me.Closing
        Try
            Dim eSave As MessageBoxResult = QuerySave()
            Select Case eSave
                Case MessageBoxResult.Yes
                    ResultGrid.SaveResult()

                Case MessageBoxResult.Cancel
                    e.Cancel = True
                Case MessageBoxResult.No

            End Select
            If e.Cancel = False Then
                'save settings
                clsWindowPosition.SaveWindowPos(Me)
                Call clsSettings.Save()
            End If
        Catch ex As Exception
            Call clsError.ShowError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' The window stays collapsed while settings and the birth year list load. The handler is
    ''' attached before Initialize so the list's completion event cannot be missed. A ping version
    ''' of 0.0 means m_Jolie could not be reached, and NoJolie then disables the menus that need it.
    ''' </summary>
    Private Sub DisplayWindow_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        Try
            Visibility = Visibility.Collapsed
            Call clsSettings.Load()
            AddHandler g_BirthYear.BirthYearListLoaded, AddressOf BirthYearListLoaded
            m_ByNoteID = m_DalviTra.AddNotification(String.Empty, "Loading birth year list", ucNotification.eType.Normal, 10)
            g_BirthYear.Initialize()
            If m_Jolie.Ping <> New Version(0, 0) Then
                m_LastRun = Date.FromBinary(clsSettings.LastRun)
                mnuAutoScroll.IsChecked = True
                clsSettings.HTTPJolieAvailable = True
                m_DalviTra.AddNotification(My.Application.Info.ProductName, "HTTPJolie connection OK.", ucNotification.eType.Success, 10)
            Else
                Call NoJolie()
                clsSettings.HTTPJolieAvailable = False
            End If
        Catch ex As Exception
            Call clsError.ShowError(ex)
        End Try
    End Sub

    Private Sub DisplayWindow_PreviewKeyDown(sender As Object, e As KeyEventArgs) Handles Me.PreviewKeyDown
        ' Shortcuts act only on the first tab, which holds ResultGrid.
        If multiWeb.SelectedTabIndex = 0 Then
            If My.Computer.Keyboard.CtrlKeyDown AndAlso e.Key = Key.F Then
                spSearch.Visibility = Visibility.Visible
                txtSearch.Focus()
            End If
            If e.Key = Key.Escape Then
                txtSearch.Text = String.Empty
                spSearch.Visibility = Visibility.Collapsed
                ' Searching with an empty string removes the filter that txtSearch_KeyUp applied.
                ResultGrid.Search(String.Empty)
            End If
        End If
    End Sub

    Private Sub mnuAbort_Click(sender As Object, e As RoutedEventArgs) Handles mnuAbort.Click
        Try
            If MessageBox.Show("Abort processing?", "BirthYearFinder", MessageBoxButton.YesNo, MessageBoxImage.Question) = MessageBoxResult.Yes Then
                ' Only sets the flag; the profile already being examined still finishes before the
                ' worker loop stops.
                m_Abort = True
            End If
        Catch ex As Exception
            Call clsError.ShowError(ex)
        End Try
    End Sub

    Private Sub mnuAbout_Click(sender As Object, e As RoutedEventArgs) Handles mnuAbout.Click
        Dim wnd As winAbout = New winAbout
        wnd.ShowDialog()
    End Sub

    Private Sub mnuAutoScroll_Checked(sender As Object, e As RoutedEventArgs) Handles mnuAutoScroll.Checked
        ResultGrid.AutoScroll = True
    End Sub

    Private Sub mnuAutoScroll_Unchecked(sender As Object, e As RoutedEventArgs) Handles mnuAutoScroll.Unchecked
        ResultGrid.AutoScroll = False
    End Sub

    Private Sub mnuExit_Click(sender As Object, e As RoutedEventArgs) Handles mnuExit.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Rebuilt each time the File menu opens, so Re-load follows the current LastUsedResult. Run
    ''' clears that name to empty, so the combined path is just SavePath, File.Exists returns False
    ''' for a folder, and the item is disabled.
    ''' </summary>
    Private Sub mnuFile_SubmenuOpened(sender As Object, e As RoutedEventArgs) Handles mnuFile.SubmenuOpened
        Try
            If File.Exists(Path.Combine(clsSettings.SavePath, clsSettings.LastUsedResult)) Then
                ' The underscore makes R the menu item's access key.
                mnuOpenLast.Header = $"_Re-load {clsSettings.LastUsedResult}"
                mnuOpenLast.IsEnabled = True
            Else
                mnuOpenLast.Header = "Re-load [Last used]"
                mnuOpenLast.IsEnabled = False
            End If
        Catch ex As Exception
            Call clsError.ShowError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Exports a flag list built from the result table. The winFlag dialog picks the categories,
    ''' and the initial save folder is read from a registry value under the current user. The scan
    ''' runs on a worker task, reporting every 10th row; each row whose column 10 holds a chosen
    ''' category adds its column 3 as one line. The file is written only if the save dialog is
    ''' confirmed.
    ''' </summary>
    Private Async Sub mnuFlags_Click(sender As Object, e As RoutedEventArgs) Handles mnuFlags.Click
        Try
            Dim wnd As New winFlag
            wnd.Owner = Me
            If wnd.ShowDialog Then
                Dim FlagList As New StringBuilder
                Dim FlagKey As RegistryKey = Registry.CurrentUser.OpenSubKey("Software\Invelos Software\DVD Profiler")
                Dim FlagPath As String = CStr(FlagKey.GetValue("PathFlagSets"))
                FlagKey.Close()
                txtStatus.Visibility = Visibility.Visible
                Dim Reporter As IProgress(Of Integer) = New Progress(Of Integer)(Sub(value) txtStatus.Text = $"Processing {value} of {g_resultTable.Rows.Count}")
                Await Task.Run(Sub()
                                   For i As Integer = 0 To g_resultTable.Rows.Count - 1
                                       If i Mod 10 = 0 Then
                                           Reporter.Report(i)
                                       End If
                                       Dim Row As DataRow = g_resultTable.Rows(i)
                                       Dim Category As String = CStr(Row(10))
                                       If wnd.Categories.Contains(Category) Then
                                           FlagList.AppendLine(CStr(Row(3)))
                                       End If
                                   Next
                               End Sub)
                txtStatus.Visibility = Visibility.Collapsed
                Dim FileSaver As New SaveFileDialog With {
                    .Title = "Select flagfile to save",
                    .Filter = "Flagfile (*.lst)|*.lst",
                    .FilterIndex = 0,
                    .InitialDirectory = FlagPath
                }
                If FileSaver.ShowDialog Then
                    File.WriteAllText(FileSaver.FileName, FlagList.ToString)
                End If
                FileSaver = Nothing
            End If
        Catch ex As Exception
            Call clsError.ShowError(ex)
        End Try
    End Sub

    Private Sub mnuHelp_Click(sender As Object, e As RoutedEventArgs) Handles mnuHelp.Click
        Try
            ' Opens the help file next to the executable with whatever program the shell
            ' associates with it.
            System.Diagnostics.Process.Start(Path.Combine(My.Application.Info.DirectoryPath, "BirthYearFinder.chm"))
        Catch ex As Exception
            Call clsError.ShowError(ex)
        End Try
    End Sub

    Private Sub mnuLoadResult_Click(sender As Object, e As RoutedEventArgs) Handles mnuLoadResult.Click
        Try
            Dim eSave As MessageBoxResult = QuerySave()
            Select Case eSave
                Case MessageBoxResult.Yes
                    ResultGrid.SaveResult()
                    ResultGrid.isDirty = False
                Case MessageBoxResult.No
                    ResultGrid.isDirty = False
                Case MessageBoxResult.Cancel
                    Exit Sub
            End Select

            ' isDirty has already been cleared above even if a run is in progress and nothing is
            ' loaded here.
            If m_Loading = False Then
                ' LoadResult reports whether a result was loaded; the undo list, tabs and menus
                ' are reset only when it was.
                If ResultGrid.LoadResult Then
                    clsUndo.Clear()
                    multiWeb.ResetTabs()
                    AfterLoaded()
                End If
            End If
        Catch ex As Exception
            Call clsError.ShowError(ex)
        End Try
    End Sub

    Private Sub mnuOpenLast_Click(sender As Object, e As RoutedEventArgs) Handles mnuOpenLast.Click
        Try
            Dim eSave As MessageBoxResult = QuerySave()
            Select Case eSave
                Case MessageBoxResult.Yes
                    ResultGrid.SaveResult()
                    ResultGrid.isDirty = False
                Case MessageBoxResult.No
                    ResultGrid.isDirty = False
                Case MessageBoxResult.Cancel
                    Exit Sub
            End Select

            If m_Loading = False Then
                ' Reloads the JSON result last used, from SavePath, and shows its full path in the
                ' title.
                Dim SavePath As String = Path.Combine(clsSettings.SavePath, clsSettings.LastUsedResult)
                Me.Title = $"BirthYearFinder - {SavePath}"
                ResultGrid.LoadJson(SavePath)
                clsUndo.Clear()
                multiWeb.ResetTabs()
                AfterLoaded()
            End If
        Catch ex As Exception
            Call clsError.ShowError(ex)
        End Try
    End Sub

    Private Sub mnuSaveResult_Click(sender As Object, e As RoutedEventArgs) Handles mnuSaveResult.Click
        Call ResultGrid.SaveResult()
    End Sub

    Private Sub mnuSave_Click(sender As Object, e As RoutedEventArgs) Handles mnuSave.Click
        Call ResultGrid.SaveCSV()
    End Sub

    Private Sub mnuSettings_Click(sender As Object, e As RoutedEventArgs) Handles mnuSettings.Click
        Try
            Dim wnd As winSettings = New winSettings
            If wnd.ShowDialog Then
                ' Columns are re-checked only when the settings dialog is confirmed.
                ResultGrid.CheckColumns()
            End If
        Catch ex As Exception
            Call clsError.ShowError(ex)
        End Try
    End Sub

    Private Sub mnuTopmost_Checked(sender As Object, e As RoutedEventArgs) Handles mnuTopmost.Checked

        Me.Topmost = True
    End Sub

    Private Sub mnuTopmost_Unchecked(sender As Object, e As RoutedEventArgs) Handles mnuTopmost.Unchecked
        Me.Topmost = False
    End Sub

    Private Sub multiWeb_NotFound(Name As String) Handles multiWeb.NotFound
        ' An empty name hides the message; any other name shows the "no (more) hits" text for it.
        If Name <> String.Empty Then
            txtNotFound.Visibility = Visibility.Visible
            txtNotFound.Text = $"No (more) hits for {Name}!"
        Else
            txtNotFound.Text = String.Empty
            txtNotFound.Visibility = Visibility.Collapsed
        End If
    End Sub

    ''' <summary>
    ''' Adds a failure notification, disables the menus that need the fetch service or a loaded
    ''' result, and blocks on a modal explanation window.
    ''' </summary>
    Private Sub NoJolie()
        m_DalviTra.AddNotification(String.Empty, "HTTPJolie not available", ucNotification.eType.Failure, 15)
        mnuOpen.IsEnabled = False
        mnuOpenLast.IsEnabled = False
        mnuSaveResult.IsEnabled = False
        mnuSave.IsEnabled = False
        mnuFlags.IsEnabled = False
        mnuAbort.IsEnabled = False
        Dim wnd As New winNoJolie With {
            .Owner = Me
        }
        wnd.ShowDialog()
    End Sub

    ''' <summary>
    ''' Callers treat Yes as save and continue, No as continue, and Cancel as stop. With nothing
    ''' unsaved it returns No without asking; if anything throws, the initial Cancel stands.
    ''' </summary>
    Private Function QuerySave() As MessageBoxResult
        QuerySave = MessageBoxResult.Cancel
        Try
            If ResultGrid.isDirty Then
                'Ask the user whether he wants to save or not
                QuerySave = MessageBox.Show($"You have unsaved changes!{vbNewLine}Save them now?", "BirthYearFinder", MessageBoxButton.YesNoCancel, MessageBoxImage.Question)
            Else
                QuerySave = MessageBoxResult.No
            End If
        Catch ex As Exception
            Call clsError.ShowError(ex)
        End Try
    End Function

    ''' <summary>
    ''' First phase of a run, called when loading completes. It resets the result table, turns
    ''' grouping off until the run ends, and clears LastUsedResult, which disables Re-load. It then
    ''' filters the loaded profiles on a worker task, skipping those whose ID_Type is "ManualID",
    ''' and finally starts ExamineProfiles without awaiting it.
    ''' </summary>
    Private Async Sub Run()
        Try
            mnuAbort.IsEnabled = True
            mnuAbort.FontWeight = FontWeights.Bold
            m_ProfilesWithBY = New List(Of clsProfile)
            ResultGrid.InitializeDatatable()
            ResultGrid.AllowGrouping(False)
            clsSettings.LastUsedResult = String.Empty
            ' Marks the start time for the estimate that GetEstimated shows during
            ' ExamineProfiles.
            m_Started = Now
            Dim Reporter As IProgress(Of Integer) = New Progress(Of Integer)(Sub(value) pbarLoad.Value = value)
            pbarLoad.Value = 0
            pbarLoad.Maximum = m_Dict.Count - 1
            pbarLoad.Background = Brushes.AliceBlue
            pbarLoad.Foreground = Brushes.Orange
            Await Task.Run(Sub()
                               For i As Integer = 0 To m_Dict.Count - 1
                                   Dim Profile As clsProfile = m_Dict.Values(i)
                                   Reporter.Report(i)
                                   If Profile.ID_Type <> "ManualID" Then
                                       CheckForBirthYear(Profile)
                                   End If
                               Next
                           End Sub)
            ' ExamineProfiles is an Async Sub, so Run ends as soon as that method reaches its own
            ' Await.
            ExamineProfiles()
        Catch ex As Exception
            Call clsError.ShowError(ex)
        End Try
    End Sub

    Private Sub txtSearch_KeyUp(sender As Object, e As KeyEventArgs) Handles txtSearch.KeyUp
        Try
            ' Only Enter applies the search; text that is empty or only spaces also hides the
            ' search box after clearing the filter.
            If e.Key = Key.Return Then
                ResultGrid.Search(txtSearch.Text)
                If txtSearch.Text.Trim = String.Empty Then
                    spSearch.Visibility = Visibility.Collapsed
                End If
            End If
        Catch ex As Exception
            Call clsError.ShowError(ex)
        End Try
    End Sub

    Private Sub multiWeb_TabChanged() Handles multiWeb.TabChanged
        ' A not-found message belongs to the tab that produced it, so switching tabs clears it.
        txtNotFound.Text = String.Empty
    End Sub
End Class

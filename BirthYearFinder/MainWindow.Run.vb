Imports System.Windows
Imports System.Windows.Media
Imports ProfilerData

Partial Public Class MainWindow
	Private Async Sub Run()
		Dim Progress As IProgress(Of Integer)

		Try
			mnuAbort.IsEnabled = True
			mnuAbort.FontWeight = FontWeights.Bold
			' Each run starts with an empty list and a fresh table. Grouping stays off until
			' the run ends.
			m_ProfilesWithBY = New List(Of clsProfile)
			ResultGrid.InitializeDatatable()
			ResultGrid.AllowGrouping(False)

			' Cleared so Re-load does not offer a result from an earlier run.
			clsSettings.LastUsedResult = String.Empty

			m_Started = DateAndTime.Now

			Progress = New Progress(Of Integer)(Sub(value)
													pbarLoad.Value = value
												End Sub)
			pbarLoad.Value = 0
			pbarLoad.Maximum = m_Dict.Count - 1
			pbarLoad.Foreground = Brushes.Yellow
			Await Task.Run(Sub()
							   Dim Current As Integer
							   Dim Profile As clsProfile
							   For Current = 0 To m_Dict.Count - 1
								   Profile = m_Dict.Values(Current)
								   Progress.Report(Current)
								   ' ManualID profiles never reach m_ProfilesWithBY, so they
								   ' are never looked up in the running software.
								   If Profile.ID_Type <> "ManualID" Then
									   CheckForBirthYear(Profile)
								   End If
							   Next
						   End Sub)

			' Called only after the Await, so the full list and its count are known when it
			' starts.
			ExamineProfiles()
		Catch Ex As Exception
			clsError.ShowError(Ex)
		End Try
	End Sub
End Class

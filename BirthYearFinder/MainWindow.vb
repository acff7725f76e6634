Imports ProfilerData

Partial Class MainWindow
	''' <summary>
	''' Filled by CheckForBirthYear during Run and read by ExamineProfiles only after that pass
	''' has finished.
	''' </summary>
	Private m_ProfilesWithBY As List(Of clsProfile)

	''' <summary>
	''' A profile is kept if any cast member, or failing that any crew member, has a BirthYear
	''' that is neither Nothing nor "0".
	''' </summary>
	Private Sub CheckForBirthYear(Profile As clsProfile)
		Dim found As Boolean
		Try
			found = False
			'	Check cast
			For Each objActor As clsActor In Profile.Cast
				If objActor.BirthYear IsNot Nothing Then
					If objActor.BirthYear <> "0" Then
						found = True
						Exit For
					End If
				End If
				'	Check crew
			Next
			If not found Then
				For Each objCrew As clsCredit In Profile.Crew
					If objCrew.BirthYear IsNot Nothing Then
						If objCrew.BirthYear <> "0" Then
							found = true
							Exit For
						End If
					End If
				Next
			End If
			If found Then
				m_ProfilesWithBY.Add(Profile)
			End If
		Catch Ex As Exception
			clsError.ShowError(Ex)
		End Try
	End Sub
End Class

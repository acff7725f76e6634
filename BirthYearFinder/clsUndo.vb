''' <summary>
''' Keeps one process-wide list of Guids marked as undone. Add creates the list on first use and
''' accepts duplicates. Clear drops the list, so IsUndone returns False for every id until the next
''' Add. IsUndone searches the list linearly.
''' </summary>
Public Class clsUndo
    Private Shared m_UndoList As List(Of Guid)
    Public Shared Sub Clear()
        Try
            m_UndoList = Nothing
        Catch ex As Exception
            Call clsError.ShowError(ex)
        End Try
    End Sub
    Public Shared Sub Add(ID As Guid)
        Try
            If m_UndoList Is Nothing Then
                m_UndoList = New List(Of Guid)
            End If
            m_UndoList.Add(ID)
        Catch ex As Exception
            Call clsError.ShowError(ex)
        End Try
    End Sub
    Public Shared Function IsUndone(ID As Guid) As Boolean
        IsUndone = False
        Try
            If m_UndoList IsNot Nothing Then
                Dim found As Integer = m_UndoList.IndexOf(ID)
                If found > -1 Then
                    IsUndone = True
                End If
            End If
        Catch ex As Exception
            Call clsError.ShowError(ex)
        End Try
    End Function
End Class

' Stand-in for ProfilerData: loads a DVD Profiler collection export on a worker thread.
Imports System.ComponentModel
Imports System.IO
Imports System.Xml

Public Class ProData
    Inherits BackgroundWorker

    Public Structure TitleID
        Public ID As String
        Public Title As String
    End Structure

    Private m_FileName As String
    Private m_TitleList As TitleID() = {}

    ''' <summary>
    ''' Keyed by profile ID; a later profile with the same ID replaces the earlier one.
    ''' </summary>
    Public ReadOnly Property ProfilerDictionary As New Dictionary(Of String, clsProfile)

    Public ReadOnly Property TitleList As TitleID()
        Get
            Return m_TitleList
        End Get
    End Property

    Public Sub New()
        WorkerReportsProgress = True
        WorkerSupportsCancellation = True
    End Sub

    ''' <summary>
    ''' Returns at once. ProgressChanged reports the percentage of the file read, then
    ''' RunWorkerCompleted follows. The second parameter is not used.
    ''' </summary>
    Public Sub Load(FileName As String, Unused As String)
        m_FileName = FileName
        RunWorkerAsync()
    End Sub

    ''' <summary>
    ''' Reads one DVD element at a time, so a large export is never held as one document.
    ''' </summary>
    Protected Overrides Sub OnDoWork(e As DoWorkEventArgs)
        Dim Percent As Integer = 0
        Using Stream As New FileStream(m_FileName, FileMode.Open, FileAccess.Read), Reader As XmlReader = XmlReader.Create(Stream)
            Reader.MoveToContent()
            Reader.Read()
            Do Until Reader.EOF
                If CancellationPending Then
                    e.Cancel = True
                    Exit Do
                End If
                If Reader.NodeType = XmlNodeType.Element AndAlso Reader.Name = "DVD" Then
                    Dim Profile As New clsProfile(CType(XNode.ReadFrom(Reader), XElement))
                    ProfilerDictionary(Profile.ID) = Profile
                    Dim Done As Integer = CInt(Stream.Position * 100 \ Math.Max(Stream.Length, 1))
                    If Done > Percent Then
                        Percent = Done
                        ReportProgress(Percent)
                    End If
                Else
                    Reader.Read()
                End If
            Loop
        End Using
        m_TitleList = (From p In ProfilerDictionary.Values Select New TitleID With {.ID = p.ID, .Title = p.Title}).ToArray
    End Sub
End Class

' A WPF notification control shows a header and a message, colors itself by severity, and raises
' CloseRequested when its close button is clicked or its countdown runs out. Every constructor
' passes its values on to the four-argument one. The Loaded handler creates the DispatcherTimer
' and starts it with m_Time seconds. Setting Time only flags a change. The next Message assignment
' restarts the timer with the new interval, so callers must set Time before Message.
Imports System.Reflection
Imports System.Windows

''' <summary>
''' Interaction logic for ucNotification.xaml
''' </summary>
Public Class ucNotification
    Public Enum eType
        Normal = 0
        Success = 1
        Failure = 2
        Warning = 3
    End Enum

    Public Sub New(Message As String, Header As String, Optional Time As Integer = stdTime)
        Me.New(Message, Header, eType.Normal, Time)
    End Sub

    Public Sub New(Message As String)
        Me.New(Message, String.Empty, eType.Normal, stdTime)
    End Sub

    Public Sub New(Message As String, Header As String, Type As eType, Optional Time As Integer = stdTime)

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.
        m_Message = Message
        m_Type = Type
        m_Time = Time
        ' In VB string comparison a Nothing header also equals String.Empty, so it too falls back
        ' to the entry assembly's name.
        If Header = String.Empty Then
            m_Header = GetEntryAppProductName()
        Else
            m_Header = Header
        End If
        ' Each instance gets a new Guid, so callers can tell notifications apart through NoteID.
        m_NoteID = Guid.NewGuid
    End Sub
    Public Sub New(Message As String, Type As eType, Optional Time As Integer = stdTime)
        Me.New(Message, String.Empty, Type, Time)
    End Sub

    Private m_Header As String
    Private m_Message As String
    Private m_NoteID As Guid
    Private m_Time As Integer
    Private m_Type As eType

    ''' <summary>
    ''' The getter reads the displayed text rather than m_Message. The setter also applies any
    ''' pending Time change.
    ''' </summary>
    Public Property Message
        Get
            Return txtMessage.Text
        End Get
        Set(value)
            m_Message = value
            txtMessage.Text = value

            'Falls Time geändert wurde, setz ich den Timer entsprechend an.
            If m_TimeChanged = True AndAlso CloseTimer IsNot Nothing Then
                CloseTimer.Stop()
                CloseTimer.Interval = New TimeSpan(0, 0, m_Time)
                CloseTimer.Start()
                m_TimeChanged = False
            End If
        End Set
    End Property


    Public ReadOnly Property NoteID As Guid
        Get
            Return m_NoteID
        End Get
    End Property

    Public Property Time As Integer
        Get
            Return m_Time
        End Get
        Set(value As Integer)
            ' Zero or negative values are ignored and the previous duration is kept.
            If value > 0 Then
                m_Time = value
                m_TimeChanged = True
            End If
        End Set
    End Property
    Private m_TimeChanged As Boolean
    Public Const stdTime As Integer = 5
    Public Event CloseRequested(Sender As ucNotification)

    ''' <summary>
    ''' This stays Nothing until Loaded runs.
    ''' </summary>
    Public WithEvents CloseTimer As System.Windows.Threading.DispatcherTimer
    Private Sub btnClose_Click(sender As Object, e As RoutedEventArgs) Handles btnClose.Click
        ' Stopping the timer first keeps a later tick from raising CloseRequested a second time.
        CloseTimer.Stop()
        RaiseEvent CloseRequested(Me)
    End Sub

    Private Sub CloseTimer_Tick(sender As Object, e As EventArgs) Handles CloseTimer.Tick
        CloseTimer.Stop()
        RaiseEvent CloseRequested(Me)
    End Sub

    Private Function GetEntryAppProductName() As String
        Dim ea = Reflection.Assembly.GetEntryAssembly
        If ea Is Nothing Then Return String.Empty

        ' The product attribute is used when it is present and non-empty; otherwise the assembly's
        ' simple name is used.
        Dim productAttr As Reflection.AssemblyProductAttribute = ea.GetCustomAttribute(Of Reflection.AssemblyProductAttribute)()
        If productAttr IsNot Nothing AndAlso Not String.IsNullOrEmpty(productAttr.Product) Then
            Return productAttr.Product
        Else
            Return ea.GetName.Name
        End If
    End Function

    Private Sub ucNotification_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        'Neuen Timer erezugen
        CloseTimer = New Windows.Threading.DispatcherTimer

        txtHeader.Text = m_Header
        txtMessage.Text = m_Message

        Select Case m_Type
            Case eType.Success
                imgSuccess.Visibility = Windows.Visibility.Visible
                dpMessage.Background = Windows.Media.Brushes.LimeGreen
            Case eType.Warning
                imgWarning.Visibility = Windows.Visibility.Visible
                dpMessage.Background = Windows.Media.Brushes.Orange
            Case eType.Failure
                imgFailure.Visibility = Windows.Visibility.Visible
                dpMessage.Background = Windows.Media.Brushes.Red
                txtMessage.Foreground = Windows.Media.Brushes.White
            ' Normal keeps the default look, with no icon and no background change.
            Case eType.Normal

        End Select

        ' The interval is in whole seconds, so stdTime closes the control after 5 seconds.
        CloseTimer.Interval = New TimeSpan(0, 0, m_Time)
        CloseTimer.Start()

    End Sub
End Class

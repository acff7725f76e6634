''' <summary>
''' The handlers and state for this window are declared in the partial class parts.
''' </summary>
Public Class MainWindow
End Class

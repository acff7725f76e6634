''' <summary>
''' Holds several URL strings together with one header text.
''' </summary>
Public Class clsData
    Public URLs() As String
    Public Header As String
End Class

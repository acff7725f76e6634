''' <summary>
''' State that the windows and controls share.
''' </summary>
Public Module modGlobals
    Public g_BirthYear As New BirthYear.ByData
    Public g_BirthYearListAvailable As Boolean
    Public g_resultTable As DataTable
End Module

''' <summary>
''' Kept with GetSetting and SaveSetting under the program's name. HTTPJolieAvailable holds for the
''' running session only and is not saved.
''' </summary>
Public Class clsSettings
    ''' <summary>
    ''' Every setting is a value under this one section of the program's key, which GetSetting and
    ''' SaveSetting keep in the current user's registry.
    ''' </summary>
    Private Const cSection As String = "Settings"

    Public Shared Property LoadPath As String = String.Empty
    Public Shared Property SavePath As String = String.Empty
    Public Shared Property LastUsedResult As String = String.Empty
    ''' <summary>
    ''' A Date stored with ToBinary.
    ''' </summary>
    Public Shared Property LastRun As Long
    Public Shared Property ShowTV As Boolean
    Public Shared Property NoPersonLink As Boolean
    ''' <summary>
    ''' clsJolie builds its base address from JolieServer and JoliePort, so by default it asks port
    ''' 8080 on the same machine.
    ''' </summary>
    Public Shared Property JolieServer As String = "localhost"
    Public Shared Property JoliePort As Integer = 8080
    Public Shared Property ShowCollNr As Boolean
    Public Shared Property ShowMedia As Boolean
    Public Shared Property HTTPJolieAvailable As Boolean

    ''' <summary>
    ''' This must run before anything reads the values. Each stored value is text, and the
    ''' conversions below throw on text they can't parse. The catch then skips every later setting,
    ''' which keeps its default: a stored JoliePort of "abc" leaves ShowCollNr and ShowMedia at
    ''' False.
    ''' </summary>
    Public Shared Sub Load()
        Try
            Dim AppName As String = My.Application.Info.ProductName
            ' The values set above are the defaults for settings not saved yet.
            LoadPath = GetSetting(AppName, cSection, NameOf(LoadPath), LoadPath)
            SavePath = GetSetting(AppName, cSection, NameOf(SavePath), SavePath)
            LastUsedResult = GetSetting(AppName, cSection, NameOf(LastUsedResult), LastUsedResult)
            ' LastRun is stored as the decimal text of the Long, and reads as 0 when it was never
            ' saved.
            LastRun = CLng(GetSetting(AppName, cSection, NameOf(LastRun), CStr(LastRun)))
            ' CStr of a Boolean gives "True" or "False", which CBool reads back.
            ShowTV = CBool(GetSetting(AppName, cSection, NameOf(ShowTV), CStr(ShowTV)))
            NoPersonLink = CBool(GetSetting(AppName, cSection, NameOf(NoPersonLink), CStr(NoPersonLink)))
            JolieServer = GetSetting(AppName, cSection, NameOf(JolieServer), JolieServer)
            JoliePort = CInt(GetSetting(AppName, cSection, NameOf(JoliePort), CStr(JoliePort)))
            ShowCollNr = CBool(GetSetting(AppName, cSection, NameOf(ShowCollNr), CStr(ShowCollNr)))
            ShowMedia = CBool(GetSetting(AppName, cSection, NameOf(ShowMedia), CStr(ShowMedia)))
        Catch ex As Exception
            Call clsError.ShowError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Writes, as text, the same keys that Load reads; HTTPJolieAvailable is not among them. An
    ''' exception stops the writes at that point, and the settings after it keep their earlier
    ''' stored values.
    ''' </summary>
    Public Shared Sub Save()
        Try
            Dim AppName As String = My.Application.Info.ProductName
            ' NameOf makes the property name the key, so renaming a property reads and writes a
            ' new key, and the old saved value is no longer found.
            SaveSetting(AppName, cSection, NameOf(LoadPath), LoadPath)
            SaveSetting(AppName, cSection, NameOf(SavePath), SavePath)
            SaveSetting(AppName, cSection, NameOf(LastUsedResult), LastUsedResult)
            SaveSetting(AppName, cSection, NameOf(LastRun), CStr(LastRun))
            SaveSetting(AppName, cSection, NameOf(ShowTV), CStr(ShowTV))
            SaveSetting(AppName, cSection, NameOf(NoPersonLink), CStr(NoPersonLink))
            SaveSetting(AppName, cSection, NameOf(JolieServer), JolieServer)
            SaveSetting(AppName, cSection, NameOf(JoliePort), CStr(JoliePort))
            SaveSetting(AppName, cSection, NameOf(ShowCollNr), CStr(ShowCollNr))
            SaveSetting(AppName, cSection, NameOf(ShowMedia), CStr(ShowMedia))
        Catch ex As Exception
            Call clsError.ShowError(ex)
        End Try
    End Sub
End Class

Imports System.IO
Imports System.Net

''' <summary>
''' Asks the HTTPJolie plug-in of the running DVD Profiler, at the address that clsSettings holds.
''' </summary>
Public Class clsJolie
    Private ReadOnly Property BaseUrl As String
        Get
            Return $"http://{clsSettings.JolieServer}:{clsSettings.JoliePort}/"
        End Get
    End Property

    ''' <summary>
    ''' The plug-in's version, or 0.0 when HTTPJolie can't be reached.
    ''' </summary>
    Public Function Ping() As Version
        Ping = New Version(0, 0)
        Try
            Using Client As New WebClient
                Ping = Version.Parse(Client.DownloadString(BaseUrl & "version").Trim)
            End Using
        Catch ex As WebException
            ' Not reachable: the answer stays 0.0.
        Catch ex As Exception
            Call clsError.ShowError(ex)
        End Try
    End Function

    ''' <summary>
    ''' The profile's current DVD element, or Nothing when HTTPJolie doesn't know the ID.
    ''' </summary>
    Public Function GetFromHttpJolie(ID As String) As XElement
        GetFromHttpJolie = Nothing
        Try
            Using Client As New WebClient
                ' Loaded from the bytes, so the XML's own encoding is used.
                GetFromHttpJolie = XElement.Load(New MemoryStream(Client.DownloadData($"{BaseUrl}profile?id={Uri.EscapeDataString(ID)}")))
            End Using
        Catch ex As WebException When ex.Response IsNot Nothing AndAlso CType(ex.Response, HttpWebResponse).StatusCode = HttpStatusCode.NotFound
            ' Unknown ID.
        Catch ex As Exception
            Call clsError.ShowError(ex)
        End Try
    End Function
End Class

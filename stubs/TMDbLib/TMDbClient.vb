' Stand-in for TMDbLib's client: answers the program's TMDb calls from tmdb.xml in the
' program's folder instead of the TMDb web service.
Imports System.Globalization
Imports System.IO
Imports System.Threading
Imports TMDbLib.Objects.General
Imports TMDbLib.Objects.Movies
Imports TMDbLib.Objects.People
Imports TMDbLib.Objects.Search

Namespace Client
    Public Class TMDbClient
        Private ReadOnly m_Data As XElement

        ''' <summary>
        ''' The key is not checked: no web service is asked.
        ''' </summary>
        Public Sub New(apiKey As String)
            m_Data = XElement.Load(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "tmdb.xml"))
        End Sub

        ''' <summary>
        ''' Movies whose Title or OriginalTitle contains the query, ignoring case, in the year
        ''' primaryReleaseYear when it is above 0. The other filters are not used.
        ''' </summary>
        Public Function SearchMovieAsync(query As String, page As Integer, includeAdult As Boolean, year As Integer, region As String, primaryReleaseYear As Integer, cancellationToken As CancellationToken) As Task(Of SearchContainer(Of SearchMovie))
            Dim Found As New SearchContainer(Of SearchMovie)
            For Each Movie In m_Data.Elements("Movie")
                Dim Title As String = Attr(Movie, "Title")
                Dim OriginalTitle As String = Attr(Movie, "OriginalTitle")
                If (Title.IndexOf(query, StringComparison.OrdinalIgnoreCase) >= 0 OrElse OriginalTitle.IndexOf(query, StringComparison.OrdinalIgnoreCase) >= 0) AndAlso
                   (primaryReleaseYear <= 0 OrElse Attr(Movie, "Year") = CStr(primaryReleaseYear)) Then
                    Found.Results.Add(New SearchMovie With {.Id = CInt(Attr(Movie, "Id")), .Title = Title, .OriginalTitle = OriginalTitle})
                End If
            Next
            Return Task.FromResult(Found)
        End Function

        ''' <summary>
        ''' Credits are always filled. Nothing when the id is unknown.
        ''' </summary>
        Public Function GetMovieAsync(id As Integer, methods As MovieMethods) As Task(Of Movie)
            Dim Found As Movie = Nothing
            Dim Item As XElement = Find("Movie", id)
            If Item IsNot Nothing Then
                Found = New Movie With {.ImdbId = Attr(Item, "ImdbId"), .Credits = New Credits With {
                    .Cast = (From c In Item.Elements("Cast") Select New Cast With {.Id = CInt(Attr(c, "Id")), .Name = Attr(c, "Name")}).ToList,
                    .Crew = (From c In Item.Elements("Crew") Select New Crew With {.Id = CInt(Attr(c, "Id")), .Name = Attr(c, "Name")}).ToList}}
            End If
            Return Task.FromResult(Found)
        End Function

        ''' <summary>
        ''' Birthday stays Nothing when tmdb.xml gives none. Nothing when the id is unknown.
        ''' </summary>
        Public Function GetPersonAsync(id As Integer, methods As PersonMethods) As Task(Of Person)
            Dim Found As Person = Nothing
            Dim Item As XElement = Find("Person", id)
            If Item IsNot Nothing Then
                Found = New Person With {.ImdbId = Attr(Item, "ImdbId")}
                If Attr(Item, "Birthday") <> String.Empty Then
                    Found.Birthday = Date.ParseExact(Attr(Item, "Birthday"), "yyyy-MM-dd", CultureInfo.InvariantCulture)
                End If
            End If
            Return Task.FromResult(Found)
        End Function

        Private Function Find(Kind As String, id As Integer) As XElement
            Return m_Data.Elements(Kind).FirstOrDefault(Function(x) Attr(x, "Id") = CStr(id))
        End Function

        Private Shared Function Attr(Item As XElement, Name As String) As String
            Return If(Item.Attribute(Name)?.Value, String.Empty)
        End Function
    End Class
End Namespace

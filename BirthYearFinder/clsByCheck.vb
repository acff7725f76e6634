' Checks an entry's birth year against TMDb. Check looks up the movie by title and production
' year, trying that year, then the year before, then the year after. It then finds the person in
' the movie's cast, or else its crew, by name or credited name, and compares their TMDb birthday
' year. FindMovie passes the movie id to Check through m_SearchMovieID, and CheckBy passes the
' person's IMDb id and birth year back through fields. Every TMDb call blocks on .Result, and
' errors go to clsError while the result falls back to its default.
Imports System.Threading
Imports TMDbLib.Client
Public Class clsByCheck
    Private Const APIKey As String = "YOUR_TMDB_API_KEY"
    ''' <summary>
    ''' NoError only reports that FindMovie found one movie. A completed Check reports Match,
    ''' Mismatch, NoBirthYear, PersonNotFound, or the MovieNotFound or MultipleMovies it got from
    ''' FindMovie.
    ''' </summary>
    Public Enum ByResponse
        NoError
        Match
        Mismatch
        NoBirthYear
        MovieNotFound
        MultipleMovies
        PersonNotFound
    End Enum
    Public Structure CheckResult
        Public ByResult As ByResponse
        Public ImdbID As String
    End Structure
    ''' <summary>
    ''' Nonzero only when the movie was found at a neighbouring year; for example, an entry of 1949
    ''' found at 1950 leaves 1950.
    ''' </summary>
    Private m_TmdbProdYear As Integer = 0
    ''' <summary>
    ''' Set by CheckBy only on Mismatch, to TMDb's birth year; otherwise it is 0.
    ''' </summary>
    Private m_TmdbBirthYear As Integer = 0
    Public ReadOnly Property TmdbProdYear As Integer
        Get
            Return m_TmdbProdYear
        End Get
    End Property
    Public ReadOnly Property TmdbBirthYear As Integer
        Get
            Return m_TmdbBirthYear
        End Get
    End Property
    ''' <summary>
    ''' Written by FindMovie only when exactly one movie matched, so Check reads it only after
    ''' NoError.
    ''' </summary>
    Private m_SearchMovieID As Int32
    Private m_ImdbPersonID As String
    Public ReadOnly Property ImdbID As String
        Get
            Return m_ImdbPersonID
        End Get
    End Property
    Private m_client As TMDbClient
    ''' <summary>
    ''' Creates the client once and reuses it for every later check.
    ''' </summary>
    Private Sub Init()
        Try
            If m_client Is Nothing Then m_client = New TMDbClient(APIKey)
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub
    Public Function Check(Entry As ucResult.sEntry) As CheckResult
        Dim CR As New CheckResult
        Try
            ' Entry values are lowercased and trimmed because FindMovie and FindPersonID lowercase
            ' TMDb's names and compare with plain equality.
            Dim Name As String = Entry.Name.ToLower.Trim
            Dim Title As String = Entry.Title.ToLower.Trim
            ' A year that CInt cannot convert throws here and lands in the Catch, which returns a
            ' default result: NoError (the enum's zero) and a Nothing ImdbID.
            Dim ProdYear As Integer = CInt(Entry.ProdYear)
            Dim BirthYear As Integer = CInt(Entry.BirthYear)
            Dim OriginalTitle As String = Entry.OriginalTitle.ToLower.Trim
            Dim CreditedAs As String = Entry.CreditedAs.ToLower.Trim
            Init()
            If Name.Contains("*") Then Name = Name.Replace("*", String.Empty).Trim
            Dim tmpProdYear As Integer = ProdYear
            ' Only MovieNotFound moves on to another year. A MultipleMovies result stops the
            ' search, so for 1949 the searches are 1949, then 1948, then 1950.
            Dim FoundMovie As ByResponse = FindMovie(Title, OriginalTitle, tmpProdYear)
            If FoundMovie = ByResponse.MovieNotFound Then
                tmpProdYear = ProdYear - 1
                FoundMovie = FindMovie(Title, OriginalTitle, tmpProdYear)
            End If
            If FoundMovie = ByResponse.MovieNotFound Then
                tmpProdYear = ProdYear + 1
                FoundMovie = FindMovie(Title, OriginalTitle, tmpProdYear)
            End If
            ' Reset on each call so values from the previous entry never show for this one.
            m_TmdbBirthYear = 0
            m_TmdbProdYear = 0
            ' The year is recorded only when a neighbouring year found the movie.
            If tmpProdYear > 0 AndAlso tmpProdYear <> ProdYear AndAlso FoundMovie = ByResponse.NoError Then m_TmdbProdYear = tmpProdYear
            Dim ByResult As ByResponse = ByResponse.NoError
            If FoundMovie = ByResponse.NoError Then
                ' Credits are loaded with the movie so FindPersonID can search its cast and crew.
                Dim movie As TMDbLib.Objects.Movies.Movie = m_client.GetMovieAsync(m_SearchMovieID, TMDbLib.Objects.Movies.MovieMethods.Credits).Result
                Dim PersonID As Int32
                PersonID = FindPersonID(movie, Name, CreditedAs)
                If PersonID > -1 Then
                    CR.ByResult = CheckBy(PersonID, BirthYear)
                    CR.ImdbID = movie.ImdbId
                Else
                    CR.ByResult = ByResponse.PersonNotFound
                    CR.ImdbID = movie.ImdbId
                    ' Cleared because CheckBy is not called on this path, so the previous person's
                    ' id would otherwise become the link below.
                    m_ImdbPersonID = String.Empty
                End If
                ' The person's IMDb id replaces the movie's unless the NoPersonLink setting is on.
                If m_ImdbPersonID <> String.Empty AndAlso clsSettings.NoPersonLink = False Then
                    CR.ImdbID = m_ImdbPersonID
                End If
            Else
                CR.ByResult = FoundMovie
                CR.ImdbID = String.Empty
            End If
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
        Return CR
    End Function
    Private Function CheckBy(personID As Int32, birthYear As Int32) As ByResponse
        Dim Result As ByResponse
        Try
            ' Cleared before the request so that a failed lookup leaves zero and empty values.
            m_TmdbBirthYear = 0
            m_ImdbPersonID = String.Empty
            Dim person As TMDbLib.Objects.People.Person = m_client.GetPersonAsync(personID, TMDbLib.Objects.People.PersonMethods.None).Result
            If person.Birthday.HasValue Then
                If person.Birthday.Value.Year = birthYear Then
                    Result = ByResponse.Match
                Else
                    Result = ByResponse.Mismatch
                    m_TmdbBirthYear = person.Birthday.Value.Year
                End If
            Else
                Result = ByResponse.NoBirthYear
            End If
            ' Kept for Check, which uses it as the IMDb link instead of the movie's.
            m_ImdbPersonID = person.ImdbId
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
        Return Result
    End Function
    ''' <summary>
    ''' Returns -1 when no name matches. Because the loops never exit early, the last matching entry
    ''' wins, and the crew is searched only when no cast member matched.
    ''' </summary>
    Private Function FindPersonID(movie As TMDbLib.Objects.Movies.Movie, name As String, CreditedAs As String) As Int32
        Dim ID As Int32 = -1
        Try
            For Each cast As TMDbLib.Objects.Movies.Cast In movie.Credits.Cast
                If cast.Name.ToLower = name OrElse cast.Name.ToLower = CreditedAs Then
                    ID = cast.Id
                End If
            Next
            'Alleen als er niet een ID gevonden is, de crew doornemen
            If ID = -1 Then
                For Each crew As TMDbLib.Objects.General.Crew In movie.Credits.Crew
                    If crew.Name.ToLower = name OrElse crew.Name.ToLower = CreditedAs Then
                        ID = crew.Id
                    End If
                Next
            End If
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
        Return ID
    End Function
    ''' <summary>
    ''' Keeps only search results whose title or original title equals the given one, ignoring case.
    ''' More than one kept result gives MultipleMovies; a failed search gives MovieNotFound.
    ''' </summary>
    Private Function FindMovie(Title As String, OriginalTitle As String, Year As Integer) As ByResponse
        Dim byResult As ByResponse
        Try
            ' Both searches are filtered to the given year, and the second search runs only when
            ' there is an original title.
            Dim MovieList As TMDbLib.Objects.General.SearchContainer(Of TMDbLib.Objects.Search.SearchMovie) = m_client.SearchMovieAsync(Title, 0, False, 0, Nothing, Year, CancellationToken.None).Result
            Dim MovieListOriginal As TMDbLib.Objects.General.SearchContainer(Of TMDbLib.Objects.Search.SearchMovie) = Nothing
            If OriginalTitle <> String.Empty Then MovieListOriginal = m_client.SearchMovieAsync(OriginalTitle, 0, False, 0, Nothing, Year, CancellationToken.None).Result
            'Eerst alles opvullen
            Dim lstResult As New List(Of TMDbLib.Objects.Search.SearchMovie)
            For Each movie As TMDbLib.Objects.Search.SearchMovie In MovieList.Results
                If movie.Title.ToLower = Title OrElse movie.OriginalTitle.ToLower = Title Then lstResult.Add(movie)
            Next
            If MovieListOriginal IsNot Nothing Then
                For Each movie As TMDbLib.Objects.Search.SearchMovie In MovieListOriginal.Results
                    ' Movies already kept from the title search are skipped by id, so one film
                    ' returned by both searches counts once and can still give a single match.
                    If (movie.Title.ToLower = Title OrElse movie.OriginalTitle.ToLower = OriginalTitle) AndAlso Not lstResult.Exists(Function(m) m.Id = movie.Id) Then lstResult.Add(movie)
                Next
            End If
            'Daarna het resultaat bepalen; The 3rd Man (1949)
            Select Case lstResult.Count
                Case 0
                    byResult = ByResponse.MovieNotFound
                Case 1
                    m_SearchMovieID = lstResult(0).Id
                    byResult = ByResponse.NoError
                Case Else
                    byResult = ByResponse.MultipleMovies
            End Select
        Catch ex As Exception
            clsError.ShowError(ex)
            ' A failed search counts as not found, so Check still goes on to the neighbouring
            ' years.
            byResult = ByResponse.MovieNotFound
        End Try
        Return byResult
    End Function
End Class

' Stand-in for TMDbLib: the result types of the calls the program makes, with the members it reads.
Namespace Objects.General
    ''' <summary>
    ''' TMDbLib's SearchContainer also carries Page, TotalPages and TotalResults; this stub has
    ''' Results only.
    ''' </summary>
    Public Class SearchContainer(Of T)
        Public Property Results As New List(Of T)
    End Class

    Public Class Crew
        Public Property Id As Integer
        Public Property Name As String
    End Class
End Namespace

Namespace Objects.Search
    Public Class SearchMovie
        Public Property Id As Integer
        Public Property Title As String
        Public Property OriginalTitle As String
    End Class
End Namespace

Namespace Objects.Movies
    Public Enum MovieMethods
        Credits
    End Enum

    Public Class Movie
        Public Property ImdbId As String
        Public Property Credits As Credits
    End Class

    Public Class Credits
        Public Property Cast As List(Of Cast)
        Public Property Crew As List(Of General.Crew)
    End Class

    Public Class Cast
        Public Property Id As Integer
        Public Property Name As String
    End Class
End Namespace

Namespace Objects.People
    Public Enum PersonMethods
        None
    End Enum

    Public Class Person
        Public Property Birthday As Date?
        Public Property ImdbId As String
    End Class
End Namespace

' Stand-in for ProfilerData: a profile (DVD element) of a collection export, with its cast and crew.
' A missing element or attribute reads as String.Empty.
Public Class clsProfile
    Public ReadOnly Property ID As String
    Public ReadOnly Property ID_Type As String
    Public ReadOnly Property Title As String
    Public ReadOnly Property OriginalTitle As String
    Public ReadOnly Property CollectionNumber As String
    Public ReadOnly Property ProductionYear As String
    ''' <summary>
    ''' Names of the media types set to True, e.g. "DVD" and "BluRay".
    ''' </summary>
    Public ReadOnly Property MediaTypes As String()
    Public ReadOnly Property Genres As String()
    Public ReadOnly Property Cast As clsActor()
    Public ReadOnly Property Crew As clsCredit()

    Friend Sub New(DVD As XElement)
        ID = Text(DVD, "ID")
        ID_Type = Text(DVD, "ID_Type")
        Title = Text(DVD, "Title")
        OriginalTitle = Text(DVD, "OriginalTitle")
        CollectionNumber = Text(DVD, "CollectionNumber")
        ProductionYear = Text(DVD, "ProductionYear")
        MediaTypes = (From m In DVD.Elements("MediaTypes").Elements
                      Where m.Value.Equals("True", StringComparison.OrdinalIgnoreCase)
                      Select m.Name.LocalName).ToArray
        Genres = (From g In DVD.Elements("Genres").Elements("Genre") Select g.Value).ToArray
        ' Only Actor elements: the Divider elements between them are not actors.
        Cast = (From a In DVD.Elements("Actors").Elements("Actor") Select New clsActor(a)).ToArray
        Crew = (From c In DVD.Elements("Credits").Elements("Credit") Select New clsCredit(c)).ToArray
    End Sub

    ''' <summary>
    ''' The same array as Cast; the program uses both names.
    ''' </summary>
    Public ReadOnly Property Actors As clsActor()
        Get
            Return Cast
        End Get
    End Property

    ''' <summary>
    ''' The same array as Crew; the program uses both names.
    ''' </summary>
    Public ReadOnly Property Credits As clsCredit()
        Get
            Return Crew
        End Get
    End Property

    Private Shared Function Text(Parent As XElement, Name As String) As String
        Return If(Parent.Element(Name)?.Value, String.Empty)
    End Function

    Friend Shared Function Attr(Item As XElement, Name As String) As String
        Return If(Item.Attribute(Name)?.Value, String.Empty)
    End Function
End Class

Public Class clsActor
    Public ReadOnly Property FirstName As String
    Public ReadOnly Property MiddleName As String
    Public ReadOnly Property LastName As String
    Public ReadOnly Property BirthYear As String
    Public ReadOnly Property CreditedAs As String
    Public ReadOnly Property Uncredited As Boolean

    Friend Sub New(Actor As XElement)
        FirstName = clsProfile.Attr(Actor, "FirstName")
        MiddleName = clsProfile.Attr(Actor, "MiddleName")
        LastName = clsProfile.Attr(Actor, "LastName")
        BirthYear = clsProfile.Attr(Actor, "BirthYear")
        CreditedAs = clsProfile.Attr(Actor, "CreditedAs")
        Uncredited = clsProfile.Attr(Actor, "Uncredited").Equals("True", StringComparison.OrdinalIgnoreCase)
    End Sub
End Class

Public Class clsCredit
    Public ReadOnly Property FirstName As String
    Public ReadOnly Property MiddleName As String
    Public ReadOnly Property LastName As String
    Public ReadOnly Property BirthYear As String
    Public ReadOnly Property CreditSubtype As String
    Public ReadOnly Property CreditedAs As String

    Friend Sub New(Credit As XElement)
        FirstName = clsProfile.Attr(Credit, "FirstName")
        MiddleName = clsProfile.Attr(Credit, "MiddleName")
        LastName = clsProfile.Attr(Credit, "LastName")
        BirthYear = clsProfile.Attr(Credit, "BirthYear")
        CreditSubtype = clsProfile.Attr(Credit, "CreditSubtype")
        CreditedAs = clsProfile.Attr(Credit, "CreditedAs")
    End Sub
End Class

' Holds a flat list of page comments, where each CommentDto records its own id, the id of the
' comment it answers, its nesting level and position, its text, like count, date and author
' details. CommentUtil gives callers a list of these objects that is built in memory from fixed
' entries, so no storage is read. Threads are expressed only through the parent id and level
' fields, and the caller must turn the flat list into a hierarchy.
Imports System.Collections.Generic
Imports System.Web

Public Class CommentDto

#Region "Fields"

    Private _commentId As Integer
    ''' <summary>
    ''' Id of the comment this one replies to. The entries built below use 0 for a top-level comment
    ''' and the answered comment's id for a reply; comment 3, for example, carries 2.
    ''' </summary>
    Private _commentParentId As Integer
    ''' <summary>
    ''' Nesting depth, starting at 1 for top-level entries; a direct reply is one level deeper, as
    ''' comment 3 at level 2 shows.
    ''' </summary>
    Private _commentLevel As Integer
    ''' <summary>
    ''' Order among the entries on the same level under the same parent; the top-level samples use 0
    ''' and the first reply uses 1.
    ''' </summary>
    Private _levelPosition As Integer
    Private _commentText As String
    Private _likeCount As Integer
    Private _commentDate As DateTime
    Private _contactName As String
    Private _contactTypeId As Integer

#End Region

#Region "Properties"

    Public Property CommentId() As Integer
        Get
            Return _commentId
        End Get
        Set(value As Integer)
            _commentId = value
        End Set
    End Property

    Public Property CommentParentId() As Integer
        Get
            Return _commentParentId
        End Get
        Set(value As Integer)
            _commentParentId = value
        End Set
    End Property

    Public Property CommentLevel() As Integer
        Get
            Return _commentLevel
        End Get
        Set(value As Integer)
            _commentLevel = value
        End Set
    End Property

    Public Property LevelPosition() As Integer
        Get
            Return _levelPosition
        End Get
        Set(value As Integer)
            _levelPosition = value
        End Set
    End Property

    Public Property CommentText() As String
        Get
            Return _commentText
        End Get
        Set(value As String)
            _commentText = value
        End Set
    End Property
    Public Property LikeCount() As Integer
        Get
            Return _likeCount
        End Get
        Set(value As Integer)
            _likeCount = value
        End Set
    End Property

    Public Property CommentDate() As DateTime
        Get
            Return _commentDate
        End Get
        Set(value As DateTime)
            _commentDate = value
        End Set
    End Property

    Public Property ContactName() As String
        Get
            Return _contactName
        End Get
        Set(value As String)
            _contactName = value
        End Set
    End Property

    Public Property ContactTypeId() As Integer
        Get
            Return _contactTypeId
        End Get
        Set(value As Integer)
            _contactTypeId = value
        End Set
    End Property

#End Region

#Region "Constructors"

    Public Sub New()

    End Sub

#End Region

End Class

Public NotInheritable Class CommentUtil

    ''' <summary>
    ''' The result comes wholly from InitDataList, so each call yields the same three comments
    ''' whatever page id is passed.
    ''' </summary>
    Public Shared Function GetCommentsByPageId(objPageId) As List(Of CommentDto)

        Dim lst As New List(Of CommentDto)

        lst = InitDataList()

        Return lst

    End Function

    ''' <summary>
    ''' Builds three comments in display order: two top-level entries (ids 1 and 2) followed by a
    ''' reply to id 2. Each call creates new objects, so a caller may change them without affecting
    ''' later calls.
    ''' </summary>
    Private Shared Function InitDataList() As List(Of CommentDto)

        Dim lst As New List(Of CommentDto)

        Dim comment1 As New CommentDto
        With comment1
            .CommentId = 1
            .CommentParentId = 0
            .CommentLevel = 1
            .LevelPosition = 0
            .CommentText = "Die Zahlen sind sicher schön und helfen den Aktien - aber vergessen wir nicht: die SNB kauft jeden Tag tonnenweise Euro ein und legt die teilweise in den Euro Märkten an - das stimuliert natürlich auch!"
            .LikeCount = 10
            ' The date is taken when the list is built, so each call stamps the comments with the
            ' current moment rather than a stored date.
            .CommentDate = DateTime.Now
            .ContactName = "Max Muster"
            .ContactTypeId = 0
        End With
        lst.Add(comment1)

        Dim comment2 As New CommentDto
        With comment2
            .CommentId = 2
            .CommentParentId = 0
            .CommentLevel = 1
            .LevelPosition = 0
            .CommentText = "Eine 'Lindt + Sprüngli - Aktie' ist aber für Otto Normalverbraucher schon ziemlich teuer ..."
            .LikeCount = 20
            .CommentDate = DateTime.Now
            .ContactName = "Anna Beispiel"
            .ContactTypeId = 0
        End With
        lst.Add(comment2)

        Dim comment3 As New CommentDto
        With comment3
            .CommentId = 3
            ' Links this entry to comment 2; with level 2 and position 1 it is the first reply
            ' under that comment.
            .CommentParentId = 2
            .CommentLevel = 2
            .LevelPosition = 1
            .CommentText = "Sie schreiben: «Wohin will man mit all den Billionen, die angelegt werden müssen?» Zum Beispiel die Schulden der Öffentlichen Hand abtragen."
            .LikeCount = 30
            .CommentDate = DateTime.Now
            .ContactName = "Hans Probst"
            .ContactTypeId = 0
        End With
        lst.Add(comment3)

        Return lst

    End Function


End Class

''' <summary>
''' Carries the fields of one blog entry as plain get/set properties, with no loading, validation or
''' defaults of its own. Nullable members can tell an absent value apart from 0 or a real date. The
''' other value types start at 0 or False, and every string starts at Nothing.
''' </summary>
Public Class BlogDto

    Public Sub New()


    End Sub

#Region " Properties "

    ''' <summary>
    ''' Nothing marks that no entry id is set; unlike the plain Integer ids below, it never silently
    ''' defaults to 0.
    ''' </summary>
    Private mBlogEntryId As Nullable(Of Integer)

    Public Property BlogEntryId() As Nullable(Of Integer)
        Get
            Return mBlogEntryId
        End Get
        Set(ByVal value As Nullable(Of Integer))
            mBlogEntryId = value
        End Set
    End Property


    ''' <summary>
    ''' Non-nullable, so an unset value reads as 0 and cannot be told apart from a real 0.
    ''' </summary>
    Private mObjectIdBlog As Integer

    Public Property ObjectIdBlog() As Integer
        Get
            Return mObjectIdBlog
        End Get
        Set(ByVal value As Integer)
            mObjectIdBlog = value
        End Set
    End Property


    Private mObjectIdBlogPage As Integer

    Public Property ObjectIdBlogPage() As Integer
        Get
            Return mObjectIdBlogPage
        End Get
        Set(ByVal value As Integer)
            mObjectIdBlogPage = value
        End Set
    End Property


    ''' <summary>
    ''' Nothing means no date is set; check HasValue before reading Value, which throws when empty.
    ''' </summary>
    Private mBlogDateTime As Nullable(Of DateTime)

    Public Property BlogDateTime() As Nullable(Of DateTime)
        Get
            Return mBlogDateTime
        End Get
        Set(ByVal value As Nullable(Of DateTime))
            mBlogDateTime = value
        End Set
    End Property


    ''' <summary>
    ''' Nothing means no author id is set.
    ''' </summary>
    Private mAuthorId As Nullable(Of Integer)

    Public Property AuthorId() As Nullable(Of Integer)
        Get
            Return mAuthorId
        End Get
        Set(ByVal value As Nullable(Of Integer))
            mAuthorId = value
        End Set
    End Property

    ''' <summary>
    ''' Defaults to False, and nothing in this class ties it to AuthorId or to the GuestAuthor
    ''' fields.
    ''' </summary>
    Private mIsGuestAuthor As Boolean

    Public Property IsGuestAuthor() As Boolean
        Get
            Return mIsGuestAuthor
        End Get
        Set(ByVal value As Boolean)
            mIsGuestAuthor = value
        End Set
    End Property

    ''' <summary>
    ''' Strings here default to Nothing, not String.Empty as in BlogPage, so callers must check for
    ''' Nothing before using them.
    ''' </summary>
    Private mGuestAuthorSurname As String

    Public Property GuestAuthorSurname() As String
        Get
            Return mGuestAuthorSurname
        End Get
        Set(ByVal value As String)
            mGuestAuthorSurname = value
        End Set
    End Property

    Private mGuestAuthorFirstname As String

    Public Property GuestAuthorFirstname() As String
        Get
            Return mGuestAuthorFirstname
        End Get
        Set(ByVal value As String)
            mGuestAuthorFirstname = value
        End Set
    End Property

    Private mGuestAuthorImageSmall As String

    Public Property GuestAuthorImageSmall() As String
        Get
            Return mGuestAuthorImageSmall
        End Get
        Set(ByVal value As String)
            mGuestAuthorImageSmall = value
        End Set
    End Property

    Private mGuestAuthorImageBig As String

    Public Property GuestAuthorImageBig() As String
        Get
            Return mGuestAuthorImageBig
        End Get
        Set(ByVal value As String)
            mGuestAuthorImageBig = value
        End Set
    End Property

    ''' <summary>
    ''' Plain Integer, so an unset language reads as 0.
    ''' </summary>
    Private mLanguageId As Integer

    Public Property LanguageId() As Integer
        Get
            Return mLanguageId
        End Get
        Set(ByVal value As Integer)
            mLanguageId = value
        End Set
    End Property


    Private mBlogTitle As String

    Public Property BlogTitle() As String
        Get
            Return mBlogTitle
        End Get
        Set(ByVal value As String)
            mBlogTitle = value
        End Set
    End Property


    Private mBlogIntroduction As String

    Public Property BlogIntroduction() As String
        Get
            Return mBlogIntroduction
        End Get
        Set(ByVal value As String)
            mBlogIntroduction = value
        End Set
    End Property

    Private mOverviewImage As String

    Public Property OverviewImage() As String
        Get
            Return mOverviewImage
        End Get
        Set(ByVal value As String)
            mOverviewImage = value
        End Set
    End Property


    Private mGuestAuthorFunction As String

    Public Property GuestAuthorFunction() As String
        Get
            Return mGuestAuthorFunction
        End Get
        Set(ByVal value As String)
            mGuestAuthorFunction = value
        End Set
    End Property

    Private mGuestAuthorDescription As String

    Public Property GuestAuthorDescription() As String
        Get
            Return mGuestAuthorDescription
        End Get
        Set(ByVal value As String)
            mGuestAuthorDescription = value
        End Set
    End Property

    ''' <summary>
    ''' TagIds and ThemeIds are each kept as a single string; this class neither splits nor checks
    ''' their contents.
    ''' </summary>
    Private mTagIds As String

    Public Property TagIds() As String
        Get
            Return mTagIds
        End Get
        Set(ByVal value As String)
            mTagIds = value
        End Set
    End Property

    Private mThemeIds As String

    Public Property ThemeIds() As String
        Get
            Return mThemeIds
        End Get
        Set(ByVal value As String)
            mThemeIds = value
        End Set
    End Property

#End Region

End Class
